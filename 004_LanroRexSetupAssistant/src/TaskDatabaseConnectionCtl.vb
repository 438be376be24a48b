' Hosts the database connection page of the setup assistant, which shows buttons and a status
' message for a TaskDatabaseConnection. Each button handler opens a modal dialog to choose,
' create, edit or test a connection string. A dialog that returns OK writes the shared ConfigTools
' connection string and database type, saves the config, and then asks the main assistant form to
' recheck all tasks. Creating and selecting first run GetNewDatabaseChoice, which picks the dialog
' matching the chosen database type.
Imports LanroRex.SetupAssistant.ConfigTools

Friend Class TaskDatabaseConnectionCtl
    Implements IOnMoveNext

    ''' <summary>
    ''' Set only by DisplayConnectionString; it holds the last task passed in.
    ''' </summary>
    Private task As TaskDatabaseConnection

    '*******************************************************************************
    ' Page Layout
    '*******************************************************************************
    Friend Sub DisplayConnectionString(ByVal task As TaskDatabaseConnection)
        Me.task = task

        ' A valid status shows the text Create button and hides its icon form; any other status
        ' swaps them. Select and Edit stay visible in both cases.
        If SetupTaskStatusHelper.IsValid(task.Status) Then
            cmdCreateNewDatabase.Visible = True
            cmdCreateNewDatabase_icon.Visible = False
            cmdSelectExistingDatabase.Visible = True
            cmdEditConnectionString.Visible = True
        Else
            cmdCreateNewDatabase.Visible = False
            cmdCreateNewDatabase_icon.Visible = True
            cmdSelectExistingDatabase.Visible = True
            cmdEditConnectionString.Visible = True
        End If

        ' Testing needs a stored connection string, so the button is disabled while ConfigTools
        ' holds a null or empty one.
        cmdTestConnection.Enabled = (String.IsNullOrEmpty(DatabaseConnectionString) = False)

        lblMessage.Text = task.Message
    End Sub

    '*******************************************************************************
    ' Page Content
    '*******************************************************************************
    Private Sub lblWhatIsDatabaseConnectionDefinition_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblWhatIsDatabaseConnectionDefinition.LinkClicked
        ' Opens a support page by passing a relative path to IISTools.StartWebsiteUrl.
        IISTools.StartWebsiteUrl("/support/installation/what-is-a-connection-string")
    End Sub

    Private Sub cmdSelectExistingDatabase_icon_Click(sender As Object, e As EventArgs) Handles cmdSelectExistingDatabase.Click
        ' A cancelled type chooser returns Unknown, which matches no Case, so nothing is opened or
        ' saved.
        Select Case GetNewDatabaseChoice()
            Case DatabaseServerChoiceType.SqlServer
                Dim form As New TaskDatabaseConnectionCtl_SelectSqlServer

                ' The config is written and saved only on OK. A type picked in
                ' GetNewDatabaseChoice has already been stored even if this dialog is cancelled.
                If (form.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    DatabaseConnectionString = form.ConnectionString
                    ConfigTools.SaveConfig()
                    frmSetupAssistant.GetForm().RecheckAll()
                End If
                form.Dispose()

            Case DatabaseServerChoiceType.MsAccess
                Dim form As New TaskDatabaseConnectionCtl_SelectAccess

                If (form.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    DatabaseConnectionString = form.ConnectionString
                    ConfigTools.SaveConfig()
                    frmSetupAssistant.GetForm().RecheckAll()
                End If
                form.Dispose()

        End Select
    End Sub

    ''' <summary>
    ''' Shared by the text button and its icon twin, whichever one DisplayConnectionString made
    ''' visible.
    ''' </summary>
    Private Sub cmdCreateNewDatabase_icon_Click(sender As Object, e As EventArgs) Handles cmdCreateNewDatabase.Click, cmdCreateNewDatabase_icon.Click
        Select Case GetNewDatabaseChoice()
            Case DatabaseServerChoiceType.SqlServer
                Dim form As New TaskDatabaseConnectionCtl_CreateNewSqlServer1

                If (form.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    DatabaseConnectionString = form.ConnectionString
                    ConfigTools.SaveConfig()
                    frmSetupAssistant.GetForm().RecheckAll()
                End If
                form.Dispose()

            Case DatabaseServerChoiceType.MsAccess
                Dim form As New TaskDatabaseConnectionCtl_CreateNewAccessDb

                If (form.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    DatabaseConnectionString = form.ConnectionString
                    ConfigTools.SaveConfig()
                    frmSetupAssistant.GetForm().RecheckAll()
                End If
                form.Dispose()

        End Select
    End Sub

    Private Sub cmdTestConnection_Click(sender As Object, e As EventArgs) Handles cmdTestConnection.Click
        Dim errorTxt As String = ""
        ' The check runs against the saved ConfigTools string. Whatever text errorTxt holds
        ' afterwards is shown as information on success and as a warning on failure.
        If (DBTools.VerifyConnection(ConfigTools.DatabaseConnectionString, 10, errorTxt) = True) Then
            NotificationTools.InformationPrompt(errorTxt)
        Else
            NotificationTools.WarningPrompt(errorTxt)
        End If
    End Sub

    ''' <summary>
    ''' Always True, so this page never blocks moving to the next step.
    ''' </summary>
    Public Function DoMoveNext() As Boolean Implements IOnMoveNext.DoMoveNext
        Return True
    End Function

    Private Sub lblConfused_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        If (NotificationTools.ConfirmYesNo("If you are unsure what to do to connect to Microsoft SQL Server then" & vbCrLf & _
                                           "you may find it easier to use Microsoft Access instead." & vbCrLf & _
                                           "Would you like to change your database type to Microsoft Access?")) = True Then

            ' Only switches the stored type to MsAccess and rechecks; this handler does not call
            ' SaveConfig or create a database.
            ConfigTools.DatabaseServerChoice = DatabaseServerChoiceType.MsAccess
            frmSetupAssistant.GetForm().RecheckAll()
            NotificationTools.InformationPrompt("You may now click the ""Create New Database"" button to create a Microsoft Access Database")
        End If

    End Sub

    Private Function GetNewDatabaseChoice() As ConfigTools.DatabaseServerChoiceType
        ' Using disposes the chooser on both return paths.
        Using dialog As TaskDatabaseConnectionCtl_ChooseDatabaseType = New TaskDatabaseConnectionCtl_ChooseDatabaseType
            Dim rv As DialogResult = dialog.ShowDialog
            If (rv = Windows.Forms.DialogResult.OK) Then
                ' Records the choice in ConfigTools right away, before the caller's create or
                ' select dialog runs.
                DatabaseServerChoice = dialog.databaseType
                Return dialog.databaseType
            End If

            Return DatabaseServerChoiceType.Unknown
        End Using
    End Function

    ''' <summary>
    ''' Unlike the other handlers, this one sets the database type itself by inspecting the edited
    ''' string.
    ''' </summary>
    Private Sub cmdEditConnectionString_Click(sender As Object, e As EventArgs) Handles cmdEditConnectionString.Click
        Dim dialog As TaskDatabaseConnectionCtl_EditConnectionString = New TaskDatabaseConnectionCtl_EditConnectionString
        Dim rv As DialogResult = dialog.ShowDialog

        If (rv = Windows.Forms.DialogResult.OK) Then
            DatabaseConnectionString = dialog.ConnectionString

            ' The test is case-insensitive because of ToUpper. For example,
            ' "Provider=sqloledb;..." gives SqlServer, "Provider=Microsoft.Jet.OLEDB.4.0;..."
            ' gives MsAccess, and a string with neither gives Unknown. SQLOLEDB is checked first,
            ' so it wins if both appear.
            If (dialog.ConnectionString.ToUpper.Contains("SQLOLEDB")) Then
                DatabaseServerChoice = DatabaseServerChoiceType.SqlServer
            ElseIf (dialog.ConnectionString.ToUpper.Contains(".JET.")) Then
                DatabaseServerChoice = DatabaseServerChoiceType.MsAccess
            Else
                DatabaseServerChoice = DatabaseServerChoiceType.Unknown
            End If

            ' Saves only on OK, after both the string and the type have been updated.
            ConfigTools.SaveConfig()
            frmSetupAssistant.GetForm().RecheckAll()
        End If
    End Sub
End Class
