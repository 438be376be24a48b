<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskWebsiteCtl_CreateDefault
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblHelp = New System.Windows.Forms.Label
        Me.cmdCreateDefault = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblHelp
        '
        Me.lblHelp.Location = New System.Drawing.Point(13, 4)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(241, 190)
        Me.lblHelp.TabIndex = 0
        Me.lblHelp.Text = "IIS is installed but has no web site." & ControlChars.CrLf & ControlChars.CrLf & _
            "Click Create Default Web Site to create the ""Default Web Site"" on port 80, " & _
            "with its home folder in c:\inetpub\wwwroot. LanroRex will then be set up in it."
        '
        'cmdCreateDefault
        '
        Me.cmdCreateDefault.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdCreateDefault.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCreateDefault.ForeColor = System.Drawing.Color.White
        Me.cmdCreateDefault.Location = New System.Drawing.Point(30, 197)
        Me.cmdCreateDefault.Name = "cmdCreateDefault"
        Me.cmdCreateDefault.Size = New System.Drawing.Size(200, 30)
        Me.cmdCreateDefault.TabIndex = 1
        Me.cmdCreateDefault.Text = "Create Default Web Site"
        Me.cmdCreateDefault.UseVisualStyleBackColor = False
        '
        'TaskWebsiteCtl_CreateDefault
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmdCreateDefault)
        Me.Controls.Add(Me.lblHelp)
        Me.Name = "TaskWebsiteCtl_CreateDefault"
        Me.Size = New System.Drawing.Size(260, 230)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents cmdCreateDefault As System.Windows.Forms.Button

End Class
