' Lets the user enter SQL Server connection details for a database upgrade: a server name, a
' database, and either integrated security or a login and password. Every action builds its
' connection string from the current form fields through LibOleDb.getSqlServerConnectionString. On
' load the server and database are pre-filled from the configured connection string. The test
' button and the OK button both check the string with a 5-second timeout. OK also asks for
' confirmation and then closes the dialog with OK, and the caller reads the string through
' ConnectionString.
Imports System.Data.SqlClient
Imports priritra.DbSysLinq

Public Class TaskDatabaseUpgrade_EnterAdminCredentials

    ''' <summary>
    ''' Holds the string built on the last OK click. It stays empty until OK is pressed and is only
    ''' read through ConnectionString.
    ''' </summary>
    Dim _appConnectionString As String = ""

    Private Sub cmdTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestConnection.Click
        Me.CheckSelectedConnection()
    End Sub

    Private Sub CheckSelectedConnection()
        ' The test uses the database typed on the form, so it checks the same target that OK would
        ' use.
        Dim masterConnectionString As String = LibOleDb.getSqlServerConnectionString(Me.txtSqlServerServerName.Text, Me.txtDatabaseName.Text,
                                                                                    Me.rdoSqlServerMasterIntegratedSecurity.Checked,
                                                                                    Me.txtSqlServerMasterLoginId.Text, Me.txtSqlServerMasterPassword.Text)

        Dim connectionError As String = ""
        ' VerifyConnection writes a message to connectionError whether it succeeds or fails; the
        ' same text is shown as information on success or as a warning on failure.
        If DBTools.VerifyConnection(masterConnectionString, 5, connectionError) Then
            NotificationTools.InformationPrompt(connectionError)
        Else
            NotificationTools.WarningPrompt(connectionError)
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' This is assigned on every OK click before verification, so it holds whatever the last
    ''' attempt built, even if the check failed or the confirmation was declined.
    ''' </summary>
    Friend ReadOnly Property ConnectionString
        Get
            Return _appConnectionString
        End Get
    End Property

    Private Sub rdoSqlServerMasterIntegratedSecurity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoSqlServerMasterIntegratedSecurity.CheckedChanged
        Me.ActiveInactiveUserLoginFields()
    End Sub

    Private Sub rdoSqlServerMasterSqlServer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoSqlServerMasterSqlServer.CheckedChanged
        Me.ActiveInactiveUserLoginFields()
    End Sub

    ''' <summary>
    ''' Both radio handlers call this, so switching either option keeps the login and password boxes
    ''' enabled only for SQL Server authentication.
    ''' </summary>
    Private Sub ActiveInactiveUserLoginFields()
        Me.txtSqlServerMasterLoginId.Enabled = Me.rdoSqlServerMasterSqlServer.Checked
        Me.txtSqlServerMasterPassword.Enabled = Me.rdoSqlServerMasterSqlServer.Checked
    End Sub

    Private Sub cmdFindSqlServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim wizard As New TaskDatabaseConnectionCtl_ChooseSqlServer

        If wizard.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtSqlServerServerName.Text = wizard.SelectedServer
        End If
    End Sub

    Private Sub cmdListDatabases_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim wizard As New TaskDatabaseConnectionCtl_ChooseSqlServer_DatabaseList

        ' Connects to the "master" catalog instead of the typed database name, with the same
        ' credentials as the rest of the form.
        wizard.setConnection(LibOleDb.getSqlServerConnectionString(Me.txtSqlServerServerName.Text, "master", Me.rdoSqlServerMasterIntegratedSecurity.Checked,
                                                   Me.txtSqlServerMasterLoginId.Text, Me.txtSqlServerMasterPassword.Text))

        Call wizard.ShowDialog()

        ' An empty name means no database was picked, so the existing text is kept.
        If wizard.SelectedDatabaseName.Length > 0 Then
            Me.txtDatabaseName.Text = wizard.SelectedDatabaseName
        End If
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        Dim userLoginFailure As String = ""

        Me._appConnectionString = LibOleDb.getSqlServerConnectionString(Me.txtSqlServerServerName.Text,
                                                                        Me.txtDatabaseName.Text,
                                                                        Me.rdoSqlServerMasterIntegratedSecurity.Checked,
                                                                        Me.txtSqlServerMasterLoginId.Text,
                                                                        Me.txtSqlServerMasterPassword.Text)

        ' On failure, or if the user declines the confirmation, DialogResult is left unset and the
        ' form stays open for correction.
        If DBTools.VerifyConnection(Me._appConnectionString, timeoutSeconds:=5, message:=userLoginFailure) Then
            If NotificationTools.ConfirmOkCancel("The database will be upgraded now") Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        Else
            NotificationTools.WarningPrompt(userLoginFailure)
        End If
    End Sub

    Private Sub TaskDatabaseUpgrade_EnterAdminCredentials_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Only the server and database are pre-filled; the credential fields start with their
        ' designer values.
        Dim connectionString As String = ConfigTools.DatabaseConnectionString
        txtSqlServerServerName.Text = LibOleDb.getDataSource(connectionString)
        txtDatabaseName.Text = LibOleDb.getInitialCatalog(connectionString)
    End Sub
End Class
