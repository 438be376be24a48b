''' <summary>
''' Dialog that builds an Access OLE DB connection string from the database path, login and password
''' fields and checks it with DBTools.VerifyConnection. Test only reports the result, while OK
''' closes the dialog only when verification succeeds. Callers read ConnectionString after the
''' dialog returns OK.
''' </summary>
Public Class TaskDatabaseConnectionCtl_SelectAccess

    ''' <summary>
    ''' Set only by the OK button, so it stays empty if the dialog is cancelled before OK is
    ''' pressed.
    ''' </summary>
    Private _appConnectionString As String = ""

    Private Sub cmdTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestConnection.Click
        CheckSelectedConnection()
    End Sub

    Private Sub CheckSelectedConnection()

        Dim testConnectionString As String
        Dim errorMessage As String = ""

        testConnectionString = LibOleDb.getAccessConnectionString(txtDatabaseName.Text, txtLoginId.Text, txtPassword.Text)

        ' The same errorMessage text is shown on success and on failure, so whatever
        ' VerifyConnection writes there becomes the information prompt.
        If DBTools.VerifyConnection(testConnectionString, 5, errorMessage) Then
            NotificationTools.InformationPrompt(errorMessage)
        Else
            NotificationTools.WarningPrompt(errorMessage)
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Friend ReadOnly Property [ConnectionString]
        Get
            Return _appConnectionString
        End Get
    End Property


    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        ' Stored before verification, so after a failed OK the property returns this rejected
        ' string while the dialog stays open.
        _appConnectionString = LibOleDb.getAccessConnectionString(txtDatabaseName.Text, txtLoginId.Text, txtPassword.Text)

        Dim errorMessage As String = ""
        If DBTools.VerifyConnection(_appConnectionString, 5, errorMessage) Then
            ' Setting DialogResult closes the modal dialog, and a failed check leaves it open for
            ' correction.
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            NotificationTools.WarningPrompt(errorMessage)
        End If

    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        OpenFileDialog1.FileName = txtDatabaseName.Text
        OpenFileDialog1.InitialDirectory = priritra.Framework.ConfigurationManager.ConfigController.ConfigRootPath + "\LanroRex\CEG3\Data"
        ' Cancelling the file picker leaves the typed path unchanged.
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            txtDatabaseName.Text = OpenFileDialog1.FileName
        End If
    End Sub
End Class
