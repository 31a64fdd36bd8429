Imports Sync.Remoto

''' <summary>
''' Each method creates its own WebDavManager with NTLM credentials. Apart from CreateFolder,
''' failures are reported by appending "ERROR: " and the exception message to strAction.
''' </summary>
Friend Class WD
    Implements Protocolo

    Public Function CreateFolder(strFolder As String, strUser As String, strPassword As String, ByRef strAction As String) As Boolean Implements Protocolo.CreateFolder
        Dim client As New WebDav.WebDavManager()
        client.Credential = New WebDav.WebDavCredential(strUser, strPassword, WebDav.AuthType.Ntlm)

        ' There is no Try here, so an exception from CreateDirectory reaches the caller and
        ' strAction stays unchanged.
        Return client.CreateDirectory(strFolder)
    End Function

    Public Function GetFiles(strURLPath As String, strUser As String, strPassword As String, ByRef strAction As String) As List(Of Remoto.File) Implements Protocolo.GetFiles
        Try
            Dim client As New WebDav.WebDavManager()
            client.Credential = New WebDav.WebDavCredential(strUser, strPassword, WebDav.AuthType.Ntlm)

            Dim listFiles As List(Of WebDav.WebDavResource) = client.List(strURLPath)

            Dim lsResult As New List(Of Remoto.File)
            Dim u As New Uri(strURLPath)
            For Each wr As WebDav.WebDavResource In listFiles
                ' Entries with an empty name are skipped, which also keeps the Length - 1 below
                ' from ever going negative.
                If wr.Name = "" Then
                    Continue For
                End If

                Dim fi As New Remoto.File
                If wr.IsDirectory Then
                    ' The last character of a directory name is dropped, so "docs/" becomes
                    ' "docs". The name is unescaped only afterwards, so "My%20Docs/" ends up as
                    ' "My Docs".
                    fi.Name = Left(wr.Name, wr.Name.Length - 1)
                Else
                    fi.Name = wr.Name
                End If
                fi.Name = Uri.UnescapeDataString(fi.Name)
                fi.FullName = u.Scheme & Uri.SchemeDelimiter & u.Authority & wr.Url
                fi.Size = wr.Size
                fi.IsDirectory = wr.IsDirectory
                ' AccessTo receives the creation time, not an access time.
                fi.AccessTo = wr.Created
                fi.LastUpdate = wr.Modified

                lsResult.Add(fi)
            Next

            ' A new Remoto.File instance is passed as the comparer, so the resulting order is
            ' whatever that class's comparison defines.
            lsResult.Sort(New Remoto.File())

            Return lsResult
        Catch ex As Exception
            strAction &= "ERROR: " & ex.Message
            ' On failure the method returns Nothing rather than an empty list, so callers must
            ' test for Nothing.
            Return Nothing
        End Try
    End Function

    Public Function RemoveFiles(strURLPath As String, strUser As String, strPassword As String, ByRef strAction As String, bIsDirectory As Boolean, bdelContent As Boolean) As Boolean Implements Protocolo.RemoveFiles
        Dim client As New WebDav.WebDavManager()
        client.Credential = New WebDav.WebDavCredential(strUser, strPassword, WebDav.AuthType.Ntlm)

        Try
            ' The same Delete call is made for files and folders; bIsDirectory and bdelContent
            ' play no part.
            client.Delete(strURLPath)

            Return True

        Catch ex As Exception
            strAction &= "ERROR: " & ex.Message
            Return False
        End Try
    End Function

    Public Function UploadFile(strLocalPath As String, strURLPath As String, strUser As String, strPassword As String, ByRef strAction As String) As Boolean Implements Protocolo.UploadFile
        Dim client As New WebDav.WebDavManager()
        client.Credential = New WebDav.WebDavCredential(strUser, strPassword, WebDav.AuthType.Ntlm)

        Try
            ' A return of -1 from the manager counts as failure, and any other value counts as
            ' success. Note the argument order: URL first, then local path.
            Return (client.UploadFile(strURLPath, strLocalPath, False) <> -1)

        Catch ex As Exception
            strAction &= "ERROR: " & ex.Message
            Return False
        End Try
    End Function

    Public Function DownloadFile(strLocalPath As String, strURLPath As String, strUser As String, strPassword As String, ByRef strAction As String) As Boolean Implements Protocolo.DownloadFile
        Dim client As New WebDav.WebDavManager()
        client.Credential = New WebDav.WebDavCredential(strUser, strPassword, WebDav.AuthType.Ntlm)

        Try
            ' The same -1 result marks a failed download.
            Return (client.DownloadFile(strURLPath, strLocalPath) <> -1)
        Catch ex As Exception
            strAction &= "ERROR: " & ex.Message
            Return False
        End Try
    End Function
End Class
