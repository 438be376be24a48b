''' <summary>
''' Collects SQL Server master-database credentials, lets the user test them, and on Next moves to a
''' second dialog that produces the application's connection string. Both the test button and Next
''' build the same master connection string from the server name, the authentication radio buttons,
''' the login and the password, then verify it before acting. The result is exposed through
''' ConnectionString once this dialog closes with OK. The server name can also be picked through a
''' chooser dialog.
''' </summary>
Public Class TaskDatabaseConnectionCtl_CreateNewSqlServer1

    Private Sub cmdTestConnection_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles cmdTestConnection.Click

        CheckMasterConnection()

    End Sub

    Private Sub CheckMasterConnection()
        ' The login and password text are passed along with the integrated-security flag whichever
        ' radio button is checked.
        Dim connectionString As String = LibOleDb.getSqlServerConnectionString( _
                    txtSqlServerServerName.Text, "master", rdoSqlServerMasterIntegratedSecurity.Checked, _
                    txtSqlServerMasterLoginId.Text, txtSqlServerMasterPassword.Text)

        Dim errorMessage As String = ""
        ' Whatever the verification writes into errorMessage is shown to the user, on success as
        ' well as on failure.
        If DBTools.VerifyConnection(connectionString, 5, errorMessage) Then
            NotificationTools.InformationPrompt(errorMessage)
        Else
            NotificationTools.WarningPrompt(errorMessage)
        End If

    End Sub

    Private Sub cmdCancel_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles cmdCancel.Click

        DialogResult = Windows.Forms.DialogResult.Cancel

    End Sub

    Private Sub cmdCreate_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles cmdNext.Click

        ' Built the same way as in CheckMasterConnection, so a change to one should be mirrored in
        ' the other.
        Dim connectionString As String = LibOleDb.getSqlServerConnectionString( _
       txtSqlServerServerName.Text, "master", rdoSqlServerMasterIntegratedSecurity.Checked, _
       txtSqlServerMasterLoginId.Text, txtSqlServerMasterPassword.Text)


        Dim errorMessage As String = ""
        If DBTools.VerifyConnection(connectionString, 5, errorMessage) Then
            Dim frm As New TaskDatabaseConnectionCtl_CreateNewSqlServer2
            ' The second dialog gets the verified master string and the server name before it is
            ' shown.
            frm.masterConnectionString = connectionString
            frm.serverName = txtSqlServerServerName.Text

            Select Case frm.ShowDialog
                Case Windows.Forms.DialogResult.OK
                    ' Stored before DialogResult is set, so ConnectionString already holds the
                    ' value when the caller reads it after this form closes.
                    _appConnectionString = frm.appConnectionString
                    DialogResult = Windows.Forms.DialogResult.OK
                ' Retry leaves DialogResult unset, so this dialog stays open and the user can edit
                ' the fields and try again.
                Case Windows.Forms.DialogResult.Retry
                Case Windows.Forms.DialogResult.Cancel
                    DialogResult = Windows.Forms.DialogResult.Cancel
            End Select
        Else
            NotificationTools.WarningPrompt(errorMessage)
        End If



    End Sub

    ''' <summary>
    ''' Stays empty unless the second dialog returned OK.
    ''' </summary>
    Private _appConnectionString As String = ""
    Friend ReadOnly Property ConnectionString()
        Get
            Return _appConnectionString
        End Get
    End Property

    Private Sub rdoSqlServerMasterIntegratedSecurity_CheckedChanged( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles rdoSqlServerMasterIntegratedSecurity.CheckedChanged

        ActiveInactiveUserLoginFields()


    End Sub

    Private Sub rdoSqlServerMasterSqlServer_CheckedChanged( _
       ByVal sender As System.Object, _
       ByVal e As System.EventArgs) _
       Handles rdoSqlServerMasterSqlServer.CheckedChanged

        ActiveInactiveUserLoginFields()

    End Sub

    Private Sub ActiveInactiveUserLoginFields()
        ' Both radio handlers call this, so the login fields are enabled only while SQL Server
        ' authentication is selected.
        txtSqlServerMasterLoginId.Enabled = rdoSqlServerMasterSqlServer.Checked
        txtSqlServerMasterPassword.Enabled = rdoSqlServerMasterSqlServer.Checked
    End Sub

    Private Sub cmdFindSqlServer_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles cmdFindSqlServer.Click

        Dim frm As New TaskDatabaseConnectionCtl_ChooseSqlServer
        ' The server name is replaced only when the chooser returns OK.
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtSqlServerServerName.Text = frm.SelectedServer
        End If

    End Sub

End Class
