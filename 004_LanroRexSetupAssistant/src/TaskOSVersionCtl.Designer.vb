<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskOSVersionCtl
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
    Me.lblSystem = New System.Windows.Forms.Label
    Me.txtSystem = New System.Windows.Forms.TextBox
    Me.Panel1 = New System.Windows.Forms.Panel
    Me.txtInfo = New System.Windows.Forms.TextBox
    Me.lblWhatVersions = New System.Windows.Forms.Label
    Me.listSupportedVersions = New System.Windows.Forms.ListBox
    Me.Panel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'lblSystem
    '
    Me.lblSystem.AutoSize = True
    Me.lblSystem.Location = New System.Drawing.Point(6, 6)
    Me.lblSystem.Name = "lblSystem"
    Me.lblSystem.Size = New System.Drawing.Size(41, 13)
    Me.lblSystem.TabIndex = 0
    Me.lblSystem.Text = "System"
    '
    'txtSystem
    '
    Me.txtSystem.Location = New System.Drawing.Point(9, 22)
    Me.txtSystem.Name = "txtSystem"
    Me.txtSystem.ReadOnly = True
    Me.txtSystem.Size = New System.Drawing.Size(240, 20)
    Me.txtSystem.TabIndex = 3
    '
    'Panel1
    '
    Me.Panel1.Controls.Add(Me.listSupportedVersions)
    Me.Panel1.Controls.Add(Me.lblWhatVersions)
    Me.Panel1.Controls.Add(Me.txtInfo)
    Me.Panel1.Location = New System.Drawing.Point(9, 49)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(240, 178)
    Me.Panel1.TabIndex = 9
    '
    'txtInfo
    '
    Me.txtInfo.Dock = System.Windows.Forms.DockStyle.Top
    Me.txtInfo.Location = New System.Drawing.Point(0, 0)
    Me.txtInfo.Multiline = True
    Me.txtInfo.Name = "txtInfo"
    Me.txtInfo.ReadOnly = True
    Me.txtInfo.Size = New System.Drawing.Size(240, 51)
    Me.txtInfo.TabIndex = 0
    '
    'lblWhatVersions
    '
    Me.lblWhatVersions.AutoSize = True
    Me.lblWhatVersions.Location = New System.Drawing.Point(-3, 54)
    Me.lblWhatVersions.Name = "lblWhatVersions"
    Me.lblWhatVersions.Size = New System.Drawing.Size(98, 13)
    Me.lblWhatVersions.TabIndex = 1
    Me.lblWhatVersions.Text = "Supported Systems"
    Me.lblWhatVersions.Visible = False
    '
    'listSupportedVersions
    '
    Me.listSupportedVersions.FormattingEnabled = True
    Me.listSupportedVersions.Items.AddRange(New Object() {"Windows Server 2008 (All Editions)", "Windows Server 2003 (All Editions)", "Windows 7 Ultimate", "Windows 7 Enterprise", "Windows 7 Professional", "Windows 7 Home Premium", "Windows Vista Ultimate", "Windows Vista Business", "Windows Vista Home Premium", "Windows XP Professional"})
    Me.listSupportedVersions.Location = New System.Drawing.Point(0, 67)
    Me.listSupportedVersions.Name = "listSupportedVersions"
    Me.listSupportedVersions.Size = New System.Drawing.Size(240, 108)
    Me.listSupportedVersions.TabIndex = 2
    Me.listSupportedVersions.Visible = False
    '
    'TaskOSVersionCtl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.SystemColors.Control
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.txtSystem)
    Me.Controls.Add(Me.lblSystem)
    Me.Name = "TaskOSVersionCtl"
    Me.Size = New System.Drawing.Size(260, 230)
    Me.Panel1.ResumeLayout(False)
    Me.Panel1.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents lblSystem As System.Windows.Forms.Label
  Friend WithEvents txtSystem As System.Windows.Forms.TextBox
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents txtInfo As System.Windows.Forms.TextBox
  Friend WithEvents listSupportedVersions As System.Windows.Forms.ListBox
  Friend WithEvents lblWhatVersions As System.Windows.Forms.Label

End Class
