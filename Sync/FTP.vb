Imports System.Text.RegularExpressions
Imports Sync.Data
Imports Sync.Utils
''' <summary>
''' Implementación de los métodos de un transmisor de ficheros FTP normal o con SSL (FTPDH)
''' </summary>
''' <remarks>
''' </remarks>
Class FTP
    Implements Remoto.Protocolo
    ''' <summary>
    ''' Conjunto de patrones con los que intentará interpretar la cadena devuelta por el servidor en la syntaxis que vaya haciendo
    ''' </summary>
    ''' <remarks></remarks>
    Private FormatSystemFileFtps() As String = {"(?<DateMS>\d{2}\-\d{2}\-\d{2})\s+(?<Time>\d{2}:\d{2}[Aa|Pp][mM])\s+(?<Dir>\<\w+\>){0,1}(?<Size>\d+){0,1}\s+(?<Name>.+)",
    "(?<Dir>[\-d])(?<Attribs>([\-r][\-w][\-xs]){3})\s+\d+\s+\w+\s+\w+\s+(?<Size>\d+)\s+(?<Date>\w+\s+\d+)\s+(?<Time>\d{1,2}:\d{2})\s+(?<Name>.+)",
    "(?<Dir>[\-l])(?<Attribs>([\-r][\-w][\-xs]){3})\s+\d+\s+\d+\s+\d+\s+(?<Size>\d+)\s+(?<Date>\w+\s+\d+)\s+(?<Time>\d{1,2}:\d{2})\s+(?<Name>\w+)\s+(?<AccessTo>.*)",
    "(?<Dir>[\-l])(?<Attribs>([\-r][\-w][\-xs]){3})\s+\d+\s+\d+\s+\d+\s+(?<Size>\d+)\s+(?<Date>\w+\s+\d+\s+\d{4})\s+(?<Name>\w+)\s+(?<AccessTo>.*)",
    "(?<Dir>[\-d])(?<Attribs>([\-r][\-w][\-xs]){3})\s+\d+\s+\w+\s+\w+\s+(?<Size>\d+)\s+(?<Date>\w+\s+\d+\s+\d{4})\s+(?<Name>.+)"}
    ''' <summary>
    ''' Obtiene el response del servidor de FTP
    ''' </summary>
    ''' <param name="strURLPath"></param>
    ''' <param name="strWebRequestMethodsFtp"></param>
    ''' <param name="strUser"></param>
    ''' <param name="strPassword"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetResponse(ByVal strURLPath As String, ByVal strWebRequestMethodsFtp As String, ByVal strUser As String, ByVal strPassword As String, ByRef strAction As String) As System.Net.FtpWebResponse
        ' Returns the open response on success and Nothing on any failure, adding the outcome to
        ' strAction. The caller owns the response.
        Dim ftpRequest As Net.FtpWebRequest
        Dim ftpresponse As System.Net.FtpWebResponse

        ' strAction is reset here, so any earlier text in the caller's variable is lost.
        strAction = Now.ToString() & vbTab & strURLPath & "(" & strWebRequestMethodsFtp & "): "
        ftpresponse = Nothing
        ftpRequest = Nothing
        Try
            ftpRequest = CType(System.Net.FtpWebRequest.Create(strURLPath), System.Net.FtpWebRequest)
            'Marcamos para que trabaje con archivos de texto
            ftpRequest.UseBinary = False
            ftpRequest.Method = strWebRequestMethodsFtp
            ftpRequest.Credentials = New System.Net.NetworkCredential(strUser, strPassword)
            'Sin esto se queda conectado y da un error de usuarios conectados demasiado rápido, con el modo ActiveFCTP pasa lo mismo
            ftpRequest.KeepAlive = False
            ftpresponse = CType(ftpRequest.GetResponse, System.Net.FtpWebResponse)
            ftpRequest = Nothing
            strAction &= "OK"
        Catch exWeb As System.Net.WebException
            strAction &= "ERROR WEB: " & exWeb.Message
            ftpRequest = Nothing
            ftpresponse = Nothing
        Catch ex As Exception
            strAction &= "ERROR: " & ex.Message
            ftpRequest = Nothing
            ftpresponse = Nothing
        End Try
        ' Both catch branches clear the response, so Nothing is the only failure signal callers
        ' test for.
        Return ftpresponse
    End Function
    ''' <summary>
    ''' Sube un fichero al servidor remoto
    ''' </summary>
    ''' <param name="strLocalPath"></param>
    ''' <param name="strURLPath"></param>
    ''' <param name="strUser"></param>
    ''' <param name="strPassword"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UploadFile(ByVal strLocalPath As String, ByVal strURLPath As String, ByVal strUser As String, ByVal strPassword As String, ByRef strAction As String) As Boolean Implements Remoto.Protocolo.UploadFile
        ' The outcome is reported twice, as the Boolean result and as the text in strAction.
        strAction = Now.ToString() & vbTab & strURLPath & "(UPLOAD FILE): "
        UploadFile = False
        Try
            My.Computer.Network.UploadFile(strLocalPath, strURLPath, strUser, strPassword)
            UploadFile = True
            strAction &= "OK"
        Catch ex As Exception
            strAction &= "ERROR: " & ex.Message
        End Try

    End Function
    ''' <summary>
    ''' Crea un directorio remoto
    ''' </summary>
    ''' <param name="strFolder"></param>
    ''' <param name="strUser"></param>
    ''' <param name="strPassword"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Para los sistemas Linux en caso de que el dato de usuario contenga un operador
    ''' de reemplazo como % entonces se debe sustituir este caracter por %%
    ''' </remarks>
    Public Function CreateFolder(ByVal strFolder As String, ByVal strUser As String, ByVal strPassword As String, ByRef strAction As String) As Boolean Implements Remoto.Protocolo.CreateFolder
        ' Success means the server answered MakeDirectory without error; the response itself is
        ' not read, only closed.
        Using ftpresponse As Net.FtpWebResponse = GetResponse(strFolder, Net.WebRequestMethods.Ftp.MakeDirectory, strUser, strPassword, strAction)
            Return Not ftpresponse Is Nothing
        End Using
    End Function
    ''' <summary>
    ''' Obtiene la Lista de archivos del servidor
    ''' </summary>
    ''' <param name="strURLPath"></param>
    ''' <param name="strUser"></param>
    ''' <param name="strPassword"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFiles(ByVal strURLPath As String, ByVal strUser As String, ByVal strPassword As String, ByRef strAction As String) As Generic.List(Of Remoto.File) Implements Remoto.Protocolo.GetFiles
        ' Returns the entries of a remote folder sorted by name. The list is empty for an empty
        ' folder, and Nothing when the listing request fails.
        Dim streamReader As System.IO.StreamReader
        Dim ftpresponse As System.Net.FtpWebResponse
        Dim listFtps As Generic.List(Of Remoto.File)
        Dim strResp As String = Nothing

        strAction = Now.ToString() & vbTab & strURLPath & "(GET FILES): "
        ftpresponse = Nothing
        streamReader = Nothing
        Try
            listFtps = New Generic.List(Of Remoto.File)
            'Si ha habido algún error detectado en la obteción del Response salimos
            ftpresponse = GetResponse(strURLPath, Net.WebRequestMethods.Ftp.ListDirectoryDetails, strUser, strPassword, strResp)
            ' Nothing means the request failed, as opposed to an empty list for an empty folder.
            If ftpresponse Is Nothing Then
                Return Nothing
            Else
                'Obtenemos el listado de archivos
                streamReader = New System.IO.StreamReader(ftpresponse.GetResponseStream)
                ' Entries are collected in server order and sorted by name afterwards, with
                ' Remoto.File as comparer.
                While streamReader.BaseStream.CanRead AndAlso Not streamReader.EndOfStream
                    Try
                        ' A line that matches no pattern is logged and skipped, so one odd line
                        ' does not lose the rest of the listing.
                        listFtps.Add(CreateFileFtpSinceText(strURLPath, streamReader.ReadLine()))
                    Catch exTipo As Exception
                        'No se han detectado los patrones para saber el tipo de texto
                        strAction &= "ERROR: " & exTipo.Message
                    End Try
                End While
                'Ordenamos el array que devolvemos
                listFtps.Sort(New Remoto.File)
                strAction &= "OK"
                Return listFtps
            End If
        Catch ex As Exception
            strAction &= "ERROR: " & ex.Message
            Return Nothing
        Finally
            If Not ftpresponse Is Nothing Then
                ftpresponse.Close()
            End If
            If Not streamReader Is Nothing Then
                streamReader.Close()
            End If
            ' Runs after the return value is set, so the GetResponse log in strResp is appended on
            ' every path, including the early Return Nothing.
            strAction &= vbCrLf & vbTab & strResp
        End Try

    End Function
    ''' <summary>
    ''' Crea un objeto File de tipo Remoto a partir de la cadena de texto a interpretar
    ''' </summary>
    ''' <param name="strURLPath"></param>
    ''' <param name="strValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateFileFtpSinceText(ByVal strURLPath As String, ByVal strValue As String) As Remoto.File
        ' Parses one line of a LIST reply into a Remoto.File, and throws when no pattern matches.
        Dim regMatch As System.Text.RegularExpressions.Match
        Dim ffFileFTP As Remoto.File
        Dim arFechaHoraDef() As String
        Dim strFechaHora As String
        ' The slash makes FullName a direct child URL, so ".../dir" and "a.txt" give
        ' ".../dir/a.txt".
        If Not strURLPath.EndsWith("/") Then
            strURLPath &= "/"
        End If
        CreateFileFtpSinceText = Nothing
        regMatch = GetRegExprMatch(strValue)
        If regMatch Is Nothing Then
            Throw New Exception("No se ha reconocido el dato devuelto por el servidor FTP:" & strValue)
        Else
            ffFileFTP = New Remoto.File
            ffFileFTP.Name = regMatch.Groups("Name").Value
            ffFileFTP.FullName = strURLPath & ffFileFTP.Name
            ' The Size group is empty for a "<DIR>" line of the first pattern.
            ffFileFTP.Size = Utils.Utils.SafeCLng(regMatch.Groups("Size").Value)
            ' Only "<dir>" and "d" mark a folder. A link line ("l") is kept as a file, with its
            ' target in AccessTo.
            Select Case regMatch.Groups("Dir").Value.ToLower
                Case "<dir>", "d"
                    'Es un directorio
                    ffFileFTP.IsDirectory = True
                Case Else
                    'No es un directorio
                    ffFileFTP.IsDirectory = False
            End Select
            'Tenemos que predeterminar la fecha y la hora para ajustarla a una que el sistema
            'pueda tranformar si solo tenemos hora, hay que ponerle la fecha actual, si no tenemos la hora
            'le estableemos una a las 00:00:00
            'Si tenemos el directorio de texto, los datos son ciertos
            Try
                'Construimos la Fecha
                'El año podemos usar el actual o bien el facilitado, si es distinto del actual lo usamos si no el actual
                'El mes, lo tenemos por defecto pero no es acertado, pues este el actual, 
                '     en caso de detectar que estamos en Enero y en el campo no lo tenemos, buscamos el año anterior
                'El día, si no está el Año y el tiempo lo tenemos el día es hoy, si no está el Día y el tiempo no lo tenemos el día es hoy
                'Por lo que el caso problemático es el mes, al tener en todos los días no tendríamos problema para meterlo
                '   Para ello cogemos el del campos sustituimos el mes actual por el mes del campo
                arFechaHoraDef = Nothing
                ' In VB a String compared with Nothing equals the empty string, so this checks for
                ' a non-empty DateMS group.
                If regMatch.Groups("DateMS").Value <> Nothing Then
                    strFechaHora = regMatch.Groups("DateMS").Value
                    arFechaHoraDef = strFechaHora.Split("-"c)
                    ' Swaps month and day, so "03-25-14" becomes "25/03/14", which Date.Parse then
                    ' reads under the current culture.
                    strFechaHora = arFechaHoraDef(1) & "/" & arFechaHoraDef(0) & "/" & arFechaHoraDef(2)
                Else
                    strFechaHora = regMatch.Groups("Date").Value
                    arFechaHoraDef = strFechaHora.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    Select Case arFechaHoraDef.Length
                        ' "Mar 5" and "Mar  5" split into two parts, and the current year is added to
                        ' give "5/Mar/<year>"; a date ahead of today is taken back a year below.
                        Case 2
                            'En la fecha string solo llevábamos MES y DIA le meto el Año actual
                            'Redimensiono el array
                            ReDim Preserve arFechaHoraDef(2)
                            arFechaHoraDef(2) = CStr(Now.Year)
                        ' Empty parts are dropped by the split, so "Mar 5  2014" gives three parts
                        ' and this case does not arise.
                        Case 4
                            'Este es el sistema de fecha UNIX donde se lleva la hora en un campo y el año en otro
                            If arFechaHoraDef(2) = Nothing Then
                                'Reduzco el nº de elementos
                                arFechaHoraDef(2) = arFechaHoraDef(3)
                                ReDim Preserve arFechaHoraDef(2)
                            End If
                    End Select
                    strFechaHora = arFechaHoraDef(1) & "/" & arFechaHoraDef(0) & "/" & arFechaHoraDef(2)
                End If
                'Sumo la hora buscando el Trim para ello al ser a caracteres debemos pintarlo
                Try
                    ' Time is empty for the year-only patterns, so only the date is parsed and the
                    ' time is midnight.
                    ffFileFTP.LastUpdate = Date.Parse(strFechaHora & " " & regMatch.Groups("Time").Value)
                    If regMatch.Groups("DateMS").Value = Nothing AndAlso regMatch.Groups("Time").Value <> Nothing AndAlso ffFileFTP.LastUpdate > Now.AddDays(1) Then
                        ffFileFTP.LastUpdate = ffFileFTP.LastUpdate.AddYears(-1)
                    End If
                Catch exFecha As Exception
                    ' LastUpdate is a DateTime, so Nothing leaves it at DateTime.MinValue.
                    ffFileFTP.LastUpdate = Nothing
                End Try
                ffFileFTP.AccessTo = regMatch.Groups("AccessTo").Value
            Catch ex As Exception
                ' Any other failure while reading the date is shown in a message box, and the
                ' entry is still returned.
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
            Return ffFileFTP
        End If
    End Function
    ''' <summary>
    ''' Obtiene el match de los datos devueltos por el servidos con los patrones posibles
    ''' </summary>
    ''' <param name="strValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetRegExprMatch(ByVal strValue As String) As Match
        Dim regExpr As Regex
        Dim regMatch As Match
        Try
            ' Patterns are tried in array order and the first match wins. The order is DOS style,
            ' Unix entry with time, Unix link with time, Unix link with year, then Unix entry with
            ' year.
            For i As Integer = 0 To FormatSystemFileFtps.Length - 1
                'Probamos todas las cadenas posibles y si no encontramos ninguna denegamos el acceso
                regExpr = New Regex(FormatSystemFileFtps(i))
                regMatch = regExpr.Match(strValue)
                If regMatch.Success Then
                    'He encontrado el patrón, dudo si pidarle también el offset del nombre para así poder tratar de quitar 
                    'el estado asiscrónico e crear una parte del nombre y otra
                    Return regMatch
                End If
            Next
        Catch ex As Exception

        End Try
        ' Nothing here means no pattern matched or a regex threw.
        Return Nothing
    End Function

    ''' <summary>
    ''' Elimina fichero o directorio con sus subdirectorios del servidor
    ''' </summary>
    ''' <param name="strURLPath"></param>
    ''' <param name="strUser"></param>
    ''' <param name="strPassword"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Hay que tener cuidado con el asunto de la recursividad, en el que solo debe de borrarse uno cuando sea fichero.
    ''' </remarks>
    Public Function RemoveFiles(ByVal strURLPath As String, ByVal strUser As String, ByVal strPassword As String, ByRef strAction As String, ByVal bIsDirectory As Boolean, ByVal bdelContent As Boolean) As Boolean Implements Remoto.Protocolo.RemoveFiles
        ' With bIsDirectory and bdelContent set, the folder's contents are removed depth first,
        ' then the folder itself.
        Dim strResp As String = Nothing
        Dim ftpFiles As Generic.List(Of Remoto.File)
        strAction = Now.ToString() & vbTab & strURLPath & "(REMOVE FILES): "
        Try
            If bIsDirectory Then
                If bdelContent Then
                    ftpFiles = GetFiles(strURLPath, strUser, strPassword, strResp)
                    strAction &= vbCrLf & vbTab & strResp
                    'Compruebo si tiene elementos, si no es así no hace falta explorar
                    If Not ftpFiles Is Nothing AndAlso ftpFiles.Count > 0 Then
                        For Each ftpSubfile As Remoto.File In ftpFiles
                            If ftpSubfile.Name = "." OrElse ftpSubfile.Name = ".." Then Continue For
                            ' Children are removed before the parent, so the RemoveDirectory
                            ' request below targets a folder already emptied. Each child's log
                            ' overwrites strResp and is appended right after.
                            Call RemoveFiles(ftpSubfile.FullName, strUser, strPassword, strResp, ftpSubfile.IsDirectory, bdelContent)
                            strAction &= vbCrLf & vbTab & strResp
                        Next
                    End If
                End If
                Using ftpresponse As Net.FtpWebResponse = GetResponse(strURLPath, Net.WebRequestMethods.Ftp.RemoveDirectory, strUser, strPassword, strResp)
                    Return Not ftpresponse Is Nothing
                End Using
            Else
                Using ftpresponse As Net.FtpWebResponse = GetResponse(strURLPath, Net.WebRequestMethods.Ftp.DeleteFile, strUser, strPassword, strResp)
                    Return Not ftpresponse Is Nothing
                End Using
            End If
        Catch ex As Exception
            ' Reaching here returns the function's default value, False.
            strAction &= vbCrLf & "ERROR (REMOVE FILES): " & ex.Message
        Finally
            ' Also runs after a Return, so the log of the last request is always appended.
            strAction &= vbCrLf & vbTab & strResp
        End Try
    End Function
    Public Function DownloadFile(ByVal strLocalPath As String, ByVal strURLPath As String, ByVal strUser As String, ByVal strPassword As String, ByRef strAction As String) As Boolean Implements Remoto.Protocolo.DownloadFile
        strAction = Now.ToString() & vbTab & strURLPath & "(DOWNLOAD FILE): "
        DownloadFile = False
        Try
            ' The arguments mean no progress dialog, a 120000 ms (two minute) timeout, and
            ' overwriting an existing local file.
            My.Computer.Network.DownloadFile(strURLPath, strLocalPath, strUser, strPassword, False, 120000, True)
            DownloadFile = True
            strAction &= "OK"
        Catch ex As Exception
            strAction &= "ERROR: " & ex.Message
        End Try
    End Function
End Class
