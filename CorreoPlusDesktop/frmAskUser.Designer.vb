<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAskUser
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAskUser))
        Me.pnReplaceFiles = New System.Windows.Forms.Panel()
        Me.buNoReplace = New System.Windows.Forms.Button()
        Me.buYesReplaceAll = New System.Windows.Forms.Button()
        Me.pbLocalReplace = New System.Windows.Forms.PictureBox()
        Me.lblLocalReplace = New System.Windows.Forms.Label()
        Me.lblFTPReplace = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblReplace = New System.Windows.Forms.Label()
        Me.pbWichWorldFTP = New System.Windows.Forms.PictureBox()
        Me.buNoReplaceAll = New System.Windows.Forms.Button()
        Me.buYesReplace = New System.Windows.Forms.Button()
        Me.pbFTPReplace = New System.Windows.Forms.PictureBox()
        Me.buYesAdd = New System.Windows.Forms.Button()
        Me.buNoAdd = New System.Windows.Forms.Button()
        Me.pbNewWorldFTP = New System.Windows.Forms.PictureBox()
        Me.lblAdd = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblLocalAdd = New System.Windows.Forms.Label()
        Me.pbLocalAdd = New System.Windows.Forms.PictureBox()
        Me.pnAddFiles = New System.Windows.Forms.Panel()
        Me.buYesAddAll = New System.Windows.Forms.Button()
        Me.buNoAddAll = New System.Windows.Forms.Button()
        Me.pbNew = New System.Windows.Forms.PictureBox()
        Me.pnRemoveFiles = New System.Windows.Forms.Panel()
        Me.buYesDelAll = New System.Windows.Forms.Button()
        Me.buNoDelAll = New System.Windows.Forms.Button()
        Me.pbDel = New System.Windows.Forms.PictureBox()
        Me.lblFileDel = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblDel = New System.Windows.Forms.Label()
        Me.pbDelWorldFTP = New System.Windows.Forms.PictureBox()
        Me.buNoDel = New System.Windows.Forms.Button()
        Me.buYesDel = New System.Windows.Forms.Button()
        Me.pbFTPDel = New System.Windows.Forms.PictureBox()
        Me.pbWorldFTP = New System.Windows.Forms.PictureBox()
        Me.pnReplaceFiles.SuspendLayout()
        CType(Me.pbLocalReplace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbWichWorldFTP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbFTPReplace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbNewWorldFTP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbLocalAdd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnAddFiles.SuspendLayout()
        CType(Me.pbNew, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnRemoveFiles.SuspendLayout()
        CType(Me.pbDel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbDelWorldFTP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbFTPDel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbWorldFTP, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnReplaceFiles
        '
        Me.pnReplaceFiles.BackColor = System.Drawing.Color.Transparent
        Me.pnReplaceFiles.Controls.Add(Me.buNoReplace)
        Me.pnReplaceFiles.Controls.Add(Me.buYesReplaceAll)
        Me.pnReplaceFiles.Controls.Add(Me.pbLocalReplace)
        Me.pnReplaceFiles.Controls.Add(Me.lblLocalReplace)
        Me.pnReplaceFiles.Controls.Add(Me.lblFTPReplace)
        Me.pnReplaceFiles.Controls.Add(Me.Label3)
        Me.pnReplaceFiles.Controls.Add(Me.Label2)
        Me.pnReplaceFiles.Controls.Add(Me.lblReplace)
        Me.pnReplaceFiles.Controls.Add(Me.pbWichWorldFTP)
        Me.pnReplaceFiles.Controls.Add(Me.buNoReplaceAll)
        Me.pnReplaceFiles.Controls.Add(Me.buYesReplace)
        Me.pnReplaceFiles.Controls.Add(Me.pbFTPReplace)
        Me.pnReplaceFiles.Location = New System.Drawing.Point(0, 0)
        Me.pnReplaceFiles.Name = "pnReplaceFiles"
        Me.pnReplaceFiles.Size = New System.Drawing.Size(419, 230)
        Me.pnReplaceFiles.TabIndex = 1
        Me.pnReplaceFiles.Visible = False
        '
        'buNoReplace
        '
        Me.buNoReplace.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buNoReplace.BackColor = System.Drawing.Color.Transparent
        Me.buNoReplace.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buNoReplace.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buNoReplace.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.buNoReplace.Location = New System.Drawing.Point(233, 195)
        Me.buNoReplace.Name = "buNoReplace"
        Me.buNoReplace.Size = New System.Drawing.Size(79, 23)
        Me.buNoReplace.TabIndex = 25
        Me.buNoReplace.Text = "&No"
        Me.buNoReplace.UseVisualStyleBackColor = False
        '
        'buYesReplaceAll
        '
        Me.buYesReplaceAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buYesReplaceAll.BackColor = System.Drawing.Color.Transparent
        Me.buYesReplaceAll.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buYesReplaceAll.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.buYesReplaceAll.Location = New System.Drawing.Point(138, 195)
        Me.buYesReplaceAll.Name = "buYesReplaceAll"
        Me.buYesReplaceAll.Size = New System.Drawing.Size(79, 23)
        Me.buYesReplaceAll.TabIndex = 24
        Me.buYesReplaceAll.Text = "Sí &a todo"
        Me.buYesReplaceAll.UseVisualStyleBackColor = False
        '
        'pbLocalReplace
        '
        Me.pbLocalReplace.Location = New System.Drawing.Point(94, 146)
        Me.pbLocalReplace.Name = "pbLocalReplace"
        Me.pbLocalReplace.Size = New System.Drawing.Size(53, 46)
        Me.pbLocalReplace.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbLocalReplace.TabIndex = 23
        Me.pbLocalReplace.TabStop = False
        '
        'lblLocalReplace
        '
        Me.lblLocalReplace.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblLocalReplace.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.lblLocalReplace.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblLocalReplace.Location = New System.Drawing.Point(148, 146)
        Me.lblLocalReplace.Name = "lblLocalReplace"
        Me.lblLocalReplace.Size = New System.Drawing.Size(259, 46)
        Me.lblLocalReplace.TabIndex = 20
        Me.lblLocalReplace.Text = "Archivo local"
        '
        'lblFTPReplace
        '
        Me.lblFTPReplace.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblFTPReplace.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.lblFTPReplace.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFTPReplace.Location = New System.Drawing.Point(148, 71)
        Me.lblFTPReplace.Name = "lblFTPReplace"
        Me.lblFTPReplace.Size = New System.Drawing.Size(259, 46)
        Me.lblFTPReplace.TabIndex = 19
        Me.lblFTPReplace.Text = "Archivo remoto"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.Label3.Location = New System.Drawing.Point(80, 125)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(216, 13)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "con el archivo existente en la carpeta local?"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.Label2.Location = New System.Drawing.Point(80, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(310, 13)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "¿Deseas reemplazar el archivo existente en el servidor remoto?"
        '
        'lblReplace
        '
        Me.lblReplace.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblReplace.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.lblReplace.Location = New System.Drawing.Point(80, 17)
        Me.lblReplace.Name = "lblReplace"
        Me.lblReplace.Size = New System.Drawing.Size(327, 33)
        Me.lblReplace.TabIndex = 16
        Me.lblReplace.Text = "En el servidor remoto ya existe un archivo con el nombre #nombre del fichero#."
        '
        'pbWichWorldFTP
        '
        Me.pbWichWorldFTP.Image = Global.CorreoPlusDesktop.My.Resources.Resources.TransferFilesFTP
        Me.pbWichWorldFTP.Location = New System.Drawing.Point(21, 17)
        Me.pbWichWorldFTP.Name = "pbWichWorldFTP"
        Me.pbWichWorldFTP.Size = New System.Drawing.Size(32, 33)
        Me.pbWichWorldFTP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbWichWorldFTP.TabIndex = 15
        Me.pbWichWorldFTP.TabStop = False
        '
        'buNoReplaceAll
        '
        Me.buNoReplaceAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buNoReplaceAll.BackColor = System.Drawing.Color.Transparent
        Me.buNoReplaceAll.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buNoReplaceAll.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buNoReplaceAll.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.buNoReplaceAll.Location = New System.Drawing.Point(328, 195)
        Me.buNoReplaceAll.Name = "buNoReplaceAll"
        Me.buNoReplaceAll.Size = New System.Drawing.Size(79, 23)
        Me.buNoReplaceAll.TabIndex = 14
        Me.buNoReplaceAll.Text = "No a &todo"
        Me.buNoReplaceAll.UseVisualStyleBackColor = False
        '
        'buYesReplace
        '
        Me.buYesReplace.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buYesReplace.BackColor = System.Drawing.Color.Transparent
        Me.buYesReplace.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buYesReplace.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.buYesReplace.Location = New System.Drawing.Point(43, 195)
        Me.buYesReplace.Name = "buYesReplace"
        Me.buYesReplace.Size = New System.Drawing.Size(79, 23)
        Me.buYesReplace.TabIndex = 13
        Me.buYesReplace.Text = "&Sí"
        Me.buYesReplace.UseVisualStyleBackColor = False
        '
        'pbFTPReplace
        '
        Me.pbFTPReplace.Location = New System.Drawing.Point(94, 71)
        Me.pbFTPReplace.Name = "pbFTPReplace"
        Me.pbFTPReplace.Size = New System.Drawing.Size(53, 46)
        Me.pbFTPReplace.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbFTPReplace.TabIndex = 22
        Me.pbFTPReplace.TabStop = False
        '
        'buYesAdd
        '
        Me.buYesAdd.BackColor = System.Drawing.Color.Transparent
        Me.buYesAdd.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buYesAdd.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.buYesAdd.Location = New System.Drawing.Point(43, 125)
        Me.buYesAdd.Name = "buYesAdd"
        Me.buYesAdd.Size = New System.Drawing.Size(79, 23)
        Me.buYesAdd.TabIndex = 13
        Me.buYesAdd.Text = "&Sí"
        Me.buYesAdd.UseVisualStyleBackColor = False
        '
        'buNoAdd
        '
        Me.buNoAdd.BackColor = System.Drawing.Color.Transparent
        Me.buNoAdd.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buNoAdd.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buNoAdd.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.buNoAdd.Location = New System.Drawing.Point(233, 125)
        Me.buNoAdd.Name = "buNoAdd"
        Me.buNoAdd.Size = New System.Drawing.Size(79, 23)
        Me.buNoAdd.TabIndex = 14
        Me.buNoAdd.Text = "&No"
        Me.buNoAdd.UseVisualStyleBackColor = False
        '
        'pbNewWorldFTP
        '
        Me.pbNewWorldFTP.Image = Global.CorreoPlusDesktop.My.Resources.Resources.TransferFilesFTP
        Me.pbNewWorldFTP.Location = New System.Drawing.Point(21, 17)
        Me.pbNewWorldFTP.Name = "pbNewWorldFTP"
        Me.pbNewWorldFTP.Size = New System.Drawing.Size(32, 33)
        Me.pbNewWorldFTP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbNewWorldFTP.TabIndex = 15
        Me.pbNewWorldFTP.TabStop = False
        '
        'lblAdd
        '
        Me.lblAdd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblAdd.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.lblAdd.Location = New System.Drawing.Point(80, 17)
        Me.lblAdd.Name = "lblAdd"
        Me.lblAdd.Size = New System.Drawing.Size(327, 33)
        Me.lblAdd.TabIndex = 16
        Me.lblAdd.Text = "En el servidor remoto no existe un archivo con el nombre #nombre del fichero#."
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.Label7.Location = New System.Drawing.Point(80, 50)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(280, 13)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "¿Deseas crear en el servidor remoto el siguiente archivo?"
        '
        'lblLocalAdd
        '
        Me.lblLocalAdd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblLocalAdd.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.lblLocalAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblLocalAdd.Location = New System.Drawing.Point(148, 71)
        Me.lblLocalAdd.Name = "lblLocalAdd"
        Me.lblLocalAdd.Size = New System.Drawing.Size(259, 46)
        Me.lblLocalAdd.TabIndex = 20
        Me.lblLocalAdd.Text = "Archivo local"
        '
        'pbLocalAdd
        '
        Me.pbLocalAdd.Location = New System.Drawing.Point(94, 71)
        Me.pbLocalAdd.Name = "pbLocalAdd"
        Me.pbLocalAdd.Size = New System.Drawing.Size(53, 46)
        Me.pbLocalAdd.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbLocalAdd.TabIndex = 23
        Me.pbLocalAdd.TabStop = False
        '
        'pnAddFiles
        '
        Me.pnAddFiles.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnAddFiles.Controls.Add(Me.buYesAddAll)
        Me.pnAddFiles.Controls.Add(Me.buNoAddAll)
        Me.pnAddFiles.Controls.Add(Me.pbNew)
        Me.pnAddFiles.Controls.Add(Me.pbLocalAdd)
        Me.pnAddFiles.Controls.Add(Me.lblLocalAdd)
        Me.pnAddFiles.Controls.Add(Me.Label7)
        Me.pnAddFiles.Controls.Add(Me.lblAdd)
        Me.pnAddFiles.Controls.Add(Me.pbNewWorldFTP)
        Me.pnAddFiles.Controls.Add(Me.buNoAdd)
        Me.pnAddFiles.Controls.Add(Me.buYesAdd)
        Me.pnAddFiles.Location = New System.Drawing.Point(0, 0)
        Me.pnAddFiles.Name = "pnAddFiles"
        Me.pnAddFiles.Size = New System.Drawing.Size(419, 159)
        Me.pnAddFiles.TabIndex = 2
        Me.pnAddFiles.Visible = False
        '
        'buYesAddAll
        '
        Me.buYesAddAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buYesAddAll.BackColor = System.Drawing.Color.Transparent
        Me.buYesAddAll.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buYesAddAll.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.buYesAddAll.Location = New System.Drawing.Point(138, 125)
        Me.buYesAddAll.Name = "buYesAddAll"
        Me.buYesAddAll.Size = New System.Drawing.Size(79, 23)
        Me.buYesAddAll.TabIndex = 26
        Me.buYesAddAll.Text = "Sí &a todo"
        Me.buYesAddAll.UseVisualStyleBackColor = False
        '
        'buNoAddAll
        '
        Me.buNoAddAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buNoAddAll.BackColor = System.Drawing.Color.Transparent
        Me.buNoAddAll.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buNoAddAll.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buNoAddAll.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.buNoAddAll.Location = New System.Drawing.Point(328, 125)
        Me.buNoAddAll.Name = "buNoAddAll"
        Me.buNoAddAll.Size = New System.Drawing.Size(79, 23)
        Me.buNoAddAll.TabIndex = 25
        Me.buNoAddAll.Text = "No a &todo"
        Me.buNoAddAll.UseVisualStyleBackColor = False
        '
        'pbNew
        '
        Me.pbNew.Image = Global.CorreoPlusDesktop.My.Resources.Resources.Add
        Me.pbNew.Location = New System.Drawing.Point(94, 71)
        Me.pbNew.Name = "pbNew"
        Me.pbNew.Size = New System.Drawing.Size(13, 13)
        Me.pbNew.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbNew.TabIndex = 24
        Me.pbNew.TabStop = False
        '
        'pnRemoveFiles
        '
        Me.pnRemoveFiles.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnRemoveFiles.Controls.Add(Me.buYesDelAll)
        Me.pnRemoveFiles.Controls.Add(Me.buNoDelAll)
        Me.pnRemoveFiles.Controls.Add(Me.pbDel)
        Me.pnRemoveFiles.Controls.Add(Me.lblFileDel)
        Me.pnRemoveFiles.Controls.Add(Me.Label10)
        Me.pnRemoveFiles.Controls.Add(Me.lblDel)
        Me.pnRemoveFiles.Controls.Add(Me.pbDelWorldFTP)
        Me.pnRemoveFiles.Controls.Add(Me.buNoDel)
        Me.pnRemoveFiles.Controls.Add(Me.buYesDel)
        Me.pnRemoveFiles.Controls.Add(Me.pbFTPDel)
        Me.pnRemoveFiles.Location = New System.Drawing.Point(0, 0)
        Me.pnRemoveFiles.Name = "pnRemoveFiles"
        Me.pnRemoveFiles.Size = New System.Drawing.Size(419, 159)
        Me.pnRemoveFiles.TabIndex = 3
        Me.pnRemoveFiles.Visible = False
        '
        'buYesDelAll
        '
        Me.buYesDelAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buYesDelAll.BackColor = System.Drawing.Color.Transparent
        Me.buYesDelAll.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buYesDelAll.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.buYesDelAll.Location = New System.Drawing.Point(138, 125)
        Me.buYesDelAll.Name = "buYesDelAll"
        Me.buYesDelAll.Size = New System.Drawing.Size(79, 23)
        Me.buYesDelAll.TabIndex = 27
        Me.buYesDelAll.Text = "Sí &a todo"
        Me.buYesDelAll.UseVisualStyleBackColor = False
        '
        'buNoDelAll
        '
        Me.buNoDelAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buNoDelAll.BackColor = System.Drawing.Color.Transparent
        Me.buNoDelAll.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buNoDelAll.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buNoDelAll.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.buNoDelAll.Location = New System.Drawing.Point(328, 125)
        Me.buNoDelAll.Name = "buNoDelAll"
        Me.buNoDelAll.Size = New System.Drawing.Size(79, 23)
        Me.buNoDelAll.TabIndex = 26
        Me.buNoDelAll.Text = "No a &todo"
        Me.buNoDelAll.UseVisualStyleBackColor = False
        '
        'pbDel
        '
        Me.pbDel.BackColor = System.Drawing.Color.Transparent
        Me.pbDel.Image = CType(resources.GetObject("pbDel.Image"),System.Drawing.Image)
        Me.pbDel.Location = New System.Drawing.Point(94, 71)
        Me.pbDel.Name = "pbDel"
        Me.pbDel.Size = New System.Drawing.Size(13, 14)
        Me.pbDel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbDel.TabIndex = 25
        Me.pbDel.TabStop = False
        '
        'lblFileDel
        '
        Me.lblFileDel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblFileDel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.lblFileDel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFileDel.Location = New System.Drawing.Point(146, 71)
        Me.lblFileDel.Name = "lblFileDel"
        Me.lblFileDel.Size = New System.Drawing.Size(261, 46)
        Me.lblFileDel.TabIndex = 19
        Me.lblFileDel.Text = "Archivo remoto"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.Label10.Location = New System.Drawing.Point(80, 50)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(293, 13)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "¿Deseas eliminar el archivo existente en el servidor remoto?"
        '
        'lblDel
        '
        Me.lblDel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblDel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.lblDel.Location = New System.Drawing.Point(80, 17)
        Me.lblDel.Name = "lblDel"
        Me.lblDel.Size = New System.Drawing.Size(327, 33)
        Me.lblDel.TabIndex = 16
        Me.lblDel.Text = "En la carpeta local no existe un archivo con el nombre #nombre del fichero#."
        '
        'pbDelWorldFTP
        '
        Me.pbDelWorldFTP.Image = Global.CorreoPlusDesktop.My.Resources.Resources.TransferFilesFTP
        Me.pbDelWorldFTP.Location = New System.Drawing.Point(21, 17)
        Me.pbDelWorldFTP.Name = "pbDelWorldFTP"
        Me.pbDelWorldFTP.Size = New System.Drawing.Size(32, 33)
        Me.pbDelWorldFTP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbDelWorldFTP.TabIndex = 15
        Me.pbDelWorldFTP.TabStop = False
        '
        'buNoDel
        '
        Me.buNoDel.BackColor = System.Drawing.Color.Transparent
        Me.buNoDel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buNoDel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buNoDel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.buNoDel.Location = New System.Drawing.Point(233, 125)
        Me.buNoDel.Name = "buNoDel"
        Me.buNoDel.Size = New System.Drawing.Size(79, 23)
        Me.buNoDel.TabIndex = 14
        Me.buNoDel.Text = "&No"
        Me.buNoDel.UseVisualStyleBackColor = False
        '
        'buYesDel
        '
        Me.buYesDel.BackColor = System.Drawing.Color.Transparent
        Me.buYesDel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.buYesDel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(102,Byte),Integer), CType(CType(124,Byte),Integer), CType(CType(114,Byte),Integer))
        Me.buYesDel.Location = New System.Drawing.Point(43, 125)
        Me.buYesDel.Name = "buYesDel"
        Me.buYesDel.Size = New System.Drawing.Size(79, 23)
        Me.buYesDel.TabIndex = 13
        Me.buYesDel.Text = "&Sí"
        Me.buYesDel.UseVisualStyleBackColor = False
        '
        'pbFTPDel
        '
        Me.pbFTPDel.Location = New System.Drawing.Point(94, 71)
        Me.pbFTPDel.Name = "pbFTPDel"
        Me.pbFTPDel.Size = New System.Drawing.Size(32, 32)
        Me.pbFTPDel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbFTPDel.TabIndex = 22
        Me.pbFTPDel.TabStop = False
        '
        'pbWorldFTP
        '
        Me.pbWorldFTP.BackColor = System.Drawing.Color.Red
        Me.pbWorldFTP.Image = Global.CorreoPlusDesktop.My.Resources.Resources.WorldFtp
        Me.pbWorldFTP.Location = New System.Drawing.Point(203, 109)
        Me.pbWorldFTP.Name = "pbWorldFTP"
        Me.pbWorldFTP.Size = New System.Drawing.Size(13, 12)
        Me.pbWorldFTP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbWorldFTP.TabIndex = 22
        Me.pbWorldFTP.TabStop = False
        Me.pbWorldFTP.Visible = False
        '
        'frmAskUser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(419, 230)
        Me.Controls.Add(Me.pbWorldFTP)
        Me.Controls.Add(Me.pnRemoveFiles)
        Me.Controls.Add(Me.pnAddFiles)
        Me.Controls.Add(Me.pnReplaceFiles)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAskUser"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmAskUser"
        Me.TopMost = True
        Me.pnReplaceFiles.ResumeLayout(false)
        Me.pnReplaceFiles.PerformLayout
        CType(Me.pbLocalReplace,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.pbWichWorldFTP,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.pbFTPReplace,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.pbNewWorldFTP,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.pbLocalAdd,System.ComponentModel.ISupportInitialize).EndInit
        Me.pnAddFiles.ResumeLayout(false)
        Me.pnAddFiles.PerformLayout
        CType(Me.pbNew,System.ComponentModel.ISupportInitialize).EndInit
        Me.pnRemoveFiles.ResumeLayout(false)
        Me.pnRemoveFiles.PerformLayout
        CType(Me.pbDel,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.pbDelWorldFTP,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.pbFTPDel,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.pbWorldFTP,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents pnReplaceFiles As System.Windows.Forms.Panel
    Friend WithEvents buNoReplaceAll As System.Windows.Forms.Button
    Friend WithEvents buYesReplace As System.Windows.Forms.Button
    Friend WithEvents pbWichWorldFTP As System.Windows.Forms.PictureBox
    Friend WithEvents lblReplace As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblLocalReplace As System.Windows.Forms.Label
    Friend WithEvents lblFTPReplace As System.Windows.Forms.Label
    Friend WithEvents pbLocalReplace As System.Windows.Forms.PictureBox
    Friend WithEvents pbFTPReplace As System.Windows.Forms.PictureBox
    Friend WithEvents buYesAdd As System.Windows.Forms.Button
    Friend WithEvents buNoAdd As System.Windows.Forms.Button
    Friend WithEvents pbNewWorldFTP As System.Windows.Forms.PictureBox
    Friend WithEvents lblAdd As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblLocalAdd As System.Windows.Forms.Label
    Friend WithEvents pbLocalAdd As System.Windows.Forms.PictureBox
    Friend WithEvents pnAddFiles As System.Windows.Forms.Panel
    Friend WithEvents pnRemoveFiles As System.Windows.Forms.Panel
    Friend WithEvents lblFileDel As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblDel As System.Windows.Forms.Label
    Friend WithEvents pbDelWorldFTP As System.Windows.Forms.PictureBox
    Friend WithEvents buNoDel As System.Windows.Forms.Button
    Friend WithEvents buYesDel As System.Windows.Forms.Button
    Friend WithEvents pbFTPDel As System.Windows.Forms.PictureBox
    Friend WithEvents pbNew As System.Windows.Forms.PictureBox
    Friend WithEvents pbDel As System.Windows.Forms.PictureBox
    Friend WithEvents pbWorldFTP As System.Windows.Forms.PictureBox
    Friend WithEvents buNoReplace As System.Windows.Forms.Button
    Friend WithEvents buYesReplaceAll As System.Windows.Forms.Button
    Friend WithEvents buYesAddAll As System.Windows.Forms.Button
    Friend WithEvents buNoAddAll As System.Windows.Forms.Button
    Friend WithEvents buYesDelAll As System.Windows.Forms.Button
    Friend WithEvents buNoDelAll As System.Windows.Forms.Button
End Class
