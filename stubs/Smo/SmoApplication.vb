' Stand-in for Microsoft.SqlServer.Management.Smo.SmoApplication (SQL Server Management Objects),
' which the Setup Assistant uses to find SQL Servers. SQL Server cannot be had here: the OLE DB
' stand-in (stubs/OleDb) keeps each SQL Server database as <name>.db in its data folder (the
' LanroRexDataFolder environment variable, else the LanroRexDataFolder appSettings key, else
' <Program Files>\Common Files\LanroRex\CEG3\Data). That folder is this machine's one server: it
' is listed, under the machine's name, when it exists. Only the member called is given.
Namespace Microsoft.SqlServer.Management.Smo

    Public NotInheritable Class SmoApplication

        Private Const DataFolderSetting As String = "LanroRexDataFolder"

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The servers found, in SMO's columns: Name, Server, Instance, IsClustered, Version,
        ''' IsLocal. localOnly lists the servers of this machine only; there are no others.
        ''' </summary>
        Public Shared Function EnumAvailableSqlServers(ByVal localOnly As Boolean) As System.Data.DataTable
            Dim table As New System.Data.DataTable("SqlServers")
            table.Locale = System.Globalization.CultureInfo.InvariantCulture
            table.Columns.Add("Name", GetType(String))
            table.Columns.Add("Server", GetType(String))
            table.Columns.Add("Instance", GetType(String))
            table.Columns.Add("IsClustered", GetType(Boolean))
            table.Columns.Add("Version", GetType(String))
            table.Columns.Add("IsLocal", GetType(Boolean))

            If System.IO.Directory.Exists(DataFolder()) Then
                Dim version As Object = System.DBNull.Value
                Try
                    version = Global.Mono.Data.Sqlite.SqliteConnection.SQLiteVersion
                Catch ex As System.Exception
                    ' the version stays unknown when the SQLite library cannot be asked
                End Try
                table.Rows.Add(System.Environment.MachineName, System.Environment.MachineName, "", False, version, True)
            End If
            Return table
        End Function

        Private Shared Function DataFolder() As String
            Dim folder As String = System.Environment.GetEnvironmentVariable(DataFolderSetting)
            If String.IsNullOrEmpty(folder) Then folder = System.Configuration.ConfigurationManager.AppSettings(DataFolderSetting)
            If String.IsNullOrEmpty(folder) Then
                folder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles) & "\Common Files\LanroRex\CEG3\Data"
            End If
            If System.IO.Path.DirectorySeparatorChar = "/"c Then folder = folder.Replace("\"c, "/"c)
            Return folder
        End Function

    End Class

End Namespace
