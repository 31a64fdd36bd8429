Imports System.IO
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Text
Imports Microsoft.Win32

Namespace Utils
Partial Public Module Utils

#Region "Variables - Constantes"
    Public Const k_TasksFileToExecute As String = "Tasks.xml"

    ''' <summary>
    ''' Values are numbered explicitly, so integers that are stored or compared keep their meaning
    ''' if the members are reordered.
    ''' </summary>
    Public Enum AccionWithTask
        Wait = 0
        Start = 1
        Cancel = 2
        CancelAll = 3
        Finish = 4
        AddIfNotExist = 5
    End Enum
    Public k_ColorRun As Color = Color.FromArgb(227, 232, 248)
    Public k_ColorError As Color = Color.FromArgb(248, 220, 220)
    Public k_ColorFinish As Color = Color.FromArgb(230, 248, 211)

    ''' <summary>
    ''' The value is chosen once from the assembly name and cached in strTokenXML. Comparing with
    ''' Nothing also treats an empty string as unset. folderPath and k_Registry follow the same
    ''' pattern.
    ''' </summary>
    Friend ReadOnly Property tokenXML As String
        Get
            If strTokenXML = Nothing Then
                If My.Application.Info.AssemblyName = "Correo Plus Desktop" Then
                    strTokenXML = "CorreoPlus"
                Else
                    strTokenXML = "welvaTix"
                End If
            End If
            Return strTokenXML
        End Get
    End Property
    Private strTokenXML As String

    Friend ReadOnly Property folderPath As String
        Get
            If strFolderPath = Nothing Then
                If My.Application.Info.AssemblyName = "Correo Plus Desktop" Then
                    strFolderPath = "\CorreoPlusDesktop"
                Else
                    strFolderPath = "\Sytatro\welvaTix"
                End If
            End If
            Return strFolderPath
        End Get
    End Property
    Private strFolderPath As String

    ''' <summary>
    ''' The path ends with a backslash, so callers append the Windows user name directly and add
    ''' their own backslash before any host subkey.
    ''' </summary>
    Private ReadOnly Property k_Registry As String
        Get
            If strRegistryPath = Nothing Then
                If My.Application.Info.AssemblyName = "Correo Plus Desktop" Then
                    strRegistryPath = "SOFTWARE\CorreoPlusDesktop\"
                Else
                    strRegistryPath = "SOFTWARE\Sytatro\welvaTix\"
                End If
            End If
            Return strRegistryPath
        End Get
    End Property
    Private strRegistryPath As String

    ''' <summary>
    ''' Cleared only after GetConfigurationUserPath moves the older folder, so the check runs again
    ''' on each call until that happens.
    ''' </summary>
    Public bVerifyVersion As Boolean = True
#End Region

#Region "Registry"
    ''' <summary>
    ''' Lee la informacion de usuario, password y opcion de auto conexion
    ''' </summary>
    Public Sub ReadRegistry(ByRef strUser As String, ByRef strPwd As String, ByRef bAutoConnect As Boolean, ByVal bRemember As Boolean, Optional ByRef strInstance As String = "", Optional ByRef iInterval As Integer = 5, _
                            Optional ByRef bAutoLocal As Boolean = False)
        ' Declared outside the Try so Finally can close the key on every path out.
        Dim rkLocal As RegistryKey = Nothing
        Try

            Dim bDescripta As Boolean
            ' If the per-user key is missing, rkLocal is Nothing and the next line throws. The
            ' general Catch then sets user and password to Nothing.
            rkLocal = Registry.CurrentUser.OpenSubKey(k_Registry & GetCurrentNameUser, False)
            bDescripta = rkLocal.GetValue("Remember", False)

            ' When neither the caller nor the stored Remember flag asks for the data, the ByRef
            ' arguments are left as the caller passed them.
            If Not bRemember AndAlso Not bDescripta Then
                Return
            End If

            strInstance = Desencripta(rkLocal.GetValue("Instance"))

            strUser = Desencripta(rkLocal.GetValue("User"))
            strPwd = Desencripta(rkLocal.GetValue("Password"))

            bAutoConnect = CBool(rkLocal.GetValue("AutoConnect"))

            iInterval = rkLocal.GetValue("SyncInterval")

            bAutoLocal = rkLocal.GetValue("AutoLocalSync")

            bRemember = bDescripta

        Catch ex As SecurityException

            strUser = Nothing
            strPwd = Nothing

        Catch ex As Exception

            strUser = Nothing
            strPwd = Nothing

        Finally
            If rkLocal IsNot Nothing Then rkLocal.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza/Modifica en el registro de Windows la información de conexion (user, password, AutoIniciar)
    ''' </summary>
    ''' <param name="strUser">Nombre de usuario</param>
    ''' <param name="strPwd">Contraseña de acceso al FTP</param>
    ''' <param name="bAutoConnect">Inidica si la conexion al servidor FTP debe ser automatica o no</param>
    ''' <param name="bRemember">Indica si la aplicación debe recordar la información sobre conexion a ftp</param>
    Public Sub UpdateRegistry(ByVal strUser As String, ByVal strPwd As String, ByVal bAutoConnect As Boolean, ByVal bRemember As Boolean,
                              Optional ByVal strInstance As String = "", Optional ByVal iInterval As Integer = 5, Optional ByVal bAutoLocal As Boolean = False)
        Try
            ' Values go under the same per-user key ReadRegistry reads. The three strings are
            ' stored through Encripta, and the flags and interval are stored as plain values.
            Dim regRoot As RegistryKey = Registry.CurrentUser.OpenSubKey(k_Registry & Utils.GetCurrentNameUser, True)
            If regRoot Is Nothing Then
                ' Create, don't open
                regRoot = Registry.CurrentUser.CreateSubKey(k_Registry & Utils.GetCurrentNameUser, RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If

            regRoot.SetValue("Instance", Encripta(strInstance))
            regRoot.SetValue("User", Encripta(strUser))
            regRoot.SetValue("Password", Encripta(strPwd))

            regRoot.SetValue("AutoConnect", bAutoConnect)
            regRoot.SetValue("Remember", bRemember)
            regRoot.SetValue("SyncInterval", iInterval)
            regRoot.SetValue("AutoLocalSync", bAutoLocal)

            regRoot.Close()
        Catch ex As UnauthorizedAccessException

        Catch ex As SecurityException

        Catch ex As Exception

            ' Access-denied and security errors are ignored silently; only other failures are
            ' shown to the user.
            MsgBox("Al intentar cambiar datos en el Registro de Windows, se produjo el siguiente error:" & vbCrLf & ex.Message & vbCrLf & ex.GetType.ToString, MsgBoxStyle.Critical)

        End Try
    End Sub

    Public Function GetApplicationPath() As String
        Dim strApplicationPath As String = Nothing

        Try
            ' A missing key makes the next line throw inside the Try, and a missing value reads as
            ' Nothing, so in both cases Nothing is returned.
            Dim SubKey As RegistryKey = Registry.LocalMachine.OpenSubKey(k_Registry, False)
            strApplicationPath = SubKey.GetValue("InstallPath")
            SubKey.Close()
        Catch ex As Exception

        End Try

        Return strApplicationPath
    End Function
#End Region

    Public Function GetConfigurationUserPath() As String
        Try
            If bVerifyVersion Then
                ' This is a one-time move of an older folder under LocalApplicationData to
                ' folderPath. It happens only for one assembly name at version 1.1.3, and only if
                ' the old folder exists. If the move throws, for example because the target
                ' already exists, the error is ignored.
                If My.Application.Info.AssemblyName = "Correo Plus Desktop" AndAlso My.Application.Info.Version = New Version("1.1.3") AndAlso System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\CloudSuiteDesktop") Then
                    System.IO.Directory.Move(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\CloudSuiteDesktop", Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & folderPath)
                    bVerifyVersion = False
                End If
            End If
        Catch ex As Exception

        End Try

        ' The folder is created when absent, so the returned path exists once this function
        ' returns normally.
        Dim strPath As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & folderPath
        If Not Directory.Exists(strPath) Then
            Directory.CreateDirectory(strPath)
        End If
        Return strPath
    End Function

    ''' <summary>
    ''' Devuleve el nombre del usuario
    ''' </summary>
    ''' <returns>Nombre de usario</returns>
    Public Function GetCurrentNameUser() As String
        ' The identity name has the form MACHINE\account, and only the part after the last
        ' backslash is kept, so registry keys are separated per account name.
        Dim strUsuario As String = WindowsIdentity.GetCurrent().Name

        If strUsuario.Contains("\") Then
            strUsuario = strUsuario.Substring(strUsuario.LastIndexOf("\") + 1)
        End If

        Return strUsuario
    End Function

#Region "Encriptar y disencriptar"
    Public Function Encripta(ByVal strValue As String) As String
        Dim strEncriptar As String = ""
        Dim cLLave() As Byte = Nothing

        ' Empty input or an empty key yields an empty string rather than an error.
        If strValue <> Nothing AndAlso strCryptKey <> Nothing Then
            If GeneraLlave(strCryptKey, cLLave) Then
                Dim arrValue() As Byte = System.Text.Encoding.ASCII.GetBytes(strValue)
                'Encriptamos
                For intCont As Integer = 1 To arrValue.Length
                    ' Each byte b at 1-based position n maps to the key byte at (n Mod (key length
                    ' - 1)) + b. With a 5-character key whose first byte is 65, an 'A' at position
                    ' 1 reads index 1 + 65 = 66, whose key value is 131.
                    strEncriptar += Chr(cLLave(((intCont Mod (strCryptKey.Length - 1)) + arrValue(intCont - 1))))
                Next
            End If
        End If
        Return strEncriptar
    End Function

    Public Function Desencripta(ByVal strValue As String) As String
        Dim strEncriptar As String = ""
        Dim cLLave() As Byte = Nothing

        If strValue <> Nothing Then
            'Si se genero la llave se continua con la desencriptacion
            If GeneraLlave(strCryptKey, cLLave) Then

                'Desencriptar la cadena
                For i As Integer = 1 To strValue.Length
                    ' Subtracting the key byte at the position offset reverses Encripta: 131 -
                    ' key(1) = 131 - 66 = 65, which gives back 'A'. Differences of zero or less
                    ' wrap by adding 255, matching the key's step from 255 to 1.
                    Dim intTemp As Integer = Asc(strValue(i - 1)) - cLLave((i Mod (strCryptKey.Length - 1)))
                    If intTemp > 0 Then
                        strEncriptar += Chr(intTemp)
                    Else
                        strEncriptar += Chr(intTemp + 255)
                    End If
                Next
            End If
        End If
        Return strEncriptar
    End Function

    ''' <summary>
    ''' Taken from the full identity name, domain included, so strings stored by one Windows account
    ''' decode to different text under another account.
    ''' </summary>
    Private strCryptKey As String = WindowsIdentity.GetCurrent.Name
    ''' <summary>
    ''' Builds the key from strCryptKey, not from strKey. A one-character key is refused because
    ''' both callers take Mod (length - 1), which would then divide by zero.
    ''' </summary>
    Private Function GeneraLlave(ByVal strKey As String, ByRef Llave() As Byte) As Boolean

        'Verificar...
        If Len(strCryptKey) > 1 Then
            'Si el Verificar se cumple, generar LLAVE.
            Llave = Encoding.ASCII.GetBytes(strCryptKey)
            ' The array grows by 254 cells beyond the name's bytes. Each pass refills cells from
            ' the previous cell plus 1, so the result counts upward from the first byte, with 255
            ' followed by 1. A first byte of 65 gives 65, 66, 67 and so on.
            ReDim Preserve Llave(strCryptKey.Length - 1 + 254)
            Dim intActual As Integer
            For i As Integer = 0 To strCryptKey.Length - 1
                For j As Integer = 1 To 254
                    intActual = Llave(i + j - 1) + 1
                    If intActual = 256 Then
                        intActual = 1
                    End If
                    Llave(i + j) = intActual
                Next
            Next
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "Value"
    ''' <summary>
    ''' Each SafeC function returns a fixed fallback instead of throwing: "" here, 0 for the numeric
    ''' ones and DateTime.MaxValue for dates. Callers cannot tell those values from a failed
    ''' conversion.
    ''' </summary>
    Public Function SafeCStr(ByVal oValue As Object) As String
        Try
            Return CStr(oValue)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function SafeCInt(ByVal oValue As Object) As Integer
        Try
            Return CInt(oValue)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Friend Function SafeCLng(ByVal oValue As Object) As Long
        Try
            ' Nothing and an empty string both compare equal to Nothing here and give 0. Other
            ' values go through their string form, so "42" gives 42 and "abc" falls through to the
            ' Catch.
            If oValue = Nothing Then
                Return 0
            End If
            Return CLng(CStr(oValue))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Friend Function SafeCDate(ByVal oValue As Object) As DateTime
        Try
            Return CDate(oValue)
        Catch ex As Exception
            ' An unreadable date becomes DateTime.MaxValue, which compares later than any real
            ' date.
            Return DateTime.MaxValue
        End Try
    End Function
#End Region
End Module
End Namespace
