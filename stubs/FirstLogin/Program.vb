' STAND-IN for a successful login in frmLogin, whose WPF boxes cannot open under Mono: remembers the
' account as frmLogin does (Utils.UpdateRegistry) and saves the default task that frmLogin.CreateTask
' builds, on the folder CorreoPlus under the user's Documents. Used by stubs/start.sh.
' Usage: mono "Correo Plus Desktop.exe" USER PASSWORD INSTANCE REMOTE_URL
Imports Sync.Data

Module Program
    Sub Main(args As String())
        Sync.Utils.Utils.UpdateRegistry(args(0), args(1), True, True, args(2), 5, False)
        Dim cs As New InfoCorreoPlus(args(0), args(1), args(3))

        Dim task As New Task
        task.Name = "CorreoPlus"
        task.LocalPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\CorreoPlus"
        IO.Directory.CreateDirectory(task.LocalPath)
        task.Hosting = New InfoHosting(args(0), args(1), cs.RemoteURL, InfoHosting.ProtocolType.WebDav)
        task.AllwaysAskUser = False
        task.WhenLocalNewFiles = Task.AccionFile.Dothing
        task.WhenLocalLackFiles = Task.AccionFile.Dothing
        task.WhenRemoteNewFiles = Task.AccionFile.Dothing
        task.WhenRemoteLackFiles = Task.AccionFile.Anything
        task.WhenExistsFile = Task.AccionExists.Local
        task.ExploreSubFolders = True
        task.AddFolders = True
        task.DelFolders = True
        task.WhenDelFolders = Task.AccionFile.Dothing
        task.ExcludeHidenFiles = True
        task.ExcludeSystemFiles = True
        task.ExcludeLinksFiles = True
        task.ExludeFiles = "db|tmp"
        task.Log = Task.LogType.Resumido
        Sync.Configuration.Tasks.Tasks.Save(task)
    End Sub
End Module
