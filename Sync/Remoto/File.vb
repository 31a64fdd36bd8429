Namespace Remoto
''' <summary>
''' One entry of a remote listing. It is also its own IComparer, so a list sorts with New File.
''' </summary>
Public Class File
    Implements System.Collections.Generic.IComparer(Of File)

    Public Name As String

    Public FullName As String

    Public Size As Long

    ''' <summary>
    ''' Stays DateTime.MinValue when the listing date could not be parsed.
    ''' </summary>
    Public LastUpdate As DateTime

    Public IsDirectory As Boolean

    ''' <summary>
    ''' Filled only by the link patterns of the FTP listing; empty for other entries.
    ''' </summary>
    Public AccessTo As String

    ''' <summary>
    ''' Obtiene la extensión del fichero
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Extension() As String
        Get
            ' Names that start with a dot give Nothing even if they hold another dot: ".htaccess"
            ' and ".a.b" both give Nothing.
            If Name <> Nothing AndAlso Name.IndexOf(".") > 0 Then
                ' Takes everything from the last dot, dot included, so "a.tar.gz" gives ".gz".
                Return Name.Substring(Name.LastIndexOf("."))
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Function Compare(x As File, y As File) As Integer Implements System.Collections.Generic.IComparer(Of File).Compare
        ' Orders by Name only, with culture-sensitive and case-sensitive rules, so folders and
        ' files are interleaved. A Nothing x throws.
        Return String.Compare(x.Name, y.Name)
    End Function
End Class
End Namespace
Namespace Data
''' <summary>
''' Tareas de sincronización que se hacen con un directorio de Windows con una URL de FTP
''' </summary>
''' <remarks></remarks>
Public Class Task
    Private strName As String
    Private strLocalPath As String
    Private ihHosting As InfoHosting
    Private strURLRemoto As String
    Private dtLastSyncBegin As DateTime
    Private dtLastSyncEnd As DateTime

    ''' <summary>
    ''' Siempre pedir al usuario, si no preguntarlo
    ''' </summary>
    ''' <remarks></remarks>
    Private bAllwaysAskUser As Boolean

    ''' <summary>
    ''' Respeustas a dar ante cualquier tipo de pregunta para Añadir
    ''' </summary>
    ''' <remarks></remarks>
    Private eRespForAdd As RespToDo = RespToDo.Undefined

    ''' <summary>
    ''' Respeustas a dar ante cualquier tipo de pregunta para Eliminar
    ''' </summary>
    ''' <remarks></remarks>
    Private eRespForDel As RespToDo = RespToDo.Undefined

    ''' <summary>
    ''' Respeustas a dar ante cualquier tipo de pregunta cuando los ficheros son distintos
    ''' </summary>
    ''' <remarks></remarks>
    Private eRespForDistinct As RespToDo = RespToDo.Undefined

    ''' <summary>
    ''' Acción a realizar cuando sea un nuevo fichero en le local que encontramos
    ''' </summary>
    ''' <remarks></remarks>
    Private aWhenLocalNewFiles As AccionFile

    ''' <summary>
    ''' Acción a realizar cuando no se encuentre el fichero o directorio en local y a veces no están 
    ''' </summary>
    ''' <remarks></remarks>
    Private aWhenLocalLackFiles As AccionFile

    ''' <summary>
    ''' Acción a realizar cuando sea un nuevo fichero en el remoto que encontramos
    ''' </summary>
    ''' <remarks></remarks>
    Private aWhenRemoteNewFiles As AccionFile

    ''' <summary>
    ''' Acción a realizar cuando no se encuentre el fichero o directorio en el remoto y a veces no están 
    ''' </summary>
    ''' <remarks></remarks>
    Private aWhenRemoteLackFiles As AccionFile

    ''' <summary>
    ''' Acción a realizar cuando el fichero está en ambas
    ''' </summary>
    ''' <remarks></remarks>
    Private aWhenExistsFile As AccionExists

    ''' <summary>
    ''' Buscar Recusivamente en Subdirectorios
    ''' </summary>
    ''' <remarks></remarks>
    Private bExploreSubFolders As Boolean

    ''' <summary>
    ''' Añadir Directorios
    ''' </summary>
    ''' <remarks>
    ''' Cuando exploremos recursivamente en busca de archivos, en caso de que no se encuentre en 
    ''' la dirección contraria, preguntemos o no por si debemos añadir aquellos directorios que 
    ''' tengan archivos de sincronización dentro en la otra ubicación. Por defecto sí
    ''' </remarks>
    Private bAddFolders As Boolean

    ''' <summary>
    ''' Borrar Directorios
    ''' </summary>
    ''' <remarks>
    ''' Cuando exploremos recursivamente en busca de archivos, en caso de que no se encuentre en 
    ''' la dirección contraria, preguntemos o no por si debemos borrar aquellos directorios que 
    ''' tengan archivos de sincronización dentro en la otra ubicación. Por defecto, no
    ''' </remarks>
    Private bDelFolders As Boolean
    ''' <summary>
    ''' With no initializer this starts at AccionFile.Dothing, the zero value. So do the other
    ''' AccionFile fields, and aWhenExistsFile starts at Recent.
    ''' </summary>
    Private eWhenDelFolders As AccionFile

    ''' <summary>
    ''' Si hay que ignorar los archivos ocultos
    ''' </summary>
    ''' <remarks></remarks>
    Private bExcludeHidenFiles As Boolean

    ''' <summary>
    ''' Si hay que ignorar los archivos de sistema
    ''' </summary>
    ''' <remarks></remarks>
    Private bExcludeSystemFiles As Boolean

    ''' <summary>
    ''' Si hay que ignorar los links
    ''' </summary>
    ''' <remarks></remarks>
    Private bExcludeLinksFiles As Boolean

    ''' <summary>
    ''' Archivos que han de ser ignorados
    ''' </summary>
    ''' <remarks>
    ''' Los separadores son siempre |
    ''' </remarks>
    Private arExludeFiles As New List(Of String)
    ''' <summary>
    ''' Starts at LogType.No, the zero value, so a new task logs nothing until Log is set.
    ''' </summary>
    Private ltLog As LogType
    ''' <summary>
    ''' Stays Nothing until a scheduled task is assigned.
    ''' </summary>
    Private tkScheduledTask As TaskScheduler.Task

    ''' <summary>
    ''' Tipo de acción a realizar
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum RespToDo As Integer
        ''' <summary>
        ''' Hacer
        ''' </summary>
        ''' <remarks></remarks>
        Yes = 0

        ''' <summary>
        ''' Hacerlo para todo
        ''' </summary>
        ''' <remarks></remarks>
        YesToAll

        ''' <summary>
        ''' No Hacerlo
        ''' </summary>
        ''' <remarks></remarks>
        No

        ''' <summary>
        ''' No hacer nada para todo
        ''' </summary>
        ''' <remarks></remarks>
        NoToAll

        ''' <summary>
        ''' sin definir
        ''' </summary>
        ''' <remarks></remarks>
        Undefined

    End Enum

    ''' <summary>
    ''' Tipo de acción a realizar
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum AccionFile As Integer
        ''' <summary>
        ''' Hacerlo
        ''' </summary>
        ''' <remarks></remarks>
        Dothing

        ''' <summary>
        ''' Ignorar
        ''' </summary>
        ''' <remarks></remarks>
        Anything

        ''' <summary>
        ''' Preguntar al usuario
        ''' </summary>
        ''' <remarks></remarks>
        Ask

    End Enum

    ''' <summary>
    ''' Accio a realizar cuando exista el archivo que decidimos
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum AccionExists As Integer

        ''' <summary>
        ''' Copiar el más reciente
        ''' </summary>
        ''' <remarks></remarks>
        Recent

        ''' <summary>
        ''' Reemplazar con el local
        ''' </summary>
        ''' <remarks></remarks>
        Local

        ''' <summary>
        ''' Mantener el del FTP
        ''' </summary>
        ''' <remarks></remarks>
        Ftp

        ''' <summary>
        ''' Preguntar al usuario
        ''' </summary>
        ''' <remarks></remarks>
        Ask

    End Enum


    ''' <summary>
    ''' Tipo de Log
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum LogType
        No
        Resumido
        Detallado
    End Enum

    Property Name() As String
        Get
            Return strName
        End Get
        Set(ByVal Value As String)
            strName = Value
        End Set
    End Property

    Property LocalPath() As String
        Get
            Return strLocalPath
        End Get
        Set(ByVal Value As String)
            strLocalPath = Value
        End Set
    End Property

    Property Hosting() As InfoHosting
        Get
            Return ihHosting
        End Get
        Set(ByVal newValue As InfoHosting)
            ihHosting = newValue
        End Set
    End Property

    Property URLRemoto() As String
        Get
            Return strURLRemoto
        End Get
        Set(ByVal Value As String)
            strURLRemoto = Value
        End Set
    End Property

    Property LastSyncBegin(Optional ByVal bWithoutSeconds As Boolean = False) As DateTime
        Get
            ' The optional flag only shapes the value read; the setter always stores the full
            ' DateTime.
            Return Utils.Utils.GetDate(dtLastSyncBegin, bWithoutSeconds, False)
        End Get
        Set(ByVal Value As DateTime)
            dtLastSyncBegin = Value
        End Set
    End Property

    Property LastSyncEnd(Optional ByVal bWithoutSeconds As Boolean = False) As DateTime
        Get
            Return Utils.Utils.GetDate(dtLastSyncEnd, bWithoutSeconds, True)
        End Get
        Set(ByVal Value As DateTime)
            dtLastSyncEnd = Value
        End Set
    End Property

    Property AllwaysAskUser() As Boolean
        Get
            Return bAllwaysAskUser
        End Get
        Set(ByVal Value As Boolean)
            bAllwaysAskUser = Value
        End Set
    End Property

    Property RespForAdd() As RespToDo
        Get
            Return eRespForAdd
        End Get
        Set(ByVal Value As RespToDo)
            eRespForAdd = Value
        End Set
    End Property

    Property RespForDel() As RespToDo
        Get
            Return eRespForDel
        End Get
        Set(ByVal Value As RespToDo)
            eRespForDel = Value
        End Set
    End Property

    Property RespForDistinct() As RespToDo
        Get
            Return eRespForDistinct
        End Get
        Set(ByVal Value As RespToDo)
            eRespForDistinct = Value
        End Set
    End Property

    Property WhenLocalNewFiles() As AccionFile
        Get
            Return aWhenLocalNewFiles
        End Get
        Set(ByVal Value As AccionFile)
            aWhenLocalNewFiles = Value
        End Set
    End Property

    Property WhenLocalLackFiles() As AccionFile
        Get
            Return aWhenLocalLackFiles
        End Get
        Set(ByVal Value As AccionFile)
            aWhenLocalLackFiles = Value
        End Set
    End Property

    Property WhenRemoteNewFiles() As AccionFile
        Get
            Return aWhenRemoteNewFiles
        End Get
        Set(ByVal Value As AccionFile)
            aWhenRemoteNewFiles = Value
        End Set
    End Property

    Property WhenRemoteLackFiles() As AccionFile
        Get
            Return aWhenRemoteLackFiles
        End Get
        Set(ByVal Value As AccionFile)
            aWhenRemoteLackFiles = Value
        End Set
    End Property

    Property WhenExistsFile() As AccionExists
        Get
            Return aWhenExistsFile
        End Get
        Set(ByVal Value As AccionExists)
            aWhenExistsFile = Value
        End Set
    End Property

    Property ExploreSubFolders() As Boolean
        Get
            Return bExploreSubFolders
        End Get
        Set(ByVal Value As Boolean)
            bExploreSubFolders = Value
        End Set
    End Property

    Property AddFolders() As Boolean
        Get
            Return bAddFolders
        End Get
        Set(ByVal Value As Boolean)
            bAddFolders = Value
        End Set
    End Property

    Property DelFolders() As Boolean
        Get
            Return bDelFolders
        End Get
        Set(ByVal Value As Boolean)
            bDelFolders = Value
        End Set
    End Property

    Property WhenDelFolders() As AccionFile
        Get
            Return eWhenDelFolders
        End Get
        Set(ByVal Value As AccionFile)
            eWhenDelFolders = Value
        End Set
    End Property

    Property ExcludeHidenFiles() As Boolean
        Get
            Return bExcludeHidenFiles
        End Get
        Set(ByVal Value As Boolean)
            bExcludeHidenFiles = Value
        End Set
    End Property

    Property ExcludeSystemFiles() As Boolean
        Get
            Return bExcludeSystemFiles
        End Get
        Set(ByVal Value As Boolean)
            bExcludeSystemFiles = Value
        End Set
    End Property

    Property ExcludeLinksFiles() As Boolean
        Get
            Return bExcludeLinksFiles
        End Get
        Set(ByVal Value As Boolean)
            bExcludeLinksFiles = Value
        End Set
    End Property

    Property ExludeFiles() As String
        Get
            ' Joins entries with "|", so "txt" and "log" give "txt|log". When the list is empty
            ' the result is Nothing.
            Dim strResult As String = Nothing
            For Each strItem As String In arExludeFiles
                'Solo me pueden venir extensiones que bloqueamos 
                strResult &= strItem & "|"
            Next
            ' Drops the trailing separator added by the loop.
            If strResult <> Nothing Then
                strResult = strResult.Substring(0, strResult.Length - 1)
            End If
            Return strResult
        End Get
        Set(ByVal Value As String)
            Dim arDatos() As String
            Dim strValor As String
            Dim i As Integer
            ' The list is cleared first, so Nothing or an empty string leaves no exclusions.
            arExludeFiles.Clear()
            If Value = Nothing Then
                Return
            End If
            arDatos = Value.Split("|"c)
            For i = 0 To arDatos.Length - 1
                'Se admite un punto inicial tanto para extensiones como para Archivos
                strValor = arDatos(i).Replace(".", Nothing)
                ' Skips empty pieces, such as those from "txt||log" or a lone ".".
                If strValor <> Nothing Then
                    arExludeFiles.Add(strValor)
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Datos de la tarea programada
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ScheduledTask() As TaskScheduler.Task
        Get
            Return tkScheduledTask
        End Get
        Set(ByVal value As TaskScheduler.Task)
            tkScheduledTask = value
        End Set
    End Property

    Property Log() As LogType
        Get
            Return ltLog
        End Get
        Set(ByVal Value As LogType)
            ltLog = Value
        End Set
    End Property

    Public Function ExcludeFile(ByVal fiFile As System.IO.FileInfo) As Boolean
        Return Utils.Utils.ExcludeFileByTask(fiFile, Me)
    End Function
    ''' <summary>
    ''' Versión en string para mostrar el valor del allways ask user
    ''' </summary>
    ''' <returns>
    ''' </returns>
    ''' <remarks></remarks>
    Function AllwaysAskUserToString() As String
        If bAllwaysAskUser = True Then
            Return "Siempre"
        Else
            Return "Nunca"
        End If
    End Function

    Function WhenLocalNewFilesToString() As String
        ' "Desconocido" covers integers cast to AccionFile outside the three members. The Lack
        ' variants also show Dothing as "Añadir".
        Select Case aWhenLocalNewFiles
            Case AccionFile.Dothing
                Return "Añadir"
            Case AccionFile.Anything
                Return "Ignorar"
            Case AccionFile.Ask
                Return "Preguntar"
            Case Else
                Return "Desconocido"
        End Select
    End Function

    Function WhenLocalLackFilesToString() As String
        Select Case aWhenLocalLackFiles
            Case AccionFile.Dothing
                Return "Añadir"
            Case AccionFile.Anything
                Return "Ignorar"
            Case AccionFile.Ask
                Return "Preguntar"
            Case Else
                Return "Desconocido"
        End Select
    End Function

    Function WhenRemoteNewFilesToString() As String
        Select Case aWhenRemoteNewFiles
            Case AccionFile.Dothing
                Return "Añadir"
            Case AccionFile.Anything
                Return "Ignorar"
            Case AccionFile.Ask
                Return "Preguntar"
            Case Else
                Return "Desconocido"
        End Select
    End Function

    Function WhenRemoteLackFilesToString() As String
        Select Case aWhenRemoteLackFiles
            Case AccionFile.Dothing
                Return "Añadir"
            Case AccionFile.Anything
                Return "Ignorar"
            Case AccionFile.Ask
                Return "Preguntar"
            Case Else
                Return "Desconocido"
        End Select
    End Function

    Function WhenExistsFileToString() As String
        Select Case aWhenExistsFile
            Case AccionExists.Recent
                Return "Más reciente"
            Case AccionExists.Local
                Return "Reemplazar con local"
            Case AccionExists.Ftp
                Return "Mantener FTP"
            Case AccionExists.Ask
                Return "Preguntar"
            Case Else
                Return "Desconocido"
        End Select
    End Function

End Class
End Namespace
