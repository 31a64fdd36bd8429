Imports Sync.Data
Imports Sync.Utils

' Task configuration, hostings, remembered credentials and the account's configuration, through the Sync library against the API stand-in.
Public Class AccountTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each Fact, so these two calls run again before
    ''' every test below.
    ''' </summary>
    Public Sub New()
        Servers.StartApi()
        Servers.ResetUserData()
    End Sub

    <Fact>
    Public Sub TaskSavedLoadsBackIsUpgradedAndDeleted()
        Utils.UpdateRegistry(DemoUser, DemoPassword, True, True, DemoInstance)
        Dim hosting As New InfoHosting("demo", "demo", FtpHost, InfoHosting.ProtocolType.FTP)
        ' Name holds an apostrophe and ExludeFiles a pipe, and nearly every option differs from
        ' its default, so the round trip below also checks that these characters and each flag
        ' come back unchanged.
        Dim tk As New Task With {.Name = "Fotos d'Ana", .LocalPath = "/tmp/fotos", .Hosting = hosting, .URLRemoto = "fotos",
            .AllwaysAskUser = True, .LastSyncBegin = New Date(2026, 3, 4, 10, 20, 30), .LastSyncEnd = New Date(2026, 3, 4, 10, 25, 0),
            .WhenLocalNewFiles = Task.AccionFile.Ask, .WhenLocalLackFiles = Task.AccionFile.Anything,
            .WhenRemoteNewFiles = Task.AccionFile.Ask, .WhenRemoteLackFiles = Task.AccionFile.Anything,
            .WhenExistsFile = Task.AccionExists.Ftp, .ExploreSubFolders = True, .AddFolders = True, .DelFolders = True,
            .WhenDelFolders = Task.AccionFile.Ask, .ExcludeHidenFiles = True, .ExcludeSystemFiles = True,
            .ExcludeLinksFiles = True, .ExludeFiles = "db|tmp", .Log = Task.LogType.Detallado}
        Sync.Configuration.Tasks.Tasks.Save(tk)

        ' Config.xml dates read back the same under a culture that puts the month first.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Dim loaded As List(Of Task) = Sync.Configuration.Tasks.Tasks.Load(New List(Of InfoHosting) From {hosting})
        ' The culture is put back right after Load, so only the reading runs under en-US and the
        ' asserts below run under the original culture.
        Threading.Thread.CurrentThread.CurrentCulture = culture

        Assert.Single(loaded)
        Dim back As Task = loaded(0)
        ' Assert.Same, not Equal: the loaded task must carry the very InfoHosting object from the
        ' list passed to Load, not a copy of it.
        Assert.Same(hosting, back.Hosting)
        Assert.Equal({"Fotos d'Ana", "/tmp/fotos", "fotos", "db|tmp"}, {back.Name, back.LocalPath, back.URLRemoto, back.ExludeFiles})
        Assert.Equal(tk.LastSyncBegin, back.LastSyncBegin)
        Assert.Equal(tk.LastSyncEnd, back.LastSyncEnd)
        Assert.Equal({True, True, True, True, True, True, True},
                     {back.AllwaysAskUser, back.ExploreSubFolders, back.AddFolders, back.DelFolders, back.ExcludeHidenFiles, back.ExcludeSystemFiles, back.ExcludeLinksFiles})
        Assert.Equal({Task.AccionFile.Ask, Task.AccionFile.Anything, Task.AccionFile.Ask, Task.AccionFile.Anything, Task.AccionFile.Ask},
                     {back.WhenLocalNewFiles, back.WhenLocalLackFiles, back.WhenRemoteNewFiles, back.WhenRemoteLackFiles, back.WhenDelFolders})
        Assert.Equal(Task.AccionExists.Ftp, back.WhenExistsFile)
        Assert.Equal(Task.LogType.Detallado, back.Log)

        ' The first load upgraded Config.xml to 1.0 and gave the task its hosting's protocol.
        Dim config As New Xml.XmlDocument()
        config.Load(Utils.GetConfigurationUserPath() & "/Config.xml")
        Assert.Equal("1.0", config.SelectSingleNode("//Version").InnerText)
        ' The attribute holds the enum's integer as text (CInt, then CStr), and the expected value
        ' is FTPDH, although the task was saved with a hosting built as FTP.
        Assert.Equal(CStr(CInt(InfoHosting.ProtocolType.FTPDH)), config.SelectSingleNode("//Task/@Protocol").Value)

        ' The remembered hosting stays while another task uses it, and goes with the last one.
        Dim other As New Task With {.Name = "Otra", .Hosting = hosting}
        Sync.Configuration.Tasks.Tasks.Save(other)
        Sync.Configuration.Tasks.Tasks.Del(back, Nothing)
        Assert.Contains(Utils.GetHostingsNotUser(), Function(h) h.Host = FtpHost)
        Sync.Configuration.Tasks.Tasks.Del(other)

        ' Both tasks are now deleted, so Load with the same hosting list must return an empty
        ' list.
        Assert.Empty(Sync.Configuration.Tasks.Tasks.Load(New List(Of InfoHosting) From {hosting}))
        Assert.DoesNotContain(Utils.GetHostingsNotUser(), Function(h) h.Host = FtpHost)
    End Sub

    <Fact>
    Public Sub HostingsAreTheAccountsOnceEachPlusTheRemembered()
        Utils.SaveHostingNotUser("127.0.0.1:2100", "otro", "clave", InfoHosting.ProtocolType.FTP)

        Dim hostings As List(Of InfoHosting) = Utils.GetHostings(DemoUser, DemoPassword)

        ' The order is asserted: the account's hosting from getFtpsHostings comes first with
        ' protocol FTPDH, then the remembered one with the protocol it was saved with.
        Assert.Equal({FtpHost & "|demo|demo|FTPDH", "127.0.0.1:2100|otro|clave|FTP"},
                     hostings.ConvertAll(Function(h) h.Host & "|" & h.User & "|" & h.PassWord & "|" & h.Protocol.ToString()))
        Assert.Equal({"127.0.0.1:2100"}, Utils.GetHostings(DemoUser, "mala").ConvertAll(Function(h) h.Host))
    End Sub

    <Fact>
    Public Sub RegistryGivesBackTheRememberedAccount()
        ' The interval 15 is read back below, which checks that this argument is stored as well as
        ' the credentials.
        Utils.UpdateRegistry(DemoUser, DemoPassword, True, True, DemoInstance, 15)

        Dim strUser As String = Nothing, strPassword As String = Nothing, strInstance As String = Nothing
        Dim bAutoConnect As Boolean, iInterval As Integer
        Utils.ReadRegistry(strUser, strPassword, bAutoConnect, False, strInstance, iInterval)

        Assert.Equal({DemoUser, DemoPassword, DemoInstance}, {strUser, strPassword, strInstance})
        Assert.True(bAutoConnect)
        Assert.Equal(15, iInterval)
    End Sub

    <Fact>
    Public Sub AccountConfigurationNeedsTheRightPassword()
        Dim cs As InfoCorreoPlus = Sync.XmlRpc.XmlRpc.GetCorreoPlusConfig(DemoUser, DemoPassword, DemoInstance)

        Assert.Equal("http://127.0.0.1:" & WebDavPort & "/webdav", cs.RemoteURL)
        Assert.True(cs.EnabledApss.ContainsKey("files"))
        Assert.True(cs.DisabledApss.ContainsKey("calendar"))
        Assert.Equal("1.1.3", cs.LastApp.Version)
        Assert.Equal(LevelAuth.OPTIONAL, cs.LastApp.Level)
        Assert.Null(cs.LastApp.Notes)
        Assert.Null(Sync.XmlRpc.XmlRpc.GetCorreoPlusConfig(DemoUser, "mala", DemoInstance))
        Assert.Null(Sync.XmlRpc.XmlRpc.GetCorreoPlusConfig(DemoUser, DemoPassword, "otra.test"))
    End Sub
End Class
