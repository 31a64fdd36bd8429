Imports System.Xml
Imports Sync.Data
Imports Sync.Configuration.XMLUtils

Namespace Configuration.Tasks
    Partial Public Module Tasks

        ''' <summary>
        ''' Leemos una tarea del XML de configuración; el hosting es el WebDav de la cuenta, como lo
        ''' crea frmLogin.CreateTask.
        ''' </summary>
        Private Function GetTaskFromNode(ByVal nd As XmlNode, ByVal cs As InfoCorreoPlus) As Task
            ' The account's user, password and remote URL become a WebDav hosting, and the
            ' overload below reads every other field from the XML node.
            Return GetTaskFromNode(nd, New InfoHosting(cs.User, cs.Password, cs.RemoteURL, InfoHosting.ProtocolType.WebDav))
        End Function

        ''' <summary>
        ''' Leemos una tarea del XML de configuración con los mismos nodos que escribe Save.
        ''' </summary>
        Private Function GetTaskFromNode(ByVal nd As XmlNode, ByVal inf As InfoHosting) As Task
            ' Hosting comes from the caller, not from the node. Name is read as an attribute, and
            ' each other value is the inner text of a child element, converted implicitly to the
            ' property's type.
            Dim tsTask As New Task
            tsTask.Name = GetAtributeValueAtNodeXML(nd, "Name")
            tsTask.Hosting = inf
            tsTask.LocalPath = GetNodeInnerTextAtNodeXML(nd, "LocalPath")
            tsTask.URLRemoto = GetNodeInnerTextAtNodeXML(nd, "URLRemoto")
            tsTask.AllwaysAskUser = GetNodeInnerTextAtNodeXML(nd, "AllwaysAskUser")
            ' Both sync timestamps go through XMLDateTimeToDateTime, so they must be stored in the
            ' format that converter reads.
            tsTask.LastSyncBegin = XMLUtils.XMLDateTimeToDateTime(GetNodeInnerTextAtNodeXML(nd, "LastSyncBegin"))
            tsTask.LastSyncEnd = XMLUtils.XMLDateTimeToDateTime(GetNodeInnerTextAtNodeXML(nd, "LastSyncEnd"))
            ' Element names differ from property names here: WhenNewFiles and WhenLackFiles fill
            ' the local-side properties. Renaming either side means the writer and this reader
            ' must be changed together.
            tsTask.WhenLocalNewFiles = GetNodeInnerTextAtNodeXML(nd, "WhenNewFiles")
            tsTask.WhenLocalLackFiles = GetNodeInnerTextAtNodeXML(nd, "WhenLackFiles")
            tsTask.WhenRemoteNewFiles = GetNodeInnerTextAtNodeXML(nd, "WhenRemoteNewFiles")
            tsTask.WhenRemoteLackFiles = GetNodeInnerTextAtNodeXML(nd, "WhenRemoteLackFiles")
            tsTask.WhenExistsFile = GetNodeInnerTextAtNodeXML(nd, "WhenExistsFile")
            tsTask.ExploreSubFolders = GetNodeInnerTextAtNodeXML(nd, "ExploreSubFolders")
            tsTask.AddFolders = GetNodeInnerTextAtNodeXML(nd, "AddFolders")
            tsTask.DelFolders = GetNodeInnerTextAtNodeXML(nd, "DelFolders")
            tsTask.WhenDelFolders = GetNodeInnerTextAtNodeXML(nd, "WhenDelFolders")
            tsTask.ExcludeHidenFiles = GetNodeInnerTextAtNodeXML(nd, "ExcludeHidenFiles")
            tsTask.ExcludeSystemFiles = GetNodeInnerTextAtNodeXML(nd, "ExcludeSystemFiles")
            tsTask.ExcludeLinksFiles = GetNodeInnerTextAtNodeXML(nd, "ExcludeLinksFiles")
            tsTask.ExludeFiles = GetNodeInnerTextAtNodeXML(nd, "ExludeFiles")
            tsTask.Log = GetNodeInnerTextAtNodeXML(nd, "Log")
            Return tsTask
        End Function

    End Module
End Namespace
