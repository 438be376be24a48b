<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskIISCtl_XP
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TaskIISCtl_XP))
        Me.lblIISStatus = New System.Windows.Forms.Label()
        Me.grpInstallation = New System.Windows.Forms.GroupBox()
        Me.linkIIS51Help = New System.Windows.Forms.LinkLabel()
        Me.lblMustBeInstalled = New System.Windows.Forms.Label()
        Me.cmdLoadDotNetFramework = New System.Windows.Forms.Button()
        Me.cmdAfterInstallIIS = New System.Windows.Forms.Button()
        Me.grpInstallation.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblIISStatus
        '
        Me.lblIISStatus.Location = New System.Drawing.Point(0, 10)
        Me.lblIISStatus.Margin = New System.Windows.Forms.Padding(7, 0, 7, 0)
        Me.lblIISStatus.Name = "lblIISStatus"
        Me.lblIISStatus.Size = New System.Drawing.Size(260, 31)
        Me.lblIISStatus.TabIndex = 10
        Me.lblIISStatus.Text = "IIS is installed"
        Me.lblIISStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grpInstallation
        '
        Me.grpInstallation.BackColor = System.Drawing.SystemColors.Control
        Me.grpInstallation.Controls.Add(Me.linkIIS51Help)
        Me.grpInstallation.Controls.Add(Me.lblMustBeInstalled)
        Me.grpInstallation.Location = New System.Drawing.Point(9, 42)
        Me.grpInstallation.Name = "grpInstallation"
        Me.grpInstallation.Size = New System.Drawing.Size(240, 148)
        Me.grpInstallation.TabIndex = 9
        Me.grpInstallation.TabStop = False
        Me.grpInstallation.Text = "Installation"
        '
        'linkIIS51Help
        '
        Me.linkIIS51Help.AutoSize = True
        Me.linkIIS51Help.Location = New System.Drawing.Point(27, 125)
        Me.linkIIS51Help.Name = "linkIIS51Help"
        Me.linkIIS51Help.Size = New System.Drawing.Size(180, 13)
        Me.linkIIS51Help.TabIndex = 1
        Me.linkIIS51Help.TabStop = True
        Me.linkIIS51Help.Text = "How do I install IIS on Windows XP?"
        '
        'lblMustBeInstalled
        '
        Me.lblMustBeInstalled.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblMustBeInstalled.Location = New System.Drawing.Point(3, 16)
        Me.lblMustBeInstalled.Name = "lblMustBeInstalled"
        Me.lblMustBeInstalled.Size = New System.Drawing.Size(234, 109)
        Me.lblMustBeInstalled.TabIndex = 0
        Me.lblMustBeInstalled.Text = resources.GetString("lblMustBeInstalled.Text")
        Me.lblMustBeInstalled.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdLoadDotNetFramework
        '
        Me.cmdLoadDotNetFramework.BackColor = System.Drawing.Color.White
        Me.cmdLoadDotNetFramework.Location = New System.Drawing.Point(30, 196)
        Me.cmdLoadDotNetFramework.Name = "cmdLoadDotNetFramework"
        Me.cmdLoadDotNetFramework.Size = New System.Drawing.Size(200, 31)
        Me.cmdLoadDotNetFramework.TabIndex = 11
        Me.cmdLoadDotNetFramework.Text = "Configure ASP .NET"
        Me.cmdLoadDotNetFramework.UseVisualStyleBackColor = False
        '
        'cmdAfterInstallIIS
        '
        Me.cmdAfterInstallIIS.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdAfterInstallIIS.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAfterInstallIIS.ForeColor = System.Drawing.Color.White
        Me.cmdAfterInstallIIS.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdAfterInstallIIS.Location = New System.Drawing.Point(31, 196)
        Me.cmdAfterInstallIIS.Name = "cmdAfterInstallIIS"
        Me.cmdAfterInstallIIS.Size = New System.Drawing.Size(200, 31)
        Me.cmdAfterInstallIIS.TabIndex = 12
        Me.cmdAfterInstallIIS.Text = "Click here after installing IIS"
        Me.cmdAfterInstallIIS.UseVisualStyleBackColor = False
        '
        'TaskIISCtl_XP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmdAfterInstallIIS)
        Me.Controls.Add(Me.cmdLoadDotNetFramework)
        Me.Controls.Add(Me.lblIISStatus)
        Me.Controls.Add(Me.grpInstallation)
        Me.Name = "TaskIISCtl_XP"
        Me.Size = New System.Drawing.Size(260, 233)
        Me.grpInstallation.ResumeLayout(False)
        Me.grpInstallation.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblIISStatus As System.Windows.Forms.Label
    Friend WithEvents grpInstallation As System.Windows.Forms.GroupBox
    Friend WithEvents lblMustBeInstalled As System.Windows.Forms.Label
    Friend WithEvents linkIIS51Help As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdLoadDotNetFramework As System.Windows.Forms.Button
    Friend WithEvents cmdAfterInstallIIS As System.Windows.Forms.Button

End Class
