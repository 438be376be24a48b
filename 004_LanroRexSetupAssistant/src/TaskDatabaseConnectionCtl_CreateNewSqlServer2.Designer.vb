<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskDatabaseConnectionCtl_CreateNewSqlServer2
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
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtDatabaseName = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rdoAppIntegratedSecurity = New System.Windows.Forms.RadioButton
        Me.rdoAppSqlServer = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtAppLoginId = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtAppPassword = New System.Windows.Forms.TextBox
        Me.cmdBack = New System.Windows.Forms.Button
        Me.cmdCreate = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(478, 38)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Enter the name of the new database and the login LanroRex will use to connect to it. A SQL Server login is created with the password you enter."
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.txtDatabaseName)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 50)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(478, 48)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "New Database"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Database Name"
        '
        'txtDatabaseName
        '
        Me.txtDatabaseName.Location = New System.Drawing.Point(120, 22)
        Me.txtDatabaseName.Name = "txtDatabaseName"
        Me.txtDatabaseName.Size = New System.Drawing.Size(152, 20)
        Me.txtDatabaseName.TabIndex = 1
        Me.txtDatabaseName.Text = "LanroRex"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdoAppIntegratedSecurity)
        Me.GroupBox1.Controls.Add(Me.rdoAppSqlServer)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtAppLoginId)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txtAppPassword)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 104)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(478, 76)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Credentials for the LanroRex Application"
        '
        'rdoAppIntegratedSecurity
        '
        Me.rdoAppIntegratedSecurity.Location = New System.Drawing.Point(8, 21)
        Me.rdoAppIntegratedSecurity.Name = "rdoAppIntegratedSecurity"
        Me.rdoAppIntegratedSecurity.Size = New System.Drawing.Size(216, 24)
        Me.rdoAppIntegratedSecurity.TabIndex = 0
        Me.rdoAppIntegratedSecurity.Text = "Integrated Authentication"
        '
        'rdoAppSqlServer
        '
        Me.rdoAppSqlServer.Checked = True
        Me.rdoAppSqlServer.Location = New System.Drawing.Point(8, 44)
        Me.rdoAppSqlServer.Name = "rdoAppSqlServer"
        Me.rdoAppSqlServer.Size = New System.Drawing.Size(216, 24)
        Me.rdoAppSqlServer.TabIndex = 1
        Me.rdoAppSqlServer.TabStop = True
        Me.rdoAppSqlServer.Text = "New Sql Server Login"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(230, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Login Id"
        '
        'txtAppLoginId
        '
        Me.txtAppLoginId.Location = New System.Drawing.Point(336, 20)
        Me.txtAppLoginId.Name = "txtAppLoginId"
        Me.txtAppLoginId.Size = New System.Drawing.Size(136, 20)
        Me.txtAppLoginId.TabIndex = 3
        Me.txtAppLoginId.Text = "lanrorex"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(230, 47)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 16)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Password"
        '
        'txtAppPassword
        '
        Me.txtAppPassword.Location = New System.Drawing.Point(336, 44)
        Me.txtAppPassword.Name = "txtAppPassword"
        Me.txtAppPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtAppPassword.Size = New System.Drawing.Size(136, 20)
        Me.txtAppPassword.TabIndex = 5
        '
        'cmdBack
        '
        Me.cmdBack.Location = New System.Drawing.Point(12, 196)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(86, 23)
        Me.cmdBack.TabIndex = 3
        Me.cmdBack.Text = "Back"
        Me.cmdBack.UseVisualStyleBackColor = True
        '
        'cmdCreate
        '
        Me.cmdCreate.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdCreate.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCreate.ForeColor = System.Drawing.Color.White
        Me.cmdCreate.Location = New System.Drawing.Point(258, 191)
        Me.cmdCreate.Name = "cmdCreate"
        Me.cmdCreate.Size = New System.Drawing.Size(140, 30)
        Me.cmdCreate.TabIndex = 4
        Me.cmdCreate.Text = "Create Database"
        Me.cmdCreate.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(404, 196)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(86, 23)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'TaskDatabaseConnectionCtl_CreateNewSqlServer2
        '
        Me.AcceptButton = Me.cmdCreate
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(502, 233)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdCreate)
        Me.Controls.Add(Me.cmdBack)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "TaskDatabaseConnectionCtl_CreateNewSqlServer2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Create SQL Server Database"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoAppIntegratedSecurity As System.Windows.Forms.RadioButton
    Friend WithEvents rdoAppSqlServer As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtAppLoginId As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtAppPassword As System.Windows.Forms.TextBox
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents cmdCreate As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
