''' <summary>
''' Second step of creating a SQL Server database: creates the database, and the application's SQL
''' Server login when one is chosen, on the server of the first step through its master
''' connection. OK hands back the application's connection string; Back (Retry) returns to the
''' first step.
''' </summary>
Public Class TaskDatabaseConnectionCtl_CreateNewSqlServer2

    ''' <summary>
    ''' Neither masterConnectionString nor serverName is assigned in this class, so both must be
    ''' filled before Create is pressed; appConnectionString is set only on success.
    ''' </summary>
    Friend masterConnectionString As String = ""
    Friend serverName As String = ""
    Friend appConnectionString As String = ""

    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        ' Retry is the signal for Back: the caller can tell it apart from OK and Cancel and show
        ' the first step again.
        DialogResult = Windows.Forms.DialogResult.Retry
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Handles both radio buttons, so the login and password boxes are enabled only while a SQL
    ''' Server login is chosen.
    ''' </summary>
    Private Sub rdoAppIntegratedSecurity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoAppIntegratedSecurity.CheckedChanged, rdoAppSqlServer.CheckedChanged
        txtAppLoginId.Enabled = rdoAppSqlServer.Checked
        txtAppPassword.Enabled = rdoAppSqlServer.Checked
    End Sub

    Private Sub cmdCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreate.Click
        Dim databaseName As String = txtDatabaseName.Text.Trim
        Dim loginId As String = txtAppLoginId.Text.Trim
        If databaseName.Length = 0 Then
            NotificationTools.WarningPrompt("A database name is required")
            txtDatabaseName.Focus()
            Exit Sub
        End If
        ' The login id is required only for a SQL Server login; with integrated security it may
        ' stay empty.
        If rdoAppSqlServer.Checked And loginId.Length = 0 Then
            NotificationTools.WarningPrompt("A login id is required for the SQL Server login")
            txtAppLoginId.Focus()
            Exit Sub
        End If

        Dim errorMessage As String = ""
        Me.Cursor = Cursors.WaitCursor
        ' CreateDatabase catches its own exceptions and returns False, so the cursor is always
        ' reset here.
        Dim created As Boolean = CreateDatabase(databaseName, loginId, errorMessage)
        Me.Cursor = Cursors.Default
        If Not created Then
            NotificationTools.WarningPrompt(errorMessage)
            Exit Sub
        End If

        ' The connection string is built for the new database with the chosen security mode and
        ' login, not the master credentials.
        Dim newConnectionString As String = LibOleDb.getSqlServerConnectionString(serverName, databaseName, rdoAppIntegratedSecurity.Checked, loginId, txtAppPassword.Text)
        ' A failed check leaves the form open with its message shown, although the database (and
        ' login) already exist on the server.
        If DBTools.VerifyConnection(newConnectionString, 5, errorMessage) Then
            appConnectionString = newConnectionString
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            NotificationTools.WarningPrompt(errorMessage)
        End If
    End Sub

    ''' <summary>
    ''' CREATE DATABASE on master; then, for a SQL Server login, the login (with the new database as
    ''' its default) and its db_owner user in the new database, through the owner's credentials.
    ''' </summary>
    Private Function CreateDatabase(ByVal databaseName As String, ByVal loginId As String, ByRef message As String) As Boolean
        ' action always names the step being tried, so the error text says which one failed; for
        ' example, a failing sp_addlogin gives "Unable to create the login appuser".
        Dim action As String = "create the database " & databaseName
        Try
            Using cxn As New System.Data.OleDb.OleDbConnection(masterConnectionString)
                cxn.Open()
                ' Any "]" in the name is doubled so the bracketed identifier stays closed: a]b
                ' becomes [a]]b].
                Using cmd As New System.Data.OleDb.OleDbCommand("CREATE DATABASE [" & databaseName.Replace("]", "]]") & "]", cxn)
                    cmd.ExecuteNonQuery()
                End Using
                ' The login is made on the master connection because logins belong to the server;
                ' its three parameters are the login name, password and default database.
                If rdoAppSqlServer.Checked Then
                    action = "create the login " & loginId
                    Using cmd As New System.Data.OleDb.OleDbCommand("EXEC sp_addlogin ?, ?, ?", cxn)
                        cmd.Parameters.AddWithValue("loginame", loginId)
                        cmd.Parameters.AddWithValue("passwd", txtAppPassword.Text)
                        cmd.Parameters.AddWithValue("defdb", databaseName)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            End Using

            If rdoAppSqlServer.Checked Then
                action = "give the login " & loginId & " access to the database " & databaseName
                ' Works only when the master string contains exactly "Initial Catalog=master;",
                ' which is swapped for the new database, so the next two calls run inside that
                ' database.
                Dim ownerConnectionString As String = masterConnectionString.Replace("Initial Catalog=master;", "Initial Catalog=" & databaseName & ";")
                Using cxn As New System.Data.OleDb.OleDbConnection(ownerConnectionString)
                    cxn.Open()
                    Using cmd As New System.Data.OleDb.OleDbCommand("EXEC sp_grantdbaccess ?", cxn)
                        cmd.Parameters.AddWithValue("loginame", loginId)
                        cmd.ExecuteNonQuery()
                    End Using
                    ' Adding the user to db_owner gives the application full rights in its own
                    ' database, and nothing beyond it.
                    Using cmd As New System.Data.OleDb.OleDbCommand("EXEC sp_addrolemember 'db_owner', ?", cxn)
                        cmd.Parameters.AddWithValue("membername", loginId)
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
            End If
            ' message is cleared on success so the caller does not see text left over from an
            ' earlier call.
            message = ""
            Return True
        Catch ex As Exception
            message = "Unable to " & action & vbCrLf & vbCrLf & ex.Message
            Return False
        End Try
    End Function

End Class
