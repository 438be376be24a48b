<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskDatabaseConnectionCtl_CreateNewSqlServer1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TaskDatabaseConnectionCtl_CreateNewSqlServer1))
        Me.txtSqlServerMasterPassword = New System.Windows.Forms.TextBox
        Me.txtSqlServerServerName = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtSqlServerMasterLoginId = New System.Windows.Forms.TextBox
        Me.rdoSqlServerMasterSqlServer = New System.Windows.Forms.RadioButton
        Me.rdoSqlServerMasterIntegratedSecurity = New System.Windows.Forms.RadioButton
        Me.cmdTestConnection = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.cmdFindSqlServer = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdNext = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtSqlServerMasterPassword
        '
        Me.txtSqlServerMasterPassword.Enabled = False
        Me.txtSqlServerMasterPassword.Location = New System.Drawing.Point(336, 44)
        Me.txtSqlServerMasterPassword.Name = "txtSqlServerMasterPassword"
        Me.txtSqlServerMasterPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSqlServerMasterPassword.Size = New System.Drawing.Size(136, 20)
        Me.txtSqlServerMasterPassword.TabIndex = 30
        '
        'txtSqlServerServerName
        '
        Me.txtSqlServerServerName.Location = New System.Drawing.Point(120, 22)
        Me.txtSqlServerServerName.Name = "txtSqlServerServerName"
        Me.txtSqlServerServerName.Size = New System.Drawing.Size(152, 20)
        Me.txtSqlServerServerName.TabIndex = 5
        Me.txtSqlServerServerName.Text = ".\SQLEXPRESS"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtSqlServerMasterPassword)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtSqlServerMasterLoginId)
        Me.GroupBox1.Controls.Add(Me.rdoSqlServerMasterSqlServer)
        Me.GroupBox1.Controls.Add(Me.rdoSqlServerMasterIntegratedSecurity)
        Me.GroupBox1.Controls.Add(Me.cmdTestConnection)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 173)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(478, 104)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Credentials for the Database Owner"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(230, 47)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 16)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Password"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(230, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 16)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Login Id"
        '
        'txtSqlServerMasterLoginId
        '
        Me.txtSqlServerMasterLoginId.Enabled = False
        Me.txtSqlServerMasterLoginId.Location = New System.Drawing.Point(336, 20)
        Me.txtSqlServerMasterLoginId.Name = "txtSqlServerMasterLoginId"
        Me.txtSqlServerMasterLoginId.Size = New System.Drawing.Size(136, 20)
        Me.txtSqlServerMasterLoginId.TabIndex = 25
        Me.txtSqlServerMasterLoginId.Text = "sa"
        '
        'rdoSqlServerMasterSqlServer
        '
        Me.rdoSqlServerMasterSqlServer.Location = New System.Drawing.Point(8, 44)
        Me.rdoSqlServerMasterSqlServer.Name = "rdoSqlServerMasterSqlServer"
        Me.rdoSqlServerMasterSqlServer.Size = New System.Drawing.Size(216, 24)
        Me.rdoSqlServerMasterSqlServer.TabIndex = 20
        Me.rdoSqlServerMasterSqlServer.Text = "Sql Server Login"
        '
        'rdoSqlServerMasterIntegratedSecurity
        '
        Me.rdoSqlServerMasterIntegratedSecurity.Checked = True
        Me.rdoSqlServerMasterIntegratedSecurity.Location = New System.Drawing.Point(8, 21)
        Me.rdoSqlServerMasterIntegratedSecurity.Name = "rdoSqlServerMasterIntegratedSecurity"
        Me.rdoSqlServerMasterIntegratedSecurity.Size = New System.Drawing.Size(216, 24)
        Me.rdoSqlServerMasterIntegratedSecurity.TabIndex = 15
        Me.rdoSqlServerMasterIntegratedSecurity.TabStop = True
        Me.rdoSqlServerMasterIntegratedSecurity.Text = "Integrated Authentication"
        '
        'cmdTestConnection
        '
        Me.cmdTestConnection.Location = New System.Drawing.Point(336, 70)
        Me.cmdTestConnection.Name = "cmdTestConnection"
        Me.cmdTestConnection.Size = New System.Drawing.Size(136, 28)
        Me.cmdTestConnection.TabIndex = 35
        Me.cmdTestConnection.Text = "Test Connection"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(478, 38)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Enter details for the SQL Server on which you wish to create the new database"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmdFindSqlServer)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.txtSqlServerServerName)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 50)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(478, 48)
        Me.GroupBox3.TabIndex = 12
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Database Server"
        '
        'cmdFindSqlServer
        '
        Me.cmdFindSqlServer.Location = New System.Drawing.Point(278, 20)
        Me.cmdFindSqlServer.Name = "cmdFindSqlServer"
        Me.cmdFindSqlServer.Size = New System.Drawing.Size(75, 23)
        Me.cmdFindSqlServer.TabIndex = 10
        Me.cmdFindSqlServer.Text = "Find"
        Me.cmdFindSqlServer.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Server Name"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(12, 101)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(478, 69)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = resources.GetString("Label5.Text")
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(404, 291)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(86, 23)
        Me.cmdCancel.TabIndex = 45
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdNext
        '
        Me.cmdNext.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdNext.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNext.ForeColor = System.Drawing.Color.White
        Me.cmdNext.Location = New System.Drawing.Point(298, 286)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(100, 30)
        Me.cmdNext.TabIndex = 40
        Me.cmdNext.Text = "Next"
        Me.cmdNext.UseVisualStyleBackColor = False
        '
        'TaskDatabaseConnectionCtl_CreateNewSqlServer1
        '
        Me.AcceptButton = Me.cmdNext
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(502, 333)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Label5)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "TaskDatabaseConnectionCtl_CreateNewSqlServer1"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select SQL Server Database"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtSqlServerMasterPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtSqlServerServerName As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtSqlServerMasterLoginId As System.Windows.Forms.TextBox
    Friend WithEvents rdoSqlServerMasterSqlServer As System.Windows.Forms.RadioButton
    Friend WithEvents rdoSqlServerMasterIntegratedSecurity As System.Windows.Forms.RadioButton
    Friend WithEvents cmdTestConnection As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdFindSqlServer As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
End Class
