' STAND-IN for the WebDAV client library (namespace WebDav), which no package registry serves here.
' A small working client over HTTP written from the calls in Sync's WD.vb alone: PROPFIND to list,
' MKCOL, DELETE, PUT and GET. The credentials answer the server's challenge whatever AuthType says.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Net
Imports System.Xml

Namespace WebDav

    Public Enum AuthType
        Basic
        Ntlm
    End Enum

    Public Class WebDavCredential
        Public ReadOnly User As String
        Public ReadOnly Password As String

        Public Sub New(strUser As String, strPassword As String, eType As AuthType)
            User = strUser
            Password = strPassword
        End Sub
    End Class

    ''' <summary>One entry of a listing: a folder's Name ends in "/", and Url is its path on the server.</summary>
    Public Class WebDavResource
        Public Name As String
        Public Url As String
        Public Size As Long
        Public Created As DateTime
        Public Modified As DateTime
        Public IsDirectory As Boolean
    End Class

    Public Class WebDavManager
        Public Credential As WebDavCredential

        ''' <summary>The folder's entries, the folder itself first with an empty Name.</summary>
        Public Function List(strUrl As String) As List(Of WebDavResource)
            Dim doc As New XmlDocument()
            doc.LoadXml(Text.Encoding.UTF8.GetString(Send("PROPFIND", strUrl, Text.Encoding.UTF8.GetBytes(
                "<?xml version=""1.0""?><D:propfind xmlns:D=""DAV:""><D:allprop/></D:propfind>"))))
            Dim ns As New XmlNamespaceManager(doc.NameTable)
            ns.AddNamespace("D", "DAV:")

            Dim strSelf As String = New Uri(strUrl).AbsolutePath.TrimEnd("/"c)
            Dim lsResult As New List(Of WebDavResource)
            For Each response As XmlNode In doc.SelectNodes("//D:response", ns)
                Dim res As New WebDavResource()
                res.Url = response.SelectSingleNode("D:href", ns).InnerText
                If res.Url.Contains("://") Then res.Url = New Uri(res.Url).AbsolutePath
                Dim prop As XmlNode = response.SelectSingleNode("D:propstat/D:prop", ns)
                res.IsDirectory = prop.SelectSingleNode("D:resourcetype/D:collection", ns) IsNot Nothing
                Dim strPath As String = res.Url.TrimEnd("/"c)
                If Uri.UnescapeDataString(strPath) = Uri.UnescapeDataString(strSelf) Then
                    res.Name = ""
                Else
                    res.Name = strPath.Substring(strPath.LastIndexOf("/"c) + 1) & If(res.IsDirectory, "/", "")
                End If
                Dim node As XmlNode = prop.SelectSingleNode("D:getcontentlength", ns)
                If node IsNot Nothing AndAlso node.InnerText <> "" Then res.Size = Long.Parse(node.InnerText, CultureInfo.InvariantCulture)
                node = prop.SelectSingleNode("D:getlastmodified", ns)
                If node IsNot Nothing Then res.Modified = DateTime.Parse(node.InnerText, CultureInfo.InvariantCulture)
                node = prop.SelectSingleNode("D:creationdate", ns)
                res.Created = If(node IsNot Nothing, DateTime.Parse(node.InnerText, CultureInfo.InvariantCulture), res.Modified)
                lsResult.Add(res)
            Next
            Return lsResult
        End Function

        Public Function CreateDirectory(strUrl As String) As Boolean
            Try
                Send("MKCOL", strUrl, Nothing)
                Return True
            Catch ex As WebException
                Return False
            End Try
        End Function

        Public Sub Delete(strUrl As String)
            Send("DELETE", strUrl, Nothing)
        End Sub

        ''' <summary>Bytes sent, or -1 when it fails.</summary>
        Public Function UploadFile(strUrl As String, strLocalPath As String, bOverwrite As Boolean) As Long
            Try
                Dim body As Byte() = IO.File.ReadAllBytes(strLocalPath)
                Send("PUT", strUrl, body)
                Return body.Length
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ''' <summary>Bytes received, or -1 when it fails.</summary>
        Public Function DownloadFile(strUrl As String, strLocalPath As String) As Long
            Try
                Dim body As Byte() = Send("GET", strUrl, Nothing)
                IO.File.WriteAllBytes(strLocalPath, body)
                Return body.Length
            Catch ex As Exception
                Return -1
            End Try
        End Function

        Private Function Send(strMethod As String, strUrl As String, body As Byte()) As Byte()
            Dim request As HttpWebRequest = CType(WebRequest.Create(strUrl), HttpWebRequest)
            Try
                If (Threading.Thread.CurrentThread.ThreadState And Threading.ThreadState.AbortRequested) <> 0 Then Throw New WebException("Aborted")
                request.Method = strMethod
                If Credential IsNot Nothing Then request.Credentials = New NetworkCredential(Credential.User, Credential.Password)
                If strMethod = "PROPFIND" Then request.Headers("Depth") = "1"
                If body IsNot Nothing Then
                    request.ContentLength = body.Length
                    Using stream As IO.Stream = request.GetRequestStream()
                        stream.Write(body, 0, body.Length)
                    End Using
                End If
                Using response As WebResponse = request.GetResponse()
                    Using ms As New IO.MemoryStream()
                        response.GetResponseStream().CopyTo(ms)
                        Return ms.ToArray()
                    End Using
                End Using
            Catch ex As Exception When (Threading.Thread.CurrentThread.ThreadState And Threading.ThreadState.AbortRequested) <> 0
                ' Mono's HttpWebRequest turns a Thread.Abort that reaches it into a WebException, and Mono does not
                ' raise again one that a Catch elsewhere took: one left pending is raised when the thread next calls
                ' Send, before any request is made, and one that reaches a request is raised here after that request
                ' is aborted, so its connection is closed, as the thread's owner expects.
                request.Abort()
                Threading.Thread.ResetAbort()
                Threading.Thread.CurrentThread.Abort()
                Throw
            End Try
        End Function
    End Class
End Namespace
