<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskInstallationSummaryCtl_Valid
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TaskInstallationSummaryCtl_Valid))
        Me.lblOverallStatus = New System.Windows.Forms.Label
        Me.linkRunLanroRex = New System.Windows.Forms.LinkLabel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblClickLinkToRun = New System.Windows.Forms.Label
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblOverallStatus
        '
        Me.lblOverallStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblOverallStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOverallStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOverallStatus.Location = New System.Drawing.Point(0, 146)
        Me.lblOverallStatus.Name = "lblOverallStatus"
        Me.lblOverallStatus.Size = New System.Drawing.Size(260, 35)
        Me.lblOverallStatus.TabIndex = 0
        Me.lblOverallStatus.Text = "Installation Complete"
        Me.lblOverallStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'linkRunLanroRex
        '
        Me.linkRunLanroRex.Location = New System.Drawing.Point(0, 203)
        Me.linkRunLanroRex.Name = "linkRunLanroRex"
        Me.linkRunLanroRex.Size = New System.Drawing.Size(260, 16)
        Me.linkRunLanroRex.TabIndex = 1
        Me.linkRunLanroRex.TabStop = True
        Me.linkRunLanroRex.Text = "http://localhost/lanrorex"
        Me.linkRunLanroRex.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 1)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(260, 142)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'lblClickLinkToRun
        '
        Me.lblClickLinkToRun.Location = New System.Drawing.Point(0, 181)
        Me.lblClickLinkToRun.Name = "lblClickLinkToRun"
        Me.lblClickLinkToRun.Size = New System.Drawing.Size(260, 19)
        Me.lblClickLinkToRun.TabIndex = 4
        Me.lblClickLinkToRun.Text = "Click the following link to open LanroRex"
        Me.lblClickLinkToRun.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TaskInstallationSummaryCtl_Valid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblClickLinkToRun)
        Me.Controls.Add(Me.linkRunLanroRex)
        Me.Controls.Add(Me.lblOverallStatus)
        Me.Controls.Add(Me.PictureBox1)
        Me.Name = "TaskInstallationSummaryCtl_Valid"
        Me.Size = New System.Drawing.Size(260, 230)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblOverallStatus As System.Windows.Forms.Label
    Friend WithEvents linkRunLanroRex As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblClickLinkToRun As System.Windows.Forms.Label
End Class
