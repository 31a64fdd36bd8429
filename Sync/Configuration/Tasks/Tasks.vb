' Reads, writes and removes scheduled tasks kept as Task elements under a Tasks node of the
' configuration XML, keyed by their Host and Name attributes. All methods share the module-level
' xml document: they hand it to the XMLUtils helpers, work on the node returned, and most paths
' end by setting it to Nothing. Load turns matching elements into Task objects, Save creates or
' updates one element and writes the file, and Del removes one element, saves, then calls Load to
' see whether its host still has tasks.
Imports System.Xml
Imports Sync.Data
Imports Sync.Configuration.XMLUtils
Imports Sync.Utils

Namespace Configuration.Tasks
    Partial Public Module Tasks

        ''' <summary>
        ''' Shared by every method here and reset to Nothing at the end of most paths, so no method
        ''' can rely on it keeping a value between calls.
        ''' </summary>
        Private xml As XmlDocument

        ''' <summary>
        ''' Cargamos las tareas programadas desde el archivo XML de configuración.
        ''' </summary>
        Public Function Load(ByVal cs As InfoCorreoPlus) As List(Of Task)
            Dim arrTasks As New List(Of Task)
            ' A Nothing connection returns an empty list at once, without reading the XML or
            ' clearing the shared field.
            If cs Is Nothing Then Return arrTasks
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim ndTasks As XmlNode = GetNodeUserAtXML(xml, "Tasks")
            If Not ndTasks Is Nothing Then
                Dim nd As XmlNode
                ' Only Task elements whose Host attribute equals cs.RemoteURL are taken; the value
                ' is placed between single quotes in the XPath.
                For Each nd In ndTasks.SelectNodes("Task[@Host='" & cs.RemoteURL & "']")
                    Dim found As Boolean = False
                    Dim newTask As Task = Tasks.GetTaskFromNode(nd, cs)
                    For Each tsk As Task In arrTasks
                        ' Duplicates by LocalPath plus Name are dropped, keeping the first read:
                        ' two Backup elements with the same LocalPath give one Task.
                        If tsk.LocalPath = newTask.LocalPath AndAlso tsk.Name = newTask.Name Then
                            found = True
                            Exit For
                        End If
                    Next
                    If Not found Then arrTasks.Add(newTask)
                Next
            End If
            xml = Nothing
            Return arrTasks
        End Function

        ''' <summary>
        ''' Cargamos las tareas programadas desde el archivo XML de configuración.
        ''' </summary>
        Public Function Load(ByVal arrHostings As List(Of InfoHosting)) As List(Of Task)
            Dim arrTasks As New List(Of Task)
            ' A Nothing list gives an empty result; an empty list reads the Tasks node but adds
            ' nothing.
            If arrHostings Is Nothing Then Return arrTasks
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim ndTasks As XmlNode = GetNodeUserAtXML(xml, "Tasks")
            If Not ndTasks Is Nothing Then
                For Each inf As InfoHosting In arrHostings
                    Dim nd As XmlNode
                    For Each nd In ndTasks.SelectNodes("Task[@Host='" & inf.Host & "']")
                        Dim found As Boolean = False
                        Dim newTask As Task = Tasks.GetTaskFromNode(nd, inf)
                        For Each tsk As Task In arrTasks
                            ' The check runs over the whole result, so a task with the same
                            ' LocalPath and Name under a later hosting is skipped too.
                            If tsk.LocalPath = newTask.LocalPath AndAlso tsk.Name = newTask.Name Then
                                found = True
                                Exit For
                            End If
                        Next
                        If Not found Then arrTasks.Add(newTask)
                    Next
                Next
            End If
            xml = Nothing
            Return arrTasks
        End Function

#Region " Guardar tareas "

        ''' <summary>
        ''' Guardanos una tarea programada.
        ''' </summary>
        Public Sub Save(ByVal tsTask As Task)
            Dim nd As XmlNode = GetNodeAtXMLConfigToSave(xml, "Tasks")
            ' Unlike Load and Del, a missing Tasks node is an error here, raised instead of a
            ' silent return.
            If nd Is Nothing Then Throw New Exception("No se ha cargado correctamente el XML.")
            ' Host and Name together identify the element; both go through XPathLiteral before
            ' being placed in the query.
            Dim ndTask As XmlNode = nd.SelectSingleNode("Task[@Host=" & XPathLiteral(tsTask.Hosting.Host) & " and @Name=" & XPathLiteral(tsTask.Name) & "]")
            If ndTask Is Nothing Then 'si no la encontramos la creamos
                Dim child As XmlNode = xml.CreateNode(XmlNodeType.Element, Nothing, "Task", Nothing)
                Dim att As XmlAttribute

                att = xml.CreateAttribute("Name")
                att.Value = tsTask.Name
                child.Attributes.Append(att)

                att = xml.CreateAttribute("Host")
                att.Value = tsTask.Hosting.Host
                child.Attributes.Append(att)

                ' AppendChild returns the node just added, so the writes below land in the element
                ' inside the document.
                ndTask = nd.AppendChild(child)

            End If

            ' Credentials are stored through SaveHostingNotUser for every protocol except FTPDH.
            If tsTask.Hosting.Protocol <> InfoHosting.ProtocolType.FTPDH Then
                Utils.Utils.SaveHostingNotUser(tsTask.Hosting.Host, tsTask.Hosting.User, tsTask.Hosting.PassWord, tsTask.Hosting.Protocol)
            End If

            ndTask.Attributes("Name").Value = tsTask.Name

            'guardamos el resto de datos
            SetNodeInnerTextAtNodeXML(ndTask, "LocalPath", tsTask.LocalPath)
            SetNodeInnerTextAtNodeXML(ndTask, "URLRemoto", tsTask.URLRemoto)
            SetNodeInnerTextAtNodeXML(ndTask, "AllwaysAskUser", tsTask.AllwaysAskUser)
            SetNodeInnerTextAtNodeXML(ndTask, "LastSyncBegin", XMLUtils.DateTimeToXMLDateTime(tsTask.LastSyncBegin(False)))
            SetNodeInnerTextAtNodeXML(ndTask, "LastSyncEnd", XMLUtils.DateTimeToXMLDateTime(tsTask.LastSyncEnd(False)))
            SetNodeInnerTextAtNodeXML(ndTask, "WhenNewFiles", tsTask.WhenLocalNewFiles)
            SetNodeInnerTextAtNodeXML(ndTask, "WhenLackFiles", tsTask.WhenLocalLackFiles)
            SetNodeInnerTextAtNodeXML(ndTask, "WhenRemoteNewFiles", tsTask.WhenRemoteNewFiles)
            SetNodeInnerTextAtNodeXML(ndTask, "WhenRemoteLackFiles", tsTask.WhenRemoteLackFiles)
            SetNodeInnerTextAtNodeXML(ndTask, "WhenExistsFile", tsTask.WhenExistsFile)
            SetNodeInnerTextAtNodeXML(ndTask, "ExploreSubFolders", tsTask.ExploreSubFolders)
            SetNodeInnerTextAtNodeXML(ndTask, "AddFolders", tsTask.AddFolders)
            SetNodeInnerTextAtNodeXML(ndTask, "DelFolders", tsTask.DelFolders)
            SetNodeInnerTextAtNodeXML(ndTask, "WhenDelFolders", tsTask.WhenDelFolders)
            SetNodeInnerTextAtNodeXML(ndTask, "ExcludeHidenFiles", tsTask.ExcludeHidenFiles)
            SetNodeInnerTextAtNodeXML(ndTask, "ExcludeSystemFiles", tsTask.ExcludeSystemFiles)
            SetNodeInnerTextAtNodeXML(ndTask, "ExcludeLinksFiles", tsTask.ExcludeLinksFiles)
            SetNodeInnerTextAtNodeXML(ndTask, "ExludeFiles", tsTask.ExludeFiles)
            SetNodeInnerTextAtNodeXML(ndTask, "Log", tsTask.Log)

            xml.Save(XMLUtils.PathFileConfigXML)
            xml = Nothing
        End Sub

#End Region

#Region " Eliminar tareas "

        ''' <summary>
        ''' Eliminamos una tarea.
        ''' </summary>
        Public Sub Del(ByVal tsTask As Task)
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim nd As XmlNode = GetNodeUserAtXML(xml, "Tasks")
            If Not nd Is Nothing Then
                If nd.ChildNodes.Count = 0 Then Exit Sub
                ' The two chained predicates require both Host and Name to match, like the single
                ' and-predicate in Save.
                Dim ndTask As XmlNode = nd.SelectSingleNode("Task[@Host=" & XPathLiteral(tsTask.Hosting.Host) & "][@Name=" & XPathLiteral(tsTask.Name) & "]")
                ' If no element matches, the method returns without saving the file.
                If ndTask Is Nothing Then Exit Sub
                nd.RemoveChild(ndTask)
                ' Saving before calling Load matters: Load sets the shared field to Nothing when
                ' it finishes, so a save after it would have no document.
                xml.Save(XMLUtils.PathFileConfigXML)
                Dim arrHostings As New List(Of InfoHosting)
                arrHostings.Add(tsTask.Hosting)
                Dim arrTask As List(Of Task) = Load(arrHostings)
                ' The host entry is removed only when no task for it is left: a host with two
                ' tasks keeps it after the first Del and loses it after the second.
                If arrTask.Count = 0 Then DelHostingNotUser(tsTask.Hosting.Host)
                arrHostings = Nothing
            End If

        End Sub

        ''' <summary>
        ''' Eliminamos una tarea.
        ''' </summary>
        Public Sub Del(ByVal tsTask As Task, ByVal cs As InfoCorreoPlus)
            ' A Nothing task ends the call before the XML is touched.
            If tsTask Is Nothing Then Exit Sub
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim nd As XmlNode = GetNodeUserAtXML(xml, "Tasks")
            If Not nd Is Nothing Then
                If nd.ChildNodes.Count = 0 Then Exit Sub
                Dim ndTask As XmlNode = nd.SelectSingleNode("Task[@Host=" & XPathLiteral(tsTask.Hosting.Host) & "][@Name=" & XPathLiteral(tsTask.Name) & "]")
                If ndTask Is Nothing Then Exit Sub
                nd.RemoveChild(ndTask)
                xml.Save(XMLUtils.PathFileConfigXML)
                Dim arrHostings As New List(Of InfoHosting)
                arrHostings.Add(tsTask.Hosting)
                ' The remaining tasks are counted for the host whose entry would be removed.
                Dim arrTask As List(Of Task) = Load(arrHostings)
                ' As in the other overload, DelHostingNotUser runs only on zero remaining tasks.
                If arrTask.Count = 0 Then DelHostingNotUser(tsTask.Hosting.Host)
                arrHostings = Nothing
            End If

        End Sub

#End Region

    End Module
End Namespace
