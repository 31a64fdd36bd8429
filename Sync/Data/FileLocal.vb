' Holds a FileInfo for a local path plus a directory flag supplied by the caller; neither is
' checked against the disk.
Namespace Data
    Public Class FileLocal
        Public File As IO.FileInfo
        Public IsDirectory As Boolean
        Public Sub New(ByVal strFilePath As String, bIsDirectory As Boolean)
            File = New IO.FileInfo(strFilePath)
            IsDirectory = bIsDirectory
        End Sub
    End Class
End Namespace
