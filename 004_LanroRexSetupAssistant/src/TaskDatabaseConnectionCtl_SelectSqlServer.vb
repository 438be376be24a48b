' Collects an SQL Server connection string through a dialog: server name, database name and either
' integrated security or a login and password. Both the test button and the OK button build the
' string from the current fields with LibOleDb.getSqlServerConnectionString and check it with
' DBTools.VerifyConnection. Only OK stores the string and closes the dialog, and only when
' verification passes. Helper dialogs can fill in the server and database fields.
Imports System.Data.OleDb

Public Class TaskDatabaseConnectionCtl_SelectSqlServer

    ''' <summary>
    ''' Empty until OK is clicked. It is overwritten on every OK click, even when verification
    ''' fails, so callers should read ConnectionString only after DialogResult is OK.
    ''' </summary>
    Private _appConnectionString As String = ""

    Private Sub cmdTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestConnection.Click
        CheckSelectedConnection()
    End Sub

    ''' <summary>
    ''' Builds a throwaway string from the current fields without storing it. The Reason text from
    ''' verification is shown either way, as information on success or as a warning on failure.
    ''' </summary>
    Private Sub CheckSelectedConnection()
        Dim ConnectionString As String = LibOleDb.getSqlServerConnectionString(Me.txtSqlServerServerName.Text, Me.txtDatabaseName.Text, Me.rdoSqlServerMasterIntegratedSecurity.Checked, Me.txtSqlServerMasterLoginId.Text, Me.txtSqlServerMasterPassword.Text)
        Dim Reason As String = ""
        If (DBTools.VerifyConnection(ConnectionString, 5, Reason) = True) Then
            NotificationTools.InformationPrompt(Reason)
        Else
            NotificationTools.WarningPrompt(Reason)
        End If
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Friend ReadOnly Property ConnectionString
        Get
            Return _appConnectionString
        End Get
    End Property

    Private Sub rdoSqlServerMasterIntegratedSecurity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoSqlServerMasterIntegratedSecurity.CheckedChanged
        ActiveInactiveUserLoginFields()
    End Sub

    Private Sub rdoSqlServerMasterSqlServer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoSqlServerMasterSqlServer.CheckedChanged
        ActiveInactiveUserLoginFields()
    End Sub

    ''' <summary>
    ''' Both radio handlers call this, so the login fields stay enabled only while SQL Server
    ''' authentication is chosen.
    ''' </summary>
    Private Sub ActiveInactiveUserLoginFields()
        Me.txtSqlServerMasterLoginId.Enabled = Me.rdoSqlServerMasterSqlServer.Checked
        Me.txtSqlServerMasterPassword.Enabled = Me.rdoSqlServerMasterSqlServer.Checked
    End Sub

    Private Sub cmdFindSqlServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFindSqlServer.Click
        Dim f As TaskDatabaseConnectionCtl_ChooseSqlServer = New TaskDatabaseConnectionCtl_ChooseSqlServer()
        If (f.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            ' Only an OK result replaces the server name, so cancelling keeps whatever was typed.
            Me.txtSqlServerServerName.Text = f.SelectedServer
        End If
        f.Dispose()
    End Sub
    Private Sub cmdListDatabases_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdListDatabases.Click
        Dim f As TaskDatabaseConnectionCtl_ChooseSqlServer_DatabaseList = New TaskDatabaseConnectionCtl_ChooseSqlServer_DatabaseList()
        ' Connects to "master" instead of the typed database, so databases can be listed before a
        ' name is known.
        f.setConnection(LibOleDb.getSqlServerConnectionString(Me.txtSqlServerServerName.Text, "master", Me.rdoSqlServerMasterIntegratedSecurity.Checked, Me.txtSqlServerMasterLoginId.Text, Me.txtSqlServerMasterPassword.Text))
        f.ShowDialog()
        ' The name is replaced whenever a non-empty selection comes back, whatever the dialog
        ' result.
        If (f.SelectedDatabaseName.Length > 0) Then
            Me.txtDatabaseName.Text = f.SelectedDatabaseName
        End If
        f.Dispose()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        _appConnectionString = LibOleDb.getSqlServerConnectionString(Me.txtSqlServerServerName.Text, Me.txtDatabaseName.Text, Me.rdoSqlServerMasterIntegratedSecurity.Checked, Me.txtSqlServerMasterLoginId.Text, Me.txtSqlServerMasterPassword.Text)
        Dim Reason As String = ""
        If (DBTools.VerifyConnection(_appConnectionString, 5, Reason) = True) Then
            ' Only a passing check closes the dialog; on failure it stays open for correction.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            NotificationTools.WarningPrompt(Reason)
        End If
    End Sub

End Class
