Namespace Data
Public Class AppVersion
    Private strVersion As String

    ''' <summary>
    ''' ID de versión
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Version() As String
        Get
            Return strVersion
        End Get
        Set(ByVal Value As String)
            strVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' Nivel de autentificación
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property Level() As LevelAuth
        Get
            Return eNivel
        End Get
    End Property

    ''' <summary>
    ''' Establece el nivel a partir de su valor en texto
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Sub SetLevel(ByVal strValue As String)
        ' On text it cannot parse, TryParse writes the default into eNivel, resetting the level to
        ' the zero member. Numeric text parses even when it matches no member.
        System.Enum.TryParse(Of LevelAuth)(strValue, eNivel)
    End Sub
    Private eNivel As LevelAuth

    ''' <summary>
    ''' Notas de la versión
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Notes() As String
        Get
            Return strNotes
        End Get
        Set(ByVal Value As String)
            strNotes = Value
        End Set
    End Property
    Private strNotes As String

    ''' <summary>
    ''' Url de la versión
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property URL() As String
        Get
            Return strUrl
        End Get
        Set(ByVal Value As String)
            strUrl = Value
        End Set
    End Property
    Private strUrl As String
End Class
End Namespace
