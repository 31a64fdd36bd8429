Namespace Data
Public Class InfoCorreoPlus

    ''' <summary>
    ''' Aplicaciones habilitadas para este usuario
    ''' </summary>
    ''' <remarks></remarks>
    Private dictEnApps As Generic.Dictionary(Of String, Generic.KeyValuePair(Of String, Object))

    ''' <summary>
    ''' Aplicaciones inhabilitadas para este usuario
    ''' </summary>
    ''' <remarks></remarks>
    Private dictDisApps As Generic.Dictionary(Of String, Generic.KeyValuePair(Of String, Object))

    ''' <summary>
    ''' Url del webdav del servidor remoto
    ''' </summary>
    ''' <remarks></remarks>
    Private strRemoteUrl As String

    Private strUser As String
    Private strPassword As String
    Private strInstance As String
    ''' <summary>
    ''' Never Nothing on a new instance; LastApp can replace it.
    ''' </summary>
    Private vVersion As New AppVersion

    ''' <summary>
    ''' Nombre del usuario de correoplus del servidor
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property User() As String
        Get
            ' User and Password are fixed at construction, since neither has a setter.
            Return strUser
        End Get
    End Property

    ''' <summary>
    ''' Contraseña de correoplus del servidor
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Password() As String
        Get
            Return strPassword
        End Get
    End Property

    ''' <summary>
    ''' Nombre de la instancia del usuario en el servidor de GOOGLE
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Instance() As String
        Get
            Return strInstance
        End Get
        Set(ByVal Value As String)
            strInstance = Value
        End Set
    End Property

    ''' <summary>
    ''' Url del webdav remoto
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RemoteURL() As String
        Get
            ' "/webdav" is added on every read, so writing a read value back adds it twice. "x"
            ' reads as "x/webdav", and setting that reads as "x/webdav/webdav". Nothing reads as
            ' "/webdav".
            Return strRemoteUrl & "/webdav"
        End Get
        Set(ByVal Value As String)
            strRemoteUrl = Value
        End Set
    End Property

    ''' <summary>
    ''' Aplicaciones Habilitadas
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EnabledApss() As Generic.Dictionary(Of String, Generic.KeyValuePair(Of String, Object))
        Get
            Return dictEnApps
        End Get
        Set(ByVal Value As Generic.Dictionary(Of String, Generic.KeyValuePair(Of String, Object)))
            dictEnApps = Value
        End Set
    End Property

    ''' <summary>
    ''' Aplicaciones Inhabilitadas
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DisabledApss() As Generic.Dictionary(Of String, Generic.KeyValuePair(Of String, Object))
        Get
            Return dictDisApps
        End Get
        Set(ByVal Value As Generic.Dictionary(Of String, Generic.KeyValuePair(Of String, Object)))
            dictDisApps = Value
        End Set
    End Property

    ''' <summary>
    ''' Última versión de la aplicación
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LastApp() As AppVersion
        Get
            Return vVersion
        End Get
        Set(ByVal Value As AppVersion)
            vVersion = Value
        End Set
    End Property
    Sub New(ByVal strNUser As String, ByVal strNPass As String, ByVal strNewRemoteUrl As String)
        strUser = strNUser
        strPassword = strNPass
        ' Goes through the property setter, which stores the URL without the suffix.
        RemoteURL = strNewRemoteUrl
        ' Both dictionaries start empty, so they are Nothing only if a caller assigns Nothing.
        dictEnApps = New Generic.Dictionary(Of String, Generic.KeyValuePair(Of String, Object))
        dictDisApps = New Generic.Dictionary(Of String, Generic.KeyValuePair(Of String, Object))
    End Sub
End Class

End Namespace
