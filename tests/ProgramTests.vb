Imports Sync.Data
Imports Sync.Utils
Imports CorreoPlusDesktop

' Start, sync, queue, cancel and delete through the main window, against the API stand-in and rclone's WebDAV server.
Public Class ProgramTests
    Implements IDisposable

    ''' <summary>
    ''' Disk path of the folder the WebDAV server publishes as /webdav; the tests write and check
    ''' remote files here directly.
    ''' </summary>
    Private ReadOnly strRemote As String
    ''' <summary>
    ''' A unique local root per test instance keeps runs from seeing each other's files.
    ''' </summary>
    Private ReadOnly strLocal As String = Path.Combine(Path.GetTempPath(), "local-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Set only by Open, so Dispose closes a form just when the test opened one.
    ''' </summary>
    Private form As frmMain

    Public Sub New()
        Servers.StartApi()
        strRemote = Servers.StartWebDav()
        Servers.ResetUserData()
        ' CurrentCorreoPlus is shared on frmMain, so it is cleared to keep one test's account from
        ' leaking into the next.
        frmMain.CurrentCorreoPlus = Nothing
        ' The account is stored after ResetUserData, so it is what frmMain connects to at start.
        Utils.UpdateRegistry(DemoUser, DemoPassword, True, True, DemoInstance)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing Then
            form.Close()
            form.Dispose()
        End If
    End Sub

    ''' <summary>The account's task as the login saves it, on its own local and remote folders.</summary>
    Private Function SaveTask(strName As String) As Task
        ' URLRemoto is the task name, so the remote folder is name under /webdav, matching the
        ' folder created below; the "db|tmp" list and hidden-file exclusion are what the both-ways
        ' sync checks with cache.tmp and .oculto.
        Dim tk As New Task With {.Name = strName, .LocalPath = Path.Combine(strLocal, strName), .URLRemoto = strName,
            .Hosting = New InfoHosting(DemoUser, DemoPassword, "http://127.0.0.1:" & WebDavPort & "/webdav", InfoHosting.ProtocolType.WebDav),
            .ExploreSubFolders = True, .AddFolders = True, .DelFolders = True, .ExcludeHidenFiles = True,
            .ExcludeSystemFiles = True, .ExcludeLinksFiles = True, .ExludeFiles = "db|tmp", .Log = Task.LogType.Resumido}
        Directory.CreateDirectory(tk.LocalPath)
        Directory.CreateDirectory(Path.Combine(strRemote, strName))
        ' The task is saved before Open so the form lists it at start.
        Sync.Configuration.Tasks.Tasks.Save(tk)
        Return tk
    End Function

    Private Sub Open()
        form = New frmMain()
        form.Show()
        ' Handles the window messages queued by Show before the test inspects the form.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Polls every 20 ms, pumping window messages so the form keeps handling updates while the test
    ''' waits; gives up with TimeoutException after 60 seconds.
    ''' </summary>
    Private Sub WaitFor(cond As Func(Of Boolean))
        Dim dtLimit As Date = Now.AddSeconds(60)
        Do Until cond()
            If Now > dtLimit Then Throw New TimeoutException()
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Private Function State(iRow As Integer) As String
        ' The third column of the task list holds the state text.
        Return form.lvTasks.Items(iRow).SubItems(2).Text
    End Function

    Private Sub SyncAndWait()
        form.buSync.PerformClick()
        ' Only the first row is watched, so this helper suits tests with a single task.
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

    <Fact>
    Public Sub SyncCarriesNewFilesAndFoldersBothWays()
        Dim tk As Task = SaveTask("CorreoPlus")
        Dim strLocalRoot As String = tk.LocalPath, strRemoteRoot As String = Path.Combine(strRemote, "CorreoPlus")
        File.WriteAllText(Path.Combine(strLocalRoot, "local.txt"), "local")
        File.WriteAllText(Path.Combine(strLocalRoot, "cache.tmp"), "excluded")
        File.WriteAllText(Path.Combine(strLocalRoot, ".oculto"), "hidden")
        File.SetAttributes(Path.Combine(strLocalRoot, ".oculto"), FileAttributes.Hidden)
        Directory.CreateDirectory(Path.Combine(strLocalRoot, "sub local"))
        File.WriteAllText(Path.Combine(strLocalRoot, "sub local", "dentro.txt"), "dentro")
        File.WriteAllText(Path.Combine(strRemoteRoot, "remoto.txt"), "remoto")
        ' The plus sign in the name checks that the remote name round-trips unchanged through the
        ' WebDAV paths.
        File.WriteAllText(Path.Combine(strRemoteRoot, "x+y.txt"), "mas")
        Directory.CreateDirectory(Path.Combine(strRemoteRoot, "subremoto"))
        File.WriteAllText(Path.Combine(strRemoteRoot, "subremoto", "r.txt"), "r")
        Open()

        SyncAndWait()

        Assert.Equal("local", File.ReadAllText(Path.Combine(strRemoteRoot, "local.txt")))
        Assert.Equal("dentro", File.ReadAllText(Path.Combine(strRemoteRoot, "sub local", "dentro.txt")))
        Assert.False(File.Exists(Path.Combine(strRemoteRoot, "cache.tmp")))
        Assert.False(File.Exists(Path.Combine(strRemoteRoot, ".oculto")))
        Assert.Equal("remoto", File.ReadAllText(Path.Combine(strLocalRoot, "remoto.txt")))
        Assert.Equal("mas", File.ReadAllText(Path.Combine(strLocalRoot, "x+y.txt")))
        Assert.Equal("r", File.ReadAllText(Path.Combine(strLocalRoot, "subremoto", "r.txt")))
        ' The status file holds folder#name| entries, with the root folder written as empty; this
        ' matches the keys used by Status.SaveSincronization.
        Dim strStatus As String = File.ReadAllText(Utils.GetConfigurationUserPath() & "/SyncStatus.txt")
        Assert.Contains("#remoto.txt|", strStatus)
        Assert.Contains("\sub local#dentro.txt|", strStatus)
        Assert.Equal({"Ejecutando la sincronización de: CorreoPlus", "Terminada la sincronización de: CorreoPlus"},
                     form.lvLog.Items.Cast(Of ListViewItem).Select(Function(i) i.Text.Substring(i.Text.IndexOf(" ", 12) + 1)).ToArray())
        ' The progress bar is back at zero once the run ends.
        Assert.Equal(0, form.pbProgress.Value)
        Assert.Single(Directory.GetFiles(Utils.GetConfigurationUserPath() & "/Logs", "CorreoPlus_*.txt"))
        Dim saved As Task = Sync.Configuration.Tasks.Tasks.Load(frmMain.CurrentCorreoPlus)(0)
        ' The run writes its begin and end times back to the saved task; the begin must fall
        ' within the last five minutes.
        Assert.True(saved.LastSyncEnd >= saved.LastSyncBegin AndAlso saved.LastSyncBegin > Now.AddMinutes(-5))
    End Sub

    <Fact>
    Public Sub NextSyncCarriesChangesAndDeletions()
        Dim tk As Task = SaveTask("CorreoPlus")
        Dim strLocalRoot As String = tk.LocalPath, strRemoteRoot As String = Path.Combine(strRemote, "CorreoPlus")
        For Each strName As String In {"cambia local.txt", "cambia remoto.txt", "borra local.txt", "borra remoto.txt"}
            File.WriteAllText(Path.Combine(strLocalRoot, strName), "1")
        Next
        For Each strName As String In {"borra local", "borra remoto"}
            Directory.CreateDirectory(Path.Combine(strLocalRoot, strName))
            File.WriteAllText(Path.Combine(strLocalRoot, strName, "dentro.txt"), "1")
        Next
        Open()
        ' The first sync copies every file and folder to both sides and records them, so the
        ' second sync sees them as known.
        SyncAndWait()

        File.WriteAllText(Path.Combine(strLocalRoot, "cambia local.txt"), "2 local")
        ' Moved five minutes ahead so the edited file is clearly newer than the time recorded at
        ' the first sync; the same is done to the remote edit.
        File.SetLastWriteTime(Path.Combine(strLocalRoot, "cambia local.txt"), Now.AddMinutes(5))
        File.WriteAllText(Path.Combine(strRemoteRoot, "cambia remoto.txt"), "2 remoto")
        File.SetLastWriteTime(Path.Combine(strRemoteRoot, "cambia remoto.txt"), Now.AddMinutes(5))
        File.Delete(Path.Combine(strLocalRoot, "borra local.txt"))
        File.Delete(Path.Combine(strRemoteRoot, "borra remoto.txt"))
        Directory.Delete(Path.Combine(strLocalRoot, "borra local"), True)
        Directory.Delete(Path.Combine(strRemoteRoot, "borra remoto"), True)
        ' The recorded state is what lets this run treat a file gone on one side as deleted rather
        ' than as new on the other.
        SyncAndWait()

        Assert.Equal("2 local", File.ReadAllText(Path.Combine(strRemoteRoot, "cambia local.txt")))
        Assert.Equal("2 remoto", File.ReadAllText(Path.Combine(strLocalRoot, "cambia remoto.txt")))
        For Each strName As String In {"borra local.txt", "borra remoto.txt", "borra local", "borra remoto"}
            Assert.False(File.Exists(Path.Combine(strRemoteRoot, strName)) OrElse Directory.Exists(Path.Combine(strRemoteRoot, strName)), "remote " & strName)
            Assert.False(File.Exists(Path.Combine(strLocalRoot, strName)) OrElse Directory.Exists(Path.Combine(strLocalRoot, strName)), "local " & strName)
        Next
        Dim strStatus As String = File.ReadAllText(Utils.GetConfigurationUserPath() & "/SyncStatus.txt")
        ' No record for anything deleted remains in the status file.
        Assert.DoesNotContain("#borra", strStatus)
    End Sub

    <Fact>
    Public Sub CancelStopsTheRunAndTheQueueGoesOn()
        Dim slow As Task = SaveTask("Uno")
        SaveTask("Dos")
        ' Three hundred files keep the first run busy long enough to cancel it midway.
        For i As Integer = 1 To 300
            File.WriteAllText(Path.Combine(slow.LocalPath, "f" & i & ".txt"), "x")
        Next
        Open()

        form.buSync.PerformClick()
        ' Right after the click the first task runs while the second waits, and both are in the
        ' stored queue.
        Assert.Equal({"En ejecución", "En espera"}, {State(0), State(1)})
        Assert.Equal(2, New Sync.Configuration.Executing.Tasks().Items.Count)
        ' Waits until the run has logged its start so the cancel hits a live run.
        WaitFor(Function() form.lvLog.Items.Count > 0)
        form.lvTasks.Items(0).Selected = True
        form.buCancel.PerformClick()

        ' The state changes as soon as the click returns, without waiting for the run to end.
        Assert.Equal("Cancelada", State(0))
        WaitFor(Function() State(1) = "Ejecución finalizada")
        ' Fewer than 300 files reached the server, so the run really stopped.
        Assert.True(Directory.GetFiles(Path.Combine(strRemote, "Uno")).Length < 300)
        WaitFor(Function() New Sync.Configuration.Executing.Tasks().Items.Count = 0)
        ' The aborted run still writes its log on the way out.
        WaitFor(Function() Directory.GetFiles(Utils.GetConfigurationUserPath() & "/Logs", "Uno_*.txt").Length = 1)
        ' The log of the cancelled run records a ThreadAbortException, showing its thread was
        ' aborted.
        Assert.Contains("ThreadAbortException", File.ReadAllText(Directory.GetFiles(Utils.GetConfigurationUserPath() & "/Logs", "Uno_*.txt")(0)))
        Threading.Thread.Sleep(500)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheTaskAndItsRememberedHosting()
        ' SaveTask stores the hosting under a key built from the current user name and the host,
        ' which the check below confirms exists.
        Dim strHostingKey As String = "SOFTWARE\Sytatro\welvaTix\" & Utils.GetCurrentNameUser() & "\" & SaveTask("CorreoPlus").Hosting.Host
        Assert.NotNull(Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strHostingKey))
        Open()

        form.lvTasks.Items(0).Selected = True
        form.buDel.PerformClick()

        Assert.Empty(form.lvTasks.Items)
        Assert.Empty(Sync.Configuration.Tasks.Tasks.Load(frmMain.CurrentCorreoPlus))
        ' Deleting the task also removes the hosting's registry key.
        Assert.Null(Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strHostingKey))
    End Sub

    <Fact>
    Public Sub DeleteDuringItsRunCancelsItAndTheTaskStaysDeleted()
        Dim tk As Task = SaveTask("CorreoPlus")
        For i As Integer = 1 To 300
            File.WriteAllText(Path.Combine(tk.LocalPath, "f" & i & ".txt"), "x")
        Next
        Open()
        form.buSync.PerformClick()
        ' Waits until the run has started before trying the second click and the delete.
        WaitFor(Function() form.lvLog.Items.Count > 0)
        ' A second "Sincronizar" during the run leaves the row tied to its run.
        form.buSync.PerformClick()
        Assert.Equal("En ejecución", State(0))

        form.lvTasks.Items(0).Selected = True
        form.buDel.PerformClick()

        ' The delete cancels the run, so the queue empties and one log is still written.
        WaitFor(Function() New Sync.Configuration.Executing.Tasks().Items.Count = 0)
        WaitFor(Function() Directory.GetFiles(Utils.GetConfigurationUserPath() & "/Logs", "CorreoPlus_*.txt").Length = 1)
        ' The ending run does not save the task back.
        Assert.Empty(Sync.Configuration.Tasks.Tasks.Load(frmMain.CurrentCorreoPlus))
    End Sub
End Class
