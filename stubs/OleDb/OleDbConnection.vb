' Stand-in for System.Data.OleDb.OleDbConnection and OleDbTransaction (SQL Server through the
' SQLOLEDB provider, Access through Microsoft.Jet.OLEDB.4.0), which Mono does not implement.
' The connection opens an SQLite file through Mono.Data.Sqlite:
'   Provider=SQLOLEDB.1;...;Initial Catalog=X   opens X.db in the data folder, which is the
'       LanroRexDataFolder environment variable, else the LanroRexDataFolder appSettings key,
'       else <Program Files>\Common Files\LanroRex\CEG3\Data (under Mono: /Common Files/LanroRex/CEG3/Data).
'       X.db must exist (CREATE DATABASE makes it), as SQL Server opens only a database it has;
'       master, the server's own, opens without a file.
'   Provider=Microsoft.Jet.OLEDB.4.0;Data Source=F  opens the file F, which must exist.
' Compiled as source into each project that uses OLE DB, so these types are used instead of the
' ones in System.Data.dll. Only the members the code calls are given, besides what the
' System.Data.Common base classes require.
Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbConnection
        Inherits Common.DbConnection

        Public Const DataFolderSetting As String = "LanroRexDataFolder"

        Private _connectionString As String = ""
        Private _filePath As String = ""
        Private _database As String = ""
        Private _master As Boolean
        Friend Inner As Global.Mono.Data.Sqlite.SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString() As String
            Get
                Return _connectionString
            End Get
            Set(ByVal value As String)
                _connectionString = If(value, "")
            End Set
        End Property

        Public Overrides ReadOnly Property Database() As String
            Get
                Return _database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource() As String
            Get
                Return _filePath
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion() As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State() As ConnectionState
            Get
                If Inner Is Nothing Then Return ConnectionState.Closed
                Return Inner.State
            End Get
        End Property

        ''' <summary>The full path of the SQLite file, once opened; used to match connections to one database.</summary>
        Friend ReadOnly Property FilePath() As String
            Get
                Return _filePath
            End Get
        End Property

        Public Overrides Sub Open()
            ResolveFile()
            Dim folder As String = IO.Path.GetDirectoryName(_filePath)
            If folder.Length > 0 AndAlso Not IO.Directory.Exists(folder) Then IO.Directory.CreateDirectory(folder)
            OleDbSqlTranslator.RegisterFunctions()
            ' WAL lets the readers that every query opens run beside the one writer. (Mono.Data.Sqlite
            ' sets the journal mode on every Open, "Delete" unless told, which would wait for a writer.)
            Inner = New Global.Mono.Data.Sqlite.SqliteConnection("Data Source=" & If(_master, ":memory:", _filePath) & ";Journal Mode=WAL")
            Inner.Open()
        End Sub

        Public Overrides Sub Close()
            OleDbTransaction.ForgetWriter(Me)
            If Inner IsNot Nothing Then Inner.Close()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Shadows Function BeginTransaction() As OleDbTransaction
            Return BeginTransaction(IsolationLevel.Unspecified)
        End Function

        Public Shadows Function BeginTransaction(ByVal isolationLevel As IsolationLevel) As OleDbTransaction
            Return New OleDbTransaction(Me, isolationLevel)
        End Function

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As Common.DbTransaction
            Return BeginTransaction(isolationLevel)
        End Function

        Protected Overrides Function CreateDbCommand() As Common.DbCommand
            Return New OleDbCommand("", Me)
        End Function

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException("ChangeDatabase is not supported by the OLE DB stand-in.")
        End Sub

        ''' <summary>
        ''' Works out the SQLite file from Provider and Initial Catalog / Data Source.
        ''' </summary>
        Private Sub ResolveFile()
            Dim provider As String = ""
            Dim catalog As String = ""
            Dim source As String = ""
            For Each part As String In _connectionString.Split(";"c)
                Dim eq As Integer = part.IndexOf("="c)
                If eq > 0 Then
                    Dim key As String = part.Substring(0, eq).Trim().ToUpperInvariant()
                    Dim value As String = part.Substring(eq + 1).Trim()
                    Select Case key
                        Case "PROVIDER" : provider = value.ToUpperInvariant()
                        Case "INITIAL CATALOG" : catalog = value
                        Case "DATA SOURCE" : source = value
                    End Select
                End If
            Next
            ' Only SQLOLEDB's master opens in memory; a Jet string on the same object opens its file.
            _master = False
            If provider.StartsWith("SQLOLEDB") Then
                If catalog.Length = 0 Then catalog = "master"
                _database = catalog
                _filePath = IO.Path.Combine(GetDataFolder(), catalog & ".db")
                _master = catalog.Equals("master", StringComparison.OrdinalIgnoreCase)
                If Not _master AndAlso Not IO.File.Exists(_filePath) Then Throw New InvalidOperationException("Cannot open database """ & catalog & """ requested by the login. The login failed.")
            ElseIf provider.StartsWith("MICROSOFT.JET.OLEDB") Then
                If source.Length = 0 Then Throw New ArgumentException("The connection string names no Data Source.")
                _filePath = LocalPath(source)
                ' Jet opens only a database file that exists (ADOX makes new ones).
                If Not IO.File.Exists(_filePath) Then Throw New IO.FileNotFoundException("Could not find file '" & source & "'.", source)
                _database = IO.Path.GetFileNameWithoutExtension(_filePath)
            ElseIf provider.Length = 0 Then
                Throw New ArgumentException("An OLE DB Provider was not specified in the ConnectionString.")
            Else
                Throw New InvalidOperationException("The '" & provider & "' provider is not registered on the local machine.")
            End If
            _filePath = IO.Path.GetFullPath(_filePath)
        End Sub

        Friend Shared Function GetDataFolder() As String
            Dim folder As String = Environment.GetEnvironmentVariable(DataFolderSetting)
            If String.IsNullOrEmpty(folder) Then folder = Global.System.Configuration.ConfigurationManager.AppSettings(DataFolderSetting)
            If String.IsNullOrEmpty(folder) Then
                folder = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\Common Files\LanroRex\CEG3\Data"
            End If
            Return LocalPath(folder)
        End Function

        ''' <summary>Windows separators become the local ones, so "\Common Files\x" is "/Common Files/x" under Mono.</summary>
        Private Shared Function LocalPath(ByVal path As String) As String
            If IO.Path.DirectorySeparatorChar = "/"c Then Return path.Replace("\"c, "/"c)
            Return path
        End Function
    End Class

    Public NotInheritable Class OleDbTransaction
        Inherits Common.DbTransaction

        ' The open write transaction of each database file on this thread. SQLite has one writer per
        ' file, so a write from a second connection of the same thread (the audit record written while
        ' DataPersister holds its transaction) would wait for itself; OleDbCommand routes it here.
        <ThreadStatic()> Private Shared _writers As Collections.Generic.Dictionary(Of String, OleDbTransaction)

        Private ReadOnly _connection As OleDbConnection
        Private ReadOnly _isolationLevel As IsolationLevel
        Friend Inner As Global.Mono.Data.Sqlite.SqliteTransaction

        Friend Sub New(ByVal connection As OleDbConnection, ByVal isolationLevel As IsolationLevel)
            _connection = connection
            _isolationLevel = isolationLevel
            ' SQLite knows deferred (BEGIN) and immediate (BEGIN IMMEDIATE) transactions. The reads
            ' ask for ReadUncommitted/ReadCommitted and get a deferred one; the default and
            ' Serializable, which the writers use, take the write lock at once.
            Select Case isolationLevel
                Case IsolationLevel.Unspecified, IsolationLevel.Serializable
                    Inner = connection.Inner.BeginTransaction(IsolationLevel.Serializable)
                    If _writers Is Nothing Then _writers = New Collections.Generic.Dictionary(Of String, OleDbTransaction)
                    If Not _writers.ContainsKey(connection.FilePath) Then _writers(connection.FilePath) = Me
                Case Else
                    Inner = connection.Inner.BeginTransaction(IsolationLevel.ReadCommitted)
            End Select
        End Sub

        Public Shadows ReadOnly Property Connection() As OleDbConnection
            Get
                Return _connection
            End Get
        End Property

        Protected Overrides ReadOnly Property DbConnection() As Common.DbConnection
            Get
                Return _connection
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel() As IsolationLevel
            Get
                Return _isolationLevel
            End Get
        End Property

        Friend ReadOnly Property IsActive() As Boolean
            Get
                Return Inner IsNot Nothing AndAlso Inner.Connection IsNot Nothing
            End Get
        End Property

        Public Overrides Sub Commit()
            Inner.Commit()
            Forget()
        End Sub

        Public Overrides Sub Rollback()
            Inner.Rollback()
            Forget()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If IsActive Then Inner.Dispose()
                Forget()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub Forget()
            If _writers IsNot Nothing AndAlso _writers.ContainsKey(_connection.FilePath) AndAlso _writers(_connection.FilePath) Is Me Then
                _writers.Remove(_connection.FilePath)
            End If
        End Sub

        Friend Shared Sub ForgetWriter(ByVal connection As OleDbConnection)
            If _writers IsNot Nothing AndAlso _writers.ContainsKey(connection.FilePath) AndAlso _writers(connection.FilePath).Connection Is connection Then
                _writers.Remove(connection.FilePath)
            End If
        End Sub

        ''' <summary>The active write transaction another connection of this thread holds on the same file, or Nothing.</summary>
        Friend Shared Function WriterFor(ByVal connection As OleDbConnection) As OleDbTransaction
            If _writers Is Nothing OrElse Not _writers.ContainsKey(connection.FilePath) Then Return Nothing
            Dim writer As OleDbTransaction = _writers(connection.FilePath)
            If writer.Connection Is connection OrElse Not writer.IsActive Then Return Nothing
            Return writer
        End Function
    End Class

End Namespace
