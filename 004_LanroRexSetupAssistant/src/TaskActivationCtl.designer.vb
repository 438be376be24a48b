<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskActivationCtl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TaskActivationCtl))
    Me.pnlAlreadyActivated = New System.Windows.Forms.Panel()
    Me.lblAlreadyActive = New System.Windows.Forms.Label()
    Me.pnlNotActivated = New System.Windows.Forms.Panel()
    Me.lnkConfirmActivation = New System.Windows.Forms.LinkLabel()
    Me.lnkRequestActivation = New System.Windows.Forms.LinkLabel()
    Me.lblWhy = New System.Windows.Forms.Label()
    Me.cmdActivateNow = New System.Windows.Forms.Button()
    Me.lblRequiresActivation = New System.Windows.Forms.Label()
    Me.pnlCantActivate = New System.Windows.Forms.Panel()
    Me.PictureBox1 = New System.Windows.Forms.PictureBox()
    Me.lblCantBeActivated = New System.Windows.Forms.Label()
    Me.pnlAlreadyActivated.SuspendLayout
    Me.pnlNotActivated.SuspendLayout
    Me.pnlCantActivate.SuspendLayout
    CType(Me.PictureBox1,System.ComponentModel.ISupportInitialize).BeginInit
    Me.SuspendLayout
    '
    'pnlAlreadyActivated
    '
    Me.pnlAlreadyActivated.Controls.Add(Me.lblAlreadyActive)
    Me.pnlAlreadyActivated.Dock = System.Windows.Forms.DockStyle.Top
    Me.pnlAlreadyActivated.Location = New System.Drawing.Point(0, 0)
    Me.pnlAlreadyActivated.Name = "pnlAlreadyActivated"
    Me.pnlAlreadyActivated.Size = New System.Drawing.Size(260, 36)
    Me.pnlAlreadyActivated.TabIndex = 0
    '
    'lblAlreadyActive
    '
    Me.lblAlreadyActive.Location = New System.Drawing.Point(0, 0)
    Me.lblAlreadyActive.Name = "lblAlreadyActive"
    Me.lblAlreadyActive.Size = New System.Drawing.Size(260, 35)
    Me.lblAlreadyActive.TabIndex = 0
    Me.lblAlreadyActive.Text = "LanroRex has been activated"
    Me.lblAlreadyActive.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'pnlNotActivated
    '
    Me.pnlNotActivated.Controls.Add(Me.lnkConfirmActivation)
    Me.pnlNotActivated.Controls.Add(Me.lnkRequestActivation)
    Me.pnlNotActivated.Controls.Add(Me.lblWhy)
    Me.pnlNotActivated.Controls.Add(Me.cmdActivateNow)
    Me.pnlNotActivated.Controls.Add(Me.lblRequiresActivation)
    Me.pnlNotActivated.Dock = System.Windows.Forms.DockStyle.Top
    Me.pnlNotActivated.Location = New System.Drawing.Point(0, 36)
    Me.pnlNotActivated.Name = "pnlNotActivated"
    Me.pnlNotActivated.Size = New System.Drawing.Size(260, 160)
    Me.pnlNotActivated.TabIndex = 1
    '
    'lnkConfirmActivation
    '
    Me.lnkConfirmActivation.AutoSize = true
    Me.lnkConfirmActivation.Location = New System.Drawing.Point(27, 138)
    Me.lnkConfirmActivation.Name = "lnkConfirmActivation"
    Me.lnkConfirmActivation.Size = New System.Drawing.Size(208, 13)
    Me.lnkConfirmActivation.TabIndex = 5
    Me.lnkConfirmActivation.TabStop = true
    Me.lnkConfirmActivation.Text = "Enter Activation Key from Email or Website"
    '
    'lnkRequestActivation
    '
    Me.lnkRequestActivation.AutoSize = true
    Me.lnkRequestActivation.Location = New System.Drawing.Point(25, 120)
    Me.lnkRequestActivation.Name = "lnkRequestActivation"
    Me.lnkRequestActivation.Size = New System.Drawing.Size(217, 13)
    Me.lnkRequestActivation.TabIndex = 4
    Me.lnkRequestActivation.TabStop = true
    Me.lnkRequestActivation.Text = "Request Activation Key via Email or Website"
    '
    'lblWhy
    '
    Me.lblWhy.Location = New System.Drawing.Point(0, 67)
    Me.lblWhy.Name = "lblWhy"
    Me.lblWhy.Size = New System.Drawing.Size(260, 53)
    Me.lblWhy.TabIndex = 3
    Me.lblWhy.Text = "This is required for a first time installation, a version upgrade, a new licence, " & _ 
        "a new database or a change of host server name."
    Me.lblWhy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'cmdActivateNow
    '
    Me.cmdActivateNow.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer),CType(CType(153,Byte),Integer),CType(CType(0,Byte),Integer))
    Me.cmdActivateNow.Font = New System.Drawing.Font("Calibri", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    Me.cmdActivateNow.ForeColor = System.Drawing.Color.White
    Me.cmdActivateNow.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
    Me.cmdActivateNow.Location = New System.Drawing.Point(30, 33)
    Me.cmdActivateNow.Name = "cmdActivateNow"
    Me.cmdActivateNow.Size = New System.Drawing.Size(200, 31)
    Me.cmdActivateNow.TabIndex = 2
    Me.cmdActivateNow.Text = "Activate Now"
    Me.cmdActivateNow.UseVisualStyleBackColor = false
    '
    'lblRequiresActivation
    '
    Me.lblRequiresActivation.Location = New System.Drawing.Point(0, 3)
    Me.lblRequiresActivation.Name = "lblRequiresActivation"
    Me.lblRequiresActivation.Size = New System.Drawing.Size(260, 29)
    Me.lblRequiresActivation.TabIndex = 1
    Me.lblRequiresActivation.Text = "LanroRex Requires Activation"
    Me.lblRequiresActivation.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'pnlCantActivate
    '
    Me.pnlCantActivate.Controls.Add(Me.PictureBox1)
    Me.pnlCantActivate.Controls.Add(Me.lblCantBeActivated)
    Me.pnlCantActivate.Dock = System.Windows.Forms.DockStyle.Top
    Me.pnlCantActivate.Location = New System.Drawing.Point(0, 196)
    Me.pnlCantActivate.Name = "pnlCantActivate"
    Me.pnlCantActivate.Size = New System.Drawing.Size(260, 68)
    Me.pnlCantActivate.TabIndex = 2
    '
    'PictureBox1
    '
    Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"),System.Drawing.Image)
    Me.PictureBox1.Location = New System.Drawing.Point(107, 46)
    Me.PictureBox1.Name = "PictureBox1"
    Me.PictureBox1.Size = New System.Drawing.Size(27, 24)
    Me.PictureBox1.TabIndex = 3
    Me.PictureBox1.TabStop = false
    '
    'lblCantBeActivated
    '
    Me.lblCantBeActivated.Location = New System.Drawing.Point(0, 0)
    Me.lblCantBeActivated.Name = "lblCantBeActivated"
    Me.lblCantBeActivated.Size = New System.Drawing.Size(260, 39)
    Me.lblCantBeActivated.TabIndex = 2
    Me.lblCantBeActivated.Text = "LanroRex can not be Activated until a valid licence key is entered and the " & _ 
        "database is configured and updated"
    Me.lblCantBeActivated.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'TaskActivationCtl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.pnlCantActivate)
    Me.Controls.Add(Me.pnlNotActivated)
    Me.Controls.Add(Me.pnlAlreadyActivated)
    Me.Name = "TaskActivationCtl"
    Me.Size = New System.Drawing.Size(260, 282)
    Me.pnlAlreadyActivated.ResumeLayout(false)
    Me.pnlNotActivated.ResumeLayout(false)
    Me.pnlNotActivated.PerformLayout
    Me.pnlCantActivate.ResumeLayout(false)
    CType(Me.PictureBox1,System.ComponentModel.ISupportInitialize).EndInit
    Me.ResumeLayout(false)

End Sub
    Friend WithEvents pnlAlreadyActivated As System.Windows.Forms.Panel
    Friend WithEvents lblAlreadyActive As System.Windows.Forms.Label
    Friend WithEvents pnlNotActivated As System.Windows.Forms.Panel
    Friend WithEvents cmdActivateNow As System.Windows.Forms.Button
    Friend WithEvents lblRequiresActivation As System.Windows.Forms.Label
    Friend WithEvents pnlCantActivate As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblCantBeActivated As System.Windows.Forms.Label
    Friend WithEvents lblWhy As System.Windows.Forms.Label
    Friend WithEvents lnkConfirmActivation As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkRequestActivation As System.Windows.Forms.LinkLabel

End Class
