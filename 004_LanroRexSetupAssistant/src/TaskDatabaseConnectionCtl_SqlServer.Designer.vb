<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskDatabaseConnectionCtl_SqlServer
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
        Me.txtSqlServerName = New System.Windows.Forms.TextBox
        Me.cmdFindSqlServers = New System.Windows.Forms.Button
        Me.txtDatabaseName = New System.Windows.Forms.TextBox
        Me.cmdFindDatabases = New System.Windows.Forms.Button
        Me.grpSqlServerName = New System.Windows.Forms.GroupBox
        Me.grpDatabaseName = New System.Windows.Forms.GroupBox
        Me.cmdTestConnection = New System.Windows.Forms.Button
        Me.cmdCreateNewDatabase = New System.Windows.Forms.Button
        Me.grpLoginCredentials = New System.Windows.Forms.GroupBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtLoginName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.rdoIntegratedWindowsAuthentication = New System.Windows.Forms.RadioButton
        Me.grpSqlServerName.SuspendLayout()
        Me.grpDatabaseName.SuspendLayout()
        Me.grpLoginCredentials.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtSqlServerName
        '
        Me.txtSqlServerName.Location = New System.Drawing.Point(7, 14)
        Me.txtSqlServerName.Name = "txtSqlServerName"
        Me.txtSqlServerName.Size = New System.Drawing.Size(247, 20)
        Me.txtSqlServerName.TabIndex = 5
        Me.txtSqlServerName.Text = ".\SQLEXPRESS"
        '
        'cmdFindSqlServers
        '
        Me.cmdFindSqlServers.Location = New System.Drawing.Point(7, 35)
        Me.cmdFindSqlServers.Name = "cmdFindSqlServers"
        Me.cmdFindSqlServers.Size = New System.Drawing.Size(47, 23)
        Me.cmdFindSqlServers.TabIndex = 10
        Me.cmdFindSqlServers.Text = "Find"
        Me.cmdFindSqlServers.UseVisualStyleBackColor = True
        '
        'txtDatabaseName
        '
        Me.txtDatabaseName.Location = New System.Drawing.Point(6, 14)
        Me.txtDatabaseName.Name = "txtDatabaseName"
        Me.txtDatabaseName.Size = New System.Drawing.Size(247, 20)
        Me.txtDatabaseName.TabIndex = 15
        '
        'cmdFindDatabases
        '
        Me.cmdFindDatabases.Location = New System.Drawing.Point(7, 36)
        Me.cmdFindDatabases.Name = "cmdFindDatabases"
        Me.cmdFindDatabases.Size = New System.Drawing.Size(47, 23)
        Me.cmdFindDatabases.TabIndex = 20
        Me.cmdFindDatabases.Text = "Find"
        Me.cmdFindDatabases.UseVisualStyleBackColor = True
        '
        'grpSqlServerName
        '
        Me.grpSqlServerName.Controls.Add(Me.txtSqlServerName)
        Me.grpSqlServerName.Controls.Add(Me.cmdFindSqlServers)
        Me.grpSqlServerName.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpSqlServerName.Location = New System.Drawing.Point(0, 0)
        Me.grpSqlServerName.Name = "grpSqlServerName"
        Me.grpSqlServerName.Size = New System.Drawing.Size(260, 64)
        Me.grpSqlServerName.TabIndex = 6
        Me.grpSqlServerName.TabStop = False
        Me.grpSqlServerName.Text = "SQL Server Name"
        '
        'grpDatabaseName
        '
        Me.grpDatabaseName.Controls.Add(Me.cmdTestConnection)
        Me.grpDatabaseName.Controls.Add(Me.cmdCreateNewDatabase)
        Me.grpDatabaseName.Controls.Add(Me.txtDatabaseName)
        Me.grpDatabaseName.Controls.Add(Me.cmdFindDatabases)
        Me.grpDatabaseName.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpDatabaseName.Location = New System.Drawing.Point(0, 64)
        Me.grpDatabaseName.Name = "grpDatabaseName"
        Me.grpDatabaseName.Size = New System.Drawing.Size(260, 65)
        Me.grpDatabaseName.TabIndex = 7
        Me.grpDatabaseName.TabStop = False
        Me.grpDatabaseName.Text = "Database Name"
        '
        'cmdTestConnection
        '
        Me.cmdTestConnection.Location = New System.Drawing.Point(146, 36)
        Me.cmdTestConnection.Name = "cmdTestConnection"
        Me.cmdTestConnection.Size = New System.Drawing.Size(107, 23)
        Me.cmdTestConnection.TabIndex = 30
        Me.cmdTestConnection.Text = "Test Connection"
        Me.cmdTestConnection.UseVisualStyleBackColor = True
        '
        'cmdCreateNewDatabase
        '
        Me.cmdCreateNewDatabase.Location = New System.Drawing.Point(60, 36)
        Me.cmdCreateNewDatabase.Name = "cmdCreateNewDatabase"
        Me.cmdCreateNewDatabase.Size = New System.Drawing.Size(80, 23)
        Me.cmdCreateNewDatabase.TabIndex = 25
        Me.cmdCreateNewDatabase.Text = "Create New"
        Me.cmdCreateNewDatabase.UseVisualStyleBackColor = True
        '
        'grpLoginCredentials
        '
        Me.grpLoginCredentials.Controls.Add(Me.txtPassword)
        Me.grpLoginCredentials.Controls.Add(Me.Label2)
        Me.grpLoginCredentials.Controls.Add(Me.txtLoginName)
        Me.grpLoginCredentials.Controls.Add(Me.Label1)
        Me.grpLoginCredentials.Controls.Add(Me.RadioButton1)
        Me.grpLoginCredentials.Controls.Add(Me.rdoIntegratedWindowsAuthentication)
        Me.grpLoginCredentials.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpLoginCredentials.Location = New System.Drawing.Point(0, 129)
        Me.grpLoginCredentials.Name = "grpLoginCredentials"
        Me.grpLoginCredentials.Size = New System.Drawing.Size(260, 101)
        Me.grpLoginCredentials.TabIndex = 8
        Me.grpLoginCredentials.TabStop = False
        Me.grpLoginCredentials.Text = "Login Credentials"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(107, 73)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(100, 20)
        Me.txtPassword.TabIndex = 50
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(37, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Password"
        '
        'txtLoginName
        '
        Me.txtLoginName.Location = New System.Drawing.Point(107, 50)
        Me.txtLoginName.Name = "txtLoginName"
        Me.txtLoginName.Size = New System.Drawing.Size(100, 20)
        Me.txtLoginName.TabIndex = 45
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(37, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Login Name"
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(10, 33)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(151, 17)
        Me.RadioButton1.TabIndex = 40
        Me.RadioButton1.Text = "SQL Server Authentication"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'rdoIntegratedWindowsAuthentication
        '
        Me.rdoIntegratedWindowsAuthentication.AutoSize = True
        Me.rdoIntegratedWindowsAuthentication.Checked = True
        Me.rdoIntegratedWindowsAuthentication.Location = New System.Drawing.Point(10, 15)
        Me.rdoIntegratedWindowsAuthentication.Name = "rdoIntegratedWindowsAuthentication"
        Me.rdoIntegratedWindowsAuthentication.Size = New System.Drawing.Size(191, 17)
        Me.rdoIntegratedWindowsAuthentication.TabIndex = 35
        Me.rdoIntegratedWindowsAuthentication.TabStop = True
        Me.rdoIntegratedWindowsAuthentication.Text = "Integrated Windows Authentication"
        Me.rdoIntegratedWindowsAuthentication.UseVisualStyleBackColor = True
        '
        'TaskDatabaseConnectionCtl_SqlServer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpLoginCredentials)
        Me.Controls.Add(Me.grpDatabaseName)
        Me.Controls.Add(Me.grpSqlServerName)
        Me.Name = "TaskDatabaseConnectionCtl_SqlServer"
        Me.Size = New System.Drawing.Size(260, 230)
        Me.grpSqlServerName.ResumeLayout(False)
        Me.grpSqlServerName.PerformLayout()
        Me.grpDatabaseName.ResumeLayout(False)
        Me.grpDatabaseName.PerformLayout()
        Me.grpLoginCredentials.ResumeLayout(False)
        Me.grpLoginCredentials.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtSqlServerName As System.Windows.Forms.TextBox
    Friend WithEvents cmdFindSqlServers As System.Windows.Forms.Button
    Friend WithEvents txtDatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents cmdFindDatabases As System.Windows.Forms.Button
    Friend WithEvents grpSqlServerName As System.Windows.Forms.GroupBox
    Friend WithEvents grpDatabaseName As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCreateNewDatabase As System.Windows.Forms.Button
    Friend WithEvents cmdTestConnection As System.Windows.Forms.Button
    Friend WithEvents grpLoginCredentials As System.Windows.Forms.GroupBox
    Friend WithEvents txtLoginName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoIntegratedWindowsAuthentication As System.Windows.Forms.RadioButton
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
