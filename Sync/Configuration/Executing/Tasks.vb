' Keeps the tasks of Tasks.xml, one Task element per name, state and tag under the tasks element
' of the tokenXML root, and mirrors them in an in-memory list of Value objects. The constructor
' fills that list once. After that, Add, Change and both Remove overloads each reload the file,
' edit it, save it and then make the same edit to the list, so the list follows only the changes
' made through this instance. Except for Remove(Value), these methods do their file work inside a
' lock shared by all instances, so they run one at a time.
Imports System.Xml

Imports Sync.Utils.Utils
Imports Sync.Configuration.XMLUtils.XMLUtils

Namespace Configuration.Executing
    Public Class Tasks
        ''' <summary>
        ''' Cache in file order. The constructor fills it, Add appends to it, the Remove overloads
        ''' take entries out and Change edits entries in place.
        ''' </summary>
        Private arr As New List(Of Value)
        ''' <summary>
        ''' The window and the sync thread both read and write Tasks.xml: one at a time.
        ''' </summary>
        Private Shared ReadOnly oFileLock As New Object

        ''' <summary>
        ''' Reads Name, State and Tag from each child of the tasks element; a missing attribute
        ''' arrives as Nothing. A missing file gives an empty list, because GetXML supplies an empty
        ''' tasks element. A file that cannot be read twice ends in the exception below.
        ''' </summary>
        Sub New()
            SyncLock oFileLock
            Dim xmlDoc As XmlDocument = GetXML()

            If xmlDoc Is Nothing Then
                Throw New Exception("No se encuentra el archivo de configuración, póngase en contacto con el administrador.")
            End If

            For Each node As XmlNode In xmlDoc.SelectSingleNode(tokenXML & "/tasks").ChildNodes
                arr.Add(New Value(GetAtributeValueAtNodeXML(node, "Name"), GetAtributeValueAtNodeXML(node, "State"), GetAtributeValueAtNodeXML(node, "Tag")))
            Next
            xmlDoc = Nothing
            End SyncLock
        End Sub

        Default Public ReadOnly Property Item(iIndex As Integer) As Value
            Get
                Return arr.Item(iIndex)
            End Get
        End Property
        ''' <summary>
        ''' First cached entry with this name. Any tag matches when strTag is empty; otherwise the
        ''' tags must be equal. Nothing if there is no match.
        ''' </summary>
        Default Public ReadOnly Property Item(strName As String, strTag As String) As Value
            Get
                Return GetValue(strName, strTag)
            End Get
        End Property
        ''' <summary>
        ''' Returns the cache list itself, so a caller that adds or removes items changes this
        ''' instance's view without touching the file.
        ''' </summary>
        Public ReadOnly Property Items As List(Of Value)
            Get
                Return arr
            End Get
        End Property

        ''' <summary>
        ''' Appends the element, saves, and only then caches the new Value. It does not look for an
        ''' existing task with the same name and tag, so repeating a call adds a second element.
        ''' </summary>
        Public Function Add(strTask As String, eState As AccionWithTask, strTag As String) As Value
            SyncLock oFileLock
            Dim xmlDoc As XmlDocument = GetXML()

            Dim xmlNode As XmlNode
            Dim xmlAttr As XmlAttribute

            xmlNode = xmlDoc.CreateNode(XmlNodeType.Element, Nothing, "Task", Nothing)

            xmlAttr = xmlDoc.CreateAttribute("Name")
            xmlAttr.Value = strTask
            xmlNode.Attributes.Append(xmlAttr)
            xmlAttr = xmlDoc.CreateAttribute("State")
            xmlAttr.Value = eState
            xmlNode.Attributes.Append(xmlAttr)
            xmlAttr = xmlDoc.CreateAttribute("Tag")
            xmlAttr.Value = strTag
            xmlNode.Attributes.Append(xmlAttr)
            xmlAttr = Nothing

            xmlDoc.SelectSingleNode(tokenXML & "/tasks").AppendChild(xmlNode)

            xmlNode = Nothing
            xmlDoc.Save(PathTasksFileXML)
            xmlDoc = Nothing

            Dim vTask As New Value(strTask, eState, strTag)
            arr.Add(vTask)

            Return vTask
            End SyncLock
        End Function

        ''' <summary>
        ''' Sets State on the first element whose Name and Tag both match, then on the cached entry
        ''' that GetValue finds. If name and tag are both empty, every element gets the state; a
        ''' miss with any other arguments only logs to the console and returns unsaved.
        ''' </summary>
        Public Sub Change(strTask As String, eState As AccionWithTask, strTag As String)
            SyncLock oFileLock
            Dim xmlDoc As XmlDocument = GetXML()
            Dim xmlNode As XmlNode = GetNode(xmlDoc, strTask, strTag)

            If Not xmlNode Is Nothing Then
                xmlNode.Attributes("State").Value = eState
            Else
                ' VB string comparison treats Nothing and an empty string as equal, so either one
                ' selects the wildcard. GetNode has already returned Nothing for it.
                If strTask = Nothing AndAlso strTag = Nothing Then
                    For Each xmlNode In xmlDoc.SelectSingleNode(tokenXML & "/tasks").ChildNodes
                        xmlNode.Attributes("State").Value = eState
                    Next
                Else
                    Console.WriteLine("Non atopou o elemento para cambiarlle o estado")
                    ' Leaving the SyncLock block through Return still releases the lock.
                    Return
                End If
            End If

            xmlDoc.Save(PathTasksFileXML)
            xmlDoc = Nothing

            Dim vTask As Value = GetValue(strTask, strTag)
            If Not vTask Is Nothing Then
                vTask.State = eState
            Else
                ' The wildcard sets every cached entry only when GetValue found no entry whose
                ' name is empty.
                If strTask = Nothing AndAlso strTag = Nothing Then
                    arr.ForEach(Sub(v) v.State = eState)
                End If
            End If
            End SyncLock
        End Sub
        ''' <summary>
        ''' Looks for the first element whose Name, State and Tag all equal the argument's. On Error
        ''' Resume Next carries on after any failing statement instead of throwing. The entry leaves
        ''' the cache even when no element in the file matched.
        ''' </summary>
        Public Sub Remove(vTask As Value)
            On Error Resume Next

            Dim xmlDoc As XmlDocument = GetXML()
            Dim xmlNode As XmlNode = Nothing
            Dim xmlNodes As XmlNode = xmlDoc.SelectSingleNode(tokenXML & "/tasks")

            For Each node As XmlNode In xmlNodes.ChildNodes
                If GetAtributeValueAtNodeXML(node, "Name") = vTask.Name AndAlso vTask.State = GetAtributeValueAtNodeXML(node, "State") AndAlso vTask.Tag = GetAtributeValueAtNodeXML(node, "Tag") Then
                    xmlNode = node
                    Exit For
                End If
            Next

            If Not xmlNode Is Nothing Then
                xmlDoc.SelectSingleNode(tokenXML & "/tasks").RemoveChild(xmlNode)
                xmlNode = Nothing
                xmlDoc.Save(PathTasksFileXML)
            End If

            xmlDoc = Nothing

            If Not vTask Is Nothing Then
                arr.Remove(vTask)
            End If

            On Error GoTo 0
        End Sub
        ''' <summary>
        ''' Removes the first element with this name and tag, then the cached entry GetValue finds.
        ''' An empty name or tag, or no match in the file, returns before anything is saved or
        ''' removed from the cache.
        ''' </summary>
        Public Sub Remove(strTask As String, strTag As String)
            SyncLock oFileLock
            Dim xmlDoc As XmlDocument = GetXML()
            Dim xmlNode As XmlNode = GetNode(xmlDoc, strTask, strTag)

            If xmlNode Is Nothing Then Return

            xmlDoc.SelectSingleNode(tokenXML & "/tasks").RemoveChild(xmlNode)
            xmlNode = Nothing

            xmlDoc.Save(PathTasksFileXML)
            xmlDoc = Nothing

            Dim vTask As Value = GetValue(strTask, strTag)

            If Not vTask Is Nothing Then
                arr.Remove(vTask)
            End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' A missing file yields an unsaved document with an empty tasks element. Other load errors
        ''' are retried once, and Nothing is returned if both loads fail.
        ''' </summary>
        Private Function GetXML() As XmlDocument
            Dim xmlDoc As New XmlDocument

            ' The fallback document exists only in memory; a later Save writes it to
            ' PathTasksFileXML.
            Try
                xmlDoc.Load(PathTasksFileXML)
            Catch ex As System.IO.FileNotFoundException
                ' En caso de que no o atope creará un documento básico
                xmlDoc.LoadXml("<?xml version=""1.0"" encoding=""utf-8"" ?><" & tokenXML & "><tasks></tasks></" & tokenXML & ">")
            Catch ex As Exception
                Try
                    xmlDoc.Load(PathTasksFileXML)
                Catch ex2 As Exception
                    xmlDoc = Nothing
                End Try
            End Try

            Return xmlDoc
        End Function
        ''' <summary>
        ''' Both name and tag must be non-empty, otherwise the result is Nothing. Each child is read
        ''' through Attributes("Name") and Attributes("Tag"), so every Task element must carry both,
        ''' as Add writes them.
        ''' </summary>
        Private Function GetNode(xmlDoc As XmlDocument, strTask As String, strTag As String) As XmlNode
            Dim xmlNodes As XmlNode

            If strTask = Nothing Or strTag = Nothing Then Return Nothing

            xmlNodes = xmlDoc.SelectSingleNode(tokenXML & "/tasks")

            For Each xmlNode As XmlNode In xmlNodes.ChildNodes
                If xmlNode.Attributes("Name").Value = strTask AndAlso strTag = xmlNode.Attributes("Tag").Value Then
                    Return xmlNode
                End If
            Next

            Return Nothing
        End Function
        ''' <summary>
        ''' Linear search in list order. Example: with cached entries (A, t1) and (A, t2),
        ''' GetValue("A", Nothing) returns (A, t1) and GetValue("A", "t2") returns (A, t2).
        ''' </summary>
        Private Function GetValue(strTask As String, strTag As String) As Value
            For Each vTask As Value In arr
                If vTask.Name = strTask Then
                    If strTag = Nothing OrElse strTag = vTask.Tag Then
                        Return vTask
                    End If
                End If
            Next

            Return Nothing
        End Function
    End Class
End Namespace
