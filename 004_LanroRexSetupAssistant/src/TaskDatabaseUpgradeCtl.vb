' Shows and applies a database schema upgrade for a TaskDatabaseUpgrade inside the setup
' assistant. ShowTask must run first, because it stores the task that GenerateScriptText and
' DoMoveNext later read, and it picks which panel is visible. Both buttons and DoMoveNext lead
' into HandleUpgradeNow. It builds an update script from the task's dd and its two versions. It
' then applies the script through DBTools.ApplyScript, using either the configured connection or
' an admin connection entered in a dialog. On success it asks the setup form to recheck all tasks.
Partial Friend Class TaskDatabaseUpgradeCtl
    Implements IOnMoveNext

    Private task As TaskDatabaseUpgrade

    Friend Sub ShowTask(ByVal task As TaskDatabaseUpgrade)
        Me.task = task

        Me.txtCurrentVersion.Text = task.currentDbVersion
        Me.txtRequiredVersion.Text = task.requiredVersion

        ' For a status that is neither Valid nor Invalid, no panel visibility is changed, so the
        ' panels keep whatever state they had before.
        If task.Status = SetupTaskStatus.Valid Then
            Me.pnlNoUpgradesRequired.Visible = True
            Me.pnlUpgradeNow.Visible = False
            Me.pnlLoadNow.Visible = False
        ElseIf task.Status = SetupTaskStatus.Invalid Then
            Me.pnlNoUpgradesRequired.Visible = False

            ' Exactly one of the load and upgrade panels shows for an invalid task. The load panel
            ' appears only when the current version is exactly "00.00.00".
            Me.pnlLoadNow.Visible = (task.currentDbVersion = "00.00.00")
            Me.pnlUpgradeNow.Visible = Not Me.pnlLoadNow.Visible

        End If

    End Sub

    Private Sub cmdUpgradeNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpgradeNow.Click
        If NotificationTools.ConfirmYesNo("Please confirm that you wish to upgrade your database now") Then
            HandleUpgradeNow()
        End If
    End Sub

    Private Sub cmdLoadSchema_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLoadSchema.Click
        If NotificationTools.ConfirmYesNo("Please confirm that you wish to load your database now") Then
            HandleUpgradeNow()
        End If
    End Sub

    Private Sub HandleUpgradeNow()

        Select Case ConfigTools.DatabaseServerChoice
            Case ConfigTools.DatabaseServerChoiceType.MsAccess
                DoAccessUpgrade()

            ' SQL Server needs separately entered admin credentials. If the dialog is cancelled,
            ' nothing is applied. Database server choices other than the two listed do nothing.
            Case ConfigTools.DatabaseServerChoiceType.SqlServer
                Dim frm As New TaskDatabaseUpgrade_EnterAdminCredentials
                If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    DoSqlServerUpgrate(CStr(frm.ConnectionString))
                End If

        End Select
    End Sub

    Private Sub DoAccessUpgrade()
        Dim result As String = ""

        ' On failure, ApplyScript fills result with the message shown to the user, and no recheck
        ' happens.
        If DBTools.ApplyScript(GenerateScriptText(), ConfigTools.DatabaseConnectionString, result) Then
            NotificationTools.InformationPrompt("Database Updated")
            frmSetupAssistant.GetForm.RecheckAll()
        Else
            NotificationTools.WarningPrompt(result)
        End If
    End Sub

    Private Sub DoSqlServerUpgrate(ByVal connectionString As String)
        Dim result As String = ""

        If DBTools.ApplyScript(GenerateScriptText(), connectionString, result) Then
            NotificationTools.InformationPrompt("Database Updated")
            frmSetupAssistant.GetForm.RecheckAll()
        Else
            NotificationTools.WarningPrompt(result)
        End If
    End Sub

    Private Function GenerateScriptText() As String
        Dim script As String = ""
        Dim currentVersion As String
        Dim requiredVersion As String
        Dim updateScriptGenerator As priritra.Framework.DataManager.DMDDUpdateScript

        currentVersion = Me.task.currentDbVersion
        requiredVersion = Me.task.requiredVersion
        updateScriptGenerator = New priritra.Framework.DataManager.DMDDUpdateScript(Me.task.dd, currentVersion, requiredVersion)

        ' For any other server choice the script stays empty.
        Select Case ConfigTools.DatabaseServerChoice
            Case ConfigTools.DatabaseServerChoiceType.SqlServer
                script = updateScriptGenerator.generateUpdateScript(priritra.Framework.DataManager.scriptOutputFormatEnum.SQLServer)

                ' The placeholders are filled from the configured application connection, not from
                ' the admin connection the script is later run on.
                If script.IndexOf("%(APPUSERNAME)%") >= 0 Then
                    script = script.Replace("%(APPUSERNAME)%", getAppUserName())
                End If

                If script.IndexOf("%(DBNAME)%") >= 0 Then
                    script = script.Replace("%(DBNAME)%", LibOleDb.getInitialCatalog(ConfigTools.DatabaseConnectionString))
                End If

            Case ConfigTools.DatabaseServerChoiceType.MsAccess
                script = updateScriptGenerator.generateUpdateScript(priritra.Framework.DataManager.scriptOutputFormatEnum.Access)

        End Select

        Return script
    End Function

    Private Function getAppUserName() As String
        Dim connectionString As String = ConfigTools.DatabaseConnectionString

        ' The search is case-insensitive but the returned value keeps its original case. For
        ' example, "Provider=X;User Id=app;Password=p" gives "User Id=app" after the split, and
        ' then "app".
        If connectionString.ToUpper.IndexOf("USER ID=") >= 0 Then
            Dim idx As Integer = connectionString.ToUpper.IndexOf("USER ID=")
            Return connectionString.Substring(idx).Split(";".ToCharArray)(0).Substring("USER ID=".Length)
        End If

        ' Without an explicit user ID, the login name is asked from the server by opening the
        ' configured connection, so this can fail if that connection cannot open.
        Dim rtn As String = Nothing
        Using conn As New System.Data.OleDb.OleDbConnection(connectionString)
            conn.Open()
            Using cmd As New System.Data.OleDb.OleDbCommand("SELECT SYSTEM_USER", conn)
                cmd.CommandType = Data.CommandType.Text
                rtn = CStr(cmd.ExecuteScalar)
            End Using
            conn.Close()
        End Using
        Return rtn

    End Function

    Public Function DoMoveNext() As Boolean Implements IOnMoveNext.DoMoveNext
        ' The prompt appears only when the status is neither valid nor unknown and the versions
        ' differ. Yes runs the upgrade and still returns True whatever its outcome. No returns
        ' True without upgrading. Only Cancel blocks moving on.
        If Not SetupTaskStatusHelper.IsValid(Me.task.Status) And Not SetupTaskStatusHelper.IsUnknown(Me.task.Status) Then
            If Me.task.requiredVersion <> Me.task.currentDbVersion Then
                Select Case NotificationTools.ConfirmYesNoCancel("Do you wish to upgrade your database to the current schema?")
                    Case Windows.Forms.DialogResult.Yes
                        HandleUpgradeNow()
                    Case Windows.Forms.DialogResult.Cancel
                        Return False
                End Select
            End If
        End If

        Return True
    End Function

End Class
