''' <summary>
''' Creates a new, empty Microsoft Access database file. After OK, ConnectionString is the
''' connection string of the new database; the Database Upgrade step then loads the schema.
''' </summary>
Public Class TaskDatabaseConnectionCtl_CreateNewAccessDb

    ''' <summary>
    ''' Stays empty unless a database was both created and verified, so after Cancel the caller gets
    ''' an empty string.
    ''' </summary>
    Private _appConnectionString As String = ""

    Friend ReadOnly Property ConnectionString() As String
        Get
            Return _appConnectionString
        End Get
    End Property

    Private Sub TaskDatabaseConnectionCtl_CreateNewAccessDb_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Suggests a default file under the configuration root; the user can edit it or pick
        ' another with Browse.
        txtDatabaseName.Text = priritra.Framework.ConfigurationManager.ConfigController.ConfigRootPath + "\LanroRex\CEG3\Data\LanroRex.mdb"
    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        ' Opens the save dialog at the file and folder currently typed, so browsing starts from
        ' the suggested path.
        SaveFileDialog1.FileName = IO.Path.GetFileName(txtDatabaseName.Text)
        SaveFileDialog1.InitialDirectory = IO.Path.GetDirectoryName(txtDatabaseName.Text)
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            txtDatabaseName.Text = SaveFileDialog1.FileName
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' An existing file is never overwritten: it can be chosen with "Select Existing Database".
    ''' </summary>
    Private Sub cmdCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreate.Click
        ' Trimmed so a name of only spaces counts as missing.
        Dim filePathName As String = txtDatabaseName.Text.Trim
        If filePathName.Length = 0 Then
            NotificationTools.WarningPrompt("A database file name is required")
            txtDatabaseName.Focus()
            Exit Sub
        End If
        If IO.File.Exists(filePathName) Then
            NotificationTools.WarningPrompt("The file " & filePathName & " already exists. Choose another name, or use ""Select Existing Database"" to connect to it.")
            txtDatabaseName.Focus()
            Exit Sub
        End If

        ' The connection string is built before the file exists; ADOX uses it below to create the
        ' file at that path.
        Dim newConnectionString As String = LibOleDb.getAccessConnectionString(filePathName, "Admin", "")
        Try
            Dim folder As String = IO.Path.GetDirectoryName(filePathName)
            ' GetDirectoryName gives an empty string for a bare file name, so a folder is created
            ' only when the path names one that is missing.
            If folder.Length > 0 AndAlso Not IO.Directory.Exists(folder) Then IO.Directory.CreateDirectory(folder)
            Dim catalog As New ADOX.Catalog
            ' Catalog.Create makes the empty database file and returns an open connection, which
            ' is closed at once because only the file is needed.
            Dim cxn As Object = catalog.Create(newConnectionString)
            cxn.Close()
        Catch ex As Exception
            ' The form stays open so the user can change the name and try again.
            NotificationTools.ExceptionPrompt("The database could not be created", ex)
            Exit Sub
        End Try

        Dim errorMessage As String = ""
        ' The new file is opened once more as a check before its connection string is handed back
        ' with OK.
        If DBTools.VerifyConnection(newConnectionString, 5, errorMessage) Then
            _appConnectionString = newConnectionString
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            NotificationTools.WarningPrompt(errorMessage)
        End If
    End Sub

End Class
