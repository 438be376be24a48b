<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskInstallationSummaryCtl_Invalid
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
        Me.lblOverallStatus = New System.Windows.Forms.Label
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.pnlIncomplete = New System.Windows.Forms.Panel
        Me.cmdProceedSetup = New System.Windows.Forms.Button
        Me.pnlCantInstall = New System.Windows.Forms.Panel
        Me.lblCantInstall = New System.Windows.Forms.Label
        Me.linkLanroRexSupport = New System.Windows.Forms.LinkLabel
        Me.pnlMessage = New System.Windows.Forms.Panel
        Me.pnlMain.SuspendLayout()
        Me.pnlIncomplete.SuspendLayout()
        Me.pnlCantInstall.SuspendLayout()
        Me.pnlMessage.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblOverallStatus
        '
        Me.lblOverallStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblOverallStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblOverallStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOverallStatus.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblOverallStatus.Location = New System.Drawing.Point(0, 0)
        Me.lblOverallStatus.Name = "lblOverallStatus"
        Me.lblOverallStatus.Size = New System.Drawing.Size(240, 49)
        Me.lblOverallStatus.TabIndex = 0
        Me.lblOverallStatus.Text = "Some additional setup tasks are required before LanroRex can be used"
        Me.lblOverallStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.pnlIncomplete)
        Me.pnlMain.Controls.Add(Me.pnlCantInstall)
        Me.pnlMain.Controls.Add(Me.linkLanroRexSupport)
        Me.pnlMain.Controls.Add(Me.pnlMessage)
        Me.pnlMain.Location = New System.Drawing.Point(10, 10)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(240, 206)
        Me.pnlMain.TabIndex = 2
        '
        'pnlIncomplete
        '
        Me.pnlIncomplete.Controls.Add(Me.cmdProceedSetup)
        Me.pnlIncomplete.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlIncomplete.Location = New System.Drawing.Point(0, 101)
        Me.pnlIncomplete.Name = "pnlIncomplete"
        Me.pnlIncomplete.Size = New System.Drawing.Size(240, 85)
        Me.pnlIncomplete.TabIndex = 6
        '
        'cmdProceedSetup
        '
        Me.cmdProceedSetup.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdProceedSetup.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdProceedSetup.ForeColor = System.Drawing.Color.White
        Me.cmdProceedSetup.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdProceedSetup.Location = New System.Drawing.Point(19, 20)
        Me.cmdProceedSetup.Name = "cmdProceedSetup"
        Me.cmdProceedSetup.Size = New System.Drawing.Size(200, 30)
        Me.cmdProceedSetup.TabIndex = 0
        Me.cmdProceedSetup.Text = "Continue Setup"
        Me.cmdProceedSetup.UseVisualStyleBackColor = False
        '
        'pnlCantInstall
        '
        Me.pnlCantInstall.Controls.Add(Me.lblCantInstall)
        Me.pnlCantInstall.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlCantInstall.Location = New System.Drawing.Point(0, 49)
        Me.pnlCantInstall.Name = "pnlCantInstall"
        Me.pnlCantInstall.Size = New System.Drawing.Size(240, 52)
        Me.pnlCantInstall.TabIndex = 5
        '
        'lblCantInstall
        '
        Me.lblCantInstall.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblCantInstall.Location = New System.Drawing.Point(0, 0)
        Me.lblCantInstall.Name = "lblCantInstall"
        Me.lblCantInstall.Size = New System.Drawing.Size(240, 48)
        Me.lblCantInstall.TabIndex = 0
        Me.lblCantInstall.Text = "LanroRex may not be installed on this version of Windows"
        Me.lblCantInstall.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'linkLanroRexSupport
        '
        Me.linkLanroRexSupport.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.linkLanroRexSupport.Location = New System.Drawing.Point(0, 186)
        Me.linkLanroRexSupport.Name = "linkLanroRexSupport"
        Me.linkLanroRexSupport.Size = New System.Drawing.Size(240, 20)
        Me.linkLanroRexSupport.TabIndex = 3
        Me.linkLanroRexSupport.TabStop = True
        Me.linkLanroRexSupport.Text = "Click here for help with installation"
        Me.linkLanroRexSupport.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pnlMessage
        '
        Me.pnlMessage.Controls.Add(Me.lblOverallStatus)
        Me.pnlMessage.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMessage.Location = New System.Drawing.Point(0, 0)
        Me.pnlMessage.Name = "pnlMessage"
        Me.pnlMessage.Size = New System.Drawing.Size(240, 49)
        Me.pnlMessage.TabIndex = 2
        '
        'TaskInstallationSummaryCtl_Invalid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlMain)
        Me.Name = "TaskInstallationSummaryCtl_Invalid"
        Me.Size = New System.Drawing.Size(260, 230)
        Me.pnlMain.ResumeLayout(False)
        Me.pnlIncomplete.ResumeLayout(False)
        Me.pnlCantInstall.ResumeLayout(False)
        Me.pnlMessage.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblOverallStatus As System.Windows.Forms.Label
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents linkLanroRexSupport As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlMessage As System.Windows.Forms.Panel
    Friend WithEvents pnlCantInstall As System.Windows.Forms.Panel
    Friend WithEvents lblCantInstall As System.Windows.Forms.Label
    Friend WithEvents pnlIncomplete As System.Windows.Forms.Panel
    Friend WithEvents cmdProceedSetup As System.Windows.Forms.Button

End Class
