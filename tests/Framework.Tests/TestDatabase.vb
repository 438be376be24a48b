''' <summary>
''' Makes a database for tests the way the README's command and the Setup Assistant's Database
''' Upgrade do: the configuration and schema files installed where the code reads them, the script
''' DMDDUpdateScript writes from the empty version 00.00.00, run by DBTools.ApplyScript through the
''' OLE DB stand-in. The databases live in a temporary data folder (LanroRexDataFolder).
''' </summary>
Public Module TestDatabase

    Private ReadOnly _lock As New Object()
    Private _dataFolder As String

    ''' <summary>The temporary folder the stand-in keeps this test run's databases in.</summary>
    Public ReadOnly Property DataFolder() As String
        Get
            SyncLock _lock
                If _dataFolder Is Nothing Then
                    _dataFolder = IO.Path.Combine(IO.Path.GetTempPath(), "LanroRexTests-" & Guid.NewGuid().ToString("N"))
                    IO.Directory.CreateDirectory(_dataFolder)
                    Environment.SetEnvironmentVariable(OleDbConnection.DataFolderSetting, _dataFolder)
                    AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() IO.Directory.Delete(_dataFolder, True)
                End If
                Return _dataFolder
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Makes the database Initial Catalog=catalog afresh (the default entry of the installed
    ''' AppConfig.xml names LanroRex) and returns its connection string.
    ''' </summary>
    Public Function Create(Optional ByVal catalog As String = "LanroRex") As String
        SyncLock _lock
            InstallConfiguration()
            For Each file As String In IO.Directory.GetFiles(DataFolder, catalog & ".db*")
                IO.File.Delete(file)
            Next
            Dim connection As String = "Provider=SQLOLEDB.1;Integrated Security=SSPI;Persist Security Info=False;Initial Catalog=" & catalog & ";Data Source=localhost"
            Execute(connection.Replace("Initial Catalog=" & catalog, "Initial Catalog=master"), "CREATE DATABASE [" & catalog & "]")
            Dim dd As New DataManager.DMDataDictionary("CEG3")
            Dim script As String = New DataManager.DMDDUpdateScript(dd, "00.00.00", dd.applicationVersion).generateUpdateScript(DataManager.scriptOutputFormatEnum.SqlServer)
            Dim message As String = ""
            If Not ApplyScript(script, connection, message) Then Throw New InvalidOperationException(message)
            Return connection
        End SyncLock
    End Function

    ''' <summary>A parameterised command on the database (values bind to ? in order; Nothing is NULL).</summary>
    Private Function Command(ByVal cxn As OleDbConnection, ByVal sql As String, ByVal values() As Object) As OleDbCommand
        Dim cmd As New OleDbCommand(sql, cxn)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
        Next
        Return cmd
    End Function

    Public Function Scalar(ByVal connection As String, ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cxn As New OleDbConnection(connection)
            cxn.Open()
            Return Command(cxn, sql, values).ExecuteScalar()
        End Using
    End Function

    Public Function Execute(ByVal connection As String, ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Using cxn As New OleDbConnection(connection)
            cxn.Open()
            Return Command(cxn, sql, values).ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>The Setup Assistant's DBTools.ApplyScript (a Friend module, so called by reflection).</summary>
    Public Function ApplyScript(ByVal script As String, ByVal connection As String, ByRef message As String) As Boolean
        Dim args As Object() = {script, connection, message}
        Dim applied As Boolean = CBool(Reflection.Assembly.Load("LanroRexSetupAssistant").GetType("LanroRex.SetupAssistant.DBTools").GetMethod("ApplyScript").Invoke(Nothing, args))
        message = CStr(args(2))
        Return applied
    End Function

    ''' <summary>The README's install step: the files of 005_priritraFramework/ConfigurationInformation
    ''' into the configuration folder, which the data dictionary reads as "lanrorex".</summary>
    Public Sub InstallConfiguration()
        Dim root As String = ConfigurationManager.ConfigController.ConfigRootPath.Replace("\"c, IO.Path.DirectorySeparatorChar)
        Dim target As String = IO.Path.Combine(root, "LanroRex", "CEG3", "ConfigurationInformation")
        IO.Directory.CreateDirectory(target)
        Dim source As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(source, "LanroRex.sln"))
            source = IO.Path.GetDirectoryName(source.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        For Each file As String In IO.Directory.GetFiles(IO.Path.Combine(source, "005_priritraFramework", "ConfigurationInformation"))
            Dim copy As String = IO.Path.Combine(target, IO.Path.GetFileName(file))
            If Not IO.File.Exists(copy) OrElse IO.File.ReadAllText(copy) <> IO.File.ReadAllText(file) Then IO.File.Copy(file, copy, True)
        Next
        If Not IO.Directory.Exists(IO.Path.Combine(root, "lanrorex")) Then
            Diagnostics.Process.Start("ln", "-s LanroRex """ & IO.Path.Combine(root, "lanrorex") & """").WaitForExit()
        End If
    End Sub

End Module
