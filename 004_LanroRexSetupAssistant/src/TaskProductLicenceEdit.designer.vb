<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskProductLicenceEdit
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
        Me.cmdSaveLicence = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lblUserOption = New System.Windows.Forms.Label
        Me.cboUalType = New System.Windows.Forms.ComboBox
        Me.lblUserKey = New System.Windows.Forms.Label
        Me.lblLicenceKey = New System.Windows.Forms.Label
        Me.txtUalKey = New System.Windows.Forms.TextBox
        Me.txtClientCode = New System.Windows.Forms.TextBox
        Me.txtYourProductLicenceKey = New System.Windows.Forms.TextBox
        Me.lblCustomerCode = New System.Windows.Forms.Label
        Me.txtCustomerName = New System.Windows.Forms.TextBox
        Me.lblName = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdSaveLicence
        '
        Me.cmdSaveLicence.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdSaveLicence.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSaveLicence.ForeColor = System.Drawing.Color.White
        Me.cmdSaveLicence.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdSaveLicence.Location = New System.Drawing.Point(92, 153)
        Me.cmdSaveLicence.Name = "cmdSaveLicence"
        Me.cmdSaveLicence.Size = New System.Drawing.Size(236, 31)
        Me.cmdSaveLicence.TabIndex = 5
        Me.cmdSaveLicence.Text = "Save"
        Me.cmdSaveLicence.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(347, 158)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 21
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblUserOption
        '
        Me.lblUserOption.AutoSize = True
        Me.lblUserOption.Location = New System.Drawing.Point(15, 124)
        Me.lblUserOption.Name = "lblUserOption"
        Me.lblUserOption.Size = New System.Drawing.Size(63, 13)
        Me.lblUserOption.TabIndex = 32
        Me.lblUserOption.Text = "User Option"
        '
        'cboUalType
        '
        Me.cboUalType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboUalType.FormattingEnabled = True
        Me.cboUalType.Items.AddRange(New Object() {"None", "5 users", "10 users", "15 users", "20 users", "Enterprise (unlimited users)"})
        Me.cboUalType.Location = New System.Drawing.Point(92, 121)
        Me.cboUalType.Name = "cboUalType"
        Me.cboUalType.Size = New System.Drawing.Size(330, 21)
        Me.cboUalType.TabIndex = 35
        '
        'lblUserKey
        '
        Me.lblUserKey.AutoSize = True
        Me.lblUserKey.Location = New System.Drawing.Point(16, 96)
        Me.lblUserKey.Name = "lblUserKey"
        Me.lblUserKey.Size = New System.Drawing.Size(50, 13)
        Me.lblUserKey.TabIndex = 30
        Me.lblUserKey.Text = "User Key"
        '
        'lblLicenceKey
        '
        Me.lblLicenceKey.AutoSize = True
        Me.lblLicenceKey.Location = New System.Drawing.Point(16, 69)
        Me.lblLicenceKey.Name = "lblLicenceKey"
        Me.lblLicenceKey.Size = New System.Drawing.Size(66, 13)
        Me.lblLicenceKey.TabIndex = 28
        Me.lblLicenceKey.Text = "Licence Key"
        '
        'txtUalKey
        '
        Me.txtUalKey.Location = New System.Drawing.Point(92, 93)
        Me.txtUalKey.Name = "txtUalKey"
        Me.txtUalKey.Size = New System.Drawing.Size(330, 20)
        Me.txtUalKey.TabIndex = 34
        '
        'txtClientCode
        '
        Me.txtClientCode.Location = New System.Drawing.Point(92, 39)
        Me.txtClientCode.Name = "txtClientCode"
        Me.txtClientCode.Size = New System.Drawing.Size(330, 20)
        Me.txtClientCode.TabIndex = 31
        '
        'txtYourProductLicenceKey
        '
        Me.txtYourProductLicenceKey.Location = New System.Drawing.Point(92, 66)
        Me.txtYourProductLicenceKey.Name = "txtYourProductLicenceKey"
        Me.txtYourProductLicenceKey.Size = New System.Drawing.Size(330, 20)
        Me.txtYourProductLicenceKey.TabIndex = 33
        '
        'lblCustomerCode
        '
        Me.lblCustomerCode.AutoSize = True
        Me.lblCustomerCode.Location = New System.Drawing.Point(16, 42)
        Me.lblCustomerCode.Name = "lblCustomerCode"
        Me.lblCustomerCode.Size = New System.Drawing.Size(59, 13)
        Me.lblCustomerCode.TabIndex = 27
        Me.lblCustomerCode.Text = "Cust. Code"
        '
        'txtCustomerName
        '
        Me.txtCustomerName.Location = New System.Drawing.Point(92, 12)
        Me.txtCustomerName.Name = "txtCustomerName"
        Me.txtCustomerName.Size = New System.Drawing.Size(330, 20)
        Me.txtCustomerName.TabIndex = 29
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(16, 15)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(35, 13)
        Me.lblName.TabIndex = 26
        Me.lblName.Text = "Name"
        '
        'TaskProductLicenceEdit
        '
        Me.AcceptButton = Me.cmdSaveLicence
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(442, 197)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblUserOption)
        Me.Controls.Add(Me.cboUalType)
        Me.Controls.Add(Me.lblUserKey)
        Me.Controls.Add(Me.lblLicenceKey)
        Me.Controls.Add(Me.txtUalKey)
        Me.Controls.Add(Me.txtClientCode)
        Me.Controls.Add(Me.txtYourProductLicenceKey)
        Me.Controls.Add(Me.lblCustomerCode)
        Me.Controls.Add(Me.txtCustomerName)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSaveLicence)
        Me.Name = "TaskProductLicenceEdit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Product Licence Edit"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdSaveLicence As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblUserOption As System.Windows.Forms.Label
    Friend WithEvents cboUalType As System.Windows.Forms.ComboBox
    Friend WithEvents lblUserKey As System.Windows.Forms.Label
    Friend WithEvents lblLicenceKey As System.Windows.Forms.Label
    Friend WithEvents txtUalKey As System.Windows.Forms.TextBox
    Friend WithEvents txtClientCode As System.Windows.Forms.TextBox
    Friend WithEvents txtYourProductLicenceKey As System.Windows.Forms.TextBox
    Friend WithEvents lblCustomerCode As System.Windows.Forms.Label
    Friend WithEvents txtCustomerName As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
End Class
