<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskWebSiteCtl_WebsiteSelected_Change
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TaskWebSiteCtl_WebsiteSelected_Change))
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdChange = New System.Windows.Forms.Button
        Me.txtCurrentWebsite = New System.Windows.Forms.TextBox
        Me.lblNewWebsite = New System.Windows.Forms.Label
        Me.cboNewWebsite = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(284, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "LanroRex is currently installed at the following website"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(243, 116)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 20
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdChange
        '
        Me.cmdChange.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdChange.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdChange.ForeColor = System.Drawing.Color.White
        Me.cmdChange.Location = New System.Drawing.Point(16, 111)
        Me.cmdChange.Name = "cmdChange"
        Me.cmdChange.Size = New System.Drawing.Size(220, 30)
        Me.cmdChange.TabIndex = 15
        Me.cmdChange.Text = "Confirm website change"
        Me.cmdChange.UseVisualStyleBackColor = False
        '
        'txtCurrentWebsite
        '
        Me.txtCurrentWebsite.Location = New System.Drawing.Point(16, 29)
        Me.txtCurrentWebsite.Name = "txtCurrentWebsite"
        Me.txtCurrentWebsite.ReadOnly = True
        Me.txtCurrentWebsite.Size = New System.Drawing.Size(302, 20)
        Me.txtCurrentWebsite.TabIndex = 5
        '
        'lblNewWebsite
        '
        Me.lblNewWebsite.AutoSize = True
        Me.lblNewWebsite.Location = New System.Drawing.Point(13, 61)
        Me.lblNewWebsite.Name = "lblNewWebsite"
        Me.lblNewWebsite.Size = New System.Drawing.Size(222, 13)
        Me.lblNewWebsite.TabIndex = 4
        Me.lblNewWebsite.Text = "Select the required website from the list below"
        '
        'cboNewWebsite
        '
        Me.cboNewWebsite.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNewWebsite.FormattingEnabled = True
        Me.cboNewWebsite.Location = New System.Drawing.Point(16, 78)
        Me.cboNewWebsite.Name = "cboNewWebsite"
        Me.cboNewWebsite.Size = New System.Drawing.Size(302, 21)
        Me.cboNewWebsite.TabIndex = 10
        '
        'TaskWebSiteCtl_WebsiteSelected_Change
        '
        Me.AcceptButton = Me.cmdChange
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(333, 154)
        Me.ControlBox = False
        Me.Controls.Add(Me.cboNewWebsite)
        Me.Controls.Add(Me.lblNewWebsite)
        Me.Controls.Add(Me.txtCurrentWebsite)
        Me.Controls.Add(Me.cmdChange)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "TaskWebSiteCtl_WebsiteSelected_Change"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Change Website"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdChange As System.Windows.Forms.Button
    Friend WithEvents txtCurrentWebsite As System.Windows.Forms.TextBox
    Friend WithEvents lblNewWebsite As System.Windows.Forms.Label
    Friend WithEvents cboNewWebsite As System.Windows.Forms.ComboBox
End Class
