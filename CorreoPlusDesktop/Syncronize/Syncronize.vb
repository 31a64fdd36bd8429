' Runs one folder synchronisation task at a time on a background thread, and reports progress to a
' log list, a progress bar and the main window's tray icon. ExecuteSync starts the thread.
' ExecTask wraps the run with task-state changes, a network check, saving the task and writing a
' log file. ExecSync reconciles one local folder with its remote counterpart and recurses into
' subfolders. Each folder is handled in three passes against the record saved by the previous run,
' then listed again so a fresh record can be saved. Log and progress-bar updates go through
' Control.Invoke using delegates that the ListViewLog and BarProgress setters create, so those
' properties and FormMain must be set before a run starts.
Imports System.Runtime.InteropServices
Imports System.Text

Imports Sync
Imports Sync.Data

Namespace Syncronize
Module Syncronize

    ''' <summary>
    ''' Signatures for the methods marshalled onto the UI thread through Control.Invoke. AddValue's
    ''' three integers reach AsyncAddValue by position as increment, maximum change and absolute
    ''' value.
    ''' </summary>
    Private Delegate Sub AddLog(ByVal strTaskName As String, ByVal bAtLastItem As Boolean, ByVal col As System.Drawing.Color, ByVal strActions As String)
    Private Delegate Sub AddValue(ByVal iInc As Integer, ByVal iMinValue As Integer, ByVal iMaxValue As Integer)
    Private Delegate Sub ChangeState(ByVal tsk As Sync.Configuration.Executing.Value, ByVal eAccion As Sync.Utils.Utils.AccionWithTask)
    Private Delegate Function GetSinceLog(ByVal iIndexFirstItem As Integer) As String
    Private Delegate Sub CloseFrmQuestion()
    Private Delegate Sub BringToFront()

    ''' <summary>
    ''' Used by AcceptUserQuestion to read the title of the window that currently has focus.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetForegroundWindow")>
    Private Function GetForegroundWindow() As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="GetWindowText")>
    Private Function GetWindowText(ByVal hWnd As IntPtr, ByVal lpString As StringBuilder, ByVal cch As Integer) As Integer
    End Function

#Region "Variables"
    ''' <summary>
    ''' Each control reference is paired with the delegate that its property setter creates. Calls
    ''' made before the setter runs fail inside the Try of AddToLog, GetLog or SetAddValue and are
    ''' only written to the console.
    ''' </summary>
    Private lvLog As ListView
    Private dlgAddLog As AddLog
    Private dlgGetLog As GetSinceLog
    Private dlgChangeState As ChangeState
    Private pbBar As ProgressBar
    Private dlgAddValue As AddValue

    ''' <summary>
    ''' Set while a question dialog is open on the worker thread, so that CloseFormQuestion can
    ''' close it from another thread when the run is aborted.
    ''' </summary>
    Private fAskUser As frmAskUser
    Private fNotify As frmAskUser
    Private dlgCloseFrmQuestion As CloseFrmQuestion

    Private frm As frmMain
    Private dlgBringToFront As BringToFront

    ''' <summary>
    ''' The single worker thread. Nothing means no run is active. It is set by ExecuteSync and
    ''' cleared by CancelTask or by ExecTask's Finally, and every ExecSync call checks it before
    ''' doing any work.
    ''' </summary>
    Private thExec As Threading.Thread
    ''' <summary>
    ''' Raised from the worker thread at the end of ExecTask, so handlers run on that thread and
    ''' must marshal any UI work themselves.
    ''' </summary>
    Public Event SyncronizationEnded()
#End Region

#Region "Properties"
    Public Property ListViewLog() As ListView
        Get
            Return lvLog
        End Get
        Set(ByVal value As ListView)
            ' The delegates are rebuilt on every assignment. They target module methods that
            ' always read the current lvLog, so swapping the control needs no other change.
            dlgAddLog = New AddLog(AddressOf AsyncAddLog)
            dlgGetLog = New GetSinceLog(AddressOf AsyncGetLog)
            lvLog = value
        End Set
    End Property

    Public Property BarProgress() As ProgressBar
        Get
            Return pbBar
        End Get
        Set(ByVal value As ProgressBar)
            ' AsyncAddValue works on whatever pbBar holds when it runs.
            dlgAddValue = New AddValue(AddressOf AsyncAddValue)
            pbBar = value
        End Set
    End Property

    Public Property FormMain() As frmMain
        Get
            Return frm
        End Get
        Set(ByVal value As frmMain)
            ' AcceptUserQuestion creates its own BringToFront delegate, so this field only records
            ' that FormMain has been assigned.
            dlgBringToFront = New BringToFront(AddressOf AsyncBringToFront)
            frm = value
        End Set
    End Property

    ''' <summary>
    ''' The task list is read again on every call. A name is returned only while a thread exists and
    ''' the last entry is Start.
    ''' </summary>
    Friend ReadOnly Property TaskRunning() As String
        Get
            Dim bIsExecuting As Boolean = True
            Dim tskOn As New Sync.Configuration.Executing.Tasks()

            ' Without a worker thread nothing is reported, even if the stored list still ends with
            ' a task in Start.
            bIsExecuting = thExec IsNot Nothing
            If (bIsExecuting AndAlso
                tskOn.Items.Count > 0 AndAlso
                tskOn.Items(tskOn.Items.Count - 1).State = Sync.Utils.Utils.AccionWithTask.Start) Then
                Return tskOn.Items(tskOn.Items.Count - 1).Name
            End If
            Return Nothing
        End Get
    End Property

#End Region

#Region "control"
    ''' <summary>
    ''' Returns vbIgnore normally, or No when aborting the thread throws. The thread is aborted when
    ''' at most one task is listed, when no task is given, or when the given task is the one in
    ''' Start. Cancelling a queued task that is not running, while two or more are listed, only
    ''' changes its state.
    ''' </summary>
    Friend Function CancelTask(ByVal tsk As Sync.Configuration.Executing.Value, Optional bIsCancellingAll As Boolean = False) As MsgBoxResult
        Dim tskOn As New Sync.Configuration.Executing.Tasks()
        Dim eRes As MsgBoxResult = vbIgnore

        If (tskOn.Items.Count < 2 OrElse tsk Is Nothing OrElse (tsk IsNot Nothing AndAlso tsk.State = Sync.Utils.Utils.AccionWithTask.Start)) Then
            If (thExec IsNot Nothing) Then
                Try
                    thExec.Abort()
                    CloseFormQuestion()
                Catch ex As Exception
                    eRes = MsgBoxResult.No
                End Try
                ' Clearing the field lets ExecuteSync start a new run at once. ExecTask's Finally
                ' then sees that the field no longer points to its own thread and leaves it alone.
                thExec = Nothing
                ' Resets the bar: maximum and value both go to zero.
                SetAddValue(0, 0, 0)
            End If
        End If

        ' A single cancel marks that task Cancel, while cancelling all marks every queued task
        ' CancelAll.
        If (Not bIsCancellingAll And Not tsk Is Nothing) Then
            ChangeStateTask(tsk, Sync.Utils.Utils.AccionWithTask.Cancel)

        ElseIf (bIsCancellingAll) Then
            For Each tsk2 As Sync.Configuration.Executing.Value In tskOn.Items
                ChangeStateTask(tsk2, Sync.Utils.Utils.AccionWithTask.CancelAll)
            Next
        End If
        Return eRes
    End Function

    ''' <summary>
    ''' Does nothing while a run is active, so a second request is dropped rather than queued. Both
    ''' arguments are packed into one Object array because ParameterizedThreadStart accepts a single
    ''' object.
    ''' </summary>
    Public Sub ExecuteSync(ByRef tk As Task, ByRef actualTSK As Sync.Configuration.Executing.Value)
        If (thExec Is Nothing) Then
            Try
                thExec = New Threading.Thread(AddressOf ExecTask)
                thExec.Start(New Object() {tk, actualTSK})

            Catch ex As Exception
                Console.WriteLine("EXECUTE: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It unpacks the array built by ExecuteSync by late-bound indexing:
    ''' item 0 is the Task and item 1 is its execution entry.
    ''' </summary>
    Private Sub ExecTask(ByVal obj As Object)
        Dim tk As Task = obj(0)
        Dim tskActual As Sync.Configuration.Executing.Value = obj(1)

        Dim strAppName As String = "CorreoPlus"
        ' Collects the text of the summary log. ExecSync appends remote responses and errors to it
        ' through its ByRef parameter.
        Dim strAllLog As String = Nothing

        ' Stays -1 if the run fails before the start message is counted. GetLog then copies every
        ' list line, because every index is at least -1.
        Dim iIndexFL As Integer = -1

        Try
            ChangeStateTask(tskActual, Sync.Utils.Utils.AccionWithTask.Start)

            AddToLog("Ejecutando la sincronización de: " & tk.Name, System.Drawing.SystemColors.Window)

            Dim dtIni As Date = Now
            ' AddToLog runs synchronously through Invoke, so this is the index of the start
            ' message. A Detallado log copies the list from here on.
            iIndexFL = ListViewLog.Items.Count - 1

            ' No network cancels the run before any remote call and writes only this message to
            ' the log file.
            If (Not My.Computer.Network.IsAvailable) Then
                strAllLog = "No hay conexión con internet, por lo que se canceló la ejecución de " & strAppName
                AddToLog(strAllLog, Sync.Utils.Utils.k_ColorError)
                ChangeStateTask(tskActual, Sync.Utils.Utils.AccionWithTask.Cancel)
            Else
                SetAddValue(0, 0, 0)

                ' The remote root is the host joined to the task's remote URL with a slash.
                ' ExecSync adds the trailing slash.
                ExecSync(tk, tk.LocalPath, tk.Hosting.HostRemoto & "/" & tk.URLRemoto, strAllLog)

                ' The times and the task save are reached only when ExecSync returns normally. A
                ' cancel or an error leaves the previous sync times in place.
                tk.LastSyncBegin = dtIni
                tk.LastSyncEnd = Now

                AddToLog("Terminada la sincronización de: " & tk.Name, System.Drawing.SystemColors.Window)

                Configuration.Tasks.Tasks.Save(tk)

                ChangeStateTask(tskActual, Sync.Utils.Utils.AccionWithTask.Finish)
            End If
            ' Reached after both branches of the network check, before any Catch.
            FormMain.niMain.ShowBalloonTip(0, FormMain.niMain.BalloonTipTitle, "Sincronización completa de " & tskActual.Name & "!", ToolTipIcon.Info)

        Catch ex As UserCancelException
            ChangeStateTask(tskActual, Sync.Utils.Utils.AccionWithTask.Cancel)
            strAllLog = strAllLog & vbNewLine & Now.ToString() & vbTab & "Se lanzó un UserCancelException: " & ex.Message

        Catch ex As System.Threading.ThreadAbortException
            ChangeStateTask(tskActual, Sync.Utils.Utils.AccionWithTask.Cancel)
            strAllLog = strAllLog & vbNewLine & Now.ToString() & vbTab & "Se lanzó una ThreadAbortException: " & ex.Message

        Catch ex As Exception
            ' Any other failure, including the exception AcceptUserQuestion throws for an
            ' unanswered question, is shown to the user and the task is marked Cancel.
            MsgBox("No se ha terminado correctamente la ejecución de la tarea porque se produjo el siguiente error:" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
            ChangeStateTask(tskActual, Sync.Utils.Utils.AccionWithTask.Cancel)
            strAllLog = strAllLog & vbNewLine & Now.ToString() & vbTab & "Se lanzó una Exception: " & ex.Message

        Finally
            ' The log file is written only when something was collected. For Detallado the content
            ' is then replaced by the list lines.
            If (strAppName <> Nothing AndAlso strAllLog <> Nothing) Then
                If Not System.IO.Directory.Exists(Sync.Utils.Utils.GetConfigurationUserPath() & "\Logs") Then
                    System.IO.Directory.CreateDirectory(Sync.Utils.Utils.GetConfigurationUserPath() & "\Logs")
                End If

                If tk IsNot Nothing Then
                    Select Case tk.Log
                        Case Task.LogType.Detallado
                            ' Detallado replaces the collected messages with every list line of
                            ' this run. Resumido keeps only what was collected in strAllLog.
                            strAllLog = GetLog(iIndexFL)

                        Case Task.LogType.Resumido

                    End Select

                    ' The file name is the task name made valid, then an eight-digit date and a
                    ' six-digit time, so a second run of the same task in the same second appends
                    ' to the same file.
                    Dim strNameFile As String = Sync.Utils.Utils.GetValidTaskName(tskActual.Name) & "_" & Now.ToString("yyyyMMdd") & "_" & Now.ToString("HHmmss") & ".txt"
                    Try
                        ' The written text is a header naming the task and the current user, then
                        ' the body, then a blank line and a timestamped end marker.
                        strAllLog = "Ejecución de la sincronización de: " & tskActual.Name & ", por " & Sync.Utils.Utils.GetCurrentNameUser() & vbNewLine & strAllLog & vbNewLine & vbNewLine & Now.ToString() & vbTab & "SINCRONIZACIÓN TERMINADA"
                        System.IO.File.AppendAllText(Sync.Utils.Utils.GetConfigurationUserPath() & "\Logs\" & strNameFile, strAllLog)
                    Catch ex As Exception
                        MsgBox("Se ha producido un error y no se ha podido guardar el log del fichero.", MsgBoxStyle.Exclamation)
                        AddToLog("NO SE HA GUARDADO EL ARCHIVO DE LOG", Sync.Utils.Utils.k_ColorError)
                    End Try
                End If
            End If

            ' A run started after this one was cancelled keeps its thread.
            If thExec Is Threading.Thread.CurrentThread Then thExec = Nothing
            ' UpdateToolTip reads frm directly, so FormMain must be set even when the run failed.
            UpdateToolTip()
            SetAddValue(0, 0, 0)
        End Try

        RaiseEvent SyncronizationEnded()
    End Sub

    ''' <summary>
    ''' Reconciles strLocalPath with strURLPath and then calls itself for each remote subfolder.
    ''' strAllLog is ByRef so that every level appends to the same text that ExecTask saves.
    ''' </summary>
    Private Sub ExecSync(ByRef tk As Task, ByVal strLocalPath As String, ByVal strURLPath As String, ByRef strAllLog As String)
        If (Not thExec Is Nothing) Then
            Dim arrLocalFiles() As String
            Dim arrLocalDir() As String
            ' Gives the key under which this folder's record is stored. The task root gives the
            ' empty key, and a subfolder a of root C:\data gives \a.
            Dim strRelPath As String = strLocalPath.Replace(tk.LocalPath, "")
            Dim strResRemoto As String = Nothing
            If Not strURLPath.EndsWith("/") Then
                strURLPath = strURLPath & "/"
            End If
            ' Returns Nothing when the remote listing fails. strResRemoto receives the remote
            ' side's response text for the log.
            Dim lsRemoteFiles As List(Of Sync.Remoto.File) = Remoto.Utils.GetFiles(strURLPath, tk.Hosting, strResRemoto)
            strAllLog = strAllLog & vbNewLine & strResRemoto

            'ES NULL SI NON SE PODO ESTABLECER CONEXIÓN CON FTP
            If (lsRemoteFiles IsNot Nothing) Then
                'Elementos en local
                Dim lsLocalFiles As List(Of FileLocal)

                arrLocalFiles = Nothing
                arrLocalDir = Nothing
                Try
                    ' Files and folders are listed separately, so each FileLocal knows whether it
                    ' is a directory.
                    arrLocalFiles = IO.Directory.GetFiles(strLocalPath)
                    arrLocalDir = IO.Directory.GetDirectories(strLocalPath)

                Catch ex As UnauthorizedAccessException
                    strAllLog = strAllLog & vbNewLine & Now.ToString() & vbTab & "No tiene autorización para obtener el listado de ficheros y/o directorios en local"
                    ' A listing failure ends only this folder. Its record is not rewritten and its
                    ' subfolders are not visited, but the caller continues with its other folders.
                    Return
                Catch ex As IO.IOException
                    strAllLog = strAllLog & vbNewLine & Now.ToString() & vbTab & "Listando los ficheros o directorios se produjo el siguiente error: " & ex.Message
                    Return
                Catch ex As Threading.ThreadAbortException
                    strAllLog = strAllLog & vbNewLine & Now.ToString() & vbTab & "Se lanza ThreadAborException: " & ex.Message
                    ' An abort during listing is turned into UserCancelException so that
                    ' ExecTask's cancel handler records it.
                    Throw New UserCancelException()
                Catch ex As Exception
                    strAllLog = strAllLog & vbNewLine & Now.ToString() & vbTab & "Mientras se cargaba el contenido del directorio, se ha producido el siguiente error: " & ex.Message
                    If (MsgBox("Mientras se cargaba el contenido del directorio," & vbNewLine &
                          "se ha producido el siguiente error:" & vbNewLine &
                          ex.Message & vbNewLine &
                          "¿Desea continuar?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo) = MsgBoxResult.No) Then
                        Throw New UserCancelException()
                    End If
                End Try
                lsLocalFiles = New List(Of FileLocal)
                For iLF As Integer = 0 To arrLocalFiles.Length - 1
                    lsLocalFiles.Add(New FileLocal(arrLocalFiles(iLF), False))
                Next
                For iLD As Integer = 0 To arrLocalDir.Length - 1
                    lsLocalFiles.Add(New FileLocal(arrLocalDir(iLD), True))
                Next

                ' The previous run's record for this folder, keyed by unescaped file or folder
                ' name. Names present here are decided only by the third pass.
                Dim htSinc As Dictionary(Of String, Configuration.Syncronice.SyncronizedFile) = Configuration.Syncronice.Status.GetSincronization(strRelPath)

                ' Increases the bar's maximum by the number of steps the three passes take, and
                ' also adds one step. Example: 3 files, 1 folder, 4 remote entries and 2 records
                ' add 10 to the maximum.
                SetAddValue(1, arrLocalFiles.Length + arrLocalDir.Length + lsRemoteFiles.Count + htSinc.Count)

                ' First pass: remote entries with no local match are created or downloaded.
                ' IsPlainName keeps names such as .. or names with path characters from resolving
                ' outside this folder. Names with a record are left to the third pass.
                For Each rf As Remoto.File In lsRemoteFiles
                    Dim lf As FileLocal = GetLocalFile(rf, lsLocalFiles)
                    If lf Is Nothing AndAlso IsPlainName(rf.Name) AndAlso Not htSinc.ContainsKey(Uri.UnescapeDataString(rf.Name)) Then
                        If rf.IsDirectory Then
                            ' A folder created here has no content yet. It is filled when the
                            ' recursion at the end of this method descends into it.
                            IO.Directory.CreateDirectory(strLocalPath & "\" & Uri.UnescapeDataString(rf.Name))
                        Else
                            Remoto.Utils.DownloadFile(strLocalPath & "\" & Uri.UnescapeDataString(rf.Name), rf.FullName, tk.Hosting, strResRemoto)
                        End If
                    End If
                    lf = Nothing
                    SetAddValue(1)
                Next

                ' Second pass: local entries that are not excluded and have no remote match or
                ' record are created or uploaded.
                For Each lf As FileLocal In lsLocalFiles
                    ' Excluded entries are neither compared nor uploaded, but they still advance
                    ' the bar because every local entry was counted.
                    If (Not tk.ExcludeFile(lf.File)) Then
                        Dim rf As Remoto.File = GetRemoteFile(lf, lsRemoteFiles)
                        If rf Is Nothing AndAlso Not htSinc.ContainsKey(lf.File.Name) Then
                            If lf.IsDirectory Then
                                Remoto.Utils.CreateFolder(strURLPath & lf.File.Name, tk.Hosting, strResRemoto)
                            Else
                                ' The remote target is the local path with the task root replaced
                                ' by the remote root and backslashes turned into slashes. Example:
                                ' C:\data\a with root C:\data becomes host/url/a.
                                Remoto.Utils.UploadFile(strLocalPath & "\" & lf.File.Name,
                                    strLocalPath.Replace(tk.LocalPath, tk.Hosting.HostRemoto & "/" & tk.URLRemoto).Replace("\", "/") & "/" & lf.File.Name,
                                    tk.Hosting, strResRemoto)
                            End If
                        End If
                        lf = Nothing
                    End If
                    SetAddValue(1)
                Next

                ' Third pass: each name in the previous record is decided by comparing both sides
                ' with the times recorded then.
                For Each sf As Configuration.Syncronice.SyncronizedFile In htSinc.Values
                    Dim lf As FileLocal = GetLocalFile(sf, lsLocalFiles)
                    Dim rf As Sync.Remoto.File = GetRemoteFile(sf, lsRemoteFiles)
                    ' Status starts at PendingReview. The rebuild below reuses the old record only for
                    ' entries still at PendingReview, so any entry that was refreshed gets fresh dates.
                    sf.Status = Configuration.Syncronice.ReviewStatus.PendingReview

                    ' The file is gone on both sides, so it is marked Removed. It then has no
                    ' remote match when the state is rebuilt and drops out of the saved record.
                    If (lf Is Nothing AndAlso rf Is Nothing) Then
                        sf.Status = Configuration.Syncronice.ReviewStatus.Removed

                    ElseIf (Not lf Is Nothing AndAlso Not rf Is Nothing) Then
                        ' A folder present on both sides stays at PendingReview, so its old record
                        ' is kept.
                        If Not lf.IsDirectory Then
                            ' Each side's change is measured in whole minutes since its recorded
                            ' time, and the side that moved further wins. Example: recorded local
                            ' 10:00, now 10:30 gives 30; recorded remote 10:00, now 10:05 gives 5;
                            ' 30 > 5, so the file is uploaded. Equal values transfer nothing and
                            ' keep the old record.
                            Dim nLocalMinutes As Long = DateDiff(DateInterval.Minute, sf.Local, lf.File.LastWriteTime)
                            Dim nRemoteMinutes As Long = DateDiff(DateInterval.Minute, sf.Remote, rf.LastUpdate)

                            If (nLocalMinutes > nRemoteMinutes) Then
                                'Uploading File'
                                If Remoto.Utils.UploadFile(strLocalPath & "\" & sf.Name, strURLPath & sf.Name, tk.Hosting, strResRemoto) Then
                                    sf.Status = Configuration.Syncronice.ReviewStatus.Reviewed
                                End If

                            ElseIf (nLocalMinutes < nRemoteMinutes) Then
                                'Downloading File'
                                If Remoto.Utils.DownloadFile(strLocalPath & "\" & sf.Name, strURLPath & sf.Name, tk.Hosting, strResRemoto) Then
                                    sf.Status = Configuration.Syncronice.ReviewStatus.Reviewed
                                End If
                            End If
                        End If

                    ElseIf (Not lf Is Nothing) Then
                        ' The file is in the previous record but missing remotely. A local edit
                        ' since the record means it is uploaded again. Otherwise, and always for a
                        ' folder, the missing remote copy is taken as a deletion and is repeated
                        ' locally with its content.
                        If (Not lf.IsDirectory AndAlso DateDiff(DateInterval.Second, sf.Local, lf.File.LastWriteTime) > 0) Then
                            'Uploading File'
                            If Remoto.Utils.UploadFile(strLocalPath & "\" & sf.Name, strURLPath & sf.Name, tk.Hosting, strResRemoto) Then
                                sf.Status = Configuration.Syncronice.ReviewStatus.Reviewed
                            End If

                        Else
                            'Delete on local machine
                            If lf.IsDirectory Then
                                ' The recursive flag removes the folder together with everything
                                ' inside it. An exception here leaves ExecSync and ends the run
                                ' through ExecTask's handlers.
                                IO.Directory.Delete(strLocalPath & "\" & sf.Name, True)
                            Else
                                IO.File.Delete(strLocalPath & "\" & sf.Name)
                            End If
                            ' For a folder path File.Exists is False, so a folder is marked
                            ' Removed once Delete returns.
                            If Not IO.File.Exists(strLocalPath & "\" & sf.Name) Then
                                sf.Status = Configuration.Syncronice.ReviewStatus.Removed
                            End If
                        End If

                    ElseIf (Not rf Is Nothing) Then
                        ' This mirrors the local-only case. A remote edit since the record is
                        ' downloaded; otherwise, and always for a folder, it is removed remotely.
                        If (Not rf.IsDirectory AndAlso rf.LastUpdate > sf.Remote) Then
                            'Downloading File'
                            Remoto.Utils.DownloadFile(strLocalPath & "\" & sf.Name, strURLPath & sf.Name, tk.Hosting, strResRemoto)
                            ' Success is judged by the file now existing locally, since in this
                            ' branch no local copy existed before the download.
                            If IO.File.Exists(strLocalPath & "\" & sf.Name) Then
                                sf.Status = Configuration.Syncronice.ReviewStatus.Reviewed
                            End If
                        Else
                            'Delete on remote machine
                            If Remoto.Utils.RemoveFiles(strURLPath & sf.Name, tk.Hosting, strResRemoto, rf.IsDirectory, True) Then
                                sf.Status = Configuration.Syncronice.ReviewStatus.Removed
                            End If
                        End If
                    End If

                    lf = Nothing
                    rf = Nothing
                    SetAddValue(1)
                Next

                ' The remote listing is read again so that the new record reflects the changes
                ' just made. Up to six attempts are made, for iAttempt 0 through 5. After the
                ' sixth failure the folder's record is not saved and its subfolders are not
                ' visited.
                For iAttempt As Integer = 0 To 5
                    lsRemoteFiles = Remoto.Utils.GetFiles(strURLPath, tk.Hosting, strResRemoto)
                    strAllLog = strAllLog & vbNewLine & strResRemoto

                    If lsRemoteFiles IsNot Nothing Then
                        Exit For
                    Else
                        strAllLog = strAllLog & vbNewLine & "No se ha podido establecer la conexión con " & strURLPath
                    End If

                    If iAttempt = 5 Then
                        AddToLog("No se ha podido establecer la conexión con " & strURLPath, Sync.Utils.Utils.k_ColorError)
                        Return
                    End If
                Next

                Try
                    ' The local side is also listed again, because the passes above created,
                    ' downloaded and deleted entries.
                    arrLocalFiles = IO.Directory.GetFiles(strLocalPath)
                    arrLocalDir = IO.Directory.GetDirectories(strLocalPath)

                Catch ex As UnauthorizedAccessException
                    strAllLog = strAllLog & vbNewLine & Now.ToString() & vbTab & "No tiene autorización para obtener el listado de ficheros y/o directorios en local"
                    Return
                Catch ex As IO.IOException
                    strAllLog = strAllLog & vbNewLine & Now.ToString() & vbTab & "Listando los ficheros o directorios se produjo el siguiente error: " & ex.Message
                    Return
                Catch ex As Threading.ThreadAbortException
                    strAllLog = strAllLog & vbNewLine & Now.ToString() & vbTab & "Se lanza ThreadAborException: " & ex.Message
                    Throw New UserCancelException()
                Catch ex As Exception
                    strAllLog = strAllLog & vbNewLine & Now.ToString() & vbTab & "Mientras se cargaba el contenido del directorio, se ha producido el siguiente error: " & ex.Message
                    If (MsgBox("Mientras se cargaba el contenido del directorio," & vbNewLine &
                          "se ha producido el siguiente error:" & vbNewLine &
                          ex.Message & vbNewLine &
                          "¿Desea continuar?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo) = MsgBoxResult.No) Then
                        Throw New UserCancelException()
                    End If
                End Try
                lsLocalFiles = New List(Of FileLocal)
                For iLF As Integer = 0 To arrLocalFiles.Length - 1
                    lsLocalFiles.Add(New FileLocal(arrLocalFiles(iLF), False))
                Next
                For iLD As Integer = 0 To arrLocalDir.Length - 1
                    lsLocalFiles.Add(New FileLocal(arrLocalDir(iLD), True))
                Next

                ' The new record holds only names present on both sides with the same
                ' file-or-folder type. Names that exist on one side only drop out.
                Dim lsSinc As New List(Of Configuration.Syncronice.SyncronizedFile)
                For Each rf As Sync.Remoto.File In lsRemoteFiles
                    Dim lf As FileLocal = GetLocalFile(rf, lsLocalFiles)
                    If (lf Is Nothing) Then
                        Continue For
                    End If

                    Dim bIsNew As Boolean = True

                    ' A record still at PendingReview was not transferred in this run, so its old
                    ' times are kept. Any other status gets the current remote and local times.
                    If (htSinc.ContainsKey(lf.File.Name)) Then
                        Dim sf As Configuration.Syncronice.SyncronizedFile = htSinc(lf.File.Name)
                        If (sf.Status = Configuration.Syncronice.ReviewStatus.PendingReview) Then
                            lsSinc.Add(sf)
                            bIsNew = False
                        End If
                    End If

                    If (bIsNew) Then
                        lsSinc.Add(New Configuration.Syncronice.SyncronizedFile(lf.File.Name, rf.LastUpdate, lf.File.LastWriteTime))
                    End If

                    lf = Nothing
                Next
                Configuration.Syncronice.Status.SaveSincronization(strRelPath, lsSinc)

                ' Because the remote side was listed again after the second pass, folders created
                ' remotely there are descended into in this same run. Names that fail IsPlainName
                ' are skipped here just as in the first pass.
                For Each rf As Sync.Remoto.File In lsRemoteFiles
                    If (rf.IsDirectory AndAlso IsPlainName(rf.Name)) Then
                        ' The local path uses the unescaped name and the URL keeps the name as
                        ' listed, matching how GetLocalFile pairs the two.
                        ExecSync(tk, strLocalPath & "\" & Uri.UnescapeDataString(rf.Name), strURLPath & rf.Name, strAllLog)
                    End If
                Next
            Else
                strAllLog = strAllLog & vbNewLine & "No se ha podido establecer la conexión con " & strURLPath
                AddToLog("No se ha podido establecer la conexión con " & strURLPath, Sync.Utils.Utils.k_ColorError)
            End If
        Else
            ' Reached when CancelTask has cleared the thread field, so pending recursive calls
            ' stop without doing any work.
            Console.WriteLine("ESTA EXECUTANDO E XA CANCELOU O PROCESO")
        End If
    End Sub

    ''' <summary>
    ''' Rejects empty names, . and .. and any name containing a character Windows forbids in a file
    ''' name, which includes both slash characters. The check runs on the name as listed.
    ''' </summary>
    Private Function IsPlainName(ByVal strName As String) As Boolean
        If (String.IsNullOrEmpty(strName) OrElse strName = "." OrElse strName = "..") Then
            Return False
        End If
        Return strName.IndexOfAny(IO.Path.GetInvalidFileNameChars()) < 0
    End Function

    ''' <summary>
    ''' Pairs a remote entry with a local one by unescaped name and by the same file-or-folder type.
    ''' A file and a folder with the same name do not match.
    ''' </summary>
    Private Function GetLocalFile(ByVal rf As Remoto.File, ByVal col As List(Of FileLocal)) As FileLocal
        For Each lf As FileLocal In col
            If (Uri.UnescapeDataString(rf.Name) = lf.File.Name AndAlso rf.IsDirectory = lf.IsDirectory) Then
                Return lf
            End If
        Next
        Return Nothing
    End Function

    Private Function GetRemoteFile(ByVal fl As FileLocal, ByVal col As List(Of Remoto.File)) As Remoto.File
        For Each rf As Remoto.File In col
            If (Uri.UnescapeDataString(rf.Name) = fl.File.Name AndAlso rf.IsDirectory = fl.IsDirectory) Then
                Return rf
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Record lookups match by name only, so a record can pair with a local entry of either type.
    ''' </summary>
    Private Function GetLocalFile(ByVal sf As Configuration.Syncronice.SyncronizedFile, ByVal col As List(Of FileLocal)) As FileLocal
        For Each lf As FileLocal In col
            If (sf.Name = lf.File.Name) Then
                Return lf
            End If
        Next
        Return Nothing
    End Function

    Private Function GetRemoteFile(ByVal sf As Configuration.Syncronice.SyncronizedFile, ByVal col As List(Of Remoto.File)) As Remoto.File
        For Each rf As Remoto.File In col
            If (sf.Name = Uri.UnescapeDataString(rf.Name)) Then
                Return rf
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False for an excluded local file and also removes its remote match from arrFtp, so
    ''' that later steps over that list no longer see it.
    ''' </summary>
    Private Function WorkWithFile(ByRef tk As Task, ByVal fiFile As FileLocal, ByVal dfFTP As Remoto.File, ByRef arrFtp As List(Of Remoto.File)) As Boolean
        Dim bExclude As Boolean = tk.ExcludeFile(fiFile.File)

        If (bExclude AndAlso Not dfFTP Is Nothing) Then
            arrFtp.Remove(dfFTP)
        End If

        Return Not bExclude
    End Function

    ''' <summary>
    ''' A directory is refused when AddFolders is off. Anything accepts without asking. If neither
    ''' rule applies, the function ends without Return and yields False.
    ''' </summary>
    Private Function AcceptAddFile(ByRef tk As Task, ByVal fiFile As FileLocal) As Boolean
        ' The folder rule is checked before Anything, so Anything never accepts a folder when
        ' AddFolders is off.
        If (fiFile.IsDirectory AndAlso Not tk.AddFolders) Then
            Return False
        End If

        If (tk.WhenLocalNewFiles = Task.AccionFile.Anything) Then
            Return True
        End If

        If (tk.AllwaysAskUser OrElse tk.WhenLocalNewFiles = Task.AccionFile.Ask) Then
            'SHOW DIALOG
            Return AcceptUserQuestion(tk, fiFile.File, Nothing, frmAskUser.eQuestion.AddFile)
        End If

    End Function

    ''' <summary>
    ''' A folder with DelFolders off is refused, and bRes stays False. bDelContent is set only for
    ''' an accepted folder when ExploreSubFolders is on: Anything sets it at once, and Ask sets it
    ''' only after a Yes to a message box.
    ''' </summary>
    Private Function AcceptDelFile(ByRef tk As Task, ByVal dfFtp As Remoto.File, ByRef bDelContent As Boolean) As Boolean
        Dim bRes As Boolean = False

        If (dfFtp.IsDirectory AndAlso Not tk.DelFolders) Then
        ElseIf (tk.WhenLocalLackFiles = Task.AccionFile.Anything) Then
            bRes = True
        ElseIf (tk.AllwaysAskUser OrElse tk.WhenLocalLackFiles = Task.AccionFile.Ask) Then
            'SHOW DIALOG
            bRes = AcceptUserQuestion(tk, Nothing, dfFtp, frmAskUser.eQuestion.DelFile)
        End If

        bDelContent = False
        If (dfFtp.IsDirectory AndAlso bRes) Then
            If (tk.ExploreSubFolders) Then
                If (tk.WhenDelFolders = Task.AccionFile.Anything) Then
                    bDelContent = True
                ElseIf (tk.WhenDelFolders = Task.AccionFile.Ask AndAlso
                        MsgBox("¿Desea eliminar todo el contenido de la carpeta " & dfFtp.Name & "?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes) Then
                    bDelContent = True
                End If
            End If
        End If

        Return bRes
    End Function

    ''' <summary>
    ''' AllwaysAskUser takes precedence over WhenExistsFile. Recent returns True only when the local
    ''' write time is later than the remote update time. Local always returns True, Ftp always
    ''' returns False, and any other value returns False.
    ''' </summary>
    Private Function AcceptReplaceFile(ByRef tk As Task, ByVal fiFile As IO.FileInfo, ByVal dfFtp As Remoto.File) As Boolean
        Dim bRes As Boolean = False
        If (tk.AllwaysAskUser) Then
            'SHOW DIALOG
            bRes = AcceptUserQuestion(tk, fiFile, dfFtp, frmAskUser.eQuestion.ReplaceFile)
        Else
            Console.WriteLine("LAS FECHAS SON DISTINTAS:" & fiFile.FullName & " --- " & fiFile.LastWriteTime & vbTab & dfFtp.LastUpdate)

            Select Case tk.WhenExistsFile
                Case Task.AccionExists.Ask
                    bRes = AcceptUserQuestion(tk, fiFile, dfFtp, frmAskUser.eQuestion.ReplaceFile)

                Case Task.AccionExists.Recent
                    bRes = (fiFile.LastWriteTime > dfFtp.LastUpdate)

                Case Task.AccionExists.Local
                    Return True

                Case Task.AccionExists.Ftp
                    Return False
            End Select
        End If
        Return bRes
    End Function

    Private Function AcceptUserQuestion(ByRef tk As Task,
                                ByVal fiFile As IO.FileInfo,
                                ByVal dfFTP As Remoto.File,
                                ByVal eWhat As frmAskUser.eQuestion) As Boolean
        Dim eRes As Task.RespToDo

        ' A YesToAll or NoToAll stored earlier for this kind of question answers it without
        ' showing a dialog.
        eRes = GetRespByTask(tk, eWhat)
        If (eRes = Task.RespToDo.Undefined) Then
            ' A buffer of 256 characters. GetWindowText returns how many characters it copied, and
            ' Substring keeps only those, dropping the padding spaces.
            Dim sbText As New StringBuilder(New String(" ", 256))
            Dim wHandle As IntPtr = GetForegroundWindow()

            Dim iLetters As Integer = GetWindowText(wHandle, sbText, sbText.Length)
            Dim strTextParent As String = sbText.ToString().Substring(0, iLetters)

            Console.WriteLine(strTextParent & "-")
            ' When the main window is not in front, a popup in the lower right corner of the
            ' working area is used instead of the normal dialog.
            If strTextParent <> FormMain.Text Then
                fNotify = New frmAskUser
                'Muestra el popup en la esquina inferior derecha
                fNotify.Location = New Point(My.Computer.Screen.WorkingArea.Width - fNotify.Width, My.Computer.Screen.WorkingArea.Height - fNotify.Height)
                eRes = fNotify.ShowDialog(fiFile, dfFTP, eWhat)
                fNotify.Close()
                fNotify = Nothing
            Else
                fAskUser = New frmAskUser
                eRes = fAskUser.ShowDialog(fiFile, dfFTP, eWhat)
                fAskUser.Close()
                fAskUser = Nothing

                If FormMain.InvokeRequired Then
                    ' The dialog ran on the worker thread, so the main form is brought back to
                    ' front on its own thread.
                    FormMain.Invoke(New BringToFront(AddressOf AsyncBringToFront))
                Else
                    AsyncBringToFront()
                End If
            End If

            ' Only YesToAll and NoToAll are remembered for the task; single answers are stored as
            ' Undefined so the next question is asked again.
            PutRespInTask(tk, eRes, eWhat)
        End If

        Select Case eRes
            Case Task.RespToDo.Yes, Task.RespToDo.YesToAll
                Return True
            Case Task.RespToDo.No, Task.RespToDo.NoToAll
                Return False
            Case Task.RespToDo.Undefined
                ' Undefined means the dialog returned no choice. The exception reaches ExecTask's
                ' general handler, which shows it and cancels the task.
                Throw New Exception("El usuario no ha selecionado ninguna opción.")
        End Select
    End Function

    Private Sub AsyncBringToFront()
        FormMain.BringToFront()
    End Sub

    ''' <summary>
    ''' Called by CancelTask after aborting the worker. Each open dialog is closed on the thread
    ''' that owns it.
    ''' </summary>
    Private Sub CloseFormQuestion()
        Try
            If (fAskUser IsNot Nothing) Then
                If fAskUser.InvokeRequired Then
                    fAskUser.Invoke(New CloseFrmQuestion(AddressOf AsyncCloseFrmQuestion))
                Else
                    AsyncCloseFrmQuestion()
                End If
            End If
            If (fNotify IsNot Nothing) Then
                If fNotify.InvokeRequired Then
                    fNotify.Invoke(New CloseFrmQuestion(AddressOf AsyncCloseFrmNotify))
                Else
                    AsyncCloseFrmNotify()
                End If
            End If
        Catch ex As Exception
            Console.WriteLine("ERRO Ó INTENTAR PECHAR O ASKFORM")
        End Try
    End Sub

    Private Sub AsyncCloseFrmQuestion()
        fAskUser.Close()
        fAskUser = Nothing
    End Sub

    Private Sub AsyncCloseFrmNotify()
        fNotify.Close()
        fNotify = Nothing
    End Sub

    ''' <summary>
    ''' Returns Undefined when there is no task or the question kind is unknown, and
    ''' AcceptUserQuestion then asks the user.
    ''' </summary>
    Private Function GetRespByTask(ByVal tk As Task, ByVal eWhat As frmAskUser.eQuestion) As Task.RespToDo
        Dim eRes As Task.RespToDo = Task.RespToDo.Undefined

        If (Not tk Is Nothing) Then
            Select Case eWhat
                Case frmAskUser.eQuestion.AddFile
                    eRes = tk.RespForAdd
                Case frmAskUser.eQuestion.DelFile
                    eRes = tk.RespForDel
                Case frmAskUser.eQuestion.ReplaceFile
                    eRes = tk.RespForDistinct
            End Select
        End If
        Return eRes
    End Function

    Private Sub PutRespInTask(ByRef tk As Task, ByVal resp As Task.RespToDo, ByVal eWhat As frmAskUser.eQuestion)
        If (Not tk Is Nothing) Then
            If (resp = Task.RespToDo.Yes OrElse resp = Task.RespToDo.No) Then
                resp = Task.RespToDo.Undefined
            End If

            Select Case eWhat
                Case frmAskUser.eQuestion.AddFile
                    tk.RespForAdd = resp
                Case frmAskUser.eQuestion.DelFile
                    tk.RespForDel = resp
                Case frmAskUser.eQuestion.ReplaceFile
                    tk.RespForDistinct = resp
            End Select
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Invoke blocks until the UI thread has added the line, so the list count read right after a
    ''' call already includes it.
    ''' </summary>
    Private Sub AddToLog(ByVal strText As String, ByVal col As System.Drawing.Color, Optional ByVal bAtLastItem As Boolean = False, Optional ByVal strActions As String = "")
        Try
            lvLog.Invoke(dlgAddLog, strText, bAtLastItem, col, strActions)
        Catch ex As Exception
            Console.WriteLine("ERRO Ó ESCRIBIR NO LOG: " & strText)
        End Try
    End Sub

    Private Sub AsyncAddLog(ByVal strText As String, ByVal bAtLastItem As Boolean, ByVal col As System.Drawing.Color, ByVal strActions As String)
        Dim lstN As ListViewItem = Nothing

        ' Appending to the last item needs at least one item in the list. With an empty list the
        ' index is -1 and the exception is swallowed by AddToLog.
        If (bAtLastItem) Then
            lstN = ListViewLog.Items(ListViewLog.Items.Count - 1)
            lstN.Text = lstN.Text & strText
        Else
            lstN = ListViewLog.Items.Add(Now.ToString() & " " & strText)
        End If
        ' Action strings accumulate on the item's Tag across calls rather than replacing it.
        lstN.Tag = lstN.Tag & strActions
        lstN.BackColor = col
        lstN.EnsureVisible()
        ListViewLog.Refresh()
    End Sub

    Private Function GetLog(ByVal iIndexFirstItem As Integer) As String
        Try
            Return lvLog.Invoke(dlgGetLog, iIndexFirstItem)
        Catch ex As Exception
            Console.WriteLine("ERRO Ó OBTER O LOG: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each qualifying line is preceded by a line break, so the result starts with one. It is
    ''' Nothing when no line qualifies.
    ''' </summary>
    Private Function AsyncGetLog(ByVal iIndexFirstItem As Integer) As String
        Dim strLog As String = Nothing

        For Each lst As ListViewItem In lvLog.Items
            If lst.Index >= iIndexFirstItem Then
                strLog = strLog & vbNewLine & lst.Text
            End If
        Next
        Return strLog
    End Function

    Private Sub ChangeStateTask(ByVal tsk As Configuration.Executing.Value, ByVal eAccion As Sync.Utils.Utils.AccionWithTask)
        Try
            Dim tskOn As New Configuration.Executing.Tasks
            ' The stored entry is found by name and tag. UpdateToolTip then reflects the new state
            ' at once.
            tskOn.Change(tsk.Name, eAccion, tsk.Tag)
            UpdateToolTip()

        Catch ex As Exception
            frm.niMain.Text = "Correo Plus Desktop"
            Console.WriteLine("ERRO cambiar estado tareas: " & tsk.Name & " - " & CType(eAccion, Integer))
        End Try
    End Sub

    ''' <summary>
    ''' Two calls are used. SetAddValue(1) adds one step. SetAddValue(1, n) also raises the maximum
    ''' by n. SetAddValue(0, 0, 0) resets the bar, because the value and the maximum are both set to
    ''' zero.
    ''' </summary>
    Private Sub SetAddValue(ByVal iInc As Integer, Optional ByVal iMaxValue As Integer = -1, Optional ByVal iValue As Integer = -1)
        Try
            pbBar.Invoke(dlgAddValue, iInc, iMaxValue, iValue)
        Catch ex As Exception
            Console.WriteLine("ERRO incrementar barra: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The order matters for the reset: the maximum changes first, then the increment is applied,
    ''' then the absolute value and maximum. Example: with maximum 10 and value 4, the call (1, 5,
    ''' -1) gives maximum 15 and value 5.
    ''' </summary>
    Private Sub AsyncAddValue(ByVal iInc As Integer, ByVal iMaxValue As Integer, ByVal iValue As Integer)
        If (iMaxValue <> -1) Then
            pbBar.Maximum += iMaxValue
        End If
        If (iInc <> 0) Then
            pbBar.Increment(iInc)
        End If
        If (iValue <> -1) Then
            pbBar.Value = iValue
            pbBar.Maximum = iMaxValue
        End If
    End Sub

    Private Sub UpdateToolTip()
        ' TaskRunning reads the task list again on each access, so this branch reads it twice.
        If (TaskRunning <> Nothing) Then
            frm.niMain.Text = TaskRunning & " en ejecución"

        Else
            frm.niMain.Text = "Correo Plus Desktop"
        End If
    End Sub

End Module
End Namespace
