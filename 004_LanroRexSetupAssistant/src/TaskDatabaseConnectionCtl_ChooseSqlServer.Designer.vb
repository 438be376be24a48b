<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskDatabaseConnectionCtl_ChooseSqlServer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TaskDatabaseConnectionCtl_ChooseSqlServer))
        Me.pnlTopCommands = New System.Windows.Forms.Panel()
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.pnlBottomCommands = New System.Windows.Forms.Panel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.tctlServers = New System.Windows.Forms.TabControl()
        Me.tbpLocal = New System.Windows.Forms.TabPage()
        Me.listLocal = New System.Windows.Forms.ListView()
        Me.colServerName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colServerVersion = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.tbpNetwork = New System.Windows.Forms.TabPage()
        Me.listNetwork = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pnlTopCommands.SuspendLayout()
        Me.pnlBottomCommands.SuspendLayout()
        Me.tctlServers.SuspendLayout()
        Me.tbpLocal.SuspendLayout()
        Me.tbpNetwork.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTopCommands
        '
        Me.pnlTopCommands.Controls.Add(Me.cmdRefresh)
        Me.pnlTopCommands.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTopCommands.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopCommands.Name = "pnlTopCommands"
        Me.pnlTopCommands.Size = New System.Drawing.Size(334, 35)
        Me.pnlTopCommands.TabIndex = 0
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Location = New System.Drawing.Point(12, 6)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(75, 23)
        Me.cmdRefresh.TabIndex = 5
        Me.cmdRefresh.Text = "Refresh"
        Me.cmdRefresh.UseVisualStyleBackColor = True
        '
        'pnlBottomCommands
        '
        Me.pnlBottomCommands.Controls.Add(Me.cmdCancel)
        Me.pnlBottomCommands.Controls.Add(Me.cmdOk)
        Me.pnlBottomCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottomCommands.Location = New System.Drawing.Point(0, 315)
        Me.pnlBottomCommands.Name = "pnlBottomCommands"
        Me.pnlBottomCommands.Size = New System.Drawing.Size(334, 49)
        Me.pnlBottomCommands.TabIndex = 1
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(247, 14)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 35
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdOk.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.Color.White
        Me.cmdOk.Location = New System.Drawing.Point(141, 9)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(100, 30)
        Me.cmdOk.TabIndex = 30
        Me.cmdOk.Text = "Ok"
        Me.cmdOk.UseVisualStyleBackColor = False
        '
        'tctlServers
        '
        Me.tctlServers.Controls.Add(Me.tbpLocal)
        Me.tctlServers.Controls.Add(Me.tbpNetwork)
        Me.tctlServers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tctlServers.Location = New System.Drawing.Point(0, 35)
        Me.tctlServers.Name = "tctlServers"
        Me.tctlServers.SelectedIndex = 0
        Me.tctlServers.Size = New System.Drawing.Size(334, 280)
        Me.tctlServers.TabIndex = 10
        '
        'tbpLocal
        '
        Me.tbpLocal.Controls.Add(Me.listLocal)
        Me.tbpLocal.Location = New System.Drawing.Point(4, 22)
        Me.tbpLocal.Name = "tbpLocal"
        Me.tbpLocal.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpLocal.Size = New System.Drawing.Size(326, 254)
        Me.tbpLocal.TabIndex = 0
        Me.tbpLocal.Text = "Local Servers"
        Me.tbpLocal.UseVisualStyleBackColor = True
        '
        'listLocal
        '
        Me.listLocal.AllowColumnReorder = True
        Me.listLocal.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colServerName, Me.colServerVersion})
        Me.listLocal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listLocal.FullRowSelect = True
        Me.listLocal.Location = New System.Drawing.Point(3, 3)
        Me.listLocal.MultiSelect = False
        Me.listLocal.Name = "listLocal"
        Me.listLocal.ShowGroups = False
        Me.listLocal.Size = New System.Drawing.Size(320, 248)
        Me.listLocal.TabIndex = 0
        Me.listLocal.UseCompatibleStateImageBehavior = False
        Me.listLocal.View = System.Windows.Forms.View.Details
        '
        'colServerName
        '
        Me.colServerName.Text = "Server Name"
        Me.colServerName.Width = 200
        '
        'colServerVersion
        '
        Me.colServerVersion.Text = "Server Version"
        Me.colServerVersion.Width = 120
        '
        'tbpNetwork
        '
        Me.tbpNetwork.Controls.Add(Me.listNetwork)
        Me.tbpNetwork.Location = New System.Drawing.Point(4, 22)
        Me.tbpNetwork.Name = "tbpNetwork"
        Me.tbpNetwork.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpNetwork.Size = New System.Drawing.Size(326, 254)
        Me.tbpNetwork.TabIndex = 1
        Me.tbpNetwork.Text = "Network Servers"
        Me.tbpNetwork.UseVisualStyleBackColor = True
        '
        'listNetwork
        '
        Me.listNetwork.AllowColumnReorder = True
        Me.listNetwork.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.listNetwork.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listNetwork.FullRowSelect = True
        Me.listNetwork.Location = New System.Drawing.Point(3, 3)
        Me.listNetwork.MultiSelect = False
        Me.listNetwork.Name = "listNetwork"
        Me.listNetwork.ShowGroups = False
        Me.listNetwork.Size = New System.Drawing.Size(320, 248)
        Me.listNetwork.TabIndex = 0
        Me.listNetwork.UseCompatibleStateImageBehavior = False
        Me.listNetwork.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Server Name"
        Me.ColumnHeader1.Width = 200
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Server Version"
        Me.ColumnHeader2.Width = 120
        '
        'Timer1
        '
        '
        'TaskDatabaseConnectionCtl_ChooseSqlServer
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(334, 364)
        Me.ControlBox = False
        Me.Controls.Add(Me.tctlServers)
        Me.Controls.Add(Me.pnlBottomCommands)
        Me.Controls.Add(Me.pnlTopCommands)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "TaskDatabaseConnectionCtl_ChooseSqlServer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Choose SQL Server"
        Me.pnlTopCommands.ResumeLayout(False)
        Me.pnlBottomCommands.ResumeLayout(False)
        Me.tctlServers.ResumeLayout(False)
        Me.tbpLocal.ResumeLayout(False)
        Me.tbpNetwork.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlTopCommands As System.Windows.Forms.Panel
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents pnlBottomCommands As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents tctlServers As System.Windows.Forms.TabControl
    Friend WithEvents tbpLocal As System.Windows.Forms.TabPage
    Friend WithEvents listLocal As System.Windows.Forms.ListView
    Friend WithEvents tbpNetwork As System.Windows.Forms.TabPage
    Friend WithEvents listNetwork As System.Windows.Forms.ListView
    Friend WithEvents colServerName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents colServerVersion As System.Windows.Forms.ColumnHeader
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
