<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskIISCtl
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
        Me.grpInstallation = New System.Windows.Forms.GroupBox
        Me.cmdReinstallIIS = New System.Windows.Forms.Button
        Me.cmdInstallNow = New System.Windows.Forms.Button
        Me.lblMustBeInstalled = New System.Windows.Forms.Label
        Me.lblIISStatus = New System.Windows.Forms.Label
        Me.grpInstallation.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpInstallation
        '
        Me.grpInstallation.BackColor = System.Drawing.SystemColors.Control
        Me.grpInstallation.Controls.Add(Me.cmdReinstallIIS)
        Me.grpInstallation.Controls.Add(Me.cmdInstallNow)
        Me.grpInstallation.Controls.Add(Me.lblMustBeInstalled)
        Me.grpInstallation.Location = New System.Drawing.Point(9, 65)
        Me.grpInstallation.Name = "grpInstallation"
        Me.grpInstallation.Size = New System.Drawing.Size(240, 95)
        Me.grpInstallation.TabIndex = 7
        Me.grpInstallation.TabStop = False
        Me.grpInstallation.Text = "Installation"
        '
        'cmdReinstallIIS
        '
        Me.cmdReinstallIIS.BackColor = System.Drawing.Color.White
        Me.cmdReinstallIIS.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cmdReinstallIIS.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdReinstallIIS.Location = New System.Drawing.Point(42, 56)
        Me.cmdReinstallIIS.Name = "cmdReinstallIIS"
        Me.cmdReinstallIIS.Size = New System.Drawing.Size(150, 30)
        Me.cmdReinstallIIS.TabIndex = 2
        Me.cmdReinstallIIS.Text = "Reinstall IIS"
        Me.cmdReinstallIIS.UseVisualStyleBackColor = False
        '
        'cmdInstallNow
        '
        Me.cmdInstallNow.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdInstallNow.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cmdInstallNow.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdInstallNow.ForeColor = System.Drawing.Color.White
        Me.cmdInstallNow.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdInstallNow.Location = New System.Drawing.Point(42, 56)
        Me.cmdInstallNow.Name = "cmdInstallNow"
        Me.cmdInstallNow.Size = New System.Drawing.Size(150, 30)
        Me.cmdInstallNow.TabIndex = 1
        Me.cmdInstallNow.Text = "Install IIS"
        Me.cmdInstallNow.UseVisualStyleBackColor = False
        '
        'lblMustBeInstalled
        '
        Me.lblMustBeInstalled.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblMustBeInstalled.Location = New System.Drawing.Point(3, 16)
        Me.lblMustBeInstalled.Name = "lblMustBeInstalled"
        Me.lblMustBeInstalled.Size = New System.Drawing.Size(234, 37)
        Me.lblMustBeInstalled.TabIndex = 0
        Me.lblMustBeInstalled.Text = "IIS must be installed. You may install or reinstall IIS using the button below."
        Me.lblMustBeInstalled.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblIISStatus
        '
        Me.lblIISStatus.Location = New System.Drawing.Point(0, 9)
        Me.lblIISStatus.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.lblIISStatus.Name = "lblIISStatus"
        Me.lblIISStatus.Size = New System.Drawing.Size(260, 42)
        Me.lblIISStatus.TabIndex = 8
        Me.lblIISStatus.Text = "IIS is installed"
        Me.lblIISStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TaskIISCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblIISStatus)
        Me.Controls.Add(Me.grpInstallation)
        Me.Name = "TaskIISCtl"
        Me.Size = New System.Drawing.Size(260, 230)
        Me.grpInstallation.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpInstallation As System.Windows.Forms.GroupBox
    Friend WithEvents lblMustBeInstalled As System.Windows.Forms.Label
    Friend WithEvents cmdInstallNow As System.Windows.Forms.Button
    Friend WithEvents cmdReinstallIIS As System.Windows.Forms.Button
    Friend WithEvents lblIISStatus As System.Windows.Forms.Label

End Class
