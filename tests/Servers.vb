' Test helper: the servers the tests talk to, each started once on a free loopback port, and the
' user's configuration and registry cleared between tests.
Public Module Servers
    Public Const DemoUser As String = "demo@correoplus.test"
    Public Const DemoPassword As String = "demo"
    Public Const DemoInstance As String = "correoplus.test"

    ''' <summary>
    ''' Each port is fixed when the module loads: the OS picks a free port for port 0, and the
    ''' listener releases it so a server can bind it.
    ''' </summary>
    Public ReadOnly ApiPort As Integer = FreePort()
    Public ReadOnly WebDavPort As Integer = FreePort()
    Public ReadOnly FtpPort As Integer = FreePort()
    ''' <summary>
    ''' Keyed by server name, so each server runs once per test process and later calls reuse it.
    ''' </summary>
    Private ReadOnly started As New Dictionary(Of String, Diagnostics.Process)
    ''' <summary>
    ''' The folder of the test assembly, where accounts.xml and ApiServer.exe are read from.
    ''' </summary>
    Public ReadOnly BaseDir As String = Path.GetDirectoryName(GetType(Servers).Assembly.Location)

    Public ReadOnly Property FtpHost As String
        Get
            Return "127.0.0.1:" & FtpPort
        End Get
    End Property

    Private Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim iPort As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return iPort
    End Function

    ''' <summary>The API stand-in with the accounts of stubs/accounts.xml, and Sync's setting pointed at it.</summary>
    Public Sub StartApi()
        Dim strAccounts As String = Path.Combine(Path.GetTempPath(), "accounts-" & ApiPort & ".xml")
        ' The {WEBDAV} and {FTP} placeholders are filled with the real loopback ports, giving one
        ' accounts file per API port.
        File.WriteAllText(strAccounts, File.ReadAllText(Path.Combine(BaseDir, "accounts.xml")) _
                          .Replace("{WEBDAV}", "http://127.0.0.1:" & WebDavPort).Replace("{FTP}", FtpHost))
        Start("api", ApiPort, "mono", """" & Path.Combine(BaseDir, "ApiServer.exe") & """ " & ApiPort & " """ & strAccounts & """")
        ' Points the program's XmlRpcHost setting at the local API.
        Global.Sync.My.Settings.Default("XmlRpcHost") = "http://127.0.0.1:" & ApiPort
    End Sub

    ''' <summary>Debian's rclone as the account's WebDAV server; its folder webdav is emptied.</summary>
    Public Function StartWebDav() As String
        Dim strRemote As String = Path.Combine(Path.GetTempPath(), "dav-" & WebDavPort, "webdav")
        ' Emptied on every call even while the server keeps running, so each test starts with an
        ' empty remote.
        If Directory.Exists(strRemote) Then Directory.Delete(strRemote, True)
        Directory.CreateDirectory(strRemote)
        ' Publishes the parent folder, so the URL path /webdav maps onto strRemote; a directory
        ' cache time of 0s makes files written straight to disk visible at once.
        Start("webdav", WebDavPort, "rclone", "serve webdav """ & Path.GetDirectoryName(strRemote) & """ --addr 127.0.0.1:" & WebDavPort &
              " --dir-cache-time 0s --user " & DemoUser & " --pass " & DemoPassword)
        Return strRemote
    End Function

    ''' <summary>Debian's pyftpdlib for the user demo; its folder is emptied.</summary>
    Public Function StartFtp() As String
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), "ftp-" & FtpPort)
        If Directory.Exists(strRoot) Then Directory.Delete(strRoot, True)
        Directory.CreateDirectory(strRoot)
        ' exec makes the shell become the Python process, so Kill stops the FTP server itself; -w
        ' grants write access and stderr is discarded.
        Start("ftp", FtpPort, "/bin/sh", "-c ""exec /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p " & FtpPort & " -w -d " & strRoot & " -u demo -P demo 2>/dev/null""")
        Return strRoot
    End Function

    Public Sub Start(strName As String, iPort As Integer, strFile As String, strArgs As String)
        ' A server already started in this process is not started again.
        If started.ContainsKey(strName) Then Return
        Dim p As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo(strFile, strArgs) With {.UseShellExecute = False})
        started(strName) = p
        ' Kills the server when the test process exits, unless it has already ended.
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() If Not p.HasExited Then p.Kill()
        ' Probes the port up to 100 times, 100 ms apart (about ten seconds), returning at the
        ' first accepted connection.
        For i As Integer = 1 To 100
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", iPort)
                    Return
                End Using
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New Exception(strName & " did not start on port " & iPort)
    End Sub

    ''' <summary>Removes the configuration folder and the remembered accounts and hostings.</summary>
    Public Sub ResetUserData()
        ' Removes the current user's whole SOFTWARE registry tree, not only this program's keys;
        ' False means no exception when it is absent.
        Directory.Delete(Global.Sync.Utils.Utils.GetConfigurationUserPath(), True)
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE", False)
    End Sub
End Module
