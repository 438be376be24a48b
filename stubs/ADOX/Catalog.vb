' Stand-in for ADOX.Catalog (Microsoft ADO Ext. for DDL and Security, a COM library), which the
' Setup Assistant uses to create a new, empty Access database. Access cannot be had here: the
' OLE DB stand-in (stubs/OleDb) keeps an Access database as an SQLite file, so Create makes that
' empty file and opens it through the stand-in. Only the member called is given. Compiled as source
' into the Setup Assistant beside the OLE DB stand-in.
Namespace Global.ADOX

    Public Class Catalog

        ''' <summary>
        ''' Creates the database the connection string names (Provider=Microsoft.Jet.OLEDB.4.0;
        ''' Data Source=file) and returns its open connection, as ADOX does. An existing file is
        ''' refused.
        ''' </summary>
        Public Function Create(ByVal connectString As String) As Object
            Dim builder As New System.Data.Common.DbConnectionStringBuilder()
            builder.ConnectionString = connectString
            Dim file As String = ""
            If builder.ContainsKey("Data Source") Then file = CStr(builder("Data Source"))
            If file.Length = 0 Then Throw New System.ArgumentException("The connection string names no Data Source.")
            If System.IO.Path.DirectorySeparatorChar = "/"c Then file = file.Replace("\"c, "/"c)
            If System.IO.File.Exists(file) Then
                Throw New System.Runtime.InteropServices.COMException("Database already exists.", &H80040E14)
            End If
            ' The empty SQLite file first: Jet (and the stand-in) open only a file that exists.
            Using created As New Global.Mono.Data.Sqlite.SqliteConnection("Data Source=" & file)
                created.Open()
            End Using
            Dim connection As New System.Data.OleDb.OleDbConnection(connectString)
            connection.Open()
            Return connection
        End Function

    End Class

End Namespace
