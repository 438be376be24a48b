<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskDatabaseConnectionCtl_NoChoice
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
        Me.lblNeedToChoose = New System.Windows.Forms.Label
        Me.cmdGoBackAndChoose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblNeedToChoose
        '
        Me.lblNeedToChoose.Location = New System.Drawing.Point(0, 18)
        Me.lblNeedToChoose.Name = "lblNeedToChoose"
        Me.lblNeedToChoose.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.lblNeedToChoose.Size = New System.Drawing.Size(260, 44)
        Me.lblNeedToChoose.TabIndex = 0
        Me.lblNeedToChoose.Text = "You need to choose your database type before configuring the database connection"
        Me.lblNeedToChoose.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdGoBackAndChoose
        '
        Me.cmdGoBackAndChoose.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdGoBackAndChoose.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdGoBackAndChoose.ForeColor = System.Drawing.Color.White
        Me.cmdGoBackAndChoose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdGoBackAndChoose.Location = New System.Drawing.Point(30, 81)
        Me.cmdGoBackAndChoose.Name = "cmdGoBackAndChoose"
        Me.cmdGoBackAndChoose.Size = New System.Drawing.Size(200, 30)
        Me.cmdGoBackAndChoose.TabIndex = 1
        Me.cmdGoBackAndChoose.Text = "Choose Database Type"
        Me.cmdGoBackAndChoose.UseVisualStyleBackColor = False
        '
        'TaskDatabaseConnectionCtl_NoChoice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmdGoBackAndChoose)
        Me.Controls.Add(Me.lblNeedToChoose)
        Me.Name = "TaskDatabaseConnectionCtl_NoChoice"
        Me.Size = New System.Drawing.Size(260, 230)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblNeedToChoose As System.Windows.Forms.Label
    Friend WithEvents cmdGoBackAndChoose As System.Windows.Forms.Button

End Class
