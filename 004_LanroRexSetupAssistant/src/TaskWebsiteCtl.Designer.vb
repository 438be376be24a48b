<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskWebsiteCtl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TaskWebsiteCtl))
        Me.lblWebsite = New System.Windows.Forms.Label()
        Me.cboWebsite = New System.Windows.Forms.ComboBox()
        Me.lblHelp = New System.Windows.Forms.Label()
        Me.cmdSelect = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblWebsite
        '
        Me.lblWebsite.AutoSize = True
        Me.lblWebsite.Location = New System.Drawing.Point(13, 4)
        Me.lblWebsite.Name = "lblWebsite"
        Me.lblWebsite.Size = New System.Drawing.Size(51, 13)
        Me.lblWebsite.TabIndex = 0
        Me.lblWebsite.Text = "Web Site"
        '
        'cboWebsite
        '
        Me.cboWebsite.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWebsite.FormattingEnabled = True
        Me.cboWebsite.Location = New System.Drawing.Point(16, 20)
        Me.cboWebsite.Name = "cboWebsite"
        Me.cboWebsite.Size = New System.Drawing.Size(228, 21)
        Me.cboWebsite.TabIndex = 1
        '
        'lblHelp
        '
        Me.lblHelp.Location = New System.Drawing.Point(13, 44)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(241, 153)
        Me.lblHelp.TabIndex = 10
        Me.lblHelp.Text = resources.GetString("lblHelp.Text")
        '
        'cmdSelect
        '
        Me.cmdSelect.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdSelect.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSelect.ForeColor = System.Drawing.Color.White
        Me.cmdSelect.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.cmdSelect.Location = New System.Drawing.Point(54, 200)
        Me.cmdSelect.Name = "cmdSelect"
        Me.cmdSelect.Size = New System.Drawing.Size(150, 30)
        Me.cmdSelect.TabIndex = 11
        Me.cmdSelect.Text = "Select"
        Me.cmdSelect.UseVisualStyleBackColor = False
        '
        'TaskWebsiteCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmdSelect)
        Me.Controls.Add(Me.lblHelp)
        Me.Controls.Add(Me.cboWebsite)
        Me.Controls.Add(Me.lblWebsite)
        Me.Name = "TaskWebsiteCtl"
        Me.Size = New System.Drawing.Size(260, 230)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblWebsite As System.Windows.Forms.Label
    Friend WithEvents cboWebsite As System.Windows.Forms.ComboBox
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents cmdSelect As System.Windows.Forms.Button

End Class
