Imports Sync.Data
Imports Sync.Utils
Imports Sync.Configuration.Syncronice

' FTP transfers against the FTP server, the list layout, and the rules the sync rests on.
Public Class LibraryTests
    ''' <summary>
    ''' The demo/demo login matches the account the FTP server is started with in Servers.StartFtp,
    ''' and FtpHost points at that server's loopback port.
    ''' </summary>
    Private ReadOnly ftp As New InfoHosting("demo", "demo", FtpHost, InfoHosting.ProtocolType.FTP)

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test clears the configuration folder and
    ''' registry here; StartApi launches its server only on the first call in the process.
    ''' </summary>
    Public Sub New()
        Servers.StartApi()
        Servers.ResetUserData()
    End Sub

    <Fact>
    Public Sub FtpCreatesUploadsListsDownloadsAndRemovesRecursively()
        ' StartFtp empties the server's root folder and returns its local path, so the test can
        ' check uploads and deletions directly on disk.
        Dim strRoot As String = Servers.StartFtp()
        Dim strLocal As String = Path.GetTempFileName()
        File.WriteAllText(strLocal, "contenido")
        ' The transfer calls leave text in strAction; the checks below read its first line for OK
        ' and, in the listing test, look for ERROR.
        Dim strAction As String = Nothing

        ' The parent folder is created before its child and both before the uploads into them.
        Assert.True(Sync.Remoto.Utils.CreateFolder(ftp.HostRemoto & "/carpeta", ftp, strAction))
        Assert.True(Sync.Remoto.Utils.CreateFolder(ftp.HostRemoto & "/carpeta/dentro", ftp, strAction))
        Assert.True(Sync.Remoto.Utils.UploadFile(strLocal, ftp.HostRemoto & "/carpeta/b.txt", ftp, strAction))
        Assert.True(Sync.Remoto.Utils.UploadFile(strLocal, ftp.HostRemoto & "/carpeta/dentro/a.txt", ftp, strAction))
        Assert.Equal("contenido", File.ReadAllText(Path.Combine(strRoot, "carpeta", "b.txt")))

        Dim files As List(Of Sync.Remoto.File) = Sync.Remoto.Utils.GetFiles(ftp.HostRemoto & "/carpeta", ftp, strAction)
        ' b.txt sorts before the folder dentro, and its size is 9 because "contenido" has nine
        ' characters; folders get an empty size field in this projection.
        Assert.Equal({"b.txt|False|9", "dentro|True|"}, files.ConvertAll(Function(f) f.Name & "|" & f.IsDirectory & "|" & If(f.IsDirectory, "", CStr(f.Size))))
        Assert.Equal(ftp.HostRemoto & "/carpeta/b.txt", files(0).FullName)
        Assert.EndsWith("OK", strAction.Split({vbCrLf}, StringSplitOptions.None)(0))

        Dim strCopy As String = Path.GetTempFileName()
        ' The download uses the FullName taken from the listing, so listing paths must be usable
        ' as transfer paths.
        Assert.True(Sync.Remoto.Utils.DownloadFile(strCopy, files(0).FullName, ftp, strAction))
        Assert.Equal("contenido", File.ReadAllText(strCopy))

        Assert.True(Sync.Remoto.Utils.RemoveFiles(ftp.HostRemoto & "/carpeta/b.txt", ftp, strAction))
        ' The folder still holds dentro/a.txt, so this removal has to descend into subfolders; the
        ' check on disk below confirms nothing is left.
        Assert.True(Sync.Remoto.Utils.RemoveFiles(ftp.HostRemoto & "/carpeta", ftp, strAction, True, True))
        Assert.False(Directory.Exists(Path.Combine(strRoot, "carpeta")))
    End Sub

    <Fact>
    Public Sub FtpListingGivesDatesOfRecentAndOldEntriesEmptyAndFailedFolders()
        Dim strRoot As String = Servers.StartFtp()
        ' Sets up an empty subfolder, a file stamped at midnight today and one stamped in an
        ' earlier year, covering both the recent and the old form of listing dates.
        Directory.CreateDirectory(Path.Combine(strRoot, "lista", "vacia"))
        File.WriteAllText(Path.Combine(strRoot, "lista", "nuevo.txt"), "12345")
        File.WriteAllText(Path.Combine(strRoot, "lista", "viejo.txt"), "1")
        ' Midnight today gives an expected value with no seconds or time of day to lose in the
        ' listing.
        Dim dtRecent As Date = Now.Date
        File.SetLastWriteTime(Path.Combine(strRoot, "lista", "nuevo.txt"), dtRecent)
        File.SetLastWriteTime(Path.Combine(strRoot, "lista", "viejo.txt"), New Date(2019, 12, 5, 10, 0, 0))
        Dim strAction As String = Nothing

        Dim files As List(Of Sync.Remoto.File) = Sync.Remoto.Utils.GetFiles(ftp.HostRemoto & "/lista", ftp, strAction)

        ' Names come back sorted, with the folder placed among the files.
        Assert.Equal({"nuevo.txt", "vacia", "viejo.txt"}, files.ConvertAll(Function(f) f.Name))
        Assert.Equal(dtRecent, files(0).LastUpdate)
        Assert.Equal(5, files(0).Size)
        Assert.True(files(1).IsDirectory)
        ' The old file was stamped at 10:00 but the expected value is midnight, so for old entries
        ' only the day survives the listing.
        Assert.Equal(New Date(2019, 12, 5), files(2).LastUpdate)
        ' An empty folder yields an empty list, while the missing folder on the next line yields
        ' Nothing and an ERROR in strAction; callers can tell the two apart.
        Assert.Empty(Sync.Remoto.Utils.GetFiles(ftp.HostRemoto & "/lista/vacia", ftp, strAction))
        Assert.Null(Sync.Remoto.Utils.GetFiles(ftp.HostRemoto & "/no existe", ftp, strAction))
        Assert.Contains("ERROR", strAction)
    End Sub

    ''' <summary>A task list as the program hands it in: its column definitions and a way to hide one.</summary>
    Private Class TaskListView
        Inherits ListView
        ''' <summary>
        ''' Both fields get the header name in the constructor.
        ''' </summary>
        Public Class ColumnDef
            Public Key As String
            Public Name As String
        End Class
        Public ReadOnly ColumnsDef As New List(Of ColumnDef)
        ''' <summary>
        ''' Collects the names passed to ShowColumn with False; showing a column records nothing.
        ''' </summary>
        Public ReadOnly Hidden As New List(Of String)

        Public Sub New(ParamArray names As String())
            For Each strName As String In names
                ' Every column starts 50 wide, so the widths set in the layout test differ from
                ' the default and prove they were restored.
                Columns.Add(New ColumnHeader With {.Name = strName, .Text = strName, .Width = 50})
                ColumnsDef.Add(New ColumnDef With {.Key = strName, .Name = strName})
            Next
        End Sub

        Public WriteOnly Property ShowColumn(strName As String) As Boolean
            Set(value As Boolean)
                If Not value Then Hidden.Add(strName)
            End Set
        End Property
    End Class

    <Fact>
    Public Sub ListLayoutSavedLoadsBack()
        Dim lv As New TaskListView("Nombre", "Ruta", "Estado", "Inicio", "Fin") With {.GridLines = True, .ShowGroups = False}
        lv.Columns(0).Width = 100
        lv.Columns(1).Width = 200
        lv.Columns(2).Width = 80
        ' Shown as Estado, Fin, Ruta, Inicio, Nombre.
        Dim order As Integer() = {2, 4, 1, 3, 0}
        ' Column order(k) gets display position k: Estado 0, Fin 1, Ruta 2, Inicio 3, Nombre 4,
        ' which read by column index is 4, 2, 0, 3, 1.
        For k As Integer = 0 To order.Length - 1
            lv.Columns(order(k)).DisplayIndex = k
        Next
        Sync.Configuration.ListViewTasks.ListViewTasks.Save(lv)

        ' The view starts with the opposite grid and group settings, so Load has to overwrite
        ' them; declared As Object, its members below are resolved at run time. The extra column
        ' Tamaño is not in the saved layout.
        Dim back As Object = New TaskListView("Nombre", "Ruta", "Estado", "Inicio", "Fin", "Tamaño") With {.GridLines = False, .ShowGroups = True}
        Sync.Configuration.ListViewTasks.ListViewTasks.Load(back)

        Assert.True(back.GridLines)
        Assert.False(back.ShowGroups)
        Assert.Equal({100, 200, 80}, {back.Columns(0).Width, back.Columns(1).Width, back.Columns(2).Width})
        ' Take(5) skips the sixth column, which the saved layout never knew.
        Assert.Equal({4, 2, 0, 3, 1}, CType(back.Columns, ListView.ColumnHeaderCollection).Cast(Of ColumnHeader).Select(Function(c) c.DisplayIndex).Take(5))
        ' A column missing from the saved layout is hidden through ShowColumn.
        Assert.Equal({"Tamaño"}, back.Hidden)
    End Sub

    <Fact>
    Public Sub TaskExcludesHiddenFilesAndItsExtensions()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strDir)
        For Each strName As String In {".oculto", "copia.TMP", "datos.txt", "LEEME"}
            File.WriteAllText(Path.Combine(strDir, strName), "x")
        Next
        ' The exclusion list is pipe-separated extensions; copia.TMP being excluded shows the
        ' match ignores case. .oculto is never given the Hidden attribute, so a leading dot alone
        ' counts as hidden.
        Dim tk As New Task With {.ExcludeHidenFiles = True, .ExludeFiles = "db|tmp"}

        Assert.True(Utils.ExcludeFileByTask(New FileInfo(Path.Combine(strDir, ".oculto")), tk))
        Assert.True(Utils.ExcludeFileByTask(New FileInfo(Path.Combine(strDir, "copia.TMP")), tk))
        Assert.False(Utils.ExcludeFileByTask(New FileInfo(Path.Combine(strDir, "datos.txt")), tk))
        tk.ExcludeHidenFiles = False
        Assert.False(Utils.ExcludeFileByTask(New FileInfo(Path.Combine(strDir, ".oculto")), tk))
        tk.ExludeFiles = ""
        ' LEEME has no extension and is kept once the list is empty.
        Assert.False(Utils.ExcludeFileByTask(New FileInfo(Path.Combine(strDir, "LEEME")), tk))
    End Sub

    <Fact>
    Public Sub TaskDatesWithoutSecondsLeaveNoFraction()
        Dim tk As New Task With {.LastSyncBegin = New Date(2026, 3, 4, 10, 20, 30, 500), .LastSyncEnd = New Date(2026, 3, 4, 10, 25, 0, 250)}

        ' Passing True drops the seconds differently for each end: the begin 10:20:30.500 is cut
        ' to 10:20:00, while the end 10:25:00.250 moves up to 10:26:00.
        Assert.Equal({New Date(2026, 3, 4, 10, 20, 0), New Date(2026, 3, 4, 10, 26, 0)}, {tk.LastSyncBegin(True), tk.LastSyncEnd(True)})
    End Sub

    <Fact>
    Public Sub ChangingEveryQueuedTaskKeepsTheQueue()
        Dim tskOn As New Sync.Configuration.Executing.Tasks()
        tskOn.Add("Uno", Utils.AccionWithTask.Wait, "a")
        tskOn.Add("Dos", Utils.AccionWithTask.Start, "b")

        ' Nothing as the name applies the action to every queued entry.
        tskOn.Change(Nothing, Utils.AccionWithTask.CancelAll, Nothing)

        Assert.Equal({"CancelAll", "CancelAll"}, tskOn.Items.ConvertAll(Function(v) v.State.ToString()))
        ' A freshly built Tasks shows the same states, so Change persists the queue where the
        ' constructor reads it back.
        Assert.Equal({"CancelAll", "CancelAll"}, New Sync.Configuration.Executing.Tasks().Items.ConvertAll(Function(v) v.State.ToString()))
    End Sub

    <Fact>
    Public Sub SavingAFolderRecordKeepsTheOtherFolders()
        Dim dt As New Date(2026, 5, 1, 8, 30, 15)
        ' Records are keyed by folder relative to the task root: "" for the root, "\sub" for a
        ' subfolder.
        Status.SaveSincronization("", New List(Of SyncronizedFile) From {New SyncronizedFile("raiz.txt", dt, dt)})
        Status.SaveSincronization("\sub", New List(Of SyncronizedFile) From {New SyncronizedFile("a.txt", dt, dt.AddMinutes(1))})
        Status.SaveSincronization("\sub2", New List(Of SyncronizedFile) From {New SyncronizedFile("b.txt", dt, dt)})

        ' Saving "\sub" again replaces that folder's records (a.txt goes, c.txt comes) and leaves
        ' the root and "\sub2" untouched.
        Status.SaveSincronization("\sub", New List(Of SyncronizedFile) From {New SyncronizedFile("c.txt", dt, dt)})

        Assert.Equal({"raiz.txt"}, Status.GetSincronization("").Keys)
        Assert.Equal({"c.txt"}, Status.GetSincronization("\sub").Keys)
        Dim b As SyncronizedFile = Status.GetSincronization("\sub2")("b.txt")
        ' The second and third constructor arguments come back as Remote and Local with their
        ' seconds intact.
        Assert.Equal({dt, dt}, {b.Remote, b.Local})
    End Sub
End Class
