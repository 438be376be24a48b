<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskIISSecurityCtl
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
        Me.groupDisableAnonymousAccess = New System.Windows.Forms.GroupBox()
        Me.cmdDisableAnonymousAccess = New System.Windows.Forms.Button()
        Me.lblAnonymous = New System.Windows.Forms.Label()
        Me.grpWindowsAuthentication = New System.Windows.Forms.GroupBox()
        Me.cmdEnableWindowsAuthentication = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.grpPlainTextAuthentication = New System.Windows.Forms.GroupBox()
        Me.cmdEnableBasicAuthentication = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.grpOk = New System.Windows.Forms.GroupBox()
        Me.lblConfiguredCorrectly = New System.Windows.Forms.Label()
        Me.grpNoApp = New System.Windows.Forms.GroupBox()
        Me.lblNoApp = New System.Windows.Forms.Label()
        Me.groupDisableAnonymousAccess.SuspendLayout()
        Me.grpWindowsAuthentication.SuspendLayout()
        Me.grpPlainTextAuthentication.SuspendLayout()
        Me.grpOk.SuspendLayout()
        Me.grpNoApp.SuspendLayout()
        Me.SuspendLayout()
        '
        'groupDisableAnonymousAccess
        '
        Me.groupDisableAnonymousAccess.Controls.Add(Me.cmdDisableAnonymousAccess)
        Me.groupDisableAnonymousAccess.Controls.Add(Me.lblAnonymous)
        Me.groupDisableAnonymousAccess.Dock = System.Windows.Forms.DockStyle.Top
        Me.groupDisableAnonymousAccess.Location = New System.Drawing.Point(0, 0)
        Me.groupDisableAnonymousAccess.Name = "groupDisableAnonymousAccess"
        Me.groupDisableAnonymousAccess.Size = New System.Drawing.Size(260, 114)
        Me.groupDisableAnonymousAccess.TabIndex = 4
        Me.groupDisableAnonymousAccess.TabStop = False
        Me.groupDisableAnonymousAccess.Text = "Anonymous Access"
        '
        'cmdDisableAnonymousAccess
        '
        Me.cmdDisableAnonymousAccess.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdDisableAnonymousAccess.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDisableAnonymousAccess.ForeColor = System.Drawing.Color.White
        Me.cmdDisableAnonymousAccess.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdDisableAnonymousAccess.Location = New System.Drawing.Point(7, 68)
        Me.cmdDisableAnonymousAccess.Name = "cmdDisableAnonymousAccess"
        Me.cmdDisableAnonymousAccess.Size = New System.Drawing.Size(246, 31)
        Me.cmdDisableAnonymousAccess.TabIndex = 5
        Me.cmdDisableAnonymousAccess.Text = "Disable Anonymous Access"
        Me.cmdDisableAnonymousAccess.UseVisualStyleBackColor = False
        '
        'lblAnonymous
        '
        Me.lblAnonymous.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblAnonymous.Location = New System.Drawing.Point(3, 16)
        Me.lblAnonymous.Name = "lblAnonymous"
        Me.lblAnonymous.Padding = New System.Windows.Forms.Padding(5)
        Me.lblAnonymous.Size = New System.Drawing.Size(254, 46)
        Me.lblAnonymous.TabIndex = 0
        Me.lblAnonymous.Text = "Anonymous access is currently enabled. LanroRex requires it to be disabled."
        Me.lblAnonymous.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grpWindowsAuthentication
        '
        Me.grpWindowsAuthentication.Controls.Add(Me.cmdEnableWindowsAuthentication)
        Me.grpWindowsAuthentication.Controls.Add(Me.Label1)
        Me.grpWindowsAuthentication.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpWindowsAuthentication.Location = New System.Drawing.Point(0, 114)
        Me.grpWindowsAuthentication.Name = "grpWindowsAuthentication"
        Me.grpWindowsAuthentication.Size = New System.Drawing.Size(260, 100)
        Me.grpWindowsAuthentication.TabIndex = 5
        Me.grpWindowsAuthentication.TabStop = False
        Me.grpWindowsAuthentication.Text = "Windows Authentication"
        '
        'cmdEnableWindowsAuthentication
        '
        Me.cmdEnableWindowsAuthentication.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdEnableWindowsAuthentication.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEnableWindowsAuthentication.ForeColor = System.Drawing.Color.White
        Me.cmdEnableWindowsAuthentication.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdEnableWindowsAuthentication.Location = New System.Drawing.Point(7, 61)
        Me.cmdEnableWindowsAuthentication.Name = "cmdEnableWindowsAuthentication"
        Me.cmdEnableWindowsAuthentication.Size = New System.Drawing.Size(246, 30)
        Me.cmdEnableWindowsAuthentication.TabIndex = 10
        Me.cmdEnableWindowsAuthentication.Text = "Enable NTLM Authentication"
        Me.cmdEnableWindowsAuthentication.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(3, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(5)
        Me.Label1.Size = New System.Drawing.Size(254, 46)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Windows Authentication (NTLM) is currently disabled. LanroRex requires it to be enabled."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grpPlainTextAuthentication
        '
        Me.grpPlainTextAuthentication.Controls.Add(Me.cmdEnableBasicAuthentication)
        Me.grpPlainTextAuthentication.Controls.Add(Me.Label2)
        Me.grpPlainTextAuthentication.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpPlainTextAuthentication.Location = New System.Drawing.Point(0, 214)
        Me.grpPlainTextAuthentication.Name = "grpPlainTextAuthentication"
        Me.grpPlainTextAuthentication.Size = New System.Drawing.Size(260, 107)
        Me.grpPlainTextAuthentication.TabIndex = 6
        Me.grpPlainTextAuthentication.TabStop = False
        Me.grpPlainTextAuthentication.Text = "Basic Authentication"
        '
        'cmdEnableBasicAuthentication
        '
        Me.cmdEnableBasicAuthentication.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdEnableBasicAuthentication.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEnableBasicAuthentication.ForeColor = System.Drawing.Color.White
        Me.cmdEnableBasicAuthentication.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdEnableBasicAuthentication.Location = New System.Drawing.Point(7, 66)
        Me.cmdEnableBasicAuthentication.Name = "cmdEnableBasicAuthentication"
        Me.cmdEnableBasicAuthentication.Size = New System.Drawing.Size(246, 30)
        Me.cmdEnableBasicAuthentication.TabIndex = 15
        Me.cmdEnableBasicAuthentication.Text = "Enable Basic Authentication"
        Me.cmdEnableBasicAuthentication.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Location = New System.Drawing.Point(3, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New System.Windows.Forms.Padding(5)
        Me.Label2.Size = New System.Drawing.Size(254, 46)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Basic authentication is currently disabled. LanroRex requires it to be enabl" & _
            "ed."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grpOk
        '
        Me.grpOk.Controls.Add(Me.lblConfiguredCorrectly)
        Me.grpOk.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpOk.Location = New System.Drawing.Point(0, 321)
        Me.grpOk.Name = "grpOk"
        Me.grpOk.Size = New System.Drawing.Size(260, 67)
        Me.grpOk.TabIndex = 7
        Me.grpOk.TabStop = False
        Me.grpOk.Text = "IIS Security Summary"
        '
        'lblConfiguredCorrectly
        '
        Me.lblConfiguredCorrectly.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblConfiguredCorrectly.Location = New System.Drawing.Point(3, 16)
        Me.lblConfiguredCorrectly.Name = "lblConfiguredCorrectly"
        Me.lblConfiguredCorrectly.Padding = New System.Windows.Forms.Padding(10)
        Me.lblConfiguredCorrectly.Size = New System.Drawing.Size(254, 48)
        Me.lblConfiguredCorrectly.TabIndex = 2
        Me.lblConfiguredCorrectly.Text = "IIS Security settings for accessing LanroRex are set up correctly"
        Me.lblConfiguredCorrectly.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grpNoApp
        '
        Me.grpNoApp.Controls.Add(Me.lblNoApp)
        Me.grpNoApp.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpNoApp.Location = New System.Drawing.Point(0, 388)
        Me.grpNoApp.Name = "grpNoApp"
        Me.grpNoApp.Size = New System.Drawing.Size(260, 80)
        Me.grpNoApp.TabIndex = 8
        Me.grpNoApp.TabStop = False
        Me.grpNoApp.Text = "IIS Security Summary"
        '
        'lblNoApp
        '
        Me.lblNoApp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNoApp.Location = New System.Drawing.Point(3, 16)
        Me.lblNoApp.Name = "lblNoApp"
        Me.lblNoApp.Padding = New System.Windows.Forms.Padding(10)
        Me.lblNoApp.Size = New System.Drawing.Size(254, 61)
        Me.lblNoApp.TabIndex = 2
        Me.lblNoApp.Text = "The LanroRex Website needs to be created before IIS security can be configur" & _
            "ed"
        Me.lblNoApp.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TaskIISSecurityCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpNoApp)
        Me.Controls.Add(Me.grpOk)
        Me.Controls.Add(Me.grpPlainTextAuthentication)
        Me.Controls.Add(Me.grpWindowsAuthentication)
        Me.Controls.Add(Me.groupDisableAnonymousAccess)
        Me.Name = "TaskIISSecurityCtl"
        Me.Size = New System.Drawing.Size(260, 477)
        Me.groupDisableAnonymousAccess.ResumeLayout(False)
        Me.grpWindowsAuthentication.ResumeLayout(False)
        Me.grpPlainTextAuthentication.ResumeLayout(False)
        Me.grpOk.ResumeLayout(False)
        Me.grpNoApp.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents groupDisableAnonymousAccess As System.Windows.Forms.GroupBox
    Friend WithEvents cmdDisableAnonymousAccess As System.Windows.Forms.Button
    Friend WithEvents lblAnonymous As System.Windows.Forms.Label
    Friend WithEvents grpWindowsAuthentication As System.Windows.Forms.GroupBox
    Friend WithEvents cmdEnableWindowsAuthentication As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents grpPlainTextAuthentication As System.Windows.Forms.GroupBox
    Friend WithEvents cmdEnableBasicAuthentication As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents grpOk As System.Windows.Forms.GroupBox
    Friend WithEvents lblConfiguredCorrectly As System.Windows.Forms.Label
    Friend WithEvents grpNoApp As System.Windows.Forms.GroupBox
    Friend WithEvents lblNoApp As System.Windows.Forms.Label
End Class
