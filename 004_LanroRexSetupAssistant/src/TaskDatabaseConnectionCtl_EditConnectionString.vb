''' <summary>
''' Lets the user edit the stored database connection string in a dialog, test it, and close the
''' dialog with OK or Cancel. The text box is filled from ConfigTools on load, each edit enables
''' saving, and the edited text is exposed through ConnectionString.
''' </summary>
Friend Class TaskDatabaseConnectionCtl_EditConnectionString

    Private Sub TaskDatabaseConnectionCtl_ChooseDatabaseType_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtConnectionString.Text = ConfigTools.DatabaseConnectionString
        ' This runs after the Text assignment, which can raise TextChanged and enable saving, so
        ' saving starts disabled until the user edits.
        cmdSaveChanges.Enabled = False
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub txtConnectionString_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtConnectionString.TextChanged
        cmdSaveChanges.Enabled = True
        ' Saving stays enabled even for empty text, which cmdSaveChanges_Click then rejects with a
        ' warning.
        cmdTestConnection.Enabled = Not String.IsNullOrEmpty(txtConnectionString.Text)
    End Sub

    Private Sub lblWhatIsDatabaseConnectionDefinition_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblWhatIsDatabaseConnectionDefinition.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation/what-is-a-connection-string")
    End Sub

    Public ReadOnly Property ConnectionString() As String
        Get
            Return txtConnectionString.Text
        End Get
    End Property

    Private Sub cmdSaveChanges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveChanges.Click
        If String.IsNullOrEmpty(txtConnectionString.Text) Then
            NotificationTools.WarningPrompt("Please enter a connection string or click Cancel")
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestConnection.Click
        Dim ErrorString As String = ""
        ' ErrorString is handed to VerifyConnection to fill, and its text is shown in both
        ' outcomes.
        If DBTools.VerifyConnection(txtConnectionString.Text, 10, ErrorString) Then
            NotificationTools.InformationPrompt(ErrorString)
        Else
            NotificationTools.WarningPrompt(ErrorString)
        End If
    End Sub

End Class
