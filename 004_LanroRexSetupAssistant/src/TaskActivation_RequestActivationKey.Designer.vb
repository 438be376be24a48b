<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskActivation_RequestActivationKey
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblIntro = New System.Windows.Forms.Label
        Me.txtRequestKey = New System.Windows.Forms.TextBox
        Me.cmdCopy = New System.Windows.Forms.Button
        Me.lnkActivationWebsite = New System.Windows.Forms.LinkLabel
        Me.cmdClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblIntro
        '
        Me.lblIntro.Location = New System.Drawing.Point(12, 9)
        Me.lblIntro.Name = "lblIntro"
        Me.lblIntro.Size = New System.Drawing.Size(360, 45)
        Me.lblIntro.TabIndex = 0
        Me.lblIntro.Text = "Send this request key to LanroRex by e-mail or through the activation page of our website. " & _
            "You will receive an activation key to enter with ""Enter Activation Key from Email or Website""."
        '
        'txtRequestKey
        '
        Me.txtRequestKey.Location = New System.Drawing.Point(15, 57)
        Me.txtRequestKey.Multiline = True
        Me.txtRequestKey.Name = "txtRequestKey"
        Me.txtRequestKey.ReadOnly = True
        Me.txtRequestKey.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRequestKey.Size = New System.Drawing.Size(357, 60)
        Me.txtRequestKey.TabIndex = 1
        '
        'cmdCopy
        '
        Me.cmdCopy.Location = New System.Drawing.Point(15, 123)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(120, 23)
        Me.cmdCopy.TabIndex = 2
        Me.cmdCopy.Text = "Copy to Clipboard"
        Me.cmdCopy.UseVisualStyleBackColor = True
        '
        'lnkActivationWebsite
        '
        Me.lnkActivationWebsite.AutoSize = True
        Me.lnkActivationWebsite.Location = New System.Drawing.Point(150, 128)
        Me.lnkActivationWebsite.Name = "lnkActivationWebsite"
        Me.lnkActivationWebsite.Size = New System.Drawing.Size(120, 13)
        Me.lnkActivationWebsite.TabIndex = 3
        Me.lnkActivationWebsite.TabStop = True
        Me.lnkActivationWebsite.Text = "Activation page"
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdClose.Location = New System.Drawing.Point(297, 160)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 4
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'TaskActivation_RequestActivationKey
        '
        Me.AcceptButton = Me.cmdClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(384, 195)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lnkActivationWebsite)
        Me.Controls.Add(Me.cmdCopy)
        Me.Controls.Add(Me.txtRequestKey)
        Me.Controls.Add(Me.lblIntro)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TaskActivation_RequestActivationKey"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Request Activation Key"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblIntro As System.Windows.Forms.Label
    Friend WithEvents txtRequestKey As System.Windows.Forms.TextBox
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
    Friend WithEvents lnkActivationWebsite As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
