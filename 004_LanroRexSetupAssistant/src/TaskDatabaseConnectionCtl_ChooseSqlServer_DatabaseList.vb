''' <summary>
''' Lists the user databases of a SQL Server, through the master connection given to setConnection.
''' SelectedDatabaseName is the chosen name, or empty when none was chosen.
''' </summary>
Public Class TaskDatabaseConnectionCtl_ChooseSqlServer_DatabaseList

    ''' <summary>
    ''' Empty until setConnection is called; the Shown handler opens whatever value is here, so it
    ''' must be set before the form is shown.
    ''' </summary>
    Private _connectionString As String = ""
    Private _selectedDatabaseName As String = ""

    Friend Sub setConnection(ByVal connectionString As String)
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' Stays empty after Cancel or closing the form; it is set only in the OK handler.
    ''' </summary>
    Friend ReadOnly Property SelectedDatabaseName() As String
        Get
            Return _selectedDatabaseName
        End Get
    End Property

    ''' <summary>
    ''' Runs each time the form is shown and clears the list first, so showing it again does not add
    ''' the names twice.
    ''' </summary>
    Private Sub TaskDatabaseConnectionCtl_ChooseSqlServer_DatabaseList_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        listDatabases.Items.Clear()
        Me.Cursor = Cursors.WaitCursor
        Try
            Using cxn As New System.Data.OleDb.OleDbConnection(_connectionString)
                cxn.Open()
                ' Leaves out the four system databases and sorts by name, so only user databases
                ' are offered.
                Using cmd As New System.Data.OleDb.OleDbCommand("SELECT name FROM master.dbo.sysdatabases WHERE name NOT IN ('master', 'model', 'msdb', 'tempdb') ORDER BY name", cxn)
                    Using reader As System.Data.OleDb.OleDbDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            listDatabases.Items.Add(CStr(reader.GetValue(0)))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' The form stays usable after a failure; any names read before the error remain in the
            ' list.
            NotificationTools.WarningPrompt("Unable to list the databases" & vbCrLf & vbCrLf & ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
        ' OK is disabled after loading because nothing is selected yet; the SelectedIndexChanged
        ' handler turns it on once an item is picked.
        cmdOk.Enabled = False
    End Sub

    Private Sub listDatabases_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listDatabases.SelectedIndexChanged
        cmdOk.Enabled = listDatabases.SelectedIndex > -1
    End Sub

    Private Sub listDatabases_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listDatabases.DoubleClick
        ' Double-clicking an item acts as pressing OK, but only when an item is actually selected.
        If listDatabases.SelectedIndex > -1 Then cmdOk.PerformClick()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' Copies the chosen name before closing, so the caller reads it from SelectedDatabaseName
        ' after ShowDialog returns OK.
        _selectedDatabaseName = CStr(listDatabases.SelectedItem)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

End Class
