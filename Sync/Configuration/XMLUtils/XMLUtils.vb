' Helpers for two per-user XML files in the configuration folder: Config.xml, with a User element
' per user name under the tokenXML root, and Tasks.xml. GetNodeUserAtXML loads Config.xml when
' given no document, upgrades the current user's element to version 1.0, and selects that element
' or a child of it. GetNodeAtXMLConfigToSave does the same lookup but creates any missing file,
' user element or child in memory, so callers can set values and save. The other helpers build
' elements, read or write attribute and element text, quote XPath literals, and convert dates to
' and from xs:dateTime text.
Imports System.Xml
Imports System.Xml.Serialization
Imports Sync.Data
Imports Sync.Utils.Utils
Imports Sync.XmlRpc

Namespace Configuration.XMLUtils
    Module XMLUtils
        Friend ReadOnly Property PathFileConfigXML As String
            Get
                Return GetConfigurationUserPath() & "\Config.xml"
            End Get
        End Property
        Friend ReadOnly Property PathTasksFileXML As String
            Get
                Return GetConfigurationUserPath() & "\Tasks.xml"
            End Get
        End Property

        ''' <summary>
        ''' Only a Nothing argument makes it load Config.xml and run UpdateXML; a document passed in
        ''' is searched as it is. When the file is missing, the caller gets Nothing plus an empty
        ''' document in the ByRef argument. GetNodeAtXMLConfigToSave detects that empty document
        ''' through OuterXml. Other errors are written to the console and return Nothing.
        ''' </summary>
        Friend Function GetNodeUserAtXML(ByRef xml As XmlDocument, Optional strNode As String = Nothing) As XmlNode
            Try
                If xml Is Nothing Then
                    xml = New XmlDocument()
                    Try
                        xml.Load(PathFileConfigXML)
                    Catch ex As IO.FileNotFoundException
                        Return Nothing
                    End Try

                    If xml Is Nothing Then
                        Return Nothing
                    Else
                        ' The upgrade works on the user node; the node asked for is selected below.
                        UpdateXML(xml, xml.SelectSingleNode("//User[@Name='" & GetCurrentNameUser() & "']"))
                    End If
                End If

                ' Example: strNode "Tasks" selects //User[@Name='current user']/Tasks; an empty
                ' strNode selects the User element itself.
                Return xml.SelectSingleNode("//User[@Name='" & GetCurrentNameUser() & "']" & IIf(strNode <> Nothing, "/" & strNode, Nothing))
            Catch ex As Exception
                Console.WriteLine(ex.Message)

                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Runs only on a user element without a Version child. It adds Version 1.0. Then, for each
        ''' hosting that GetHostings returns for the strUser and strPassword values ReadRegistry
        ''' fills in, it takes the first Task with that Host attribute and, if it lacks Protocol,
        ''' adds Protocol and moves any URLFtp text into a new URLRemoto element at the end. The
        ''' file is saved even when no hosting came back. Any other Version text throws, which the
        ''' caller's Try turns into Nothing.
        ''' </summary>
        Private Sub UpdateXML(xml As XmlDocument, ByRef curUser As XmlNode)
            If curUser Is Nothing Then Return

            If curUser.SelectSingleNode("Version") Is Nothing Then
                Dim tmpNode As XmlNode = xml.CreateNode(XmlNodeType.Element, "Version", "")
                tmpNode.AppendChild(xml.CreateTextNode("1.0"))
                curUser.AppendChild(tmpNode)
                Dim strUser As String = Nothing
                Dim strPassword As String = Nothing

                ReadRegistry(strUser, strPassword, False, True, "", 5, False)
                Dim arrHostings As List(Of InfoHosting) = GetHostings(strUser, strPassword)

                If Not arrHostings Is Nothing AndAlso arrHostings.Count > 0 Then
                    For Each infoService As InfoHosting In arrHostings
                        Dim node As XmlNode = curUser.SelectSingleNode("Tasks/Task[@Host='" & infoService.Host & "']")
                        If Not node Is Nothing AndAlso node.Attributes("Protocol") Is Nothing Then
                            Dim attr As XmlAttribute = xml.CreateAttribute("Protocol")
                            attr.Value = infoService.Protocol
                            node.Attributes.Append(attr)
                            If Not node.SelectSingleNode("URLFtp") Is Nothing Then
                                tmpNode = xml.CreateNode(XmlNodeType.Element, "URLRemoto", "")
                                tmpNode.AppendChild(xml.CreateTextNode(node.SelectSingleNode("URLFtp").InnerText))
                                node.RemoveChild(node.SelectSingleNode("URLFtp"))
                                node.AppendChild(tmpNode)
                            End If
                        End If
                    Next
                End If

                xml.Save(PathFileConfigXML)
            ElseIf curUser.SelectSingleNode("Version").InnerText <> "1.0" Then
                Throw New Exception("CAMBIO DE VERSION NO IDENTIFICADO")
            End If
        End Sub
        ''' <summary>
        ''' The value as an XPath string literal: between apostrophes, between quotes when it holds
        ''' an apostrophe, or joined with concat() when it holds both.
        ''' </summary>
        Friend Function XPathLiteral(str As String) As String
            If InStr(str, "'") = 0 Then Return "'" & str & "'"
            If InStr(str, """") = 0 Then Return """" & str & """"
            ' Example: O'Brien becomes "O'Brien", while a'b"c becomes concat('a',"'",'b"c').
            Return "concat('" & str.Replace("'", "',""'"",'") & "')"
        End Function
        ''' <summary>
        ''' Untyped result: the attribute text, or Nothing when the node is Nothing or has no such
        ''' attribute.
        ''' </summary>
        Friend Function GetAtributeValueAtNodeXML(xmlNode As XmlNode, strAttribute As String)
            Try
                Return xmlNode.Attributes(strAttribute).Value
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Text of the first node the XPath strNode selects under xmlNode, or Nothing when nothing
        ''' matches.
        ''' </summary>
        Friend Function GetNodeInnerTextAtNodeXML(xmlNode As XmlNode, strNode As String)
            Try
                Return xmlNode.SelectSingleNode(strNode).InnerText
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' A Nothing or empty document is loaded from Config.xml, or built by CreateXML when that
        ''' file is absent; other load errors propagate. The current user's element is then found or
        ''' appended. strNode is looked up as an XPath but created as an element name, so it should
        ''' be a single name. Nothing is saved here; the caller saves the document it receives
        ''' through the ByRef argument.
        ''' </summary>
        Friend Function GetNodeAtXMLConfigToSave(ByRef xmlDoc As XmlDocument, Optional strNode As String = Nothing) As XmlNode
            Dim xmlNode As XmlNode

            If xmlDoc Is Nothing OrElse xmlDoc.OuterXml = Nothing Then
                xmlDoc = New XmlDocument()
                Try
                    xmlDoc.Load(PathFileConfigXML)
                Catch ex As IO.FileNotFoundException
                    xmlDoc = CreateXML()
                Catch ex As Exception
                    Throw ex
                End Try

                If xmlDoc Is Nothing Then
                    Throw New Exception("No se encuentra el archivo de configuración, póngase en contacto con el administrador.")
                End If
            End If

            xmlNode = GetNodeUserAtXML(xmlDoc)

            If xmlNode Is Nothing Then xmlNode = CreateXMLUserNode(xmlDoc)

            If Not strNode = Nothing Then
                If xmlNode.SelectSingleNode(strNode) Is Nothing Then
                    xmlNode = CreateXMLNode(xmlDoc, xmlNode, strNode)
                Else
                    xmlNode = xmlNode.SelectSingleNode(strNode)
                End If
            End If

            Return xmlNode
        End Function
        ''' <summary>
        ''' When strNode selects nothing, the failed assignment lands in the Catch, which appends a
        ''' new element named strNode holding the text. The Object value is converted to text
        ''' implicitly.
        ''' </summary>
        Friend Sub SetNodeInnerTextAtNodeXML(xmlNode As XmlNode, strNode As String, strInnerText As Object)
            Try
                xmlNode.SelectSingleNode(strNode).InnerText = strInnerText
            Catch ex As Exception
                Dim xmlTmpNode As XmlNode = xmlNode.OwnerDocument.CreateNode(XmlNodeType.Element, Nothing, strNode, Nothing)
                xmlTmpNode.InnerText = strInnerText
                xmlNode.AppendChild(xmlTmpNode)
            End Try
        End Sub

        ''' <summary>
        ''' Builds Config.xml in memory: the root, plus a User element for the current user holding
        ''' empty Tasks, Columns, Gridlines and Groups children. It has no Version child, so once
        ''' saved and read through GetNodeUserAtXML without a document, UpdateXML upgrades it.
        ''' </summary>
        Public Function CreateXML() As XmlDocument
            Dim xmlDoc As New XmlDocument

            xmlDoc.LoadXml("<?xml version=""1.0"" encoding=""utf-8"" ?><" & tokenXML & "></" & tokenXML & ">")
            Dim xmlNode As XmlNode = CreateXMLUserNode(xmlDoc)
            CreateXMLNode(xmlDoc, xmlNode, "Tasks")
            CreateXMLNode(xmlDoc, xmlNode, "Columns")
            CreateXMLNode(xmlDoc, xmlNode, "Gridlines")
            CreateXMLNode(xmlDoc, xmlNode, "Groups")

            Return xmlDoc
        End Function
        ''' <summary>
        ''' Appends a new User element for the current user without looking for an existing one, and
        ''' returns it.
        ''' </summary>
        Public Function CreateXMLUserNode(xmlDoc As XmlDocument) As XmlNode
            If xmlDoc Is Nothing Then Return Nothing

            Dim xmlAttr As XmlAttribute
            Dim xmlNode As XmlNode

            xmlNode = xmlDoc.CreateNode(XmlNodeType.Element, Nothing, "User", Nothing)
            xmlAttr = xmlDoc.CreateAttribute("Name")
            xmlAttr.Value = GetCurrentNameUser()
            xmlNode.Attributes.Append(xmlAttr)
            Return xmlDoc.SelectSingleNode(tokenXML).AppendChild(xmlNode)
        End Function
        Public Function CreateXMLNode(xmldoc As XmlDocument, xmlNode As XmlNode, strName As String) As XmlNode
            If xmldoc Is Nothing Or xmlNode Is Nothing Then Return Nothing

            Return xmlNode.AppendChild(xmldoc.CreateNode(XmlNodeType.Element, Nothing, strName, Nothing))
        End Function

        ''' <summary>
        ''' Formats dt as local time followed by the zone's offset for that instant.
        ''' LastIndexOf(":") cuts the seconds off the TimeSpan text: 01:00:00 gives +01:00 and
        ''' -05:00:00 gives -05:00. The '+' is added only for non-negative offsets, because TimeSpan
        ''' already writes the minus sign. Any error returns Nothing.
        ''' </summary>
        Public Function DateTimeToXMLDateTime(dt As DateTime) As String
            Dim strOffSet As String
            Dim strResult As String
            Try
                strOffSet = TimeZone.CurrentTimeZone.GetUtcOffset(dt).ToString
                If strOffSet.StartsWith("-") Then
                    strResult = Format(dt, "yyyy-MM-ddTHH:mm:ss") & strOffSet.Substring(0, strOffSet.LastIndexOf(":"))
                Else
                    strResult = Format(dt, "yyyy-MM-ddTHH:mm:ss+") & strOffSet.Substring(0, strOffSet.LastIndexOf(":"))
                End If
            Catch ex As Exception
                strResult = Nothing
            End Try

            Return strResult
        End Function
        ''' <summary>
        ''' The offset is dropped. The date part yyyy-MM-dd is rebuilt as dd/MM/yyyy plus the first
        ''' eight time characters and read in that format whatever the culture. Failure returns
        ''' Nothing, meaning Date.MinValue.
        ''' </summary>
        Public Function XMLDateTimeToDateTime(str As String) As DateTime
            Dim dtResult As DateTime
            Try
                Dim arrDateTime() As String = str.Split("T")
                Dim strDate As String

                If arrDateTime.Length < 2 Then Return Nothing

                strDate = arrDateTime(0)
                strDate = strDate.Split("-")(2) & "/" & strDate.Split("-")(1) & "/" & strDate.Split("-")(0)

                ' Only the eight characters after T, HH:mm:ss, are kept, so the result is the
                ' clock time as written, not converted to local time. A shorter time part makes
                ' Substring throw and returns Nothing.
                dtResult = Date.ParseExact(strDate & " " & arrDateTime(1).Substring(0, 8), "dd/MM/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                dtResult = Nothing
            End Try

            Return dtResult
        End Function
    End Module
End Namespace
