<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskDatabaseUpgrade_EnterAdminCredentials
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TaskDatabaseUpgrade_EnterAdminCredentials))
        Me.txtSqlServerMasterPassword = New System.Windows.Forms.TextBox()
        Me.txtSqlServerServerName = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSqlServerMasterLoginId = New System.Windows.Forms.TextBox()
        Me.rdoSqlServerMasterSqlServer = New System.Windows.Forms.RadioButton()
        Me.rdoSqlServerMasterIntegratedSecurity = New System.Windows.Forms.RadioButton()
        Me.cmdTestConnection = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.txtDatabaseName = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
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
        Me.txtSqlServerServerName.ReadOnly = True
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
        Me.GroupBox1.Text = "Security Credentials for the LanroRex Application"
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
        Me.rdoSqlServerMasterSqlServer.Checked = True
        Me.rdoSqlServerMasterSqlServer.Location = New System.Drawing.Point(8, 47)
        Me.rdoSqlServerMasterSqlServer.Name = "rdoSqlServerMasterSqlServer"
        Me.rdoSqlServerMasterSqlServer.Size = New System.Drawing.Size(216, 24)
        Me.rdoSqlServerMasterSqlServer.TabIndex = 20
        Me.rdoSqlServerMasterSqlServer.TabStop = True
        Me.rdoSqlServerMasterSqlServer.Text = "Sql Server Login"
        '
        'rdoSqlServerMasterIntegratedSecurity
        '
        Me.rdoSqlServerMasterIntegratedSecurity.Location = New System.Drawing.Point(8, 23)
        Me.rdoSqlServerMasterIntegratedSecurity.Name = "rdoSqlServerMasterIntegratedSecurity"
        Me.rdoSqlServerMasterIntegratedSecurity.Size = New System.Drawing.Size(216, 24)
        Me.rdoSqlServerMasterIntegratedSecurity.TabIndex = 15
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
        Me.Label2.Text = "Enter Security Credentials Required to Perform the upgrade"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.txtDatabaseName)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.txtSqlServerServerName)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 50)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(478, 90)
        Me.GroupBox3.TabIndex = 12
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Database"
        '
        'txtDatabaseName
        '
        Me.txtDatabaseName.Location = New System.Drawing.Point(120, 48)
        Me.txtDatabaseName.Name = "txtDatabaseName"
        Me.txtDatabaseName.ReadOnly = True
        Me.txtDatabaseName.Size = New System.Drawing.Size(152, 20)
        Me.txtDatabaseName.TabIndex = 10
        Me.txtDatabaseName.Text = "LanroRex"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 51)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 16)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Database Name"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Server Name"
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
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdOk.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.Color.White
        Me.cmdOk.Location = New System.Drawing.Point(298, 286)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(100, 30)
        Me.cmdOk.TabIndex = 40
        Me.cmdOk.Text = "Ok"
        Me.cmdOk.UseVisualStyleBackColor = False
        '
        'TaskDatabaseUpgrade_EnterAdminCredentials
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(502, 333)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "TaskDatabaseUpgrade_EnterAdminCredentials"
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
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents txtDatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
