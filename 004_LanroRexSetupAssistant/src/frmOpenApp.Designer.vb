<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOpenApp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOpenApp))
        Me.cmdOpenNow = New System.Windows.Forms.Button()
        Me.lblIntro = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblExampleScreen = New System.Windows.Forms.Label()
        Me.lblUserNameTitle = New System.Windows.Forms.Label()
        Me.lblUserNameValue = New System.Windows.Forms.Label()
        Me.lblYourPasswordIsValue = New System.Windows.Forms.Label()
        Me.lblYourPasswordIsTitle = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.linkHelpLoggingIn = New System.Windows.Forms.LinkLabel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOpenNow
        '
        Me.cmdOpenNow.BackColor = System.Drawing.Color.White
        Me.cmdOpenNow.Image = CType(resources.GetObject("cmdOpenNow.Image"), System.Drawing.Image)
        Me.cmdOpenNow.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdOpenNow.Location = New System.Drawing.Point(139, 435)
        Me.cmdOpenNow.Name = "cmdOpenNow"
        Me.cmdOpenNow.Size = New System.Drawing.Size(220, 31)
        Me.cmdOpenNow.TabIndex = 0
        Me.cmdOpenNow.Text = "Open LanroRex"
        Me.cmdOpenNow.UseVisualStyleBackColor = False
        '
        'lblIntro
        '
        Me.lblIntro.BackColor = System.Drawing.SystemColors.Control
        Me.lblIntro.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblIntro.Location = New System.Drawing.Point(0, 0)
        Me.lblIntro.Name = "lblIntro"
        Me.lblIntro.Padding = New System.Windows.Forms.Padding(20, 20, 20, 0)
        Me.lblIntro.Size = New System.Drawing.Size(484, 65)
        Me.lblIntro.TabIndex = 1
        Me.lblIntro.Text = resources.GetString("lblIntro.Text")
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(67, 78)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(354, 210)
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'txtUserName
        '
        Me.txtUserName.BackColor = System.Drawing.Color.White
        Me.txtUserName.Location = New System.Drawing.Point(180, 164)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.ReadOnly = True
        Me.txtUserName.Size = New System.Drawing.Size(192, 20)
        Me.txtUserName.TabIndex = 3
        Me.txtUserName.Text = "jdoe"
        '
        'txtPassword
        '
        Me.txtPassword.BackColor = System.Drawing.Color.White
        Me.txtPassword.Location = New System.Drawing.Point(180, 192)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.ReadOnly = True
        Me.txtPassword.Size = New System.Drawing.Size(192, 20)
        Me.txtPassword.TabIndex = 4
        Me.txtPassword.Text = "**********"
        '
        'lblExampleScreen
        '
        Me.lblExampleScreen.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExampleScreen.Location = New System.Drawing.Point(0, 304)
        Me.lblExampleScreen.Name = "lblExampleScreen"
        Me.lblExampleScreen.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.lblExampleScreen.Size = New System.Drawing.Size(362, 23)
        Me.lblExampleScreen.TabIndex = 5
        Me.lblExampleScreen.Text = "What to enter at this screen?"
        '
        'lblUserNameTitle
        '
        Me.lblUserNameTitle.AutoSize = True
        Me.lblUserNameTitle.Location = New System.Drawing.Point(0, 337)
        Me.lblUserNameTitle.Name = "lblUserNameTitle"
        Me.lblUserNameTitle.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.lblUserNameTitle.Size = New System.Drawing.Size(118, 13)
        Me.lblUserNameTitle.TabIndex = 6
        Me.lblUserNameTitle.Text = "Your User Name is:"
        '
        'lblUserNameValue
        '
        Me.lblUserNameValue.Location = New System.Drawing.Point(136, 337)
        Me.lblUserNameValue.Name = "lblUserNameValue"
        Me.lblUserNameValue.Size = New System.Drawing.Size(348, 13)
        Me.lblUserNameValue.TabIndex = 7
        Me.lblUserNameValue.Text = "Your Name Here"
        '
        'lblYourPasswordIsValue
        '
        Me.lblYourPasswordIsValue.Location = New System.Drawing.Point(136, 363)
        Me.lblYourPasswordIsValue.Name = "lblYourPasswordIsValue"
        Me.lblYourPasswordIsValue.Size = New System.Drawing.Size(348, 20)
        Me.lblYourPasswordIsValue.TabIndex = 9
        Me.lblYourPasswordIsValue.Text = "The same password you use to log into your PC"
        '
        'lblYourPasswordIsTitle
        '
        Me.lblYourPasswordIsTitle.AutoSize = True
        Me.lblYourPasswordIsTitle.Location = New System.Drawing.Point(0, 363)
        Me.lblYourPasswordIsTitle.Name = "lblYourPasswordIsTitle"
        Me.lblYourPasswordIsTitle.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.lblYourPasswordIsTitle.Size = New System.Drawing.Size(111, 13)
        Me.lblYourPasswordIsTitle.TabIndex = 8
        Me.lblYourPasswordIsTitle.Text = "Your Password is:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 389)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Help?"
        '
        'linkHelpLoggingIn
        '
        Me.linkHelpLoggingIn.AutoSize = True
        Me.linkHelpLoggingIn.Location = New System.Drawing.Point(136, 389)
        Me.linkHelpLoggingIn.Name = "linkHelpLoggingIn"
        Me.linkHelpLoggingIn.Size = New System.Drawing.Size(162, 13)
        Me.linkHelpLoggingIn.TabIndex = 11
        Me.linkHelpLoggingIn.TabStop = True
        Me.linkHelpLoggingIn.Text = "Click here for help with logging in"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.White
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(382, 435)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 31)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "Close"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'frmOpenApp
        '
        Me.AcceptButton = Me.cmdOpenNow
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(484, 489)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.linkHelpLoggingIn)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblYourPasswordIsValue)
        Me.Controls.Add(Me.lblYourPasswordIsTitle)
        Me.Controls.Add(Me.lblUserNameValue)
        Me.Controls.Add(Me.lblUserNameTitle)
        Me.Controls.Add(Me.lblExampleScreen)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblIntro)
        Me.Controls.Add(Me.cmdOpenNow)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmOpenApp"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Open LanroRex"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOpenNow As System.Windows.Forms.Button
    Friend WithEvents lblIntro As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblExampleScreen As System.Windows.Forms.Label
    Friend WithEvents lblUserNameTitle As System.Windows.Forms.Label
    Friend WithEvents lblUserNameValue As System.Windows.Forms.Label
    Friend WithEvents lblYourPasswordIsValue As System.Windows.Forms.Label
    Friend WithEvents lblYourPasswordIsTitle As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents linkHelpLoggingIn As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
