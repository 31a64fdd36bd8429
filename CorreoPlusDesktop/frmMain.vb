Imports Sync.Data
Imports Sync.Utils
Imports Sync.Configuration.Executing
Imports CorreoPlusDesktop.UiUtils.UiUtils

''' <summary>
''' Ventana principal: conecta la cuenta, lista sus tareas y encola sus sincronizaciones en Tasks.xml,
''' de una en una.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Cuenta conectada; frmLogin la lee y la escribe.
    ''' </summary>
    Public Shared Property CurrentCorreoPlus As InfoCorreoPlus

    ''' <summary>
    ''' Tarea de cada fila de lvTasks, con el mismo índice.
    ''' </summary>
    Private arrTasks As New List(Of Task)
    Private vRunning As Value

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        niMain.Icon = Icon
        Syncronize.ListViewLog = lvLog
        Syncronize.BarProgress = pbProgress
        Syncronize.FormMain = Me
        AddHandler Syncronize.SyncronizationEnded, AddressOf SyncronizationEnded

        Dim strUser As String = Nothing, strPassword As String = Nothing, strInstance As String = Nothing
        Dim bAutoConnect As Boolean, iInterval As Integer
        Utils.ReadRegistry(strUser, strPassword, bAutoConnect, False, strInstance, iInterval)
        If bAutoConnect Then CurrentCorreoPlus = Sync.XmlRpc.XmlRpc.GetCorreoPlusConfig(strUser, strPassword, strInstance)
        If CurrentCorreoPlus Is Nothing Then ShowLogin(strInstance, strUser)
        If CurrentCorreoPlus Is Nothing Then
            Close()
            Return
        End If

        For Each tk As Task In Sync.Configuration.Tasks.Tasks.Load(CurrentCorreoPlus)
            arrTasks.Add(tk)
            Dim item As ListViewItem = lvTasks.Items.Add(tk.Name)
            item.SubItems.Add(tk.LocalPath)
            item.SubItems.Add("")
            item.SubItems.Add(If(tk.LastSyncEnd = Date.MinValue, "", tk.LastSyncEnd.ToString()))
        Next
        If iInterval > 0 Then
            tmSync.Interval = iInterval * 60000
            tmSync.Start()
        End If
    End Sub

    ''' <summary>
    ''' El login guarda la tarea que crea; va aparte porque sus cajas de texto son WPF.
    ''' </summary>
    Private Sub ShowLogin(ByVal strInstance As String, ByVal strUser As String)
        Using fLogin As New frmLogin(strInstance, strUser)
            AddHandler fLogin.CreatedTask, AddressOf Sync.Configuration.Tasks.Tasks.Save
            fLogin.ShowDialog()
        End Using
    End Sub

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        RemoveHandler Syncronize.SyncronizationEnded, AddressOf SyncronizationEnded
        niMain.Visible = False
    End Sub

    ''' <summary>
    ''' Encola las tareas que no están ya en espera ni en ejecución; cada fila toma la marca de su nueva entrada.
    ''' </summary>
    Private Sub buSync_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buSync.Click, tmSync.Tick
        Dim tskOn As New Tasks()
        For Each item As ListViewItem In lvTasks.Items
            If item.SubItems(2).Text = "En espera" OrElse item.SubItems(2).Text = "En ejecución" Then Continue For
            item.Tag = Guid.NewGuid().ToString()
            tskOn.Add(item.Text, Utils.AccionWithTask.Wait, item.Tag)
            item.SubItems(2).Text = "En espera"
        Next
        RunNext()
    End Sub

    ''' <summary>
    ''' Sin ninguna en ejecución, lanza la primera entrada en espera que tenga fila.
    ''' </summary>
    Private Sub RunNext()
        If vRunning IsNot Nothing OrElse Syncronize.TaskRunning IsNot Nothing Then Return
        For Each entry As Value In New Tasks().Items
            Dim item As ListViewItem = FindRow(entry.Tag)
            If entry.State = Utils.AccionWithTask.Wait AndAlso item IsNot Nothing Then
                vRunning = entry
                ChangeStateItemTask(lvTasks, entry.Tag, Utils.AccionWithTask.Start)
                Syncronize.ExecuteSync(arrTasks(item.Index), entry)
                Return
            End If
        Next
    End Sub

    Private Function FindRow(ByVal strTag As String) As ListViewItem
        For Each item As ListViewItem In lvTasks.Items
            If strTag <> Nothing AndAlso item.Tag = strTag Then Return item
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Llega desde el hilo de la sincronización.
    ''' </summary>
    Private Sub SyncronizationEnded()
        BeginInvoke(New MethodInvoker(AddressOf EndRun))
    End Sub

    Private Sub EndRun()
        Dim tskOn As New Tasks()
        Dim entry As Value = tskOn(vRunning.Name, vRunning.Tag)
        ChangeStateItemTask(lvTasks, vRunning.Tag, If(entry Is Nothing, Utils.AccionWithTask.Finish, entry.State))
        tskOn.Remove(vRunning.Name, vRunning.Tag)
        vRunning = Nothing
        RunNext()
    End Sub

    Private Sub buCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buCancel.Click
        If lvTasks.SelectedItems.Count = 0 OrElse lvTasks.SelectedItems(0).Tag Is Nothing Then Return
        Dim tskOn As New Tasks()
        Dim entry As Value = tskOn(lvTasks.SelectedItems(0).Text, lvTasks.SelectedItems(0).Tag)
        If entry Is Nothing Then Return

        Syncronize.CancelTask(entry)
        ChangeStateItemTask(lvTasks, entry.Tag, Utils.AccionWithTask.Cancel)
        tskOn.Remove(entry.Name, entry.Tag)
        If vRunning IsNot Nothing AndAlso vRunning.Tag = entry.Tag Then
            vRunning = Nothing
            RunNext()
        End If
    End Sub

    Private Sub buDel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buDel.Click
        If lvTasks.SelectedItems.Count = 0 Then Return
        Dim item As ListViewItem = lvTasks.SelectedItems(0)
        buCancel_Click(sender, e)
        Sync.Configuration.Tasks.Tasks.Del(arrTasks(item.Index), CurrentCorreoPlus)
        arrTasks.RemoveAt(item.Index)
        item.Remove()
    End Sub
End Class
