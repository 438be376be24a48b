' Stand-in for System.Data.OleDb.OleDbCommand, OleDbParameter, OleDbParameterCollection and
' OleDbType, which Mono does not implement. The command text is translated by OleDbSqlTranslator
' and run by SQLite through Mono.Data.Sqlite; "?" parameters are bound in order, names ignored,
' as OLE DB does. A StoredProcedure command named prc_<table>_create inserts its parameters
' (names without "@" are the columns) into <table>, which is that procedure's work. CREATE DATABASE [x]
' makes the file x.db in the data folder (see OleDbConnection.vb).
' Only the members the code calls are given, besides what the System.Data.Common base classes require.
Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        [Integer] = 3
        [Decimal] = 14
        DBTimeStamp = 135
        VarChar = 200
        VarBinary = 204
    End Enum

    Public NotInheritable Class OleDbCommand
        Inherits Common.DbCommand

        Private _commandText As String = ""
        Private _commandType As CommandType = CommandType.Text
        Private _connection As OleDbConnection
        Private _transaction As OleDbTransaction
        Private ReadOnly _parameters As New OleDbParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(ByVal commandText As String)
            Me.CommandText = commandText
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            Me.CommandText = commandText
            Me.Connection = connection
        End Sub

        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction)
            Me.CommandText = commandText
            Me.Connection = connection
            Me.Transaction = transaction
        End Sub

        Public Overrides Property CommandText() As String
            Get
                Return _commandText
            End Get
            Set(ByVal value As String)
                _commandText = If(value, "")
            End Set
        End Property

        Public Overrides Property CommandType() As CommandType
            Get
                Return _commandType
            End Get
            Set(ByVal value As CommandType)
                _commandType = value
            End Set
        End Property

        Public Overrides Property CommandTimeout() As Integer = 30
        Public Overrides Property DesignTimeVisible() As Boolean
        Public Overrides Property UpdatedRowSource() As UpdateRowSource

        Public Shadows Property Connection() As OleDbConnection
            Get
                Return _connection
            End Get
            Set(ByVal value As OleDbConnection)
                _connection = value
            End Set
        End Property

        Protected Overrides Property DbConnection() As Common.DbConnection
            Get
                Return _connection
            End Get
            Set(ByVal value As Common.DbConnection)
                _connection = CType(value, OleDbConnection)
            End Set
        End Property

        Public Shadows Property Transaction() As OleDbTransaction
            Get
                Return _transaction
            End Get
            Set(ByVal value As OleDbTransaction)
                _transaction = value
            End Set
        End Property

        Protected Overrides Property DbTransaction() As Common.DbTransaction
            Get
                Return _transaction
            End Get
            Set(ByVal value As Common.DbTransaction)
                _transaction = CType(value, OleDbTransaction)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters() As OleDbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection() As Common.DbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Public Overrides Function ExecuteNonQuery() As Integer
            Using cmd As Global.Mono.Data.Sqlite.SqliteCommand = CreateSqliteCommand(True)
                If cmd Is Nothing Then Return 0
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using reader As OleDbDataReader = ExecuteReader(CommandBehavior.Default)
                If reader.Read() AndAlso reader.FieldCount > 0 Then Return reader.GetValue(0)
                Return Nothing
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Dim cmd As Global.Mono.Data.Sqlite.SqliteCommand = CreateSqliteCommand(False)
            If cmd Is Nothing Then cmd = New Global.Mono.Data.Sqlite.SqliteCommand("SELECT 1 WHERE 1=0", _connection.Inner)
            ' SequentialAccess only restricts the reading order; SQLite reads whole rows anyway.
            Return New OleDbDataReader(cmd.ExecuteReader(behavior And Not CommandBehavior.SequentialAccess))
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As Common.DbDataReader
            Return ExecuteReader(behavior)
        End Function

        Protected Overrides Function CreateDbParameter() As Common.DbParameter
            Return New OleDbParameter()
        End Function

        Public Overrides Sub Cancel()
            ' Cancel always throws in this stub; the real OleDbCommand tries to cancel a running
            ' command and does nothing when there is none.
            Throw New NotSupportedException("Cancel is not supported by the OLE DB stand-in.")
        End Sub

        Public Overrides Sub Prepare()
            ' Prepare always throws in this stub, where the real OleDbCommand prepares the command
            ' on an open connection.
            Throw New NotSupportedException("Prepare is not supported by the OLE DB stand-in.")
        End Sub

        ''' <summary>
        ''' The SQLite command for this one, or Nothing when the translated text holds no statement
        ''' (an sp_addextendedproperty call, a comment, an ALTER COLUMN).
        ''' </summary>
        Private Function CreateSqliteCommand(ByVal isWrite As Boolean) As Global.Mono.Data.Sqlite.SqliteCommand
            If _connection Is Nothing Then Throw New InvalidOperationException("ExecuteReader: Connection property has not been initialized.")
            If _connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("ExecuteReader requires an open and available Connection. The connection's current state is closed.")

            Dim sql As String
            If _commandType = CommandType.StoredProcedure Then
                sql = ProcedureText()
            ElseIf CreatesDatabase() Then
                Return Nothing
            Else
                sql = OleDbSqlTranslator.Translate(_commandText)
            End If
            If sql.Trim().Length = 0 Then Return Nothing

            Dim connection As Global.Mono.Data.Sqlite.SqliteConnection = _connection.Inner
            Dim transaction As Global.Mono.Data.Sqlite.SqliteTransaction = Nothing
            If _transaction IsNot Nothing AndAlso _transaction.IsActive AndAlso _transaction.Connection Is _connection Then
                transaction = _transaction.Inner
            ElseIf isWrite Then
                Dim writer As OleDbTransaction = OleDbTransaction.WriterFor(_connection)
                If writer IsNot Nothing Then
                    connection = writer.Connection.Inner
                    transaction = writer.Inner
                End If
            End If

            Dim cmd As New Global.Mono.Data.Sqlite.SqliteCommand(sql, connection)
            cmd.CommandTimeout = CommandTimeout
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            For Each p As OleDbParameter In _parameters
                Dim bound As New Global.Mono.Data.Sqlite.SqliteParameter()
                bound.Value = BindValue(p.Value)
                cmd.Parameters.Add(bound)
            Next
            Return cmd
        End Function

        ''' <summary>Values as SQLite keeps them: dates as "yyyy-MM-dd HH:mm:ss" text, the form the translated literals have.</summary>
        Private Shared Function BindValue(ByVal value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is DateTime Then Return OleDbSqlTranslator.DateText(CDate(value))
            If TypeOf value Is Decimal Then Return CDec(value).ToString(Globalization.CultureInfo.InvariantCulture)
            If TypeOf value Is Boolean Then Return If(CBool(value), 1, 0)
            Return value
        End Function

        ''' <summary>
        ''' CREATE DATABASE [x], sent to a SQL Server: makes the empty file x.db in the data folder, as
        ''' the server makes the database. One that exists already is refused, as SQL Server does.
        ''' </summary>
        Private Function CreatesDatabase() As Boolean
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(_commandText, "^\s*CREATE\s+DATABASE\s+(?:\[((?:[^\]]|\]\])+)\]|(\w+))\s*;?\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not m.Success Then Return False
            Dim name As String = If(m.Groups(1).Success, m.Groups(1).Value.Replace("]]", "]"), m.Groups(2).Value)
            Dim file As String = IO.Path.Combine(OleDbConnection.GetDataFolder(), name & ".db")
            If IO.File.Exists(file) Then Throw New InvalidOperationException("Database '" & name & "' already exists. Choose a different database name.")
            Using created As New Global.Mono.Data.Sqlite.SqliteConnection("Data Source=" & file)
                created.Open()
            End Using
            Return True
        End Function

        Private Function ProcedureText() As String
            Dim name As String = _commandText.Trim()
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(name, "^(?:\[?dbo\]?\.)?\[?prc_(\w+)_create\]?$", Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Only procedures named prc_<table>_create are understood in this stub; others throw
            ' NotSupportedException, whereas the real command sends any procedure name to the
            ' provider.
            If Not m.Success Then Throw New NotSupportedException("The OLE DB stand-in does not know the stored procedure " & name & ".")
            Dim columns As New Collections.Generic.List(Of String)
            Dim marks As New Collections.Generic.List(Of String)
            For Each p As OleDbParameter In _parameters
                columns.Add(p.ParameterName.TrimStart("@"c))
                marks.Add("?")
            Next
            Return "INSERT INTO " & m.Groups(1).Value & " (" & String.Join(", ", columns) & ") VALUES (" & String.Join(", ", marks) & ")"
        End Function
    End Class

    Public NotInheritable Class OleDbParameter
        Inherits Common.DbParameter

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal dataType As OleDbType)
            ParameterName = name
            OleDbType = dataType
        End Sub

        Public Sub New(ByVal name As String, ByVal dataType As OleDbType, ByVal size As Integer)
            Me.New(name, dataType)
            Me.Size = size
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        ''' <summary>
        ''' OleDbType and DbType are independent fields in this stub, and OleDbType starts as
        ''' VarChar; in the real OleDbParameter, setting one updates the other, and OleDbType starts
        ''' as VarWChar.
        ''' </summary>
        Public Property OleDbType() As OleDbType = OleDbType.VarChar
        Public Overrides Property DbType() As DbType = DbType.String
        Public Overrides Property Direction() As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable() As Boolean
        Public Overrides Property ParameterName() As String = ""
        Public Overrides Property Size() As Integer
        Public Overrides Property SourceColumn() As String = ""
        Public Overrides Property SourceColumnNullMapping() As Boolean
        Public Overrides Property SourceVersion() As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value() As Object

        Public Overrides Sub ResetDbType()
            ' This stub resets DbType to String without changing OleDbType; the real ResetDbType
            ' goes back to the type inferred from Value.
            DbType = DbType.String
        End Sub
    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits Common.DbParameterCollection

        Private ReadOnly _items As New Collections.Generic.List(Of OleDbParameter)

        Friend Sub New()
        End Sub

        Public Overloads Function Add(ByVal value As OleDbParameter) As OleDbParameter
            ' No check is made that the parameter already belongs to this or another collection;
            ' the real OleDbParameterCollection throws ArgumentException in that case.
            _items.Add(value)
            Return value
        End Function

        Public Overloads Function Add(ByVal name As String, ByVal dataType As OleDbType) As OleDbParameter
            Return Add(New OleDbParameter(name, dataType))
        End Function

        Public Function AddWithValue(ByVal name As String, ByVal value As Object) As OleDbParameter
            Return Add(New OleDbParameter(name, value))
        End Function

        Public Overrides Function Add(ByVal value As Object) As Integer
            _items.Add(CType(value, OleDbParameter))
            Return _items.Count - 1
        End Function

        Public Overrides Sub AddRange(ByVal values As Array)
            For Each value As Object In values
                Add(value)
            Next
        End Sub

        Public Overrides Sub Clear()
            _items.Clear()
        End Sub

        Public Overrides Function Contains(ByVal value As Object) As Boolean
            Return _items.Contains(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function Contains(ByVal value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(ByVal array As Array, ByVal index As Integer)
            CType(_items, Collections.ICollection).CopyTo(array, index)
        End Sub

        Public Overrides ReadOnly Property Count() As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Overrides Function GetEnumerator() As Collections.IEnumerator
            Return _items.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(ByVal index As Integer) As Common.DbParameter
            Return _items(index)
        End Function

        Protected Overrides Function GetParameter(ByVal parameterName As String) As Common.DbParameter
            ' An unknown name gives index -1 here, so List throws ArgumentOutOfRangeException; the
            ' real collection throws IndexOutOfRangeException for a name it lacks.
            Return _items(IndexOf(parameterName))
        End Function

        Public Overrides Function IndexOf(ByVal value As Object) As Integer
            Return _items.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(ByVal parameterName As String) As Integer
            Return _items.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
            _items.Insert(index, CType(value, OleDbParameter))
        End Sub

        Public Overrides ReadOnly Property IsFixedSize() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsSynchronized() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides Sub Remove(ByVal value As Object)
            _items.Remove(CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(ByVal index As Integer)
            _items.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(ByVal parameterName As String)
            _items.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(ByVal index As Integer, ByVal value As Common.DbParameter)
            _items(index) = CType(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(ByVal parameterName As String, ByVal value As Common.DbParameter)
            _items(IndexOf(parameterName)) = CType(value, OleDbParameter)
        End Sub

        Public Overrides ReadOnly Property SyncRoot() As Object
            Get
                Return CType(_items, Collections.ICollection).SyncRoot
            End Get
        End Property
    End Class

End Namespace
