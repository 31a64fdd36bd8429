Namespace Remoto
''' <summary>
''' Modulo de utilidades para el control remoto de archivos entre servidor y local
''' </summary>
Public Module Utils

    ''' <summary>
    ''' The client is chosen from ih.Protocol alone: WebDav selects WD, and every other protocol
    ''' value falls back to FTP. A new client is built on each call, so nothing is kept between
    ''' calls.
    ''' </summary>
    Public Function GetFiles(strURLPath As String, ih As Data.InfoHosting, ByRef strAction As String) As List(Of Remoto.File)
        Dim fClient As Protocolo
        If ih.Protocol = Data.InfoHosting.ProtocolType.WebDav Then
            fClient = New WD()
        Else
            fClient = New FTP()
        End If

        ' Only the remote path is URL-path-encoded before it is passed on, so "a b/c" becomes
        ' "a%20b/c". Credentials pass through unchanged. strAction is passed ByRef, so whatever
        ' the client appends to it reaches the caller.
        Return fClient.GetFiles(System.Web.HttpUtility.UrlPathEncode(strURLPath), ih.User, ih.PassWord, strAction)
    End Function

    Public Function CreateFolder(strFolder As String, ih As Data.InfoHosting, ByRef strAction As String) As Boolean
        Dim fClient As Protocolo
        If ih.Protocol = Data.InfoHosting.ProtocolType.WebDav Then
            fClient = New WD()
        Else
            fClient = New FTP()
        End If

        Return fClient.CreateFolder(System.Web.HttpUtility.UrlPathEncode(strFolder), ih.User, ih.PassWord, strAction)
    End Function

    ''' <summary>
    ''' By default the call removes a file and its content. Both flags are forwarded as given, and
    ''' the WebDav client ignores them.
    ''' </summary>
    Public Function RemoveFiles(strURLPath As String, ih As Data.InfoHosting, ByRef strAction As String, Optional bIsDirectory As Boolean = False, Optional bdelContent As Boolean = True) As Boolean
        Dim fClient As Protocolo
        If ih.Protocol = Data.InfoHosting.ProtocolType.WebDav Then
            fClient = New WD()
        Else
            fClient = New FTP()
        End If

        Return fClient.RemoveFiles(System.Web.HttpUtility.UrlPathEncode(strURLPath), ih.User, ih.PassWord, strAction, bIsDirectory, bdelContent)
    End Function

    Public Function UploadFile(strLocalPath As String, strURLPath As String, ih As Data.InfoHosting, ByRef strAction As String) As Boolean
        Dim fClient As Protocolo
        If ih.Protocol = Data.InfoHosting.ProtocolType.WebDav Then
            fClient = New WD()
        Else
            fClient = New FTP()
        End If

        ' strLocalPath is a file-system path, so it goes to the client without encoding; only
        ' strURLPath is encoded.
        Return fClient.UploadFile(strLocalPath, System.Web.HttpUtility.UrlPathEncode(strURLPath), ih.User, ih.PassWord, strAction)
    End Function

    Public Function DownloadFile(strLocalPath As String, strURLPath As String, ih As Data.InfoHosting, ByRef strAction As String) As Boolean
        Dim fClient As Protocolo
        If ih.Protocol = Data.InfoHosting.ProtocolType.WebDav Then
            fClient = New WD()
        Else
            fClient = New FTP()
        End If

        ' Argument order here matches UploadFile: local path first, then the encoded remote path.
        Return fClient.DownloadFile(strLocalPath, System.Web.HttpUtility.UrlPathEncode(strURLPath), ih.User, ih.PassWord, strAction)
    End Function
End Module
End Namespace
