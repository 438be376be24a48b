<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskTheEndCtl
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
        Me.linkLabel = New System.Windows.Forms.LinkLabel()
        Me.pnlInvalid = New System.Windows.Forms.Panel()
        Me.cmdContinueInstallation = New System.Windows.Forms.Button()
        Me.lblNotInstalled = New System.Windows.Forms.Label()
        Me.pnlValid = New System.Windows.Forms.Panel()
        Me.lblLanroRexInstalled = New System.Windows.Forms.Label()
        Me.pnlSetAcknowledgementUrl = New System.Windows.Forms.Panel()
        Me.cmdSaveAcknowledgementUrl = New System.Windows.Forms.Button()
        Me.txtAcknowledgementUrl = New System.Windows.Forms.TextBox()
        Me.lblAcknowledgementUrl = New System.Windows.Forms.Label()
        Me.pnlInvalid.SuspendLayout()
        Me.pnlValid.SuspendLayout()
        Me.pnlSetAcknowledgementUrl.SuspendLayout()
        Me.SuspendLayout()
        '
        'linkLabel
        '
        Me.linkLabel.AutoSize = True
        Me.linkLabel.Location = New System.Drawing.Point(18, 48)
        Me.linkLabel.Name = "linkLabel"
        Me.linkLabel.Size = New System.Drawing.Size(59, 13)
        Me.linkLabel.TabIndex = 0
        Me.linkLabel.TabStop = True
        Me.linkLabel.Text = "LinkLabel1"
        '
        'pnlInvalid
        '
        Me.pnlInvalid.Controls.Add(Me.cmdContinueInstallation)
        Me.pnlInvalid.Controls.Add(Me.lblNotInstalled)
        Me.pnlInvalid.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlInvalid.Location = New System.Drawing.Point(0, 0)
        Me.pnlInvalid.Name = "pnlInvalid"
        Me.pnlInvalid.Size = New System.Drawing.Size(260, 72)
        Me.pnlInvalid.TabIndex = 1
        '
        'cmdContinueInstallation
        '
        Me.cmdContinueInstallation.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdContinueInstallation.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdContinueInstallation.ForeColor = System.Drawing.Color.White
        Me.cmdContinueInstallation.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdContinueInstallation.Location = New System.Drawing.Point(30, 35)
        Me.cmdContinueInstallation.Name = "cmdContinueInstallation"
        Me.cmdContinueInstallation.Size = New System.Drawing.Size(200, 31)
        Me.cmdContinueInstallation.TabIndex = 5
        Me.cmdContinueInstallation.Text = "Continue Setup"
        Me.cmdContinueInstallation.UseVisualStyleBackColor = False
        '
        'lblNotInstalled
        '
        Me.lblNotInstalled.AutoSize = True
        Me.lblNotInstalled.Location = New System.Drawing.Point(39, 15)
        Me.lblNotInstalled.Name = "lblNotInstalled"
        Me.lblNotInstalled.Size = New System.Drawing.Size(179, 13)
        Me.lblNotInstalled.TabIndex = 0
        Me.lblNotInstalled.Text = "LanroRex requires further setup"
        '
        'pnlValid
        '
        Me.pnlValid.Controls.Add(Me.lblLanroRexInstalled)
        Me.pnlValid.Controls.Add(Me.linkLabel)
        Me.pnlValid.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlValid.Location = New System.Drawing.Point(0, 72)
        Me.pnlValid.Name = "pnlValid"
        Me.pnlValid.Size = New System.Drawing.Size(260, 74)
        Me.pnlValid.TabIndex = 2
        '
        'lblLanroRexInstalled
        '
        Me.lblLanroRexInstalled.Location = New System.Drawing.Point(18, 15)
        Me.lblLanroRexInstalled.Name = "lblLanroRexInstalled"
        Me.lblLanroRexInstalled.Size = New System.Drawing.Size(214, 33)
        Me.lblLanroRexInstalled.TabIndex = 1
        Me.lblLanroRexInstalled.Text = "LanroRex has been fully installed. You may open it here:"
        '
        'pnlSetAcknowledgementUrl
        '
        Me.pnlSetAcknowledgementUrl.Controls.Add(Me.cmdSaveAcknowledgementUrl)
        Me.pnlSetAcknowledgementUrl.Controls.Add(Me.txtAcknowledgementUrl)
        Me.pnlSetAcknowledgementUrl.Controls.Add(Me.lblAcknowledgementUrl)
        Me.pnlSetAcknowledgementUrl.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSetAcknowledgementUrl.Location = New System.Drawing.Point(0, 146)
        Me.pnlSetAcknowledgementUrl.Name = "pnlSetAcknowledgementUrl"
        Me.pnlSetAcknowledgementUrl.Size = New System.Drawing.Size(260, 111)
        Me.pnlSetAcknowledgementUrl.TabIndex = 3
        '
        'cmdSaveAcknowledgementUrl
        '
        Me.cmdSaveAcknowledgementUrl.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdSaveAcknowledgementUrl.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSaveAcknowledgementUrl.ForeColor = System.Drawing.Color.White
        Me.cmdSaveAcknowledgementUrl.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdSaveAcknowledgementUrl.Location = New System.Drawing.Point(30, 70)
        Me.cmdSaveAcknowledgementUrl.Name = "cmdSaveAcknowledgementUrl"
        Me.cmdSaveAcknowledgementUrl.Size = New System.Drawing.Size(200, 31)
        Me.cmdSaveAcknowledgementUrl.TabIndex = 4
        Me.cmdSaveAcknowledgementUrl.Text = "Save"
        Me.cmdSaveAcknowledgementUrl.UseVisualStyleBackColor = False
        '
        'txtAcknowledgementUrl
        '
        Me.txtAcknowledgementUrl.Location = New System.Drawing.Point(20, 40)
        Me.txtAcknowledgementUrl.Name = "txtAcknowledgementUrl"
        Me.txtAcknowledgementUrl.Size = New System.Drawing.Size(220, 20)
        Me.txtAcknowledgementUrl.TabIndex = 3
        '
        'lblAcknowledgementUrl
        '
        Me.lblAcknowledgementUrl.Location = New System.Drawing.Point(18, 3)
        Me.lblAcknowledgementUrl.Name = "lblAcknowledgementUrl"
        Me.lblAcknowledgementUrl.Size = New System.Drawing.Size(214, 33)
        Me.lblAcknowledgementUrl.TabIndex = 2
        Me.lblAcknowledgementUrl.Text = "The URL for acknowledging emails needs to be set up. Please specify the URL below" & _
            ":"
        '
        'TaskTheEndCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlSetAcknowledgementUrl)
        Me.Controls.Add(Me.pnlValid)
        Me.Controls.Add(Me.pnlInvalid)
        Me.Name = "TaskTheEndCtl"
        Me.Size = New System.Drawing.Size(260, 258)
        Me.pnlInvalid.ResumeLayout(False)
        Me.pnlInvalid.PerformLayout()
        Me.pnlValid.ResumeLayout(False)
        Me.pnlValid.PerformLayout()
        Me.pnlSetAcknowledgementUrl.ResumeLayout(False)
        Me.pnlSetAcknowledgementUrl.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents linkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlInvalid As System.Windows.Forms.Panel
    Friend WithEvents lblNotInstalled As System.Windows.Forms.Label
    Friend WithEvents pnlValid As System.Windows.Forms.Panel
    Friend WithEvents lblLanroRexInstalled As System.Windows.Forms.Label
    Friend WithEvents pnlSetAcknowledgementUrl As System.Windows.Forms.Panel
    Friend WithEvents lblAcknowledgementUrl As System.Windows.Forms.Label
    Friend WithEvents cmdSaveAcknowledgementUrl As System.Windows.Forms.Button
    Friend WithEvents txtAcknowledgementUrl As System.Windows.Forms.TextBox
    Friend WithEvents cmdContinueInstallation As System.Windows.Forms.Button

End Class
