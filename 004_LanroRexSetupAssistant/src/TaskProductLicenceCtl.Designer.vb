<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskProductLicenceCtl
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
    Me.grpCustomerDetails = New System.Windows.Forms.GroupBox
    Me.cmdRequestFreeTrialLicence = New System.Windows.Forms.Button
    Me.cmdRequestNewTrialLicence = New System.Windows.Forms.Button
    Me.lblSummary = New System.Windows.Forms.Label
    Me.cmdPasteDetails = New System.Windows.Forms.Button
    Me.lblMainSummary = New System.Windows.Forms.Label
    Me.grpCustomerDetails.SuspendLayout()
    Me.SuspendLayout()
    '
    'grpCustomerDetails
    '
    Me.grpCustomerDetails.Controls.Add(Me.lblMainSummary)
    Me.grpCustomerDetails.Controls.Add(Me.cmdRequestFreeTrialLicence)
    Me.grpCustomerDetails.Controls.Add(Me.cmdRequestNewTrialLicence)
    Me.grpCustomerDetails.Controls.Add(Me.lblSummary)
    Me.grpCustomerDetails.Controls.Add(Me.cmdPasteDetails)
    Me.grpCustomerDetails.Dock = System.Windows.Forms.DockStyle.Fill
    Me.grpCustomerDetails.Location = New System.Drawing.Point(0, 0)
    Me.grpCustomerDetails.Name = "grpCustomerDetails"
    Me.grpCustomerDetails.Size = New System.Drawing.Size(260, 230)
    Me.grpCustomerDetails.TabIndex = 2
    Me.grpCustomerDetails.TabStop = False
    Me.grpCustomerDetails.Text = "Your Details"
    '
    'cmdRequestFreeTrialLicence
    '
    Me.cmdRequestFreeTrialLicence.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.cmdRequestFreeTrialLicence.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cmdRequestFreeTrialLicence.ForeColor = System.Drawing.Color.White
    Me.cmdRequestFreeTrialLicence.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
    Me.cmdRequestFreeTrialLicence.Location = New System.Drawing.Point(14, 112)
    Me.cmdRequestFreeTrialLicence.Name = "cmdRequestFreeTrialLicence"
    Me.cmdRequestFreeTrialLicence.Size = New System.Drawing.Size(240, 30)
    Me.cmdRequestFreeTrialLicence.TabIndex = 32
    Me.cmdRequestFreeTrialLicence.Text = "Request free trial licence"
    Me.cmdRequestFreeTrialLicence.UseVisualStyleBackColor = False
    '
    'cmdRequestNewTrialLicence
    '
    Me.cmdRequestNewTrialLicence.BackColor = System.Drawing.Color.White
    Me.cmdRequestNewTrialLicence.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cmdRequestNewTrialLicence.ForeColor = System.Drawing.SystemColors.ControlText
    Me.cmdRequestNewTrialLicence.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
    Me.cmdRequestNewTrialLicence.Location = New System.Drawing.Point(14, 184)
    Me.cmdRequestNewTrialLicence.Name = "cmdRequestNewTrialLicence"
    Me.cmdRequestNewTrialLicence.Size = New System.Drawing.Size(240, 30)
    Me.cmdRequestNewTrialLicence.TabIndex = 31
    Me.cmdRequestNewTrialLicence.Text = "View/Edit Licence Details"
    Me.cmdRequestNewTrialLicence.UseVisualStyleBackColor = False
    '
    'lblSummary
    '
    Me.lblSummary.Location = New System.Drawing.Point(0, 54)
    Me.lblSummary.Name = "lblSummary"
    Me.lblSummary.Size = New System.Drawing.Size(257, 55)
    Me.lblSummary.TabIndex = 13
    Me.lblSummary.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'cmdPasteDetails
    '
    Me.cmdPasteDetails.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.cmdPasteDetails.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cmdPasteDetails.ForeColor = System.Drawing.Color.White
    Me.cmdPasteDetails.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
    Me.cmdPasteDetails.Location = New System.Drawing.Point(14, 148)
    Me.cmdPasteDetails.Name = "cmdPasteDetails"
    Me.cmdPasteDetails.Size = New System.Drawing.Size(240, 30)
    Me.cmdPasteDetails.TabIndex = 30
    Me.cmdPasteDetails.Text = "Paste Licence from Email"
    Me.cmdPasteDetails.UseVisualStyleBackColor = False
    '
    'lblMainSummary
    '
    Me.lblMainSummary.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblMainSummary.Location = New System.Drawing.Point(6, 16)
    Me.lblMainSummary.Name = "lblMainSummary"
    Me.lblMainSummary.Size = New System.Drawing.Size(248, 38)
    Me.lblMainSummary.TabIndex = 33
    Me.lblMainSummary.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    '
    'TaskProductLicenceCtl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.grpCustomerDetails)
    Me.Name = "TaskProductLicenceCtl"
    Me.Size = New System.Drawing.Size(260, 230)
    Me.grpCustomerDetails.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents grpCustomerDetails As System.Windows.Forms.GroupBox
  Friend WithEvents cmdPasteDetails As System.Windows.Forms.Button
  Friend WithEvents lblSummary As System.Windows.Forms.Label
  Friend WithEvents cmdRequestNewTrialLicence As System.Windows.Forms.Button
  Friend WithEvents cmdRequestFreeTrialLicence As System.Windows.Forms.Button
  Friend WithEvents lblMainSummary As System.Windows.Forms.Label

End Class
