' Logs a user in to a remote Correo Plus configuration, creates a local sync folder under My
' Documents, and hands a configured sync Task to whoever handles CreatedTask. After the form loads
' with the user and instance filled in, ReviewInstance relabels the account type as the user
' types. The OK button fetches the configuration, checks that the "files" app is enabled and
' creates the folder. The form-closing handler then decides whether CreateTask runs. strFolder,
' bBeSure and bCreatedDir carry this state between the handlers.
Imports CorreoPlusDesktop.UiUtils
Imports Sync.XmlRpc
Imports Sync.Utils
Imports Sync.Data
Imports System.IO

Friend Class frmLogin

    ''' <summary>
    ''' Base folder; when it already exists, a numeric suffix is added in buOK_Click.
    ''' </summary>
    Private strFolderBase As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\CorreoPlus"
    Private strFolder As String
    Private bIgnoreClose As Boolean = False
    ''' <summary>
    ''' True once login succeeded and the folder exists, so closing asks for confirmation; cleared
    ''' when the user opens the folder.
    ''' </summary>
    Private bBeSure As Boolean = False
    ''' <summary>
    ''' True only while strFolder is the directory this form created, so buFolderMod_Click deletes
    ''' nothing the user chose.
    ''' </summary>
    Private bCreatedDir As Boolean = False

    'TASK
    Private task As Sync.Data.Task

    ''' <summary>
    ''' The values are only stored here and are copied into the text boxes in frmLogin_Load.
    ''' </summary>
    Public Sub New(ByVal strCurInstance As String, ByVal strCurUser As String)
        InitializeComponent()
        strInstance = strCurInstance
        strUser = strCurUser
    End Sub

    Public Event CreatedTask(ByVal tk As Sync.Data.Task)

    ''' <summary>
    ''' Requires a prior successful login, since frmMain.CurrentCorreoPlus must be non-Nothing to
    ''' read RemoteURL; credentials come from the text boxes and the path from strFolder.
    ''' </summary>
    Public Sub CreateTask()
        task = New Sync.Data.Task
        task.Name = "CorreoPlus"
        task.LocalPath = strFolder

        task.Hosting = New InfoHosting(txUsuario.Text, txPass.Text, frmMain.CurrentCorreoPlus.RemoteURL, InfoHosting.ProtocolType.WebDav)

        'Default options
        task.AllwaysAskUser = False
        task.WhenLocalNewFiles = Sync.Data.Task.AccionFile.Dothing
        task.WhenLocalLackFiles = Sync.Data.Task.AccionFile.Dothing
        task.WhenRemoteNewFiles = Sync.Data.Task.AccionFile.Dothing
        task.WhenRemoteLackFiles = Sync.Data.Task.AccionFile.Anything
        task.WhenExistsFile = Sync.Data.Task.AccionExists.Local
        task.ExploreSubFolders = True
        task.AddFolders = True
        task.DelFolders = True
        task.WhenDelFolders = Sync.Data.Task.AccionFile.Dothing
        task.ExcludeHidenFiles = True
        task.ExcludeSystemFiles = True
        task.ExcludeLinksFiles = True
        ' Pipe-separated list of excluded extensions.
        task.ExludeFiles = "db|tmp"
        task.Log = Sync.Data.Task.LogType.Resumido

        ' Handlers receive the finished task; the form keeps its own reference too.
        RaiseEvent CreatedTask(task)
    End Sub

    Private strUser As String
    Private strInstance As String

    Private Sub buOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buOK.Click
        UiUtils.UiUtils.SetCursorWait()
        Dim objCurrentCorreoPlus As InfoCorreoPlus = frmMain.CurrentCorreoPlus
        ' A failed lookup yields Nothing or an empty RemoteURL, which both count as an
        ' unidentified user.
        objCurrentCorreoPlus = XmlRpc.GetCorreoPlusConfig(txUsuario.Text, txPass.Text, txInstance.Text)
        If (objCurrentCorreoPlus Is Nothing) OrElse (objCurrentCorreoPlus.RemoteURL = Nothing) Then
            MsgBox("Usuario no identificado.", MsgBoxStyle.Critical)
            objCurrentCorreoPlus = Nothing
        Else
            'Si tengo permisos de descarga de archivos, continuamos
            If (objCurrentCorreoPlus.EnabledApss.Count > 0) AndAlso (objCurrentCorreoPlus.EnabledApss.ContainsKey("files")) Then
                ' Credentials are persisted only after the permission check passes.
                Utils.UpdateRegistry(txUsuario.Text, txPass.Text, True, True, txInstance.Text, 5, False)
                strFolder = strFolderBase
                Dim count As Integer = 0
                ' Picks the first free name: if CorreoPlus and CorreoPlus_1 exist, count ends at 2
                ' and CorreoPlus_2 is created.
                Do While IO.Directory.Exists(strFolder)
                    count += 1
                    strFolder = strFolderBase & "_" & count
                Loop
                IO.Directory.CreateDirectory(strFolder)
                bCreatedDir = True
                ' Keeps the label's suffix in step with the folder actually created.
                If count > 0 Then lblCarpeta.Text &= "_" & count
                pnLogin.Visible = False
                pnLoginOK.Visible = True
                bBeSure = True
            Else
                MsgBox("El usuario no tiene permiso para utilizar los archivos del Correo Plus", MsgBoxStyle.Exclamation)
                objCurrentCorreoPlus = Nothing
            End If
        End If
        ' Assigned in every branch, so a failed attempt also clears any previous configuration.
        frmMain.CurrentCorreoPlus = objCurrentCorreoPlus
        bIgnoreClose = True
        UiUtils.UiUtils.SetCursorDefault()
    End Sub

    Private Sub frmLogin_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If bBeSure Then
            ' Yes builds the task, No ends the whole process via End, Cancel keeps the form open,
            ' and any other result closes it without a task.
            Select Case MsgBox("¿Quieres que tu cuenta sincronice con la carpeta sugerida?", _
                               MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question)
                Case MsgBoxResult.Yes
                    CreateTask()
                Case MsgBoxResult.No
                    End
                Case MsgBoxResult.Cancel
                    'No cerramos la ventana
                    e.Cancel = True
                Case Else
                    'Do nothing
            End Select
        Else
            ' Without a pending confirmation, a task is created only when DialogResult is OK, as
            ' set by buFolderOpen_Click.
            If MyClass.DialogResult = Windows.Forms.DialogResult.OK Then CreateTask()
        End If
    End Sub

    Private Sub frmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ApplyConfigXAML()

        txInstance.Text = strInstance
        txUsuario.Text = strUser

        ' Attached by hand because these handlers take WPF event-argument types.
        AddHandler txUsuario.KeyUp, AddressOf txUsuario_KeyUp
        AddHandler txUsuario.MouseUp, AddressOf txUsuario_MouseUp

        AddHandler txInstance.KeyUp, AddressOf txInstance_KeyUp
        AddHandler txInstance.MouseUp, AddressOf txInstance_MouseUp
    End Sub

    Private Sub ApplyConfigXAML()
        txUsuario.CornerRadious = 5
        txPass.IsPassword = True
        txPass.CornerRadious = 5
        ' Pressing Enter in the password box runs the same logic as the OK button.
        AddHandler txPass.EnterDown, AddressOf EnterDown

    End Sub

    Private Sub EnterDown()
        buOK_Click(Nothing, Nothing)
    End Sub

    Private Sub buFolderOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buFolderOpen.ClickButtonArea
        Process.Start(strFolder)
        bBeSure = False
        ' Setting DialogResult closes the form; because bBeSure is now False, FormClosing creates
        ' the task without asking.
        MyClass.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub buFolderMod_Click(sender As System.Object, e As System.EventArgs) Handles buFolderMod.Click
        Dim folderDlg As System.Windows.Forms.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        folderDlg.SelectedPath = strFolder
        If folderDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If strFolder <> folderDlg.SelectedPath Then
                If bCreatedDir Then
                    Try
                        ' UBound of -1 means no files; if subdirectories remain, Delete throws and
                        ' the error is swallowed, leaving the folder.
                        If UBound(IO.Directory.GetFiles(strFolder)) = -1 Then
                            IO.Directory.Delete(strFolder)
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If
            strFolder = folderDlg.SelectedPath
            ' The user-chosen folder is never deleted by this form.
            bCreatedDir = False
            lblCarpeta.Text = UiUtils.UiUtils.FriendlyLocalPath(strFolder)
        End If
    End Sub

    Private Sub buFolderOpen_Click(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles buFolderOpen.ClickButtonArea

    End Sub

    Private Sub txUsuario_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ReviewInstance()
    End Sub

    Private Sub txUsuario_KeyUp(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        ReviewInstance()
    End Sub

    Private Sub txInstance_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ReviewInstance(bSetDomain:=False)
    End Sub

    Private Sub txInstance_KeyUp(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        ReviewInstance(bSetDomain:=False)
    End Sub

    Private Sub ReviewInstance(Optional bSetDomain As Boolean = True)
        Dim strUserString As String = txUsuario.Text
        ' Default label when either box is empty.
        Dim strInstance As String = "CORREO PLUS"
        If bSetDomain AndAlso (strUserString <> Nothing) AndAlso (strUserString.IndexOf("@") > -1) Then
            txInstance.Text = (strUserString.Split("@"c))(1)
        End If

        If (strUserString <> Nothing) AndAlso (txInstance.Text <> Nothing) Then
            strInstance = IIf(strUserString.EndsWith("@" & txInstance.Text.Trim), "CORREO PLUS", "CLOUD SUITE")
        End If
        lblCS.Text = strInstance

    End Sub

End Class
