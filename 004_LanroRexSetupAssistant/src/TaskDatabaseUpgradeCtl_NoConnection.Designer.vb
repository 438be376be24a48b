<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskDatabaseUpgradeCtl_NoConnection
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
        Me.lblUpgrades = New System.Windows.Forms.Label
        Me.cmdSetupConnection = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblUpgrades
        '
        Me.lblUpgrades.Location = New System.Drawing.Point(9, 16)
        Me.lblUpgrades.Name = "lblUpgrades"
        Me.lblUpgrades.Size = New System.Drawing.Size(238, 56)
        Me.lblUpgrades.TabIndex = 0
        Me.lblUpgrades.Text = "A valid database connection needs to be available before any upgrades can be appl" & _
            "ied."
        Me.lblUpgrades.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdSetupConnection
        '
        Me.cmdSetupConnection.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdSetupConnection.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSetupConnection.ForeColor = System.Drawing.Color.White
        Me.cmdSetupConnection.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdSetupConnection.Location = New System.Drawing.Point(27, 89)
        Me.cmdSetupConnection.Name = "cmdSetupConnection"
        Me.cmdSetupConnection.Size = New System.Drawing.Size(200, 30)
        Me.cmdSetupConnection.TabIndex = 1
        Me.cmdSetupConnection.Text = "Setup a Connection"
        Me.cmdSetupConnection.UseVisualStyleBackColor = False
        '
        'TaskDatabaseUpgradeCtl_NoConnection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmdSetupConnection)
        Me.Controls.Add(Me.lblUpgrades)
        Me.Name = "TaskDatabaseUpgradeCtl_NoConnection"
        Me.Size = New System.Drawing.Size(260, 230)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblUpgrades As System.Windows.Forms.Label
    Friend WithEvents cmdSetupConnection As System.Windows.Forms.Button

End Class
