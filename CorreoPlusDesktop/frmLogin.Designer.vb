<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogin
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
        Dim CenterPtTracker7 As CButtonLib.DesignerRectTracker = New CButtonLib.DesignerRectTracker
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogin))
        Dim ColorFillBlend1 As CButtonLib.cBlendItems = New CButtonLib.cBlendItems
        Dim FocusPtTracker8 As CButtonLib.DesignerRectTracker = New CButtonLib.DesignerRectTracker
        Dim CenterPtTracker1 As CButtonLib.DesignerRectTracker = New CButtonLib.DesignerRectTracker
        Dim ColorFillBlend2 As CButtonLib.cBlendItems = New CButtonLib.cBlendItems
        Dim FocusPtTracker2 As CButtonLib.DesignerRectTracker = New CButtonLib.DesignerRectTracker
        Dim CenterPtTracker3 As CButtonLib.DesignerRectTracker = New CButtonLib.DesignerRectTracker
        Dim ColorFillBlend3 As CButtonLib.cBlendItems = New CButtonLib.cBlendItems
        Dim FocusPtTracker4 As CButtonLib.DesignerRectTracker = New CButtonLib.DesignerRectTracker
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
        Me.lSeparator = New Microsoft.VisualBasic.PowerPacks.LineShape
        Me.pnLogin = New System.Windows.Forms.Panel
        Me.buOK = New CButtonLib.CButton
        Me.lblCS = New System.Windows.Forms.Label
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.ehInstance = New System.Windows.Forms.Integration.ElementHost
        Me.txInstance = New CorreoPlusDesktop.RoundTextBox
        Me.lblUser = New System.Windows.Forms.Label
        Me.lblPass = New System.Windows.Forms.Label
        Me.ehUsuario = New System.Windows.Forms.Integration.ElementHost
        Me.txUsuario = New CorreoPlusDesktop.RoundTextBox
        Me.ehPass = New System.Windows.Forms.Integration.ElementHost
        Me.txPass = New CorreoPlusDesktop.RoundTextBox
        Me.pnLoginOK = New System.Windows.Forms.Panel
        Me.buFolderOpen = New CButtonLib.CButton
        Me.buFolderMod = New CButtonLib.CButton
        Me.lblCarpeta = New System.Windows.Forms.Label
        Me.lblInitOk = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnLogin.SuspendLayout()
        Me.pnLoginOK.SuspendLayout()
        Me.SuspendLayout()
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.lSeparator})
        Me.ShapeContainer1.Size = New System.Drawing.Size(309, 351)
        Me.ShapeContainer1.TabIndex = 8
        Me.ShapeContainer1.TabStop = False
        '
        'lSeparator
        '
        Me.lSeparator.BorderColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(213, Byte), Integer), CType(CType(213, Byte), Integer))
        Me.lSeparator.Name = "lSeparator"
        Me.lSeparator.X1 = 29
        Me.lSeparator.X2 = 281
        Me.lSeparator.Y1 = 77
        Me.lSeparator.Y2 = 77
        '
        'pnLogin
        '
        Me.pnLogin.Controls.Add(Me.buOK)
        Me.pnLogin.Controls.Add(Me.lblCS)
        Me.pnLogin.Controls.Add(Me.LinkLabel1)
        Me.pnLogin.Controls.Add(Me.ehInstance)
        Me.pnLogin.Controls.Add(Me.lblUser)
        Me.pnLogin.Controls.Add(Me.lblPass)
        Me.pnLogin.Controls.Add(Me.ehUsuario)
        Me.pnLogin.Controls.Add(Me.ehPass)
        Me.pnLogin.Location = New System.Drawing.Point(3, 12)
        Me.pnLogin.Name = "pnLogin"
        Me.pnLogin.Size = New System.Drawing.Size(303, 336)
        Me.pnLogin.TabIndex = 0
        '
        'buOK
        '
        Me.buOK.BorderColor = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(118, Byte), Integer), CType(CType(189, Byte), Integer))
        CenterPtTracker7.IsActive = False
        CenterPtTracker7.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker7.TrackerRectangle"), System.Drawing.RectangleF)
        Me.buOK.CenterPtTracker = CenterPtTracker7
        ColorFillBlend1.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(73, Byte), Integer), CType(CType(144, Byte), Integer), CType(CType(225, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(73, Byte), Integer), CType(CType(144, Byte), Integer), CType(CType(225, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(118, Byte), Integer), CType(CType(189, Byte), Integer))}
        ColorFillBlend1.iPoint = New Single() {0.0!, 0.6428571!, 1.0!}
        Me.buOK.ColorFillBlend = ColorFillBlend1
        Me.buOK.FocalPoints.CenterPtX = 0.506383!
        Me.buOK.FocalPoints.CenterPtY = 0.4736842!
        Me.buOK.FocalPoints.FocusPtX = 0.0!
        Me.buOK.FocalPoints.FocusPtY = 0.0!
        FocusPtTracker8.IsActive = False
        FocusPtTracker8.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker8.TrackerRectangle"), System.Drawing.RectangleF)
        Me.buOK.FocusPtTracker = FocusPtTracker8
        Me.buOK.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buOK.ImageIndex = 0
        Me.buOK.Location = New System.Drawing.Point(34, 240)
        Me.buOK.Name = "buOK"
        Me.buOK.Size = New System.Drawing.Size(235, 38)
        Me.buOK.TabIndex = 3
        Me.buOK.Text = "ACEPTAR"
        '
        'lblCS
        '
        Me.lblCS.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer))
        Me.lblCS.Location = New System.Drawing.Point(34, 149)
        Me.lblCS.Name = "lblCS"
        Me.lblCS.Size = New System.Drawing.Size(235, 28)
        Me.lblCS.TabIndex = 17
        Me.lblCS.Text = "CORREO PLUS"
        Me.lblCS.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(89, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.LinkLabel1.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.LinkLabel1.LinkColor = Me.LinkLabel1.ForeColor
        Me.LinkLabel1.Location = New System.Drawing.Point(47, 296)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(209, 13)
        Me.LinkLabel1.TabIndex = 3
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Ooopps! He perdido mi contraseña!"
        Me.LinkLabel1.Visible = False
        Me.LinkLabel1.VisitedLinkColor = Me.LinkLabel1.LinkColor
        '
        'ehInstance
        '
        Me.ehInstance.BackColor = System.Drawing.Color.White
        Me.ehInstance.Location = New System.Drawing.Point(34, 180)
        Me.ehInstance.Name = "ehInstance"
        Me.ehInstance.Size = New System.Drawing.Size(235, 33)
        Me.ehInstance.TabIndex = 2
        Me.ehInstance.Text = "ElementHost1"
        Me.ToolTip1.SetToolTip(Me.ehInstance, "Introduce el nombre de la Correo Plus para conectarte a la versión 1")
        Me.ehInstance.Child = Me.txInstance
        '
        'lblUser
        '
        Me.lblUser.AutoSize = True
        Me.lblUser.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUser.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer))
        Me.lblUser.Location = New System.Drawing.Point(116, 29)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(71, 14)
        Me.lblUser.TabIndex = 17
        Me.lblUser.Text = "USUARIO"
        '
        'lblPass
        '
        Me.lblPass.AutoSize = True
        Me.lblPass.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPass.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer))
        Me.lblPass.Location = New System.Drawing.Point(102, 96)
        Me.lblPass.Name = "lblPass"
        Me.lblPass.Size = New System.Drawing.Size(99, 14)
        Me.lblPass.TabIndex = 16
        Me.lblPass.Text = "CONTRASEÑA"
        '
        'ehUsuario
        '
        Me.ehUsuario.BackColor = System.Drawing.Color.White
        Me.ehUsuario.Location = New System.Drawing.Point(34, 46)
        Me.ehUsuario.Name = "ehUsuario"
        Me.ehUsuario.Size = New System.Drawing.Size(235, 33)
        Me.ehUsuario.TabIndex = 0
        Me.ehUsuario.Text = "ElementHost1"
        Me.ehUsuario.Child = Me.txUsuario
        '
        'ehPass
        '
        Me.ehPass.BackColor = System.Drawing.Color.White
        Me.ehPass.Location = New System.Drawing.Point(34, 113)
        Me.ehPass.Name = "ehPass"
        Me.ehPass.Size = New System.Drawing.Size(235, 33)
        Me.ehPass.TabIndex = 1
        Me.ehPass.Text = "ElementHost2"
        Me.ehPass.Child = Me.txPass
        '
        'pnLoginOK
        '
        Me.pnLoginOK.Controls.Add(Me.buFolderOpen)
        Me.pnLoginOK.Controls.Add(Me.buFolderMod)
        Me.pnLoginOK.Controls.Add(Me.lblCarpeta)
        Me.pnLoginOK.Controls.Add(Me.lblInitOk)
        Me.pnLoginOK.Location = New System.Drawing.Point(3, 12)
        Me.pnLoginOK.Name = "pnLoginOK"
        Me.pnLoginOK.Size = New System.Drawing.Size(303, 336)
        Me.pnLoginOK.TabIndex = 1
        '
        'buFolderOpen
        '
        Me.buFolderOpen.BorderColor = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(118, Byte), Integer), CType(CType(189, Byte), Integer))
        CenterPtTracker1.IsActive = False
        CenterPtTracker1.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker1.TrackerRectangle"), System.Drawing.RectangleF)
        Me.buFolderOpen.CenterPtTracker = CenterPtTracker1
        ColorFillBlend2.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(73, Byte), Integer), CType(CType(144, Byte), Integer), CType(CType(225, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(73, Byte), Integer), CType(CType(144, Byte), Integer), CType(CType(225, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(118, Byte), Integer), CType(CType(189, Byte), Integer))}
        ColorFillBlend2.iPoint = New Single() {0.0!, 0.6428571!, 1.0!}
        Me.buFolderOpen.ColorFillBlend = ColorFillBlend2
        FocusPtTracker2.IsActive = False
        FocusPtTracker2.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker2.TrackerRectangle"), System.Drawing.RectangleF)
        Me.buFolderOpen.FocusPtTracker = FocusPtTracker2
        Me.buFolderOpen.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buFolderOpen.ImageIndex = 0
        Me.buFolderOpen.Location = New System.Drawing.Point(34, 271)
        Me.buFolderOpen.Name = "buFolderOpen"
        Me.buFolderOpen.Size = New System.Drawing.Size(235, 38)
        Me.buFolderOpen.TabIndex = 1
        Me.buFolderOpen.Text = "OK, ABRIR CARPETA"
        '
        'buFolderMod
        '
        Me.buFolderMod.BorderColor = System.Drawing.Color.Silver
        CenterPtTracker3.IsActive = False
        CenterPtTracker3.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker3.TrackerRectangle"), System.Drawing.RectangleF)
        Me.buFolderMod.CenterPtTracker = CenterPtTracker3
        ColorFillBlend3.iColor = New System.Drawing.Color() {System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))}
        ColorFillBlend3.iPoint = New Single() {0.0!, 0.5!, 1.0!}
        Me.buFolderMod.ColorFillBlend = ColorFillBlend3
        Me.buFolderMod.ColorFillSolid = System.Drawing.SystemColors.ActiveCaptionText
        FocusPtTracker4.IsActive = False
        FocusPtTracker4.TrackerRectangle = CType(resources.GetObject("DesignerRectTracker4.TrackerRectangle"), System.Drawing.RectangleF)
        Me.buFolderMod.FocusPtTracker = FocusPtTracker4
        Me.buFolderMod.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buFolderMod.ForeColor = System.Drawing.Color.Silver
        Me.buFolderMod.ImageIndex = 0
        Me.buFolderMod.Location = New System.Drawing.Point(34, 227)
        Me.buFolderMod.Name = "buFolderMod"
        Me.buFolderMod.Size = New System.Drawing.Size(235, 38)
        Me.buFolderMod.TabIndex = 0
        Me.buFolderMod.Text = "MODIFICAR CARPETA"
        Me.buFolderMod.TextShadowShow = False
        '
        'lblCarpeta
        '
        Me.lblCarpeta.AutoEllipsis = True
        Me.lblCarpeta.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCarpeta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer))
        Me.lblCarpeta.Location = New System.Drawing.Point(9, 144)
        Me.lblCarpeta.Name = "lblCarpeta"
        Me.lblCarpeta.Size = New System.Drawing.Size(285, 80)
        Me.lblCarpeta.TabIndex = 20
        Me.lblCarpeta.Text = "Mis Documentos > CorreoPlus"
        Me.lblCarpeta.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblInitOk
        '
        Me.lblInitOk.AutoSize = True
        Me.lblInitOk.Font = New System.Drawing.Font("Verdana", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInitOk.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(77, Byte), Integer))
        Me.lblInitOk.Location = New System.Drawing.Point(19, 19)
        Me.lblInitOk.Name = "lblInitOk"
        Me.lblInitOk.Size = New System.Drawing.Size(270, 69)
        Me.lblInitOk.TabIndex = 19
        Me.lblInitOk.Text = "Tu carpeta para sincronizar" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "contenido con Correo Plus" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "está ubicada en"
        Me.lblInitOk.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmLogin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(309, 351)
        Me.Controls.Add(Me.pnLogin)
        Me.Controls.Add(Me.pnLoginOK)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLogin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Correo Plus Desktop"
        Me.pnLogin.ResumeLayout(False)
        Me.pnLogin.PerformLayout()
        Me.pnLoginOK.ResumeLayout(False)
        Me.pnLoginOK.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents lSeparator As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents pnLogin As System.Windows.Forms.Panel
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents lblPass As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents ehUsuario As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents txUsuario As CorreoPlusDesktop.RoundTextBox
    Friend WithEvents ehPass As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents txPass As CorreoPlusDesktop.RoundTextBox
    Friend WithEvents pnLoginOK As System.Windows.Forms.Panel
    Friend WithEvents lblCarpeta As System.Windows.Forms.Label
    Friend WithEvents lblInitOk As System.Windows.Forms.Label
    Friend WithEvents buFolderMod As CButtonLib.CButton
    Friend WithEvents buOK As CButtonLib.CButton
    Friend WithEvents buFolderOpen As CButtonLib.CButton
    Friend WithEvents lblCS As System.Windows.Forms.Label
    Friend WithEvents ehInstance As System.Windows.Forms.Integration.ElementHost
    Friend txInstance As CorreoPlusDesktop.RoundTextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
