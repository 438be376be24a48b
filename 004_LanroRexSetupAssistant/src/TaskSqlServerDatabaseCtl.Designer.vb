<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskSqlServerDatabaseCtl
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
        Me.pnlDatabaseChoice = New System.Windows.Forms.Panel()
        Me.lblNotSupportedOn64BitSystem = New System.Windows.Forms.Label()
        Me.lnkDownloadSqlExpress = New System.Windows.Forms.LinkLabel()
        Me.linkWhatIsAccess = New System.Windows.Forms.LinkLabel()
        Me.rdoUseAccess = New System.Windows.Forms.RadioButton()
        Me.rdoUseSqlServer = New System.Windows.Forms.RadioButton()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.pnlConfirmChoice = New System.Windows.Forms.Panel()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.pnlDatabaseChoice.SuspendLayout()
        Me.pnlConfirmChoice.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlDatabaseChoice
        '
        Me.pnlDatabaseChoice.Controls.Add(Me.lblNotSupportedOn64BitSystem)
        Me.pnlDatabaseChoice.Controls.Add(Me.lnkDownloadSqlExpress)
        Me.pnlDatabaseChoice.Controls.Add(Me.linkWhatIsAccess)
        Me.pnlDatabaseChoice.Controls.Add(Me.rdoUseAccess)
        Me.pnlDatabaseChoice.Controls.Add(Me.rdoUseSqlServer)
        Me.pnlDatabaseChoice.Controls.Add(Me.LinkLabel1)
        Me.pnlDatabaseChoice.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlDatabaseChoice.Location = New System.Drawing.Point(0, 0)
        Me.pnlDatabaseChoice.Name = "pnlDatabaseChoice"
        Me.pnlDatabaseChoice.Size = New System.Drawing.Size(260, 144)
        Me.pnlDatabaseChoice.TabIndex = 2
        '
        'lblNotSupportedOn64BitSystem
        '
        Me.lblNotSupportedOn64BitSystem.AutoSize = True
        Me.lblNotSupportedOn64BitSystem.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotSupportedOn64BitSystem.ForeColor = System.Drawing.Color.Black
        Me.lblNotSupportedOn64BitSystem.Location = New System.Drawing.Point(28, 122)
        Me.lblNotSupportedOn64BitSystem.Name = "lblNotSupportedOn64BitSystem"
        Me.lblNotSupportedOn64BitSystem.Size = New System.Drawing.Size(186, 13)
        Me.lblNotSupportedOn64BitSystem.TabIndex = 9
        Me.lblNotSupportedOn64BitSystem.Text = "Not supported for 64bit systems"
        Me.lblNotSupportedOn64BitSystem.Visible = False
        '
        'lnkDownloadSqlExpress
        '
        Me.lnkDownloadSqlExpress.AutoSize = True
        Me.lnkDownloadSqlExpress.Location = New System.Drawing.Point(28, 54)
        Me.lnkDownloadSqlExpress.Name = "lnkDownloadSqlExpress"
        Me.lnkDownloadSqlExpress.Size = New System.Drawing.Size(155, 13)
        Me.lnkDownloadSqlExpress.TabIndex = 6
        Me.lnkDownloadSqlExpress.TabStop = True
        Me.lnkDownloadSqlExpress.Text = "Download SQL Express for free"
        '
        'linkWhatIsAccess
        '
        Me.linkWhatIsAccess.AutoSize = True
        Me.linkWhatIsAccess.Location = New System.Drawing.Point(28, 101)
        Me.linkWhatIsAccess.Name = "linkWhatIsAccess"
        Me.linkWhatIsAccess.Size = New System.Drawing.Size(133, 13)
        Me.linkWhatIsAccess.TabIndex = 7
        Me.linkWhatIsAccess.TabStop = True
        Me.linkWhatIsAccess.Text = "What is Microsoft Access?"
        '
        'rdoUseAccess
        '
        Me.rdoUseAccess.AutoSize = True
        Me.rdoUseAccess.Location = New System.Drawing.Point(5, 81)
        Me.rdoUseAccess.Name = "rdoUseAccess"
        Me.rdoUseAccess.Size = New System.Drawing.Size(171, 17)
        Me.rdoUseAccess.TabIndex = 8
        Me.rdoUseAccess.Text = "Use Microsoft Access (Easiest)"
        Me.rdoUseAccess.UseVisualStyleBackColor = True
        '
        'rdoUseSqlServer
        '
        Me.rdoUseSqlServer.AutoSize = True
        Me.rdoUseSqlServer.Checked = True
        Me.rdoUseSqlServer.Location = New System.Drawing.Point(5, 9)
        Me.rdoUseSqlServer.Name = "rdoUseSqlServer"
        Me.rdoUseSqlServer.Size = New System.Drawing.Size(178, 17)
        Me.rdoUseSqlServer.TabIndex = 7
        Me.rdoUseSqlServer.TabStop = True
        Me.rdoUseSqlServer.Text = "Use Microsoft SQL Server (Best)"
        Me.rdoUseSqlServer.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(28, 29)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(153, 13)
        Me.LinkLabel1.TabIndex = 6
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "What is Microsoft SQL Server?"
        '
        'pnlConfirmChoice
        '
        Me.pnlConfirmChoice.Controls.Add(Me.cmdSave)
        Me.pnlConfirmChoice.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlConfirmChoice.Location = New System.Drawing.Point(0, 144)
        Me.pnlConfirmChoice.Name = "pnlConfirmChoice"
        Me.pnlConfirmChoice.Size = New System.Drawing.Size(260, 54)
        Me.pnlConfirmChoice.TabIndex = 6
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdSave.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSave.ForeColor = System.Drawing.Color.White
        Me.cmdSave.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdSave.Location = New System.Drawing.Point(28, 21)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(200, 30)
        Me.cmdSave.TabIndex = 0
        Me.cmdSave.Text = "Confirm {0}"
        Me.cmdSave.UseVisualStyleBackColor = False
        '
        'TaskSqlServerDatabaseCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlConfirmChoice)
        Me.Controls.Add(Me.pnlDatabaseChoice)
        Me.Name = "TaskSqlServerDatabaseCtl"
        Me.Size = New System.Drawing.Size(260, 230)
        Me.pnlDatabaseChoice.ResumeLayout(False)
        Me.pnlDatabaseChoice.PerformLayout()
        Me.pnlConfirmChoice.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlDatabaseChoice As System.Windows.Forms.Panel
    Friend WithEvents lnkDownloadSqlExpress As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents linkWhatIsAccess As System.Windows.Forms.LinkLabel
    Friend WithEvents pnlConfirmChoice As System.Windows.Forms.Panel
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents rdoUseSqlServer As System.Windows.Forms.RadioButton
    Friend WithEvents rdoUseAccess As System.Windows.Forms.RadioButton
    Friend WithEvents lblNotSupportedOn64BitSystem As System.Windows.Forms.Label

End Class
