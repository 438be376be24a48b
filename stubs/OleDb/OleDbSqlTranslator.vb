' Part of the stand-in for System.Data.OleDb (see OleDbConnection.vb): turns the SQL Server and
' Access SQL the code sends into SQLite SQL, changing only what SQLite lacks:
'   getDate(), Now()                         -> datetime('now','localtime')  (DEFAULT getDate() gets parentheses)
'   CONVERT(datetime,'yyyymmdd',112),
'   CONVERT(datetime,'y-m-d h:m:s',120),
'   #m/d/yyyy[ h:m[:s]]#                     -> 'yyyy-MM-dd HH:mm:ss'
'   SELECT [DISTINCT] TOP n ...              -> SELECT [DISTINCT] ... LIMIT n
'   CSTR(x), LEN(x)                          -> SQLite functions of those names (text of x; length without trailing spaces)
'   SERVERPROPERTY('productversion'|'productlevel'|'edition'|other) -> sqlite_version() | '' | 'SQLite' | NULL
'   SYSTEM_USER                              -> the user name of this process
'   N'text'                                  -> 'text'
'   5AND (a number run into a keyword)       -> 5 AND
'   DDL: VARCHAR(MAX)/NVARCHAR(MAX) -> TEXT, VARBINARY(MAX) -> BLOB, text columns of CREATE TABLE and
'        ALTER TABLE ADD get COLLATE NOCASE (SQL Server compares text case-insensitively),
'        INT ... IDENTITY(1,1) -> INTEGER ... PRIMARY KEY AUTOINCREMENT, [NON]CLUSTERED dropped,
'        ALTER TABLE t ADD CONSTRAINT pk PRIMARY KEY (..) -> CREATE UNIQUE INDEX pk ON t (..),
'        ALTER TABLE t DROP CONSTRAINT pk -> DROP INDEX pk, DROP INDEX t.i / DROP INDEX i ON t -> DROP INDEX i,
'        ALTER TABLE t ALTER COLUMN ... / MODIFY ... -> nothing (SQLite columns take any type; NOT NULL is not added later),
'        sp_rename 't.old', 'new' (and the adapter's sp_rename 't.old TO new ...) -> ALTER TABLE t RENAME COLUMN old TO new,
'        exec sp_addextendedproperty ... -> nothing (SQLite keeps no descriptions),
'        exec sp_addlogin / sp_grantdbaccess / sp_addrolemember ... -> nothing (SQLite has no logins),
'   master.dbo.sysdatabases                  -> (SELECT 'x' AS name ...), one row per <x>.db file in the data folder
'        CREATE PROCEDURE ... -> nothing (OleDbCommand does the one procedure's work itself).
' Text in quotes and comments is left as it is.
Namespace Global.System.Data.OleDb

    Friend NotInheritable Class OleDbSqlTranslator

        Private Const Opt As Text.RegularExpressions.RegexOptions = Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.CultureInvariant
        ' A quoted literal or a comment stands in the code as \uE000<n>\uE001 while the rules run.
        Private Const Lit As String = "\uE000(\d+)\uE001"
        Private Shared _functionsRegistered As Boolean

        Private ReadOnly _pieces As New Collections.Generic.List(Of String)

        Private Sub New()
        End Sub

        ''' <summary>Dates as SQLite keeps them here: "yyyy-MM-dd HH:mm:ss", milliseconds only when there are some.</summary>
        Friend Shared Function DateText(ByVal value As DateTime) As String
            If value.Millisecond = 0 Then Return value.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            Return value.ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function Translate(ByVal sql As String) As String
            Return New OleDbSqlTranslator().Run(sql)
        End Function

        Private Function Run(ByVal sql As String) As String
            Dim code As String = Hide(sql)

            ' statements SQLite has no counterpart for
            code = Replace(code, "\b(?:exec(?:ute)?\s+)?sp_addextendedproperty\b[^;]*", "")
            code = Replace(code, "\b(?:exec(?:ute)?\s+)?sp_(?:addlogin|grantdbaccess|addrolemember)\b[^;]*", "")
            code = Text.RegularExpressions.Regex.Replace(code, "\b(?:master\s*\.\s*(?:dbo\s*)?\.\s*)?sysdatabases\b", AddressOf Databases, Opt)
            code = Replace(code, "^\s*CREATE\s+PROC(?:EDURE)?\b[\s\S]*", "")
            code = Replace(code, "\bALTER\s+TABLE\s+[\w\[\]\.]+\s+(?:ALTER\s+COLUMN|MODIFY)\b[^;]*", "")
            ' renames
            code = Text.RegularExpressions.Regex.Replace(code, "\b(?:exec(?:ute)?\s+)?sp_rename\s+" & Lit & "\s*,\s*" & Lit & "(?:\s*,\s*" & Lit & ")?", AddressOf RenameWellFormed, Opt)
            code = Text.RegularExpressions.Regex.Replace(code, "\b(?:exec(?:ute)?\s+)?sp_rename\s+" & Lit, AddressOf RenameAdapterForm, Opt)
            ' keys and indexes
            code = Replace(code, "\bALTER\s+TABLE\s+([\w\[\]\.]+)\s+ADD\s+CONSTRAINT\s+([\w\[\]]+)\s+PRIMARY\s+KEY\s*(?:NONCLUSTERED|CLUSTERED)?\s*\(", "CREATE UNIQUE INDEX $2 ON $1 (")
            code = Replace(code, "\bALTER\s+TABLE\s+[\w\[\]\.]+\s+DROP\s+CONSTRAINT\s+([\w\[\]]+)", "DROP INDEX $1;")
            code = Replace(code, "\bDROP\s+INDEX\s+[\w\[\]]+\.([\w\[\]]+)", "DROP INDEX $1;")
            code = Replace(code, "\bDROP\s+INDEX\s+([\w\[\]]+)\s+ON\s+[\w\[\]\.]+", "DROP INDEX $1;")
            code = Replace(code, "\b(?:NONCLUSTERED|CLUSTERED)\b", "")
            ' column types
            code = Replace(code, "\bN?VARCHAR\s*\(\s*MAX\s*\)", "TEXT")
            code = Replace(code, "\bVARBINARY\s*\(\s*MAX\s*\)", "BLOB")
            code = Replace(code, "\bINT(?:EGER)?\b([^,()]*?)\s*\bIDENTITY\b(?:\s*\(\s*\d+\s*,\s*\d+\s*\))?", "INTEGER$1 PRIMARY KEY AUTOINCREMENT")
            If Text.RegularExpressions.Regex.IsMatch(code, "\b(?:CREATE\s+TABLE|ALTER\s+TABLE\s+[\w\[\]\.]+\s+ADD)\b", Opt) Then
                code = Replace(code, "((?:^|[(,]|\bADD)\s*(?:COLUMN\s+)?[\w\[\]]+\s+(?>(?:N?VARCHAR|N?CHAR|N?TEXT)\b(?:\s*\(\s*\d+\s*\))?))(?!\s*COLLATE)", "$1 COLLATE NOCASE")
            End If
            ' functions and values
            code = Replace(code, "\bDEFAULT\s+(?:getdate|now)\s*\(\s*\)", "DEFAULT (datetime('now','localtime'))")
            code = Replace(code, "\b(?:getdate|now)\s*\(\s*\)", "datetime('now','localtime')")
            code = Text.RegularExpressions.Regex.Replace(code, "\bCONVERT\s*\(\s*datetime\s*,\s*" & Lit & "\s*,\s*(112|120)\s*\)", AddressOf ConvertDate, Opt)
            code = Text.RegularExpressions.Regex.Replace(code, "#(\d{1,2})/(\d{1,2})/(\d{4})(?:\s+(\d{1,2}):(\d{1,2})(?::(\d{1,2}))?)?#", AddressOf AccessDate, Opt)
            code = Text.RegularExpressions.Regex.Replace(code, "\bSERVERPROPERTY\s*\(\s*" & Lit & "\s*\)", AddressOf ServerProperty, Opt)
            code = Text.RegularExpressions.Regex.Replace(code, "\bSYSTEM_USER\b", Function(m) Show(Quote(Environment.UserName)), Opt)
            code = Replace(code, "\bN(\uE000)", "$1")
            code = Replace(code, "(?<![\w.\uE000\uE001])(\d+)(?=[A-Za-z_])", "$1 ")
            Dim top As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(code, "^(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s+\(?\s*(\d+)\s*\)?\s+", Opt)
            If top.Success Then
                code = top.Groups(1).Value & code.Substring(top.Length).TrimEnd().TrimEnd(";"c) & " LIMIT " & top.Groups(2).Value
            End If

            Return Restore(code)
        End Function

        Private Shared Function Replace(ByVal code As String, ByVal pattern As String, ByVal replacement As String) As String
            Return Text.RegularExpressions.Regex.Replace(code, pattern, replacement, Opt)
        End Function

        ''' <summary>Puts quoted literals and comments aside, so the rules see only the code.</summary>
        Private Function Hide(ByVal sql As String) As String
            Dim code As New Text.StringBuilder(sql.Length)
            Dim i As Integer = 0
            Do While i < sql.Length
                Dim c As Char = sql(i)
                Dim endAt As Integer = -1
                If c = "'"c Then
                    endAt = i + 1
                    Do While endAt < sql.Length
                        If sql(endAt) = "'"c Then
                            If endAt + 1 < sql.Length AndAlso sql(endAt + 1) = "'"c Then
                                endAt += 2
                                Continue Do
                            End If
                            Exit Do
                        End If
                        endAt += 1
                    Loop
                    ' an unclosed quote runs to the end of the text
                    endAt = Math.Min(endAt, sql.Length - 1)
                ElseIf c = "/"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "*"c Then
                    endAt = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                    endAt = If(endAt < 0, sql.Length - 1, endAt + 1)
                ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                    endAt = sql.IndexOf(ControlChars.Lf, i)
                    endAt = If(endAt < 0, sql.Length - 1, endAt - 1)
                End If
                If endAt >= i Then
                    code.Append(Show(sql.Substring(i, endAt - i + 1)))
                    i = endAt + 1
                Else
                    code.Append(c)
                    i += 1
                End If
            Loop
            Return code.ToString()
        End Function

        Private Function Show(ByVal piece As String) As String
            _pieces.Add(piece)
            Return ChrW(&HE000) & (_pieces.Count - 1).ToString() & ChrW(&HE001)
        End Function

        Private Function Restore(ByVal code As String) As String
            Dim result As String = Text.RegularExpressions.Regex.Replace(code, Lit, Function(m) _pieces(CInt(m.Groups(1).Value)))
            ' a text holding only comments is no statement
            If Text.RegularExpressions.Regex.Replace(code, Lit, Function(m) If(_pieces(CInt(m.Groups(1).Value)).StartsWith("'"), "x", "")).Trim().Trim(";"c).Trim().Length = 0 Then Return ""
            Return result
        End Function

        ''' <summary>The text inside a hidden quoted literal, quotes undoubled.</summary>
        Private Function Unquote(ByVal index As String) As String
            Dim piece As String = _pieces(CInt(index))
            If Not piece.StartsWith("'") Then Return piece
            piece = piece.Substring(1)
            If piece.EndsWith("'") Then piece = piece.Substring(0, piece.Length - 1)
            Return piece.Replace("''", "'")
        End Function

        Private Shared Function Quote(ByVal text As String) As String
            Return "'" & text.Replace("'", "''") & "'"
        End Function

        Private Function ConvertDate(ByVal m As Text.RegularExpressions.Match) As String
            Dim text As String = Unquote(m.Groups(1).Value).Trim()
            Dim value As DateTime
            If m.Groups(2).Value = "112" Then
                value = DateTime.ParseExact(text, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
            Else
                value = DateTime.ParseExact(text, New String() {"yyyy-M-d H:m:s", "yyyy-M-d H:m:s.FFF", "yyyy-M-d H:m", "yyyy-M-d"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None)
            End If
            Return Show(Quote(DateText(value)))
        End Function

        Private Function AccessDate(ByVal m As Text.RegularExpressions.Match) As String
            Dim g As Text.RegularExpressions.GroupCollection = m.Groups
            Dim value As New DateTime(CInt(g(3).Value), CInt(g(1).Value), CInt(g(2).Value),
                                      If(g(4).Success, CInt(g(4).Value), 0), If(g(5).Success, CInt(g(5).Value), 0), If(g(6).Success, CInt(g(6).Value), 0))
            Return Show(Quote(DateText(value)))
        End Function

        Private Function ServerProperty(ByVal m As Text.RegularExpressions.Match) As String
            Select Case Unquote(m.Groups(1).Value).ToLowerInvariant()
                Case "productversion" : Return "sqlite_version()"
                Case "productlevel" : Return Show("''")
                Case "edition" : Return Show("'SQLite'")
                Case Else : Return "NULL"
            End Select
        End Function

        ''' <summary>The databases of the server: the .db files of the data folder, as a table of one column, name.</summary>
        Private Function Databases(ByVal m As Text.RegularExpressions.Match) As String
            Dim rows As New Collections.Generic.List(Of String)
            For Each file As String In IO.Directory.GetFiles(OleDbConnection.GetDataFolder(), "*.db")
                rows.Add("SELECT " & Show(Quote(IO.Path.GetFileNameWithoutExtension(file))) & " AS name")
            Next
            If rows.Count = 0 Then Return "(SELECT NULL AS name WHERE 0)"
            Return "(" & String.Join(" UNION ALL ", rows) & ")"
        End Function

        Private Function RenameWellFormed(ByVal m As Text.RegularExpressions.Match) As String
            Dim source As String = Unquote(m.Groups(1).Value)
            Dim newName As String = Unquote(m.Groups(2).Value)
            Dim kind As String = If(m.Groups(3).Success, Unquote(m.Groups(3).Value).ToUpperInvariant(), "")
            Dim dot As Integer = source.LastIndexOf("."c)
            If kind = "COLUMN" OrElse (kind = "" AndAlso dot > 0) Then
                Return "ALTER TABLE " & source.Substring(0, dot) & " RENAME COLUMN " & source.Substring(dot + 1) & " TO " & newName
            End If
            Return "ALTER TABLE " & source & " RENAME TO " & newName
        End Function

        Private Function RenameAdapterForm(ByVal m As Text.RegularExpressions.Match) As String
            Dim r As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Unquote(m.Groups(1).Value), "^\s*([\w\[\]]+)\.([\w\[\]]+)\s+TO\s+([\w\[\]]+)", Opt)
            If Not r.Success Then Return m.Value
            Return "ALTER TABLE " & r.Groups(1).Value & " RENAME COLUMN " & r.Groups(2).Value & " TO " & r.Groups(3).Value
        End Function

        ''' <summary>Adds CSTR and LEN, which SQLite lacks, to every connection opened from now on.</summary>
        Friend Shared Sub RegisterFunctions()
            If _functionsRegistered Then Return
            Global.Mono.Data.Sqlite.SqliteFunction.RegisterFunction(GetType(CStrFunction))
            Global.Mono.Data.Sqlite.SqliteFunction.RegisterFunction(GetType(LenFunction))
            _functionsRegistered = True
        End Sub

        <Global.Mono.Data.Sqlite.SqliteFunction(Name:="CSTR", Arguments:=1, FuncType:=Global.Mono.Data.Sqlite.FunctionType.Scalar)>
        Private NotInheritable Class CStrFunction
            Inherits Global.Mono.Data.Sqlite.SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If args(0) Is Nothing OrElse TypeOf args(0) Is DBNull Then Return DBNull.Value
                Return Convert.ToString(args(0), Globalization.CultureInfo.InvariantCulture)
            End Function
        End Class

        <Global.Mono.Data.Sqlite.SqliteFunction(Name:="LEN", Arguments:=1, FuncType:=Global.Mono.Data.Sqlite.FunctionType.Scalar)>
        Private NotInheritable Class LenFunction
            Inherits Global.Mono.Data.Sqlite.SqliteFunction
            Public Overrides Function Invoke(ByVal args() As Object) As Object
                If args(0) Is Nothing OrElse TypeOf args(0) Is DBNull Then Return DBNull.Value
                Return Convert.ToString(args(0), Globalization.CultureInfo.InvariantCulture).TrimEnd(" "c).Length
            End Function
        End Class
    End Class

End Namespace
