<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskActivation_DidtWork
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TaskActivation_DidtWork))
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdActivateManually = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdTryAgain = New System.Windows.Forms.Button
        Me.lnkViewError = New System.Windows.Forms.LinkLabel
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(243, 65)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "The LanroRex activation service could not be contacted. There might be an i" & _
            "ssue with your Internet Connection or Proxy Server."
        '
        'cmdActivateManually
        '
        Me.cmdActivateManually.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdActivateManually.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdActivateManually.ForeColor = System.Drawing.Color.White
        Me.cmdActivateManually.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdActivateManually.Location = New System.Drawing.Point(15, 114)
        Me.cmdActivateManually.Name = "cmdActivateManually"
        Me.cmdActivateManually.Size = New System.Drawing.Size(240, 31)
        Me.cmdActivateManually.TabIndex = 4
        Me.cmdActivateManually.Text = "Activate Manually"
        Me.cmdActivateManually.UseVisualStyleBackColor = False
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(180, 151)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdTryAgain
        '
        Me.cmdTryAgain.Location = New System.Drawing.Point(15, 77)
        Me.cmdTryAgain.Name = "cmdTryAgain"
        Me.cmdTryAgain.Size = New System.Drawing.Size(240, 31)
        Me.cmdTryAgain.TabIndex = 4
        Me.cmdTryAgain.Text = "Try Again"
        Me.cmdTryAgain.UseVisualStyleBackColor = True
        '
        'lnkViewError
        '
        Me.lnkViewError.AutoSize = True
        Me.lnkViewError.Location = New System.Drawing.Point(12, 161)
        Me.lnkViewError.Name = "lnkViewError"
        Me.lnkViewError.Size = New System.Drawing.Size(87, 13)
        Me.lnkViewError.TabIndex = 4
        Me.lnkViewError.TabStop = True
        Me.lnkViewError.Text = "View error details"
        '
        'TaskActivation_DidtWork
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(269, 190)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdActivateManually)
        Me.Controls.Add(Me.cmdTryAgain)
        Me.Controls.Add(Me.lnkViewError)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "TaskActivation_DidtWork"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Couldn't Activate Online"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdActivateManually As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdTryAgain As System.Windows.Forms.Button
    Friend WithEvents lnkViewError As System.Windows.Forms.LinkLabel
End Class
