<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskWebsiteCtl_WebsiteSelected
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
        Me.lblHelp = New System.Windows.Forms.Label
        Me.txtWebsiteName = New System.Windows.Forms.TextBox
        Me.cmdCreateApplication = New System.Windows.Forms.Button
        Me.cmdChangeWebsite = New System.Windows.Forms.Button
        Me.pnlWebsite = New System.Windows.Forms.Panel
        Me.pnlChangeWebsite = New System.Windows.Forms.Panel
        Me.txtApplicationName = New System.Windows.Forms.TextBox
        Me.lblVirtualDir = New System.Windows.Forms.Label
        Me.pnlVirtualDirectory = New System.Windows.Forms.Panel
        Me.cmdRemoveApplication = New System.Windows.Forms.Button
        Me.pnlCreateApplication = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtNewApplicationName = New System.Windows.Forms.TextBox
        Me.pnlWebsite.SuspendLayout()
        Me.pnlChangeWebsite.SuspendLayout()
        Me.pnlVirtualDirectory.SuspendLayout()
        Me.pnlCreateApplication.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblHelp
        '
        Me.lblHelp.Location = New System.Drawing.Point(17, 1)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(231, 30)
        Me.lblHelp.TabIndex = 13
        Me.lblHelp.Text = "LanroRex {0} installed into this website."
        Me.lblHelp.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'txtWebsiteName
        '
        Me.txtWebsiteName.Location = New System.Drawing.Point(17, 34)
        Me.txtWebsiteName.Name = "txtWebsiteName"
        Me.txtWebsiteName.ReadOnly = True
        Me.txtWebsiteName.Size = New System.Drawing.Size(228, 20)
        Me.txtWebsiteName.TabIndex = 14
        '
        'cmdCreateApplication
        '
        Me.cmdCreateApplication.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdCreateApplication.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCreateApplication.ForeColor = System.Drawing.Color.White
        Me.cmdCreateApplication.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdCreateApplication.Location = New System.Drawing.Point(53, 45)
        Me.cmdCreateApplication.Name = "cmdCreateApplication"
        Me.cmdCreateApplication.Size = New System.Drawing.Size(150, 30)
        Me.cmdCreateApplication.TabIndex = 20
        Me.cmdCreateApplication.Text = "Create Application"
        Me.cmdCreateApplication.UseVisualStyleBackColor = False
        '
        'cmdChangeWebsite
        '
        Me.cmdChangeWebsite.BackColor = System.Drawing.Color.White
        Me.cmdChangeWebsite.Location = New System.Drawing.Point(53, 0)
        Me.cmdChangeWebsite.Name = "cmdChangeWebsite"
        Me.cmdChangeWebsite.Size = New System.Drawing.Size(150, 30)
        Me.cmdChangeWebsite.TabIndex = 5
        Me.cmdChangeWebsite.Text = "Change Website"
        Me.cmdChangeWebsite.UseVisualStyleBackColor = False
        '
        'pnlWebsite
        '
        Me.pnlWebsite.Controls.Add(Me.txtWebsiteName)
        Me.pnlWebsite.Controls.Add(Me.lblHelp)
        Me.pnlWebsite.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlWebsite.Location = New System.Drawing.Point(0, 0)
        Me.pnlWebsite.Name = "pnlWebsite"
        Me.pnlWebsite.Size = New System.Drawing.Size(260, 61)
        Me.pnlWebsite.TabIndex = 17
        '
        'pnlChangeWebsite
        '
        Me.pnlChangeWebsite.Controls.Add(Me.cmdChangeWebsite)
        Me.pnlChangeWebsite.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlChangeWebsite.Location = New System.Drawing.Point(0, 61)
        Me.pnlChangeWebsite.Name = "pnlChangeWebsite"
        Me.pnlChangeWebsite.Size = New System.Drawing.Size(260, 41)
        Me.pnlChangeWebsite.TabIndex = 18
        '
        'txtApplicationName
        '
        Me.txtApplicationName.Location = New System.Drawing.Point(17, 23)
        Me.txtApplicationName.Name = "txtApplicationName"
        Me.txtApplicationName.ReadOnly = True
        Me.txtApplicationName.Size = New System.Drawing.Size(228, 20)
        Me.txtApplicationName.TabIndex = 0
        '
        'lblVirtualDir
        '
        Me.lblVirtualDir.AutoSize = True
        Me.lblVirtualDir.Location = New System.Drawing.Point(17, 5)
        Me.lblVirtualDir.Name = "lblVirtualDir"
        Me.lblVirtualDir.Size = New System.Drawing.Size(112, 13)
        Me.lblVirtualDir.TabIndex = 1
        Me.lblVirtualDir.Text = "Virtual Directory Name"
        '
        'pnlVirtualDirectory
        '
        Me.pnlVirtualDirectory.Controls.Add(Me.cmdRemoveApplication)
        Me.pnlVirtualDirectory.Controls.Add(Me.lblVirtualDir)
        Me.pnlVirtualDirectory.Controls.Add(Me.txtApplicationName)
        Me.pnlVirtualDirectory.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlVirtualDirectory.Location = New System.Drawing.Point(0, 102)
        Me.pnlVirtualDirectory.Name = "pnlVirtualDirectory"
        Me.pnlVirtualDirectory.Size = New System.Drawing.Size(260, 87)
        Me.pnlVirtualDirectory.TabIndex = 19
        '
        'cmdRemoveApplication
        '
        Me.cmdRemoveApplication.BackColor = System.Drawing.Color.White
        Me.cmdRemoveApplication.Location = New System.Drawing.Point(53, 47)
        Me.cmdRemoveApplication.Name = "cmdRemoveApplication"
        Me.cmdRemoveApplication.Size = New System.Drawing.Size(150, 30)
        Me.cmdRemoveApplication.TabIndex = 10
        Me.cmdRemoveApplication.Text = "Remove Application"
        Me.cmdRemoveApplication.UseVisualStyleBackColor = False
        '
        'pnlCreateApplication
        '
        Me.pnlCreateApplication.Controls.Add(Me.Label1)
        Me.pnlCreateApplication.Controls.Add(Me.txtNewApplicationName)
        Me.pnlCreateApplication.Controls.Add(Me.cmdCreateApplication)
        Me.pnlCreateApplication.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlCreateApplication.Location = New System.Drawing.Point(0, 189)
        Me.pnlCreateApplication.Name = "pnlCreateApplication"
        Me.pnlCreateApplication.Size = New System.Drawing.Size(260, 93)
        Me.pnlCreateApplication.TabIndex = 20
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 13)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Virtual Directory Name"
        '
        'txtNewApplicationName
        '
        Me.txtNewApplicationName.Location = New System.Drawing.Point(17, 20)
        Me.txtNewApplicationName.Name = "txtNewApplicationName"
        Me.txtNewApplicationName.Size = New System.Drawing.Size(228, 20)
        Me.txtNewApplicationName.TabIndex = 15
        Me.txtNewApplicationName.Text = "LanroRex"
        '
        'TaskWebsiteCtl_WebsiteSelected
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlCreateApplication)
        Me.Controls.Add(Me.pnlVirtualDirectory)
        Me.Controls.Add(Me.pnlChangeWebsite)
        Me.Controls.Add(Me.pnlWebsite)
        Me.Name = "TaskWebsiteCtl_WebsiteSelected"
        Me.Size = New System.Drawing.Size(260, 300)
        Me.pnlWebsite.ResumeLayout(False)
        Me.pnlWebsite.PerformLayout()
        Me.pnlChangeWebsite.ResumeLayout(False)
        Me.pnlVirtualDirectory.ResumeLayout(False)
        Me.pnlVirtualDirectory.PerformLayout()
        Me.pnlCreateApplication.ResumeLayout(False)
        Me.pnlCreateApplication.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents txtWebsiteName As System.Windows.Forms.TextBox
    Friend WithEvents cmdCreateApplication As System.Windows.Forms.Button
    Friend WithEvents cmdChangeWebsite As System.Windows.Forms.Button
    Friend WithEvents pnlWebsite As System.Windows.Forms.Panel
    Friend WithEvents pnlChangeWebsite As System.Windows.Forms.Panel
    Friend WithEvents lblVirtualDir As System.Windows.Forms.Label
    Friend WithEvents txtApplicationName As System.Windows.Forms.TextBox
    Friend WithEvents pnlVirtualDirectory As System.Windows.Forms.Panel
    Friend WithEvents cmdRemoveApplication As System.Windows.Forms.Button
    Friend WithEvents pnlCreateApplication As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtNewApplicationName As System.Windows.Forms.TextBox
End Class
