<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskInstallationSummaryCtl_CantInstall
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
        Me.linkRunLanroRex = New System.Windows.Forms.LinkLabel
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.pnlIncomplete = New System.Windows.Forms.Panel
        Me.lblIncomplete = New System.Windows.Forms.Label
        Me.pnlCantInstall = New System.Windows.Forms.Panel
        Me.lblCantInstall = New System.Windows.Forms.Label
        Me.pnlValid = New System.Windows.Forms.Panel
        Me.linkLanroRexSupport = New System.Windows.Forms.LinkLabel
        Me.pnlMessage = New System.Windows.Forms.Panel
        Me.pnlMain.SuspendLayout()
        Me.pnlIncomplete.SuspendLayout()
        Me.pnlCantInstall.SuspendLayout()
        Me.pnlValid.SuspendLayout()
        Me.pnlMessage.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblOverallStatus
        '
        Me.lblOverallStatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(177, Byte), Integer))
        Me.lblOverallStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblOverallStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOverallStatus.ForeColor = System.Drawing.Color.White
        Me.lblOverallStatus.Location = New System.Drawing.Point(0, 0)
        Me.lblOverallStatus.Name = "lblOverallStatus"
        Me.lblOverallStatus.Size = New System.Drawing.Size(240, 33)
        Me.lblOverallStatus.TabIndex = 0
        Me.lblOverallStatus.Text = "LanroRex is fully installed"
        Me.lblOverallStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'linkRunLanroRex
        '
        Me.linkRunLanroRex.Dock = System.Windows.Forms.DockStyle.Top
        Me.linkRunLanroRex.Location = New System.Drawing.Point(0, 0)
        Me.linkRunLanroRex.Name = "linkRunLanroRex"
        Me.linkRunLanroRex.Size = New System.Drawing.Size(240, 29)
        Me.linkRunLanroRex.TabIndex = 1
        Me.linkRunLanroRex.TabStop = True
        Me.linkRunLanroRex.Text = "Click here to run LanroRex"
        Me.linkRunLanroRex.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.pnlIncomplete)
        Me.pnlMain.Controls.Add(Me.pnlCantInstall)
        Me.pnlMain.Controls.Add(Me.pnlValid)
        Me.pnlMain.Controls.Add(Me.linkLanroRexSupport)
        Me.pnlMain.Controls.Add(Me.pnlMessage)
        Me.pnlMain.Location = New System.Drawing.Point(10, 10)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(240, 206)
        Me.pnlMain.TabIndex = 2
        '
        'pnlIncomplete
        '
        Me.pnlIncomplete.Controls.Add(Me.lblIncomplete)
        Me.pnlIncomplete.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlIncomplete.Location = New System.Drawing.Point(0, 114)
        Me.pnlIncomplete.Name = "pnlIncomplete"
        Me.pnlIncomplete.Size = New System.Drawing.Size(240, 69)
        Me.pnlIncomplete.TabIndex = 6
        '
        'lblIncomplete
        '
        Me.lblIncomplete.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblIncomplete.Location = New System.Drawing.Point(0, 0)
        Me.lblIncomplete.Name = "lblIncomplete"
        Me.lblIncomplete.Size = New System.Drawing.Size(240, 69)
        Me.lblIncomplete.TabIndex = 0
        Me.lblIncomplete.Text = "To complete the installation of LanroRex please click the Next button to pr" & _
            "oceed to the next step, or click on an item on the list of installation tasks."
        Me.lblIncomplete.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pnlCantInstall
        '
        Me.pnlCantInstall.Controls.Add(Me.lblCantInstall)
        Me.pnlCantInstall.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlCantInstall.Location = New System.Drawing.Point(0, 62)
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
        'pnlValid
        '
        Me.pnlValid.Controls.Add(Me.linkRunLanroRex)
        Me.pnlValid.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlValid.Location = New System.Drawing.Point(0, 33)
        Me.pnlValid.Name = "pnlValid"
        Me.pnlValid.Size = New System.Drawing.Size(240, 29)
        Me.pnlValid.TabIndex = 4
        '
        'linkLanroRexSupport
        '
        Me.linkLanroRexSupport.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.linkLanroRexSupport.Location = New System.Drawing.Point(0, 183)
        Me.linkLanroRexSupport.Name = "linkLanroRexSupport"
        Me.linkLanroRexSupport.Size = New System.Drawing.Size(240, 23)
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
        Me.pnlMessage.Size = New System.Drawing.Size(240, 33)
        Me.pnlMessage.TabIndex = 2
        '
        'TaskInstallationSummaryCtl_CantInstall
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlMain)
        Me.Name = "TaskInstallationSummaryCtl_CantInstall"
        Me.Size = New System.Drawing.Size(260, 230)
        Me.pnlMain.ResumeLayout(False)
        Me.pnlIncomplete.ResumeLayout(False)
        Me.pnlCantInstall.ResumeLayout(False)
        Me.pnlValid.ResumeLayout(False)
        Me.pnlMessage.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblOverallStatus As System.Windows.Forms.Label
    Friend WithEvents linkRunLanroRex As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents linkLanroRexSupport As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlMessage As System.Windows.Forms.Panel
    Friend WithEvents pnlValid As System.Windows.Forms.Panel
    Friend WithEvents pnlCantInstall As System.Windows.Forms.Panel
    Friend WithEvents lblCantInstall As System.Windows.Forms.Label
    Friend WithEvents pnlIncomplete As System.Windows.Forms.Panel
    Friend WithEvents lblIncomplete As System.Windows.Forms.Label

End Class
