Imports System.Xml
Imports Sync.Data
Imports Sync.Configuration.XMLUtils
Imports System.Windows.Forms

Namespace Configuration.ListViewTasks
    Public Module ListViewTasks

#Region " Atributos "

        ''' <summary>
        ''' Contiene la información del archivo XML de configuración.
        ''' </summary>
        ''' <remarks></remarks>
        Private xml As XmlDocument

#End Region

#Region " Métodos públicos "

        ''' <summary>
        ''' Carga las configuraciones que hubiera más las adapta a la configuración general y además
        ''' las guarda en el XML de Sync.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Load(ByRef lv As Object)
            ' Each layout part is optional: a missing node leaves that part of the ListView as it
            ' is.
            Dim nd As XmlNode
            nd = GetNodeUserAtXML(xml, "Gridlines")
            If Not nd Is Nothing Then
                lv.GridLines = GetAtributeValueAtNodeXML(nd, "Show")
            End If
            nd = GetNodeUserAtXML(xml, "Groups")
            If Not nd Is Nothing Then
                lv.ShowGroups = GetAtributeValueAtNodeXML(nd, "Show")
            End If
            nd = GetNodeUserAtXML(xml, "Columns")
            If Not nd Is Nothing Then
                ' An empty Columns node returns here, before xml is cleared at the end of this
                ' block.
                If nd.ChildNodes.Count = 0 Then Exit Sub
                Dim oColumnDef As Object
                Dim iDisplayIndex, iWidth, iColumn As Integer
                Dim ndCol As XmlNode
                Dim col As ColumnHeader
                iColumn = 0
                ' iColumn advances only for definitions that have a saved width, so the iColumn-th
                ' entry of lv.Columns gets the iColumn-th saved width. Example: A=100, B missing,
                ' C=80 hides B and sets Columns(0)=100 and Columns(1)=80.
                For Each oColumnDef In lv.ColumnsDef
                    iWidth = 0
                    For Each ndCol In nd.ChildNodes
                        If oColumnDef.Key = GetAtributeValueAtNodeXML(ndCol, "Key") Then
                            iWidth = CInt(GetAtributeValueAtNodeXML(ndCol, "Width"))
                            Exit For
                        End If
                    Next
                    ' A definition whose Key is absent from the file, or whose stored width is 0,
                    ' is hidden rather than sized.
                    If iWidth = 0 Then
                        lv.ShowColumn(oColumnDef.Name) = False
                    Else
                        lv.Columns(iColumn).Width = iWidth
                        iColumn += 1
                    End If
                Next
                ' The second pass restores display order, matching each saved Col to a column by
                ' Name against the stored Key. Cols are taken by ascending DisplayIndex, so a move
                ' never shifts a column already put in its place.
                For Each ndCol In nd.ChildNodes.Cast(Of XmlNode).OrderBy(Function(c) CInt(GetAtributeValueAtNodeXML(c, "DisplayIndex")))
                    iDisplayIndex = CInt(GetAtributeValueAtNodeXML(ndCol, "DisplayIndex"))
                    For Each col In lv.Columns
                        If col.Name = GetAtributeValueAtNodeXML(ndCol, "Key") Then
                            ' Only a column whose current DisplayIndex differs from the stored
                            ' one is moved.
                            If col.DisplayIndex = iDisplayIndex Then
                                Exit For
                            Else
                                col.DisplayIndex = iDisplayIndex
                                Exit For
                            End If
                        End If
                    Next
                Next
                xml = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Guarda la configuración de la ListView.
        ''' </summary>
        ''' <param name="lv">ListView a guardar su configuración.</param>
        ''' <remarks></remarks>
        Public Sub Save(ByVal lv As ListView)
            Dim strTrace As String = "- Inicializamos el guardado de la configuración..."
            Dim att As XmlAttribute
            Dim nd, n As XmlNode
            Dim col As ColumnHeader
            Try
                strTrace &= vbNewLine & "- XML cargado correctamente"
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                nd = GetNodeAtXMLConfigToSave(xml, "Gridlines")
                If nd Is Nothing Then Throw New Exception("No se ha creado correctamente el archivo XML.")
                ' The Show attribute is added only when the node has none, so the next line can
                ' set it by name.
                If nd.Attributes.Count = 0 Then
                    att = xml.CreateAttribute("Show")
                    nd.Attributes.Append(att)
                End If
                nd.Attributes("Show").Value = CStr(lv.GridLines)
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                nd = GetNodeAtXMLConfigToSave(xml, "Groups")
                If nd Is Nothing Then Throw New Exception("No se ha creado correctamente el archivo XML.")
                If nd.Attributes.Count = 0 Then
                    att = xml.CreateAttribute("Show")
                    nd.Attributes.Append(att)
                End If
                nd.Attributes("Show").Value = CStr(lv.ShowGroups)
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                nd = GetNodeAtXMLConfigToSave(xml, "Columns")
                If nd Is Nothing Then Throw New Exception("No se ha creado correctamente el archivo XML.")
                ' RemoveAll drops every previous Col child, so the file ends up with exactly the
                ' columns the ListView has now.
                nd.RemoveAll()
                strTrace &= vbNewLine & "- Guardamos las configuraciones de las columnas..."
                For Each col In lv.Columns
                    ' Key, DisplayIndex and Width are the attributes Load reads back, so their
                    ' names must match there.
                    n = xml.CreateNode(XmlNodeType.Element, Nothing, "Col", Nothing)
                    att = xml.CreateAttribute("Key")
                    att.Value = col.Name
                    n.Attributes.Append(att)
                    att = xml.CreateAttribute("DisplayIndex")
                    att.Value = CStr(col.DisplayIndex)
                    n.Attributes.Append(att)
                    att = xml.CreateAttribute("Width")
                    att.Value = CStr(col.Width)
                    n.Attributes.Append(att)
                    nd.AppendChild(n)
                Next
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                strTrace &= vbNewLine & "- Guardamos el XML..."
                xml.Save(XMLUtils.PathFileConfigXML)
            Catch ex As Exception
                MsgBox("Mientras se cerraba la aplicación, se produjeron los siguientes errores:" & vbNewLine & strTrace _
                       & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical)
            End Try
            ' The document is released whether or not the save succeeded.
            xml = Nothing
        End Sub

#End Region

    End Module
End Namespace
