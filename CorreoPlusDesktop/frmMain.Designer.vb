<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.niMain = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.tmSync = New System.Windows.Forms.Timer(Me.components)
        Me.buSync = New System.Windows.Forms.Button
        Me.buCancel = New System.Windows.Forms.Button
        Me.buDel = New System.Windows.Forms.Button
        Me.lvTasks = New System.Windows.Forms.ListView
        Me.chName = New System.Windows.Forms.ColumnHeader
        Me.chLocalPath = New System.Windows.Forms.ColumnHeader
        Me.chState = New System.Windows.Forms.ColumnHeader
        Me.chEnd = New System.Windows.Forms.ColumnHeader
        Me.lvLog = New System.Windows.Forms.ListView
        Me.chLog = New System.Windows.Forms.ColumnHeader
        Me.pbProgress = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'niMain
        '
        Me.niMain.BalloonTipTitle = "Correo Plus Desktop"
        Me.niMain.Text = "Correo Plus Desktop"
        Me.niMain.Visible = True
        '
        'buSync
        '
        Me.buSync.Location = New System.Drawing.Point(12, 12)
        Me.buSync.Name = "buSync"
        Me.buSync.Size = New System.Drawing.Size(100, 25)
        Me.buSync.TabIndex = 0
        Me.buSync.Text = "Sincronizar"
        '
        'buCancel
        '
        Me.buCancel.Location = New System.Drawing.Point(118, 12)
        Me.buCancel.Name = "buCancel"
        Me.buCancel.Size = New System.Drawing.Size(100, 25)
        Me.buCancel.TabIndex = 1
        Me.buCancel.Text = "Cancelar"
        '
        'buDel
        '
        Me.buDel.Location = New System.Drawing.Point(224, 12)
        Me.buDel.Name = "buDel"
        Me.buDel.Size = New System.Drawing.Size(100, 25)
        Me.buDel.TabIndex = 2
        Me.buDel.Text = "Eliminar"
        '
        'lvTasks
        '
        Me.lvTasks.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chLocalPath, Me.chState, Me.chEnd})
        Me.lvTasks.FullRowSelect = True
        Me.lvTasks.HideSelection = False
        Me.lvTasks.Location = New System.Drawing.Point(12, 43)
        Me.lvTasks.MultiSelect = False
        Me.lvTasks.Name = "lvTasks"
        Me.lvTasks.Size = New System.Drawing.Size(560, 150)
        Me.lvTasks.TabIndex = 3
        Me.lvTasks.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Name = "chName"
        Me.chName.Text = "Tarea"
        Me.chName.Width = 100
        '
        'chLocalPath
        '
        Me.chLocalPath.Name = "chLocalPath"
        Me.chLocalPath.Text = "Carpeta local"
        Me.chLocalPath.Width = 200
        '
        'chState
        '
        Me.chState.Name = "chState"
        Me.chState.Text = "Estado"
        Me.chState.Width = 120
        '
        'chEnd
        '
        Me.chEnd.Name = "chEnd"
        Me.chEnd.Text = "Fin"
        Me.chEnd.Width = 130
        '
        'lvLog
        '
        Me.lvLog.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chLog})
        Me.lvLog.Location = New System.Drawing.Point(12, 199)
        Me.lvLog.Name = "lvLog"
        Me.lvLog.Size = New System.Drawing.Size(560, 150)
        Me.lvLog.TabIndex = 4
        Me.lvLog.View = System.Windows.Forms.View.Details
        '
        'chLog
        '
        Me.chLog.Text = "Registro"
        Me.chLog.Width = 540
        '
        'pbProgress
        '
        Me.pbProgress.Location = New System.Drawing.Point(12, 355)
        Me.pbProgress.Name = "pbProgress"
        Me.pbProgress.Size = New System.Drawing.Size(560, 15)
        Me.pbProgress.TabIndex = 5
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 382)
        Me.Controls.Add(Me.buSync)
        Me.Controls.Add(Me.buCancel)
        Me.Controls.Add(Me.buDel)
        Me.Controls.Add(Me.lvTasks)
        Me.Controls.Add(Me.lvLog)
        Me.Controls.Add(Me.pbProgress)
        Me.Name = "frmMain"
        Me.Text = "Correo Plus Desktop"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents niMain As System.Windows.Forms.NotifyIcon
    Friend WithEvents tmSync As System.Windows.Forms.Timer
    Friend WithEvents buSync As System.Windows.Forms.Button
    Friend WithEvents buCancel As System.Windows.Forms.Button
    Friend WithEvents buDel As System.Windows.Forms.Button
    Friend WithEvents lvTasks As System.Windows.Forms.ListView
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chLocalPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents chState As System.Windows.Forms.ColumnHeader
    Friend WithEvents chEnd As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvLog As System.Windows.Forms.ListView
    Friend WithEvents chLog As System.Windows.Forms.ColumnHeader
    Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar
End Class
