<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskWebsiteCtl_NoIIS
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
        Me.lblNoIIS = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblNoIIS
        '
        Me.lblNoIIS.Location = New System.Drawing.Point(13, 4)
        Me.lblNoIIS.Name = "lblNoIIS"
        Me.lblNoIIS.Size = New System.Drawing.Size(241, 100)
        Me.lblNoIIS.TabIndex = 0
        Me.lblNoIIS.Text = "IIS is not installed on this computer, so no web site can be chosen yet." & _
            ControlChars.CrLf & ControlChars.CrLf & "Go back to the IIS Web Server step and install IIS first."
        '
        'TaskWebsiteCtl_NoIIS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblNoIIS)
        Me.Name = "TaskWebsiteCtl_NoIIS"
        Me.Size = New System.Drawing.Size(260, 230)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblNoIIS As System.Windows.Forms.Label

End Class
