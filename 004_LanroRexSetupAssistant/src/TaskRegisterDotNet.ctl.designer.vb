<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskRegisterDotNetCtl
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
    	Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TaskRegisterDotNetCtl))
    	Me.pnlUnknown = New System.Windows.Forms.Panel
    	Me.lblWebsiteSetup = New System.Windows.Forms.LinkLabel
    	Me.cmdGotoWebsiteSetup = New System.Windows.Forms.Button
    	Me.lblCantCheck = New System.Windows.Forms.Label
    	Me.pnlFailed = New System.Windows.Forms.Panel
    	Me.Button1 = New System.Windows.Forms.Button
    	Me.lblFailed = New System.Windows.Forms.Label
    	Me.pnlSuccessful = New System.Windows.Forms.Panel
    	Me.lblSuccessful = New System.Windows.Forms.Label
    	Me.pnlUnknown.SuspendLayout
    	Me.pnlFailed.SuspendLayout
    	Me.pnlSuccessful.SuspendLayout
    	Me.SuspendLayout
    	'
    	'pnlUnknown
    	'
    	Me.pnlUnknown.Controls.Add(Me.lblWebsiteSetup)
    	Me.pnlUnknown.Controls.Add(Me.cmdGotoWebsiteSetup)
    	Me.pnlUnknown.Controls.Add(Me.lblCantCheck)
    	Me.pnlUnknown.Dock = System.Windows.Forms.DockStyle.Top
    	Me.pnlUnknown.Location = New System.Drawing.Point(0, 0)
    	Me.pnlUnknown.Name = "pnlUnknown"
    	Me.pnlUnknown.Size = New System.Drawing.Size(260, 99)
    	Me.pnlUnknown.TabIndex = 0
    	'
    	'lblWebsiteSetup
    	'
    	Me.lblWebsiteSetup.AutoSize = true
    	Me.lblWebsiteSetup.Location = New System.Drawing.Point(30, 83)
    	Me.lblWebsiteSetup.Name = "lblWebsiteSetup"
    	Me.lblWebsiteSetup.Size = New System.Drawing.Size(162, 13)
    	Me.lblWebsiteSetup.TabIndex = 2
    	Me.lblWebsiteSetup.TabStop = true
    	Me.lblWebsiteSetup.Text = "www.product-site.example/support"
    	'
    	'cmdGotoWebsiteSetup
    	'
    	Me.cmdGotoWebsiteSetup.BackColor = System.Drawing.Color.White
    	Me.cmdGotoWebsiteSetup.Image = CType(resources.GetObject("cmdGotoWebsiteSetup.Image"),System.Drawing.Image)
    	Me.cmdGotoWebsiteSetup.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
    	Me.cmdGotoWebsiteSetup.Location = New System.Drawing.Point(30, 47)
    	Me.cmdGotoWebsiteSetup.Name = "cmdGotoWebsiteSetup"
    	Me.cmdGotoWebsiteSetup.Size = New System.Drawing.Size(200, 31)
    	Me.cmdGotoWebsiteSetup.TabIndex = 1
    	Me.cmdGotoWebsiteSetup.Text = "Go To Website Setup"
    	Me.cmdGotoWebsiteSetup.UseVisualStyleBackColor = false
    	'
    	'lblCantCheck
    	'
    	Me.lblCantCheck.Location = New System.Drawing.Point(3, 7)
    	Me.lblCantCheck.Name = "lblCantCheck"
    	Me.lblCantCheck.Size = New System.Drawing.Size(254, 43)
    	Me.lblCantCheck.TabIndex = 0
    	Me.lblCantCheck.Text = "The DOT NET check can not be performed until the Web Site is set up"
    	'
    	'pnlFailed
    	'
    	Me.pnlFailed.Controls.Add(Me.Button1)
    	Me.pnlFailed.Controls.Add(Me.lblFailed)
    	Me.pnlFailed.Dock = System.Windows.Forms.DockStyle.Top
    	Me.pnlFailed.Location = New System.Drawing.Point(0, 99)
    	Me.pnlFailed.Name = "pnlFailed"
    	Me.pnlFailed.Size = New System.Drawing.Size(260, 85)
    	Me.pnlFailed.TabIndex = 1
    	'
    	'Button1
    	'
    	Me.Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(153,Byte),Integer), CType(CType(0,Byte),Integer))
    	Me.Button1.Font = New System.Drawing.Font("Calibri", 12!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    	Me.Button1.ForeColor = System.Drawing.Color.White
    	Me.Button1.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
    	Me.Button1.Location = New System.Drawing.Point(30, 49)
    	Me.Button1.Name = "Button1"
    	Me.Button1.Size = New System.Drawing.Size(200, 31)
    	Me.Button1.TabIndex = 2
    	Me.Button1.Text = "Register DOT NET with IIS"
    	Me.Button1.UseVisualStyleBackColor = false
    	'
    	'lblFailed
    	'
    	Me.lblFailed.Location = New System.Drawing.Point(13, 3)
    	Me.lblFailed.Name = "lblFailed"
    	Me.lblFailed.Size = New System.Drawing.Size(233, 43)
    	Me.lblFailed.TabIndex = 1
    	Me.lblFailed.Text = "The DOT NET check has failed. The most likely solution is to click the button bel"& _ 
    		"ow to register DOT NET with IIS"
    	'
    	'pnlSuccessful
    	'
    	Me.pnlSuccessful.Controls.Add(Me.lblSuccessful)
    	Me.pnlSuccessful.Dock = System.Windows.Forms.DockStyle.Top
    	Me.pnlSuccessful.Location = New System.Drawing.Point(0, 184)
    	Me.pnlSuccessful.Name = "pnlSuccessful"
    	Me.pnlSuccessful.Size = New System.Drawing.Size(260, 40)
    	Me.pnlSuccessful.TabIndex = 2
    	'
    	'lblSuccessful
    	'
    	Me.lblSuccessful.Location = New System.Drawing.Point(6, 7)
    	Me.lblSuccessful.Name = "lblSuccessful"
    	Me.lblSuccessful.Size = New System.Drawing.Size(251, 33)
    	Me.lblSuccessful.TabIndex = 0
    	Me.lblSuccessful.Text = "The DOT NET framework appears to be installed correctly."
    	'
    	'TaskRegisterDotNetCtl
    	'
    	Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
    	Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    	Me.Controls.Add(Me.pnlSuccessful)
    	Me.Controls.Add(Me.pnlFailed)
    	Me.Controls.Add(Me.pnlUnknown)
    	Me.Name = "TaskRegisterDotNetCtl"
    	Me.Size = New System.Drawing.Size(260, 230)
    	Me.pnlUnknown.ResumeLayout(false)
    	Me.pnlUnknown.PerformLayout
    	Me.pnlFailed.ResumeLayout(false)
    	Me.pnlSuccessful.ResumeLayout(false)
    	Me.ResumeLayout(false)
    End Sub
	Friend WithEvents pnlUnknown As System.Windows.Forms.Panel
	Friend WithEvents cmdGotoWebsiteSetup As System.Windows.Forms.Button
	Friend WithEvents lblCantCheck As System.Windows.Forms.Label
	Friend WithEvents pnlFailed As System.Windows.Forms.Panel
	Friend WithEvents Button1 As System.Windows.Forms.Button
	Friend WithEvents lblFailed As System.Windows.Forms.Label
	Friend WithEvents pnlSuccessful As System.Windows.Forms.Panel
	Friend WithEvents lblSuccessful As System.Windows.Forms.Label
	Friend WithEvents lblWebsiteSetup As System.Windows.Forms.LinkLabel

End Class
