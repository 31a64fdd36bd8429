Imports Sync.Data
Imports Sync.Utils
Imports CorreoPlusDesktop

' J1 and J3 to J5 through the main window, against the API stand-in and rclone's WebDAV server.
Public Class ProgramTests
    Implements IDisposable

    Private ReadOnly strRemote As String
    Private ReadOnly strLocal As String = Path.Combine(Path.GetTempPath(), "local-" & Guid.NewGuid().ToString("N"))
    Private form As frmMain

    Public Sub New()
        Servers.StartApi()
        strRemote = Servers.StartWebDav()
        Servers.ResetUserData()
        frmMain.CurrentCorreoPlus = Nothing
        Utils.UpdateRegistry(DemoUser, DemoPassword, True, True, DemoInstance)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing Then form.Close()
    End Sub

    ''' <summary>The account's task as the login saves it, on its own local and remote folders.</summary>
    Private Function SaveTask(strName As String) As Task
        Dim tk As New Task With {.Name = strName, .LocalPath = Path.Combine(strLocal, strName), .URLRemoto = strName,
            .Hosting = New InfoHosting(DemoUser, DemoPassword, "http://127.0.0.1:" & WebDavPort & "/webdav", InfoHosting.ProtocolType.WebDav),
            .ExploreSubFolders = True, .AddFolders = True, .DelFolders = True, .ExcludeHidenFiles = True,
            .ExcludeSystemFiles = True, .ExcludeLinksFiles = True, .ExludeFiles = "db|tmp", .Log = Task.LogType.Resumido}
        Directory.CreateDirectory(tk.LocalPath)
        Directory.CreateDirectory(Path.Combine(strRemote, strName))
        Sync.Configuration.Tasks.Tasks.Save(tk)
        Return tk
    End Function

    Private Sub Open()
        form = New frmMain()
        form.Show()
        Application.DoEvents()
    End Sub

    Private Sub WaitFor(cond As Func(Of Boolean))
        Dim dtLimit As Date = Now.AddSeconds(60)
        Do Until cond()
            If Now > dtLimit Then Throw New TimeoutException()
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Private Function State(iRow As Integer) As String
        Return form.lvTasks.Items(iRow).SubItems(2).Text
    End Function

    Private Sub SyncAndWait()
        form.buSync.PerformClick()
        WaitFor(Function() State(0) = "Ejecución finalizada")
    End Sub

    <Fact>
    Public Sub StartConnectsTheRememberedAccountAndListsItsTask()
        SaveTask("CorreoPlus")

        Open()

        Assert.Equal("http://127.0.0.1:" & WebDavPort & "/webdav", frmMain.CurrentCorreoPlus.RemoteURL)
        Assert.Equal({"CorreoPlus", Path.Combine(strLocal, "CorreoPlus")}, {form.lvTasks.Items(0).Text, form.lvTasks.Items(0).SubItems(1).Text})
        Assert.True(form.niMain.Visible)
    End Sub
End Class
