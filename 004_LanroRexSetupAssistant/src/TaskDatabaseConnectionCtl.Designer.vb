<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskDatabaseConnectionCtl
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
        Me.cmdTestConnection = New System.Windows.Forms.Button()
        Me.lblWhatIsDatabaseConnectionDefinition = New System.Windows.Forms.LinkLabel()
        Me.cmdCreateNewDatabase = New System.Windows.Forms.Button()
        Me.cmdSelectExistingDatabase = New System.Windows.Forms.Button()
        Me.cmdCreateNewDatabase_icon = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.lblOr1 = New System.Windows.Forms.Label()
        Me.cmdEditConnectionString = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdTestConnection
        '
        Me.cmdTestConnection.BackColor = System.Drawing.Color.White
        Me.cmdTestConnection.Enabled = False
        Me.cmdTestConnection.Location = New System.Drawing.Point(67, 198)
        Me.cmdTestConnection.Name = "cmdTestConnection"
        Me.cmdTestConnection.Size = New System.Drawing.Size(117, 31)
        Me.cmdTestConnection.TabIndex = 20
        Me.cmdTestConnection.Text = "Test Connection"
        Me.cmdTestConnection.UseVisualStyleBackColor = False
        '
        'lblWhatIsDatabaseConnectionDefinition
        '
        Me.lblWhatIsDatabaseConnectionDefinition.AutoSize = True
        Me.lblWhatIsDatabaseConnectionDefinition.Location = New System.Drawing.Point(49, 177)
        Me.lblWhatIsDatabaseConnectionDefinition.Name = "lblWhatIsDatabaseConnectionDefinition"
        Me.lblWhatIsDatabaseConnectionDefinition.Size = New System.Drawing.Size(151, 13)
        Me.lblWhatIsDatabaseConnectionDefinition.TabIndex = 30
        Me.lblWhatIsDatabaseConnectionDefinition.TabStop = True
        Me.lblWhatIsDatabaseConnectionDefinition.Text = "What is the connection string?"
        '
        'cmdCreateNewDatabase
        '
        Me.cmdCreateNewDatabase.BackColor = System.Drawing.Color.White
        Me.cmdCreateNewDatabase.Location = New System.Drawing.Point(30, 47)
        Me.cmdCreateNewDatabase.Name = "cmdCreateNewDatabase"
        Me.cmdCreateNewDatabase.Size = New System.Drawing.Size(200, 30)
        Me.cmdCreateNewDatabase.TabIndex = 4
        Me.cmdCreateNewDatabase.Text = "Create New Database"
        Me.cmdCreateNewDatabase.UseVisualStyleBackColor = False
        '
        'cmdSelectExistingDatabase
        '
        Me.cmdSelectExistingDatabase.BackColor = System.Drawing.Color.White
        Me.cmdSelectExistingDatabase.Location = New System.Drawing.Point(30, 95)
        Me.cmdSelectExistingDatabase.Name = "cmdSelectExistingDatabase"
        Me.cmdSelectExistingDatabase.Size = New System.Drawing.Size(200, 30)
        Me.cmdSelectExistingDatabase.TabIndex = 5
        Me.cmdSelectExistingDatabase.Text = "Select An Existing Database"
        Me.cmdSelectExistingDatabase.UseVisualStyleBackColor = False
        '
        'cmdCreateNewDatabase_icon
        '
        Me.cmdCreateNewDatabase_icon.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdCreateNewDatabase_icon.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCreateNewDatabase_icon.ForeColor = System.Drawing.Color.White
        Me.cmdCreateNewDatabase_icon.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdCreateNewDatabase_icon.Location = New System.Drawing.Point(30, 47)
        Me.cmdCreateNewDatabase_icon.Name = "cmdCreateNewDatabase_icon"
        Me.cmdCreateNewDatabase_icon.Size = New System.Drawing.Size(200, 30)
        Me.cmdCreateNewDatabase_icon.TabIndex = 5
        Me.cmdCreateNewDatabase_icon.Text = "Create New Database"
        Me.cmdCreateNewDatabase_icon.UseVisualStyleBackColor = False
        '
        'lblMessage
        '
        Me.lblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(1, 2)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(256, 39)
        Me.lblMessage.TabIndex = 8
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblOr1
        '
        Me.lblOr1.AutoSize = True
        Me.lblOr1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOr1.Location = New System.Drawing.Point(118, 79)
        Me.lblOr1.Name = "lblOr1"
        Me.lblOr1.Size = New System.Drawing.Size(18, 13)
        Me.lblOr1.TabIndex = 32
        Me.lblOr1.Text = "or"
        '
        'cmdEditConnectionString
        '
        Me.cmdEditConnectionString.BackColor = System.Drawing.Color.White
        Me.cmdEditConnectionString.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditConnectionString.ForeColor = System.Drawing.Color.Black
        Me.cmdEditConnectionString.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdEditConnectionString.Location = New System.Drawing.Point(30, 141)
        Me.cmdEditConnectionString.Name = "cmdEditConnectionString"
        Me.cmdEditConnectionString.Size = New System.Drawing.Size(200, 30)
        Me.cmdEditConnectionString.TabIndex = 33
        Me.cmdEditConnectionString.Text = "Edit Connection String"
        Me.cmdEditConnectionString.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(118, 126)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(18, 13)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "or"
        '
        'TaskDatabaseConnectionCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdEditConnectionString)
        Me.Controls.Add(Me.lblOr1)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cmdCreateNewDatabase_icon)
        Me.Controls.Add(Me.cmdSelectExistingDatabase)
        Me.Controls.Add(Me.cmdCreateNewDatabase)
        Me.Controls.Add(Me.lblWhatIsDatabaseConnectionDefinition)
        Me.Controls.Add(Me.cmdTestConnection)
        Me.Name = "TaskDatabaseConnectionCtl"
        Me.Size = New System.Drawing.Size(260, 230)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdTestConnection As System.Windows.Forms.Button
    Friend WithEvents lblWhatIsDatabaseConnectionDefinition As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdCreateNewDatabase As System.Windows.Forms.Button
    Friend WithEvents cmdSelectExistingDatabase As System.Windows.Forms.Button
    Friend WithEvents cmdCreateNewDatabase_icon As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents lblOr1 As System.Windows.Forms.Label
    Friend WithEvents cmdEditConnectionString As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
