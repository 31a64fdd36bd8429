Namespace Data
''' <summary>
''' Información relativa a un hosting
''' </summary>
''' <remarks></remarks>
Public Class InfoHosting
    Private eProtocol As ProtocolType
    Private strUser As String
    Private strPassWord As String
    Private strHost As String

    ''' <summary>
    ''' Unknown is -1, so FTP is 0, FTPDH 1 and WebDav 2. An unset field therefore reads as FTP.
    ''' </summary>
    Enum ProtocolType As Integer
        ''' <summary>No conocido</summary>
        Unknown = -1

        ''' <summary>FTP</summary>
        FTP

        ''' <summary>FTP con diggest</summary>
        FTPDH

        ''' <summary>Acceso via Webdav</summary>
        WebDav
    End Enum

    ''' <summary>
    ''' Tipo de protocolo que se empleará para intercambiar ficheros
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Protocol() As ProtocolType
        Get
            Return eProtocol
        End Get
        Set(ByVal Value As ProtocolType)
            eProtocol = Value
        End Set
    End Property

    ''' <summary>
    ''' Usuario con acceso al servidor remoto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' En caso de ser un servidor remoto de Linux antes de tratarlo debe de pasarse 
    ''' por la función GetValueString si tiene el carácter %
    ''' </remarks>
    Property User() As String
        Get
            Return strUser
        End Get
        Set(ByVal Value As String)
            strUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Contraseña para acceder al servidor remoto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' En caso de ser un servidor remoto de Linux antes de tratarlo debe de pasarse 
    ''' por la función GetValueString si tiene el carácter %
    ''' </remarks>
    Property PassWord() As String
        Get
            Return strPassWord
        End Get
        Set(ByVal Value As String)
            strPassWord = Value
        End Set
    End Property

    ''' <summary>
    ''' HOST a explorar
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Property Host() As String
        Get
            Return strHost
        End Get
        Set(ByVal Value As String)
            strHost = Value
        End Set
    End Property

    Sub New(ByVal strNewUser As String, ByVal strNewPassWd As String, ByVal strNewHost As String, ByVal eNewProtocolType As ProtocolType)
        strUser = strNewUser
        strPassWord = strNewPassWd
        strHost = strNewHost
        eProtocol = eNewProtocolType
    End Sub

    ''' <summary>
    ''' Obtiene el tipo de host con el que debe de empezar la cadena de texto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property HostRemoto() As String
        Get
            If eProtocol = ProtocolType.WebDav Then
                Return Host
            Else
                Return "ftp://" & Host
            End If

        End Get
    End Property


    Public Overrides Function ToString() As String
        ' Shows only the host, so two entries with the same host and different users display
        ' alike.
        Return Host
    End Function

End Class
End Namespace
