<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetupAssistant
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetupAssistant))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblSubheading = New System.Windows.Forms.Label()
        Me.pnlNavigation = New System.Windows.Forms.Panel()
        Me.cmdDataExport = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdBack = New System.Windows.Forms.Button()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.cmdRefreshList = New System.Windows.Forms.Button()
        Me.lblTaskTitle = New System.Windows.Forms.Label()
        Me.lblSetupTasks = New System.Windows.Forms.Label()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.imageListSymbols = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlTaskSetup = New System.Windows.Forms.Panel()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlNavigation.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(497, 68)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'lblSubheading
        '
        Me.lblSubheading.AutoSize = True
        Me.lblSubheading.BackColor = System.Drawing.Color.White
        Me.lblSubheading.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSubheading.Location = New System.Drawing.Point(12, 13)
        Me.lblSubheading.Name = "lblSubheading"
        Me.lblSubheading.Size = New System.Drawing.Size(262, 20)
        Me.lblSubheading.TabIndex = 1
        Me.lblSubheading.Text = "LanroRex Setup Assistant"
        '
        'pnlNavigation
        '
        Me.pnlNavigation.BackColor = System.Drawing.SystemColors.Control
        Me.pnlNavigation.Controls.Add(Me.cmdDataExport)
        Me.pnlNavigation.Controls.Add(Me.cmdClose)
        Me.pnlNavigation.Controls.Add(Me.cmdNext)
        Me.pnlNavigation.Controls.Add(Me.cmdBack)
        Me.pnlNavigation.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlNavigation.Location = New System.Drawing.Point(0, 334)
        Me.pnlNavigation.Name = "pnlNavigation"
        Me.pnlNavigation.Size = New System.Drawing.Size(496, 47)
        Me.pnlNavigation.TabIndex = 2
        '
        'cmdDataExport
        '
        Me.cmdDataExport.Location = New System.Drawing.Point(19, 12)
        Me.cmdDataExport.Name = "cmdDataExport"
        Me.cmdDataExport.Size = New System.Drawing.Size(75, 23)
        Me.cmdDataExport.TabIndex = 4
        Me.cmdDataExport.Text = "Data Export"
        Me.cmdDataExport.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(400, 11)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(90, 24)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdNext
        '
        Me.cmdNext.Location = New System.Drawing.Point(304, 11)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(90, 24)
        Me.cmdNext.TabIndex = 2
        Me.cmdNext.Text = "Next >"
        Me.cmdNext.UseVisualStyleBackColor = True
        '
        'cmdBack
        '
        Me.cmdBack.Location = New System.Drawing.Point(208, 11)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(90, 24)
        Me.cmdBack.TabIndex = 1
        Me.cmdBack.Text = "< Back"
        Me.cmdBack.UseVisualStyleBackColor = True
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.cmdRefreshList)
        Me.pnlMain.Controls.Add(Me.lblTaskTitle)
        Me.pnlMain.Controls.Add(Me.lblSetupTasks)
        Me.pnlMain.Controls.Add(Me.ListView1)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlMain.Location = New System.Drawing.Point(0, 69)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(496, 265)
        Me.pnlMain.TabIndex = 3
        '
        'cmdRefreshList
        '
        Me.cmdRefreshList.Location = New System.Drawing.Point(149, 5)
        Me.cmdRefreshList.Name = "cmdRefreshList"
        Me.cmdRefreshList.Size = New System.Drawing.Size(75, 23)
        Me.cmdRefreshList.TabIndex = 3
        Me.cmdRefreshList.Text = "Refresh"
        Me.cmdRefreshList.UseVisualStyleBackColor = True
        '
        'lblTaskTitle
        '
        Me.lblTaskTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTaskTitle.Location = New System.Drawing.Point(230, 2)
        Me.lblTaskTitle.Name = "lblTaskTitle"
        Me.lblTaskTitle.Size = New System.Drawing.Size(260, 27)
        Me.lblTaskTitle.TabIndex = 2
        Me.lblTaskTitle.Text = "Task"
        Me.lblTaskTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSetupTasks
        '
        Me.lblSetupTasks.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSetupTasks.Location = New System.Drawing.Point(16, 2)
        Me.lblSetupTasks.Name = "lblSetupTasks"
        Me.lblSetupTasks.Size = New System.Drawing.Size(124, 27)
        Me.lblSetupTasks.TabIndex = 1
        Me.lblSetupTasks.Text = "Setup Tasks"
        Me.lblSetupTasks.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ListView1
        '
        Me.ListView1.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.ListView1.CausesValidation = False
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.HotTracking = True
        Me.ListView1.HoverSelection = True
        Me.ListView1.LabelWrap = False
        Me.ListView1.Location = New System.Drawing.Point(16, 32)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.ShowGroups = False
        Me.ListView1.ShowItemToolTips = True
        Me.ListView1.Size = New System.Drawing.Size(208, 227)
        Me.ListView1.SmallImageList = Me.imageListSymbols
        Me.ListView1.TabIndex = 0
        Me.ListView1.TileSize = New System.Drawing.Size(208, 30)
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.SmallIcon
        '
        'imageListSymbols
        '
        Me.imageListSymbols.ImageStream = CType(resources.GetObject("imageListSymbols.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageListSymbols.TransparentColor = System.Drawing.Color.Transparent
        Me.imageListSymbols.Images.SetKeyName(0, "symbol add.bmp")
        Me.imageListSymbols.Images.SetKeyName(1, "symbol check.bmp")
        Me.imageListSymbols.Images.SetKeyName(2, "symbol delete.bmp")
        Me.imageListSymbols.Images.SetKeyName(3, "symbol edit.bmp")
        Me.imageListSymbols.Images.SetKeyName(4, "symbol error.bmp")
        Me.imageListSymbols.Images.SetKeyName(5, "symbol exclamation 1.bmp")
        Me.imageListSymbols.Images.SetKeyName(6, "symbol information.bmp")
        Me.imageListSymbols.Images.SetKeyName(7, "symbol refresh.bmp")
        Me.imageListSymbols.Images.SetKeyName(8, "symbol stop.bmp")
        '
        'pnlTaskSetup
        '
        Me.pnlTaskSetup.Location = New System.Drawing.Point(230, 101)
        Me.pnlTaskSetup.Name = "pnlTaskSetup"
        Me.pnlTaskSetup.Size = New System.Drawing.Size(260, 230)
        Me.pnlTaskSetup.TabIndex = 2
        '
        'frmSetupAssistant
        '
        Me.AcceptButton = Me.cmdNext
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(496, 381)
        Me.Controls.Add(Me.pnlTaskSetup)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlNavigation)
        Me.Controls.Add(Me.lblSubheading)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSetupAssistant"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LanroRex Setup Assistant"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlNavigation.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblSubheading As System.Windows.Forms.Label
    Friend WithEvents pnlNavigation As System.Windows.Forms.Panel
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents imageListSymbols As System.Windows.Forms.ImageList
    Friend WithEvents lblSetupTasks As System.Windows.Forms.Label
    Friend WithEvents lblTaskTitle As System.Windows.Forms.Label
    Friend WithEvents pnlTaskSetup As System.Windows.Forms.Panel
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdRefreshList As System.Windows.Forms.Button
    Friend WithEvents cmdDataExport As System.Windows.Forms.Button

End Class
