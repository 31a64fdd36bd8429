' Declares the operations a remote protocol class must provide: creating a folder, listing files,
' removing files or directories, uploading and downloading. Each takes the remote path plus user
' and password, returns a Boolean or a file list, and accepts a ByRef action string that
' implementations may overwrite.
Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

Imports Sync.Data
Imports System.IO

Namespace Remoto
Friend Interface Protocolo
    Function CreateFolder(strFolder As String, strUser As String, strPassword As String, ByRef strAction As String) As Boolean
    Function GetFiles(strURLPath As String, strUser As String, strPassword As String, ByRef strAction As String) As List(Of File)
    Function RemoveFiles(strURLPath As String, strUser As String, strPassword As String, ByRef strAction As String, bIsDirectory As Boolean, bdelContent As Boolean) As Boolean
    Function UploadFile(strLocalPath As String, strURLPath As String, strUser As String, strPassword As String, ByRef strAction As String) As Boolean
    Function DownloadFile(strLocalPath As String, strURLPath As String, strUser As String, strPassword As String, ByRef strAction As String) As Boolean
End Interface
End Namespace
