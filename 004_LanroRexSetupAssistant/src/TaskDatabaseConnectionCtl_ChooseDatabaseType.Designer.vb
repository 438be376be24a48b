<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskDatabaseConnectionCtl_ChooseDatabaseType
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
        Me.cmdEasyOption = New System.Windows.Forms.Button
        Me.cmdTheBestOption = New System.Windows.Forms.Button
        Me.lblAccessNote = New System.Windows.Forms.Label
        Me.lblSqlServerNote = New System.Windows.Forms.Label
        Me.lnkDownloadSqlExpress = New System.Windows.Forms.LinkLabel
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lblNotSupportedOn64BitSystem = New System.Windows.Forms.Label
        Me.linkWhatIsAccess = New System.Windows.Forms.LinkLabel
        Me.grpAccess = New System.Windows.Forms.GroupBox
        Me.grpSqlServer = New System.Windows.Forms.GroupBox
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel
        Me.grpAccess.SuspendLayout()
        Me.grpSqlServer.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(19, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(279, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Please choose your preferred database option:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdEasyOption
        '
        Me.cmdEasyOption.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdEasyOption.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEasyOption.ForeColor = System.Drawing.Color.White
        Me.cmdEasyOption.Location = New System.Drawing.Point(48, 94)
        Me.cmdEasyOption.Name = "cmdEasyOption"
        Me.cmdEasyOption.Size = New System.Drawing.Size(240, 30)
        Me.cmdEasyOption.TabIndex = 1
        Me.cmdEasyOption.Text = "Choose MS Access"
        Me.cmdEasyOption.UseVisualStyleBackColor = False
        '
        'cmdTheBestOption
        '
        Me.cmdTheBestOption.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdTheBestOption.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTheBestOption.ForeColor = System.Drawing.Color.White
        Me.cmdTheBestOption.Location = New System.Drawing.Point(48, 70)
        Me.cmdTheBestOption.Name = "cmdTheBestOption"
        Me.cmdTheBestOption.Size = New System.Drawing.Size(240, 30)
        Me.cmdTheBestOption.TabIndex = 2
        Me.cmdTheBestOption.Text = "Choose MS SQL Server"
        Me.cmdTheBestOption.UseVisualStyleBackColor = False
        '
        'lblAccessNote
        '
        Me.lblAccessNote.Location = New System.Drawing.Point(18, 16)
        Me.lblAccessNote.Name = "lblAccessNote"
        Me.lblAccessNote.Size = New System.Drawing.Size(293, 52)
        Me.lblAccessNote.TabIndex = 3
        Me.lblAccessNote.Text = "Microsoft Access is recommended as an expedient option for conducting a trial, es" & _
            "pecially if you don't have technical support available to install Microsoft SQL " & _
            "Server"
        Me.lblAccessNote.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSqlServerNote
        '
        Me.lblSqlServerNote.Location = New System.Drawing.Point(6, 29)
        Me.lblSqlServerNote.Name = "lblSqlServerNote"
        Me.lblSqlServerNote.Size = New System.Drawing.Size(336, 33)
        Me.lblSqlServerNote.TabIndex = 4
        Me.lblSqlServerNote.Text = "Microsoft SQL Server is technically the best database and is recommended if you D" & _
            "O have technical expertise to install it"
        Me.lblSqlServerNote.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lnkDownloadSqlExpress
        '
        Me.lnkDownloadSqlExpress.AutoSize = True
        Me.lnkDownloadSqlExpress.Location = New System.Drawing.Point(91, 125)
        Me.lnkDownloadSqlExpress.Name = "lnkDownloadSqlExpress"
        Me.lnkDownloadSqlExpress.Size = New System.Drawing.Size(155, 13)
        Me.lnkDownloadSqlExpress.TabIndex = 8
        Me.lnkDownloadSqlExpress.TabStop = True
        Me.lnkDownloadSqlExpress.Text = "Download SQL Express for free"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(93, 107)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(153, 13)
        Me.LinkLabel1.TabIndex = 7
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "What is Microsoft SQL Server?"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(295, 384)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblNotSupportedOn64BitSystem
        '
        Me.lblNotSupportedOn64BitSystem.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotSupportedOn64BitSystem.ForeColor = System.Drawing.Color.Black
        Me.lblNotSupportedOn64BitSystem.Location = New System.Drawing.Point(18, 70)
        Me.lblNotSupportedOn64BitSystem.Name = "lblNotSupportedOn64BitSystem"
        Me.lblNotSupportedOn64BitSystem.Size = New System.Drawing.Size(293, 21)
        Me.lblNotSupportedOn64BitSystem.TabIndex = 11
        Me.lblNotSupportedOn64BitSystem.Text = "Not supported for 64bit systems"
        Me.lblNotSupportedOn64BitSystem.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblNotSupportedOn64BitSystem.Visible = False
        '
        'linkWhatIsAccess
        '
        Me.linkWhatIsAccess.AutoSize = True
        Me.linkWhatIsAccess.Location = New System.Drawing.Point(102, 127)
        Me.linkWhatIsAccess.Name = "linkWhatIsAccess"
        Me.linkWhatIsAccess.Size = New System.Drawing.Size(133, 13)
        Me.linkWhatIsAccess.TabIndex = 10
        Me.linkWhatIsAccess.TabStop = True
        Me.linkWhatIsAccess.Text = "What is Microsoft Access?"
        '
        'grpAccess
        '
        Me.grpAccess.Controls.Add(Me.cmdEasyOption)
        Me.grpAccess.Controls.Add(Me.lblNotSupportedOn64BitSystem)
        Me.grpAccess.Controls.Add(Me.lblAccessNote)
        Me.grpAccess.Controls.Add(Me.linkWhatIsAccess)
        Me.grpAccess.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAccess.Location = New System.Drawing.Point(22, 37)
        Me.grpAccess.Name = "grpAccess"
        Me.grpAccess.Size = New System.Drawing.Size(348, 167)
        Me.grpAccess.TabIndex = 12
        Me.grpAccess.TabStop = False
        Me.grpAccess.Text = "Option 1 - Microsoft Access (The Easy Option)"
        '
        'grpSqlServer
        '
        Me.grpSqlServer.Controls.Add(Me.LinkLabel2)
        Me.grpSqlServer.Controls.Add(Me.lblSqlServerNote)
        Me.grpSqlServer.Controls.Add(Me.LinkLabel1)
        Me.grpSqlServer.Controls.Add(Me.lnkDownloadSqlExpress)
        Me.grpSqlServer.Controls.Add(Me.cmdTheBestOption)
        Me.grpSqlServer.Location = New System.Drawing.Point(22, 214)
        Me.grpSqlServer.Name = "grpSqlServer"
        Me.grpSqlServer.Size = New System.Drawing.Size(348, 164)
        Me.grpSqlServer.TabIndex = 13
        Me.grpSqlServer.TabStop = False
        Me.grpSqlServer.Text = "Option 2 - Microsoft SQL Server (The Best Option)"
        '
        'LinkLabel2
        '
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.Location = New System.Drawing.Point(99, 143)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(134, 13)
        Me.LinkLabel2.TabIndex = 9
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "How to install SQL Express"
        '
        'TaskDatabaseConnectionCtl_ChooseDatabaseType
        '
        Me.AcceptButton = Me.cmdEasyOption
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(391, 427)
        Me.ControlBox = False
        Me.Controls.Add(Me.grpSqlServer)
        Me.Controls.Add(Me.grpAccess)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label1)
        Me.Name = "TaskDatabaseConnectionCtl_ChooseDatabaseType"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Choose Database Type"
        Me.grpAccess.ResumeLayout(False)
        Me.grpAccess.PerformLayout()
        Me.grpSqlServer.ResumeLayout(False)
        Me.grpSqlServer.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdEasyOption As System.Windows.Forms.Button
    Friend WithEvents cmdTheBestOption As System.Windows.Forms.Button
    Friend WithEvents lblAccessNote As System.Windows.Forms.Label
    Friend WithEvents lblSqlServerNote As System.Windows.Forms.Label
    Friend WithEvents lnkDownloadSqlExpress As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblNotSupportedOn64BitSystem As System.Windows.Forms.Label
    Friend WithEvents linkWhatIsAccess As System.Windows.Forms.LinkLabel
    Friend WithEvents grpAccess As System.Windows.Forms.GroupBox
    Friend WithEvents grpSqlServer As System.Windows.Forms.GroupBox
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
End Class
