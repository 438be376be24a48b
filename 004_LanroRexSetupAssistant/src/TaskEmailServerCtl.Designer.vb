<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskEmailServerCtl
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
        Me.pnlCantSetup = New System.Windows.Forms.Panel
        Me.lblCantSetup = New System.Windows.Forms.Label
        Me.pnlEmailSetup = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblWhatIsTheEmailReplyAddress = New System.Windows.Forms.LinkLabel
        Me.cmdSaveSettingsWithGraphic = New System.Windows.Forms.Button
        Me.cmdTestMessage = New System.Windows.Forms.Button
        Me.txtEmailReplyAddress = New System.Windows.Forms.TextBox
        Me.lblEmailReplyAddress = New System.Windows.Forms.Label
        Me.pnlSmtpCredentials = New System.Windows.Forms.Panel
        Me.txtDomain = New System.Windows.Forms.TextBox
        Me.lblDomain = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtLogin = New System.Windows.Forms.TextBox
        Me.lblLogin = New System.Windows.Forms.Label
        Me.pnlEmailServerTop = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblWhatIsSmtpCredentials = New System.Windows.Forms.LinkLabel
        Me.txtEmailServer = New System.Windows.Forms.TextBox
        Me.chkSmtpRequireLogin = New System.Windows.Forms.CheckBox
        Me.linkWhatIsTheEmailServerAddress = New System.Windows.Forms.LinkLabel
        Me.pnlCantSetup.SuspendLayout()
        Me.pnlEmailSetup.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlSmtpCredentials.SuspendLayout()
        Me.pnlEmailServerTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCantSetup
        '
        Me.pnlCantSetup.Controls.Add(Me.lblCantSetup)
        Me.pnlCantSetup.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlCantSetup.Location = New System.Drawing.Point(0, 0)
        Me.pnlCantSetup.Name = "pnlCantSetup"
        Me.pnlCantSetup.Size = New System.Drawing.Size(260, 49)
        Me.pnlCantSetup.TabIndex = 0
        '
        'lblCantSetup
        '
        Me.lblCantSetup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCantSetup.Location = New System.Drawing.Point(0, 0)
        Me.lblCantSetup.Name = "lblCantSetup"
        Me.lblCantSetup.Size = New System.Drawing.Size(260, 49)
        Me.lblCantSetup.TabIndex = 0
        Me.lblCantSetup.Text = "The email server can not be configured until the ""Database Upgrade"" step is compl" & _
            "ete"
        Me.lblCantSetup.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlEmailSetup
        '
        Me.pnlEmailSetup.Controls.Add(Me.Panel1)
        Me.pnlEmailSetup.Controls.Add(Me.pnlSmtpCredentials)
        Me.pnlEmailSetup.Controls.Add(Me.pnlEmailServerTop)
        Me.pnlEmailSetup.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlEmailSetup.Location = New System.Drawing.Point(0, 49)
        Me.pnlEmailSetup.Name = "pnlEmailSetup"
        Me.pnlEmailSetup.Size = New System.Drawing.Size(260, 230)
        Me.pnlEmailSetup.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblWhatIsTheEmailReplyAddress)
        Me.Panel1.Controls.Add(Me.cmdSaveSettingsWithGraphic)
        Me.Panel1.Controls.Add(Me.cmdTestMessage)
        Me.Panel1.Controls.Add(Me.txtEmailReplyAddress)
        Me.Panel1.Controls.Add(Me.lblEmailReplyAddress)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 122)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(260, 108)
        Me.Panel1.TabIndex = 35
        '
        'lblWhatIsTheEmailReplyAddress
        '
        Me.lblWhatIsTheEmailReplyAddress.AutoSize = True
        Me.lblWhatIsTheEmailReplyAddress.Location = New System.Drawing.Point(186, 6)
        Me.lblWhatIsTheEmailReplyAddress.Name = "lblWhatIsTheEmailReplyAddress"
        Me.lblWhatIsTheEmailReplyAddress.Size = New System.Drawing.Size(68, 13)
        Me.lblWhatIsTheEmailReplyAddress.TabIndex = 35
        Me.lblWhatIsTheEmailReplyAddress.TabStop = True
        Me.lblWhatIsTheEmailReplyAddress.Text = "What is this?"
        '
        'cmdSaveSettingsWithGraphic
        '
        Me.cmdSaveSettingsWithGraphic.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdSaveSettingsWithGraphic.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSaveSettingsWithGraphic.ForeColor = System.Drawing.Color.White
        Me.cmdSaveSettingsWithGraphic.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdSaveSettingsWithGraphic.Location = New System.Drawing.Point(29, 76)
        Me.cmdSaveSettingsWithGraphic.Name = "cmdSaveSettingsWithGraphic"
        Me.cmdSaveSettingsWithGraphic.Size = New System.Drawing.Size(200, 31)
        Me.cmdSaveSettingsWithGraphic.TabIndex = 34
        Me.cmdSaveSettingsWithGraphic.Text = "Save Settings"
        Me.cmdSaveSettingsWithGraphic.UseVisualStyleBackColor = False
        Me.cmdSaveSettingsWithGraphic.Visible = False
        '
        'cmdTestMessage
        '
        Me.cmdTestMessage.BackColor = System.Drawing.Color.White
        Me.cmdTestMessage.Location = New System.Drawing.Point(29, 45)
        Me.cmdTestMessage.Name = "cmdTestMessage"
        Me.cmdTestMessage.Size = New System.Drawing.Size(200, 31)
        Me.cmdTestMessage.TabIndex = 33
        Me.cmdTestMessage.Text = "Send Test Message"
        Me.cmdTestMessage.UseVisualStyleBackColor = False
        '
        'txtEmailReplyAddress
        '
        Me.txtEmailReplyAddress.Location = New System.Drawing.Point(16, 22)
        Me.txtEmailReplyAddress.Name = "txtEmailReplyAddress"
        Me.txtEmailReplyAddress.Size = New System.Drawing.Size(222, 20)
        Me.txtEmailReplyAddress.TabIndex = 32
        '
        'lblEmailReplyAddress
        '
        Me.lblEmailReplyAddress.AutoSize = True
        Me.lblEmailReplyAddress.Location = New System.Drawing.Point(13, 6)
        Me.lblEmailReplyAddress.Name = "lblEmailReplyAddress"
        Me.lblEmailReplyAddress.Size = New System.Drawing.Size(103, 13)
        Me.lblEmailReplyAddress.TabIndex = 31
        Me.lblEmailReplyAddress.Text = "Email Reply Address"
        '
        'pnlSmtpCredentials
        '
        Me.pnlSmtpCredentials.Controls.Add(Me.txtDomain)
        Me.pnlSmtpCredentials.Controls.Add(Me.lblDomain)
        Me.pnlSmtpCredentials.Controls.Add(Me.txtPassword)
        Me.pnlSmtpCredentials.Controls.Add(Me.lblPassword)
        Me.pnlSmtpCredentials.Controls.Add(Me.txtLogin)
        Me.pnlSmtpCredentials.Controls.Add(Me.lblLogin)
        Me.pnlSmtpCredentials.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSmtpCredentials.Location = New System.Drawing.Point(0, 64)
        Me.pnlSmtpCredentials.Name = "pnlSmtpCredentials"
        Me.pnlSmtpCredentials.Size = New System.Drawing.Size(260, 58)
        Me.pnlSmtpCredentials.TabIndex = 34
        '
        'txtDomain
        '
        Me.txtDomain.Location = New System.Drawing.Point(184, 27)
        Me.txtDomain.MaxLength = 100
        Me.txtDomain.Name = "txtDomain"
        Me.txtDomain.Size = New System.Drawing.Size(54, 20)
        Me.txtDomain.TabIndex = 9
        '
        'lblDomain
        '
        Me.lblDomain.AutoSize = True
        Me.lblDomain.Location = New System.Drawing.Point(86, 30)
        Me.lblDomain.Name = "lblDomain"
        Me.lblDomain.Size = New System.Drawing.Size(89, 13)
        Me.lblDomain.TabIndex = 9
        Me.lblDomain.Text = "Domain (optional)"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(184, 1)
        Me.txtPassword.MaxLength = 100
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(54, 20)
        Me.txtPassword.TabIndex = 8
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(122, 4)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(53, 13)
        Me.lblPassword.TabIndex = 7
        Me.lblPassword.Text = "Password"
        '
        'txtLogin
        '
        Me.txtLogin.Location = New System.Drawing.Point(62, 1)
        Me.txtLogin.MaxLength = 100
        Me.txtLogin.Name = "txtLogin"
        Me.txtLogin.Size = New System.Drawing.Size(54, 20)
        Me.txtLogin.TabIndex = 7
        '
        'lblLogin
        '
        Me.lblLogin.AutoSize = True
        Me.lblLogin.Location = New System.Drawing.Point(13, 4)
        Me.lblLogin.Name = "lblLogin"
        Me.lblLogin.Size = New System.Drawing.Size(33, 13)
        Me.lblLogin.TabIndex = 0
        Me.lblLogin.Text = "Login"
        '
        'pnlEmailServerTop
        '
        Me.pnlEmailServerTop.Controls.Add(Me.Label1)
        Me.pnlEmailServerTop.Controls.Add(Me.lblWhatIsSmtpCredentials)
        Me.pnlEmailServerTop.Controls.Add(Me.txtEmailServer)
        Me.pnlEmailServerTop.Controls.Add(Me.chkSmtpRequireLogin)
        Me.pnlEmailServerTop.Controls.Add(Me.linkWhatIsTheEmailServerAddress)
        Me.pnlEmailServerTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlEmailServerTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlEmailServerTop.Name = "pnlEmailServerTop"
        Me.pnlEmailServerTop.Size = New System.Drawing.Size(260, 64)
        Me.pnlEmailServerTop.TabIndex = 33
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(146, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Email Server Address (SMTP)"
        '
        'lblWhatIsSmtpCredentials
        '
        Me.lblWhatIsSmtpCredentials.AutoSize = True
        Me.lblWhatIsSmtpCredentials.Location = New System.Drawing.Point(187, 43)
        Me.lblWhatIsSmtpCredentials.Name = "lblWhatIsSmtpCredentials"
        Me.lblWhatIsSmtpCredentials.Size = New System.Drawing.Size(68, 13)
        Me.lblWhatIsSmtpCredentials.TabIndex = 32
        Me.lblWhatIsSmtpCredentials.TabStop = True
        Me.lblWhatIsSmtpCredentials.Text = "What is this?"
        '
        'txtEmailServer
        '
        Me.txtEmailServer.Location = New System.Drawing.Point(17, 19)
        Me.txtEmailServer.Name = "txtEmailServer"
        Me.txtEmailServer.Size = New System.Drawing.Size(222, 20)
        Me.txtEmailServer.TabIndex = 5
        '
        'chkSmtpRequireLogin
        '
        Me.chkSmtpRequireLogin.AutoSize = True
        Me.chkSmtpRequireLogin.Location = New System.Drawing.Point(17, 42)
        Me.chkSmtpRequireLogin.Name = "chkSmtpRequireLogin"
        Me.chkSmtpRequireLogin.Size = New System.Drawing.Size(162, 17)
        Me.chkSmtpRequireLogin.TabIndex = 6
        Me.chkSmtpRequireLogin.Text = "Login and password required"
        Me.chkSmtpRequireLogin.UseVisualStyleBackColor = True
        '
        'linkWhatIsTheEmailServerAddress
        '
        Me.linkWhatIsTheEmailServerAddress.AutoSize = True
        Me.linkWhatIsTheEmailServerAddress.Location = New System.Drawing.Point(187, 3)
        Me.linkWhatIsTheEmailServerAddress.Name = "linkWhatIsTheEmailServerAddress"
        Me.linkWhatIsTheEmailServerAddress.Size = New System.Drawing.Size(68, 13)
        Me.linkWhatIsTheEmailServerAddress.TabIndex = 25
        Me.linkWhatIsTheEmailServerAddress.TabStop = True
        Me.linkWhatIsTheEmailServerAddress.Text = "What is this?"
        '
        'TaskEmailServerCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlEmailSetup)
        Me.Controls.Add(Me.pnlCantSetup)
        Me.Name = "TaskEmailServerCtl"
        Me.Size = New System.Drawing.Size(260, 282)
        Me.pnlCantSetup.ResumeLayout(False)
        Me.pnlEmailSetup.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlSmtpCredentials.ResumeLayout(False)
        Me.pnlSmtpCredentials.PerformLayout()
        Me.pnlEmailServerTop.ResumeLayout(False)
        Me.pnlEmailServerTop.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlCantSetup As System.Windows.Forms.Panel
    Friend WithEvents lblCantSetup As System.Windows.Forms.Label
    Friend WithEvents pnlEmailSetup As System.Windows.Forms.Panel
    Friend WithEvents linkWhatIsTheEmailServerAddress As System.Windows.Forms.LinkLabel
    Friend WithEvents txtEmailServer As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkSmtpRequireLogin As System.Windows.Forms.CheckBox
    Friend WithEvents lblWhatIsSmtpCredentials As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblWhatIsTheEmailReplyAddress As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdSaveSettingsWithGraphic As System.Windows.Forms.Button
    Friend WithEvents cmdTestMessage As System.Windows.Forms.Button
    Friend WithEvents txtEmailReplyAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblEmailReplyAddress As System.Windows.Forms.Label
    Friend WithEvents pnlSmtpCredentials As System.Windows.Forms.Panel
    Friend WithEvents pnlEmailServerTop As System.Windows.Forms.Panel
    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtLogin As System.Windows.Forms.TextBox
    Friend WithEvents lblLogin As System.Windows.Forms.Label
    Friend WithEvents txtDomain As System.Windows.Forms.TextBox

End Class
