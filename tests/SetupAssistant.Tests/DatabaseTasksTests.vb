''' <summary>
''' The database jobs of the Setup Assistant, through its task and dialog classes,
''' on databases the OLE DB stand-in keeps in TestDatabase's temporary data folder. Each test gives back
''' the installed AppConfig.xml as it found it.
''' </summary>
Public Class DatabaseTasksTests
    Implements IDisposable

    ''' <summary>
    ''' This is the installed AppConfig.xml that the Setup Assistant tasks read and rewrite.
    ''' </summary>
    Private ReadOnly _configPath As String = ConfigurationManager.ConfigController.ConfigRootPath.Replace("\"c, IO.Path.DirectorySeparatorChar) & "/LanroRex/CEG3/ConfigurationInformation/AppConfig.xml"
    Private ReadOnly _config As Byte()

    Public Sub New()
        ' Before any form is made: WinForms needs the display from its first use.
        TestDisplay.Ensure()
        TestDatabase.InstallConfiguration()
        ' Nothing means there was no file to restore, so Dispose leaves the path alone.
        _config = If(IO.File.Exists(_configPath), IO.File.ReadAllBytes(_configPath), Nothing)
        ' Clearing the cached configuration here, and again in Dispose, makes ConfigTools reread
        ' the file instead of keeping another test's state.
        ResetConfigTools()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _config IsNot Nothing Then IO.File.WriteAllBytes(_configPath, _config)
        ResetConfigTools()
    End Sub

    Private Shared Sub ResetConfigTools()
        ' The static non-public field configControl is set to Nothing through reflection.
        GetType(TaskOsVersion).Assembly.GetType("LanroRex.SetupAssistant.ConfigTools").GetField("configControl", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    Private Shared Function Shown(Of T As Form)(ByVal f As T) As T
        TestDisplay.Ensure()
        f.Show()
        ' DoEvents runs the Load and Shown handlers queued by Show before the test touches the
        ' controls.
        Application.DoEvents()
        Return f
    End Function


    Private Shared Function Master() As String
        ' This is a connection to master with integrated security, so no user or password is
        ' needed.
        Return LibOleDb.getSqlServerConnectionString("(local)", "master", True, "", "")
    End Function

    <Fact>
    Public Sub ConnectionStatusIsValidOnlyWhenTheConnectionOpens()
        ConfigTools.DatabaseConnectionString = TestDatabase.Create("Status11")
        Dim task As New TaskDatabaseConnection()
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Valid, task.Status)
        Assert.Equal("MS SQL Server Connection is VALID", task.Message)
        Assert.Equal(ConfigTools.DatabaseServerChoiceType.SqlServer, ConfigTools.DatabaseServerChoice)

        ConfigTools.DatabaseConnectionString = "Provider=SQLNCLI;Data Source=x"
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Invalid, task.Status)
        Assert.Equal("Connection is INVALID", task.Message)
        Dim message As String = ""
        Assert.False(DBTools.VerifyConnection(ConfigTools.DatabaseConnectionString, 10, message))
        Assert.StartsWith("Connection Failed", message)
    End Sub

    <Fact>
    Public Sub DatabaseTypeDialogHandsBackTheChoice()
        Using f As TaskDatabaseConnectionCtl_ChooseDatabaseType = Shown(New TaskDatabaseConnectionCtl_ChooseDatabaseType())
            f.cmdTheBestOption.PerformClick()
            Assert.Equal(DialogResult.OK, f.DialogResult)
            Assert.Equal(ConfigTools.DatabaseServerChoiceType.SqlServer, f.databaseType)
        End Using
    End Sub

    <Fact>
    Public Sub NewSqlServerDatabaseAndItsLoginAreCreated()
        Dim file As String = IO.Path.Combine(TestDatabase.DataFolder, "Created13.db")
        Using f As TaskDatabaseConnectionCtl_CreateNewSqlServer2 = Shown(New TaskDatabaseConnectionCtl_CreateNewSqlServer2())
            f.masterConnectionString = Master()
            f.serverName = "(local)"
            f.txtDatabaseName.Text = "Created13"
            f.rdoAppSqlServer.Checked = True
            f.txtAppLoginId.Text = "app13"
            f.txtAppPassword.Text = "pw"
            f.cmdCreate.PerformClick()
            Assert.Equal(DialogResult.OK, f.DialogResult)
            ' The SQL Server login is chosen here, so the returned string carries the new login,
            ' not integrated security.
            Assert.Equal("Provider=SQLOLEDB.1;Persist Security Info=False;Initial Catalog=Created13;Data Source=(local);User Id=app13;Password=pw;", f.appConnectionString)
        End Using
        Assert.True(IO.File.Exists(file))
        ' SQL Server refuses a database that exists already.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() Scalar(Master(), "CREATE DATABASE [Created13]"))
        Assert.Contains("already exists", ex.Message)
    End Sub

    <Fact>
    Public Sub NewAccessDatabaseIsCreated()
        Dim file As String = IO.Path.Combine(TestDatabase.DataFolder, "New14.mdb")
        Using f As TaskDatabaseConnectionCtl_CreateNewAccessDb = Shown(New TaskDatabaseConnectionCtl_CreateNewAccessDb())
            f.txtDatabaseName.Text = file
            f.cmdCreate.PerformClick()
            Assert.Equal(DialogResult.OK, f.DialogResult)
            Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file & ";User Id=Admin;Password=", f.ConnectionString)
            Assert.True(LibOleDb.isConnectionStringAccess(f.ConnectionString))
        End Using
        Assert.True(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub FindSqlServerListsThisMachinesServer()
        Dim servers As DataTable = Microsoft.SqlServer.Management.Smo.SmoApplication.EnumAvailableSqlServers(True)
        Assert.Equal(New String() {"Name", "Server", "Instance", "IsClustered", "Version", "IsLocal"}, servers.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Using f As TaskDatabaseConnectionCtl_ChooseSqlServer = Shown(New TaskDatabaseConnectionCtl_ChooseSqlServer())
            ' DoRefreshLocal is private, so it is invoked through reflection to fill the local
            ' server list.
            f.GetType().GetMethod("DoRefreshLocal", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, Nothing)
            Assert.Equal(Environment.MachineName, f.listLocal.Items(0).Text)
            f.listLocal.Items(0).Selected = True
            Assert.Equal(Environment.MachineName, f.SelectedServer)
        End Using
    End Sub

    <Fact>
    Public Sub DatabaseListShowsTheServersUserDatabases()
        TestDatabase.Create("Listed16")
        Using f As New TaskDatabaseConnectionCtl_ChooseSqlServer_DatabaseList()
            ' The connection must be set before Shown, because the database list is read when the
            ' form is shown.
            f.setConnection(Master())
            ' The list is read when the form is shown.
            Shown(f)
            Assert.Contains("Listed16", f.listDatabases.Items.Cast(Of String))
            Assert.DoesNotContain("master", f.listDatabases.Items.Cast(Of String))
            f.listDatabases.SelectedItem = "Listed16"
            f.cmdOk.PerformClick()
            Assert.Equal("Listed16", f.SelectedDatabaseName)
        End Using
    End Sub

    <Fact>
    Public Sub MissingSqlServerDatabaseIsRefusedAndNotMade()
        Dim file As String = IO.Path.Combine(TestDatabase.DataFolder, "NoSuchDb.db")
        Using f As TaskDatabaseConnectionCtl_SelectSqlServer = Shown(New TaskDatabaseConnectionCtl_SelectSqlServer())
            f.txtDatabaseName.Text = "NoSuchDb"
            ' IisTasksTests.Prompts collects the texts of the prompts shown during the click.
            ' Single requires exactly one prompt.
            Dim texts As List(Of String) = IisTasksTests.Prompts(Sub() f.cmdOk.PerformClick())
            Assert.NotEqual(DialogResult.OK, f.DialogResult)
            Assert.Contains("Cannot open database ""NoSuchDb"" requested by the login. The login failed.", texts.Single())
        End Using
        ' Refusing a missing database must not leave a database file behind.
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub ExistingAccessFileIsSelected()
        Dim file As String = IO.Path.Combine(TestDatabase.DataFolder, "Existing17.mdb")
        Dim message As String = ""
        ' Before the file exists, the connection check fails with a missing-file message.
        Assert.False(DBTools.VerifyConnection(LibOleDb.getAccessConnectionString(file, "", ""), 5, message))
        Assert.Contains("Could not find file", message)
        ' The connection ADOX hands back is the Setup Assistant's own OLE DB type: closed late-bound.
        Dim created As Object = New ADOX.Catalog().Create(LibOleDb.getAccessConnectionString(file, "", ""))
        created.Close()
        Using f As TaskDatabaseConnectionCtl_SelectAccess = Shown(New TaskDatabaseConnectionCtl_SelectAccess())
            f.txtDatabaseName.Text = file
            f.cmdOk.PerformClick()
            Assert.Equal(DialogResult.OK, f.DialogResult)
            ' The dialog's connection string must point at the selected file.
            Assert.Equal(file, LibOleDb.getDataSource(f.ConnectionString))
        End Using
    End Sub

    <Fact>
    Public Sub ConnectionStringEditedByHandIsHandedBack()
        ' Passing False means SQL Server authentication, so user "u" and password "p" appear in
        ' the string.
        Dim connection As String = LibOleDb.getSqlServerConnectionString("srv", "Edited18", False, "u", "p")
        Assert.Equal("Edited18", LibOleDb.getInitialCatalog(connection))
        Assert.Equal("u", LibOleDb.getUserId(connection))
        Assert.False(LibOleDb.isConnectionStringAccess(connection))
        Using f As TaskDatabaseConnectionCtl_EditConnectionString = Shown(New TaskDatabaseConnectionCtl_EditConnectionString())
            f.txtConnectionString.Text = connection
            Assert.True(f.cmdSaveChanges.Enabled)
            f.cmdSaveChanges.PerformClick()
            Assert.Equal(DialogResult.OK, f.DialogResult)
            Assert.Equal(connection, f.ConnectionString)
        End Using
    End Sub

    <Fact>
    Public Sub UpgradeLoadsTheSchemaIntoAnEmptyDatabase()
        Scalar(Master(), "CREATE DATABASE [Empty19]")
        ConfigTools.DatabaseConnectionString = LibOleDb.getSqlServerConnectionString("(local)", "Empty19", True, "", "")
        Dim connection As New TaskDatabaseConnection()
        ' The upgrade task is built on the connection task, so the connection's CheckStatus runs
        ' first.
        Dim upgrade As New TaskDatabaseUpgrade(connection)
        connection.CheckStatus()
        upgrade.CheckStatus()
        Assert.Equal(SetupTaskStatus.Invalid, upgrade.Status)
        ' A database with no schema reports version 00.00.00 and is Invalid until upgraded.
        Assert.Equal("00.00.00", upgrade.currentDbVersion)

        ' The script covers the span from the current version to the required version, which here
        ' means the whole schema.
        Dim script As String = New DataManager.DMDDUpdateScript(upgrade.dd, upgrade.currentDbVersion, upgrade.requiredVersion).generateUpdateScript(DataManager.scriptOutputFormatEnum.SqlServer)
        Dim message As String = ""
        Assert.True(DBTools.ApplyScript(script, ConfigTools.DatabaseConnectionString, message), message)
        upgrade.CheckStatus()
        Assert.Equal(SetupTaskStatus.Valid, upgrade.Status)
        Assert.Equal(upgrade.requiredVersion, upgrade.currentDbVersion)
    End Sub

    <Fact>
    Public Sub ScriptIsRunBatchByBatchSplitOnTilde()
        Dim connection As String = TestDatabase.Create("Split19")
        Dim message As String = ""
        ' The empty batch between "~~" and the blank one in "~ ~" must be skipped. A count of 2
        ' shows that both inserts ran after the CREATE TABLE.
        Assert.True(DBTools.ApplyScript("CREATE TABLE t19 (a INT)~~INSERT INTO t19 VALUES (1)~ ~INSERT INTO t19 VALUES (2)~", connection, message), message)
        Assert.Equal(2L, Scalar(connection, "SELECT COUNT(*) FROM t19"))
    End Sub

End Class
