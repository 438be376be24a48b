' Stand-in for System.Data.OleDb.OleDbDataReader, which Mono does not implement. It reads an
' SQLite result through Mono.Data.Sqlite and gives each value the .NET type SQL Server's OLE DB
' provider gives for the declared column type: Int32 for INT/INTEGER, Boolean for BIT, Decimal
' for DECIMAL/NUMERIC/MONEY, DateTime for DATETIME, String for the character types, Byte() for
' the binary types, DBNull for NULL. Computed columns (COUNT(*), nextvalue - 1) keep SQLite's type.
' Only the members the code calls are given, besides what DbDataReader requires.
Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbDataReader
        Inherits Common.DbDataReader

        Private ReadOnly _inner As Global.Mono.Data.Sqlite.SqliteDataReader

        Friend Sub New(ByVal inner As Global.Mono.Data.Sqlite.SqliteDataReader)
            _inner = inner
        End Sub

        Public Overrides Function Read() As Boolean
            Return _inner.Read()
        End Function

        Public Overrides Sub Close()
            _inner.Close()
        End Sub

        Public Overrides ReadOnly Property FieldCount() As Integer
            Get
                Return _inner.FieldCount
            End Get
        End Property

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return _inner.GetName(ordinal)
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            For i As Integer = 0 To _inner.FieldCount - 1
                If String.Equals(_inner.GetName(i), name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New IndexOutOfRangeException(name)
        End Function

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        ''' <summary>The declared type without its size: "VARCHAR(50)" gives "VARCHAR".</summary>
        Private Function DeclaredType(ByVal ordinal As Integer) As String
            Dim name As String = If(_inner.GetDataTypeName(ordinal), "").ToUpperInvariant()
            Dim paren As Integer = name.IndexOf("("c)
            If paren >= 0 Then name = name.Substring(0, paren)
            Return name.Trim()
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            If _inner.IsDBNull(ordinal) Then Return DBNull.Value
            Dim value As Object
            Try
                value = _inner.GetValue(ordinal)
            Catch ex As FormatException
                ' A date the code wrote as text in the culture's format (SQL Server converts such a
                ' literal when it stores it), which SQLite's reader does not parse.
                Return DateTime.Parse(_inner.GetString(ordinal))
            End Try
            Dim invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Select Case DeclaredType(ordinal)
                Case "INT", "INTEGER", "SMALLINT", "TINYINT"
                    If TypeOf value Is Long OrElse TypeOf value Is Short OrElse TypeOf value Is Byte Then Return Convert.ToInt32(value)
                Case "BIT"
                    If Not TypeOf value Is Boolean Then Return Convert.ToBoolean(Convert.ToInt64(value, invariant))
                Case "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY"
                    If Not TypeOf value Is Decimal Then Return Convert.ToDecimal(value, invariant)
                Case "DATETIME", "DATE", "SMALLDATETIME", "DATETIME2"
                    If TypeOf value Is String Then Return DateTime.Parse(CStr(value), invariant)
                Case "CHAR", "VARCHAR", "NCHAR", "NVARCHAR", "TEXT", "NTEXT"
                    If Not TypeOf value Is String AndAlso Not TypeOf value Is Byte() Then Return Convert.ToString(value, invariant)
            End Select
            Return value
        End Function

        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            For i As Integer = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return _inner.IsDBNull(ordinal)
        End Function

        ''' <summary>
        ''' Each typed getter from here on converts whatever GetValue gives with Convert, so a Long,
        ''' Decimal or numeric text also reads as the asked type; System.Data.OleDb.OleDbDataReader
        ''' does no such conversion and throws InvalidCastException when the stored value is not
        ''' already of that type.
        ''' </summary>
        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return Convert.ToInt16(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return Convert.ToInt64(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return CStr(GetValue(ordinal))
        End Function

        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return Convert.ToByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return Convert.ToChar(GetValue(ordinal))
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As DateTime
            Return Convert.ToDateTime(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return Convert.ToDouble(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return Convert.ToSingle(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return _inner.GetGuid(ordinal)
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return _inner.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return _inner.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        ''' <summary>
        ''' Returns the SQLite declared type as written, such as "VARCHAR(50)", whereas
        ''' System.Data.OleDb.OleDbDataReader returns an OLE DB type name such as "DBTYPE_I4".
        ''' </summary>
        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return _inner.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Select Case DeclaredType(ordinal)
                Case "INT", "INTEGER", "SMALLINT", "TINYINT" : Return GetType(Integer)
                Case "BIT" : Return GetType(Boolean)
                Case "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY" : Return GetType(Decimal)
                Case "DATETIME", "DATE", "SMALLDATETIME", "DATETIME2" : Return GetType(DateTime)
                Case "CHAR", "VARCHAR", "NCHAR", "NVARCHAR", "TEXT", "NTEXT" : Return GetType(String)
            End Select
            Return _inner.GetFieldType(ordinal)
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Return _inner.GetSchemaTable()
        End Function

        Public Overrides Function GetEnumerator() As Collections.IEnumerator
            Return New Common.DbEnumerator(Me)
        End Function

        Public Overrides ReadOnly Property HasRows() As Boolean
            Get
                Return _inner.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed() As Boolean
            Get
                Return _inner.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected() As Integer
            Get
                Return _inner.RecordsAffected
            End Get
        End Property

        Public Overrides ReadOnly Property Depth() As Integer
            Get
                Return _inner.Depth
            End Get
        End Property

        Public Overrides Function NextResult() As Boolean
            Return _inner.NextResult()
        End Function
    End Class

End Namespace
