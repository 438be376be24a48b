''' <summary>
''' Builds OLE DB connection strings for SQL Server or Jet Access databases and reads single
''' properties back out of such strings. Every reader goes through getOleDbProperty, which splits on
''' semicolons and matches keys without regard to case. isConnectionStringAccess compares against
''' the same Jet provider name that getAccessConnectionString writes, so the two stay in step.
''' </summary>
Class LibOleDb

    ''' <summary>
    ''' With integrated authentication the login and password are ignored and SSPI is used.
    ''' Otherwise they are written as User Id and Password. Values are concatenated as given.
    ''' </summary>
    Public Shared Function getSqlServerConnectionString(ByVal serverName As String, ByVal databaseName As String, ByVal bUseIntegratedAuthentication As Boolean, ByVal loginId As String, ByVal password As String) As String
        If (bUseIntegratedAuthentication) Then
            Return ("Provider=SQLOLEDB.1;Integrated Security=SSPI;Persist Security Info=False;Initial Catalog=" & databaseName & ";Data Source=" & serverName & ";")
        Else
            Return ("Provider=SQLOLEDB.1;Persist Security Info=False;Initial Catalog=" & databaseName & ";Data Source=" & serverName & ";User Id=" & loginId & ";Password=" & password & ";")
        End If
    End Function

    Public Shared Function getAccessConnectionString(ByVal filePathName As String, ByVal loginId As String, ByVal password As String) As String
        Dim sAccessConnectionString As String = "Provider=" & getAccessProviderString() & ";Data Source=" & filePathName & ";User Id=" & loginId & ";Password=" & password
        Return (sAccessConnectionString)
    End Function

    Public Shared Function getAccessProviderString() As String
        Dim sAccessProvider As String = "Microsoft.Jet.OLEDB.4.0"

        Return sAccessProvider
    End Function

    ''' <summary>
    ''' Compares without regard to case. A string with no Provider key yields an empty provider and
    ''' so counts as not Access.
    ''' </summary>
    Public Shared Function isConnectionStringAccess(ByVal oleDbString As String) As Boolean
        Return (getProvider(oleDbString).ToUpper = getAccessProviderString.ToUpper)
    End Function

    Public Shared Function getProvider(ByVal oleDbString As String) As String
        Return getOleDbProperty("PROVIDER", oleDbString)
    End Function

    Public Shared Function getInitialCatalog(ByVal oleDbString As String) As String
        Return getOleDbProperty("INITIAL CATALOG", oleDbString)
    End Function

    Public Shared Function getDataSource(ByVal oleDbString As String) As String
        Return getOleDbProperty("DATA SOURCE", oleDbString)
    End Function

    Public Shared Function getIntegratedSecurity(ByVal oleDbString As String) As String
        Return getOleDbProperty("INTEGRATED SECURITY", oleDbString)
    End Function

    Public Shared Function getUserId(ByVal oleDbString As String) As String
        Return getOleDbProperty("USER ID", oleDbString)
    End Function

    Public Shared Function getPassword(ByVal oleDbString As String) As String
        Return getOleDbProperty("PASSWORD", oleDbString)
    End Function

    Private Shared Function getOleDbProperty(ByVal name As String, ByVal oleDbString As String) As String
        ' Each segment is one key=value pair. A trailing semicolon just adds an empty segment that
        ' matches nothing.
        Dim oleProperties() As String = oleDbString.Split(";".ToCharArray)
        Dim sResult As String = ""

        name = name.ToUpper

        For Each sProperty As String In oleProperties
            Dim equal As Integer = sProperty.IndexOf("=")
            Dim lhs As String = ""
            Dim rhs As String = ""

            ' Index above 1 requires at least two characters before the first '='. A segment
            ' without '=' (-1), one starting with '=' (0) or one with a single-character key is
            ' skipped.
            If (equal > 1) Then
                lhs = Left(sProperty, equal).ToUpper.Trim
                ' Everything after the first '=' is the value, so "Password=a=b" yields "a=b".
                ' Only the key is upper-cased; both sides are trimmed, so " Initial Catalog = Db1"
                ' matches INITIAL CATALOG and gives "Db1".
                rhs = Right(sProperty, sProperty.Length - equal - 1).Trim
                If (name = lhs) Then
                    sResult = rhs
                    ' The first match wins, and a repeated key later in the string is ignored.
                    Exit For
                End If
            End If
        Next

        ' Empty when the key is absent.
        Return sResult
    End Function
End Class
