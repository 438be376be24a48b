<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class TaskDatabaseUpgradeCtl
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
        Me.lblRequiredDatabaseVersion = New System.Windows.Forms.Label
        Me.txtRequiredVersion = New System.Windows.Forms.TextBox
        Me.lblCurrentDatabaseVersion = New System.Windows.Forms.Label
        Me.txtCurrentVersion = New System.Windows.Forms.TextBox
        Me.pnlVersions = New System.Windows.Forms.Panel
        Me.pnlUpgradeNow = New System.Windows.Forms.Panel
        Me.lblMustUpgrade = New System.Windows.Forms.Label
        Me.cmdUpgradeNow = New System.Windows.Forms.Button
        Me.pnlLoadNow = New System.Windows.Forms.Panel
        Me.lblLoadSchema = New System.Windows.Forms.Label
        Me.cmdLoadSchema = New System.Windows.Forms.Button
        Me.pnlNoUpgradesRequired = New System.Windows.Forms.Panel
        Me.lblNoUpgradesRequired = New System.Windows.Forms.Label
        Me.pnlVersions.SuspendLayout()
        Me.pnlUpgradeNow.SuspendLayout()
        Me.pnlLoadNow.SuspendLayout()
        Me.pnlNoUpgradesRequired.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblRequiredDatabaseVersion
        '
        Me.lblRequiredDatabaseVersion.AutoSize = True
        Me.lblRequiredDatabaseVersion.Location = New System.Drawing.Point(14, 18)
        Me.lblRequiredDatabaseVersion.Name = "lblRequiredDatabaseVersion"
        Me.lblRequiredDatabaseVersion.Size = New System.Drawing.Size(88, 13)
        Me.lblRequiredDatabaseVersion.TabIndex = 0
        Me.lblRequiredDatabaseVersion.Text = "Required Version"
        '
        'txtRequiredVersion
        '
        Me.txtRequiredVersion.Location = New System.Drawing.Point(126, 15)
        Me.txtRequiredVersion.Name = "txtRequiredVersion"
        Me.txtRequiredVersion.ReadOnly = True
        Me.txtRequiredVersion.Size = New System.Drawing.Size(100, 20)
        Me.txtRequiredVersion.TabIndex = 5
        '
        'lblCurrentDatabaseVersion
        '
        Me.lblCurrentDatabaseVersion.AutoSize = True
        Me.lblCurrentDatabaseVersion.Location = New System.Drawing.Point(14, 51)
        Me.lblCurrentDatabaseVersion.Name = "lblCurrentDatabaseVersion"
        Me.lblCurrentDatabaseVersion.Size = New System.Drawing.Size(79, 13)
        Me.lblCurrentDatabaseVersion.TabIndex = 2
        Me.lblCurrentDatabaseVersion.Text = "Current Version"
        '
        'txtCurrentVersion
        '
        Me.txtCurrentVersion.Location = New System.Drawing.Point(126, 48)
        Me.txtCurrentVersion.Name = "txtCurrentVersion"
        Me.txtCurrentVersion.ReadOnly = True
        Me.txtCurrentVersion.Size = New System.Drawing.Size(100, 20)
        Me.txtCurrentVersion.TabIndex = 10
        '
        'pnlVersions
        '
        Me.pnlVersions.Controls.Add(Me.lblRequiredDatabaseVersion)
        Me.pnlVersions.Controls.Add(Me.txtCurrentVersion)
        Me.pnlVersions.Controls.Add(Me.txtRequiredVersion)
        Me.pnlVersions.Controls.Add(Me.lblCurrentDatabaseVersion)
        Me.pnlVersions.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlVersions.Location = New System.Drawing.Point(0, 0)
        Me.pnlVersions.Name = "pnlVersions"
        Me.pnlVersions.Size = New System.Drawing.Size(260, 84)
        Me.pnlVersions.TabIndex = 4
        '
        'pnlUpgradeNow
        '
        Me.pnlUpgradeNow.Controls.Add(Me.lblMustUpgrade)
        Me.pnlUpgradeNow.Controls.Add(Me.cmdUpgradeNow)
        Me.pnlUpgradeNow.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlUpgradeNow.Location = New System.Drawing.Point(0, 84)
        Me.pnlUpgradeNow.Name = "pnlUpgradeNow"
        Me.pnlUpgradeNow.Size = New System.Drawing.Size(260, 71)
        Me.pnlUpgradeNow.TabIndex = 5
        Me.pnlUpgradeNow.Visible = False
        '
        'lblMustUpgrade
        '
        Me.lblMustUpgrade.Location = New System.Drawing.Point(2, 0)
        Me.lblMustUpgrade.Name = "lblMustUpgrade"
        Me.lblMustUpgrade.Size = New System.Drawing.Size(255, 35)
        Me.lblMustUpgrade.TabIndex = 1
        Me.lblMustUpgrade.Text = "The database schema must be upgraded for the current version of LanroRex"
        Me.lblMustUpgrade.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdUpgradeNow
        '
        Me.cmdUpgradeNow.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdUpgradeNow.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUpgradeNow.ForeColor = System.Drawing.Color.White
        Me.cmdUpgradeNow.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdUpgradeNow.Location = New System.Drawing.Point(35, 38)
        Me.cmdUpgradeNow.Name = "cmdUpgradeNow"
        Me.cmdUpgradeNow.Size = New System.Drawing.Size(200, 31)
        Me.cmdUpgradeNow.TabIndex = 15
        Me.cmdUpgradeNow.Text = "Upgrade Now"
        Me.cmdUpgradeNow.UseVisualStyleBackColor = False
        '
        'pnlLoadNow
        '
        Me.pnlLoadNow.Controls.Add(Me.lblLoadSchema)
        Me.pnlLoadNow.Controls.Add(Me.cmdLoadSchema)
        Me.pnlLoadNow.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLoadNow.Location = New System.Drawing.Point(0, 155)
        Me.pnlLoadNow.Name = "pnlLoadNow"
        Me.pnlLoadNow.Size = New System.Drawing.Size(260, 71)
        Me.pnlLoadNow.TabIndex = 6
        Me.pnlLoadNow.Visible = False
        '
        'lblLoadSchema
        '
        Me.lblLoadSchema.Location = New System.Drawing.Point(2, 0)
        Me.lblLoadSchema.Name = "lblLoadSchema"
        Me.lblLoadSchema.Size = New System.Drawing.Size(255, 35)
        Me.lblLoadSchema.TabIndex = 1
        Me.lblLoadSchema.Text = "The database schema must be loaded for LanroRex to work"
        Me.lblLoadSchema.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdLoadSchema
        '
        Me.cmdLoadSchema.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdLoadSchema.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLoadSchema.ForeColor = System.Drawing.Color.White
        Me.cmdLoadSchema.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdLoadSchema.Location = New System.Drawing.Point(35, 38)
        Me.cmdLoadSchema.Name = "cmdLoadSchema"
        Me.cmdLoadSchema.Size = New System.Drawing.Size(200, 31)
        Me.cmdLoadSchema.TabIndex = 20
        Me.cmdLoadSchema.Text = "Load Now"
        Me.cmdLoadSchema.UseVisualStyleBackColor = False
        '
        'pnlNoUpgradesRequired
        '
        Me.pnlNoUpgradesRequired.Controls.Add(Me.lblNoUpgradesRequired)
        Me.pnlNoUpgradesRequired.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlNoUpgradesRequired.Location = New System.Drawing.Point(0, 226)
        Me.pnlNoUpgradesRequired.Name = "pnlNoUpgradesRequired"
        Me.pnlNoUpgradesRequired.Size = New System.Drawing.Size(260, 55)
        Me.pnlNoUpgradesRequired.TabIndex = 7
        '
        'lblNoUpgradesRequired
        '
        Me.lblNoUpgradesRequired.Location = New System.Drawing.Point(3, 10)
        Me.lblNoUpgradesRequired.Name = "lblNoUpgradesRequired"
        Me.lblNoUpgradesRequired.Size = New System.Drawing.Size(255, 35)
        Me.lblNoUpgradesRequired.TabIndex = 2
        Me.lblNoUpgradesRequired.Text = "The database schema is up to date. No upgrades are required."
        Me.lblNoUpgradesRequired.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TaskDatabaseUpgradeCtl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlNoUpgradesRequired)
        Me.Controls.Add(Me.pnlLoadNow)
        Me.Controls.Add(Me.pnlUpgradeNow)
        Me.Controls.Add(Me.pnlVersions)
        Me.Name = "TaskDatabaseUpgradeCtl"
        Me.Size = New System.Drawing.Size(260, 284)
        Me.pnlVersions.ResumeLayout(False)
        Me.pnlVersions.PerformLayout()
        Me.pnlUpgradeNow.ResumeLayout(False)
        Me.pnlLoadNow.ResumeLayout(False)
        Me.pnlNoUpgradesRequired.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblRequiredDatabaseVersion As System.Windows.Forms.Label
    Friend WithEvents txtRequiredVersion As System.Windows.Forms.TextBox
    Friend WithEvents lblCurrentDatabaseVersion As System.Windows.Forms.Label
    Friend WithEvents txtCurrentVersion As System.Windows.Forms.TextBox
    Friend WithEvents pnlVersions As System.Windows.Forms.Panel
    Friend WithEvents pnlUpgradeNow As System.Windows.Forms.Panel
    Friend WithEvents lblMustUpgrade As System.Windows.Forms.Label
    Friend WithEvents cmdUpgradeNow As System.Windows.Forms.Button
    Friend WithEvents pnlLoadNow As System.Windows.Forms.Panel
    Friend WithEvents lblLoadSchema As System.Windows.Forms.Label
    Friend WithEvents cmdLoadSchema As System.Windows.Forms.Button
    Friend WithEvents pnlNoUpgradesRequired As System.Windows.Forms.Panel
    Friend WithEvents lblNoUpgradesRequired As System.Windows.Forms.Label

End Class
