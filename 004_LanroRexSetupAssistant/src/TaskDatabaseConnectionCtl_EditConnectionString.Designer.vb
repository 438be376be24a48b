<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskDatabaseConnectionCtl_EditConnectionString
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdSaveChanges = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.txtConnectionString = New System.Windows.Forms.TextBox
        Me.lblWhatIsDatabaseConnectionDefinition = New System.Windows.Forms.LinkLabel
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmdTestConnection = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(19, 39)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(311, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Please edit the OLE/DB connection string in the box below:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSaveChanges
        '
        Me.cmdSaveChanges.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdSaveChanges.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSaveChanges.ForeColor = System.Drawing.Color.White
        Me.cmdSaveChanges.Location = New System.Drawing.Point(36, 120)
        Me.cmdSaveChanges.Name = "cmdSaveChanges"
        Me.cmdSaveChanges.Size = New System.Drawing.Size(200, 30)
        Me.cmdSaveChanges.TabIndex = 10
        Me.cmdSaveChanges.Text = "Save Changes"
        Me.cmdSaveChanges.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(251, 125)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(119, 23)
        Me.cmdCancel.TabIndex = 20
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'txtConnectionString
        '
        Me.txtConnectionString.Location = New System.Drawing.Point(22, 62)
        Me.txtConnectionString.Name = "txtConnectionString"
        Me.txtConnectionString.Size = New System.Drawing.Size(348, 20)
        Me.txtConnectionString.TabIndex = 5
        '
        'lblWhatIsDatabaseConnectionDefinition
        '
        Me.lblWhatIsDatabaseConnectionDefinition.AutoSize = True
        Me.lblWhatIsDatabaseConnectionDefinition.Location = New System.Drawing.Point(19, 89)
        Me.lblWhatIsDatabaseConnectionDefinition.Name = "lblWhatIsDatabaseConnectionDefinition"
        Me.lblWhatIsDatabaseConnectionDefinition.Size = New System.Drawing.Size(151, 13)
        Me.lblWhatIsDatabaseConnectionDefinition.TabIndex = 25
        Me.lblWhatIsDatabaseConnectionDefinition.TabStop = True
        Me.lblWhatIsDatabaseConnectionDefinition.Text = "What is the connection string?"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Red
        Me.Label2.Location = New System.Drawing.Point(18, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(283, 19)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "Recommended for advanced users only!"
        '
        'cmdTestConnection
        '
        Me.cmdTestConnection.Location = New System.Drawing.Point(251, 89)
        Me.cmdTestConnection.Name = "cmdTestConnection"
        Me.cmdTestConnection.Size = New System.Drawing.Size(119, 23)
        Me.cmdTestConnection.TabIndex = 15
        Me.cmdTestConnection.Text = "Test Connection"
        Me.cmdTestConnection.UseVisualStyleBackColor = True
        '
        'TaskDatabaseConnectionCtl_EditConnectionString
        '
        Me.AcceptButton = Me.cmdSaveChanges
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(391, 175)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdTestConnection)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblWhatIsDatabaseConnectionDefinition)
        Me.Controls.Add(Me.txtConnectionString)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdSaveChanges)
        Me.Name = "TaskDatabaseConnectionCtl_EditConnectionString"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit OLE/DB Connection String"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdSaveChanges As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents txtConnectionString As System.Windows.Forms.TextBox
    Friend WithEvents lblWhatIsDatabaseConnectionDefinition As System.Windows.Forms.LinkLabel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdTestConnection As System.Windows.Forms.Button
End Class
