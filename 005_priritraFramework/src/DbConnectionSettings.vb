''' <summary>
''' Holds one named database connection: its key, display name, connection string and whether it
''' takes part in processing. It is built either from explicit values or from the child elements of
''' an XML node. Setting the connection string also classifies the provider from its Provider=
''' entry, and that classification drives GetProductName and decides whether LoadProductDetails
''' queries the server. Version, level and edition are fetched lazily and cached, so the first call
''' to any of the three getters loads all three.
''' </summary>
Friend Class DbConnectionSettings
    Public Enum ProviderKind
        None = 0
        SQLCLIENT = 1
        ACCESS = 2
        ''' <summary>
        ''' The later members are aliases with the same numeric value as SQLCLIENT or ACCESS, so
        ''' comparisons and Select Case treat them as that provider.
        ''' </summary>
        SqlServer = SQLCLIENT
        ADOSQL = SQLCLIENT
        BASE = SQLCLIENT
        ProjectDefinitionMode = SQLCLIENT
        ADOMS = ACCESS
        OleDb = ACCESS
        SnData = ACCESS
    End Enum
    Private _connection As String
    Public Key As String
    Public Name As String
    ''' <summary>
    ''' Nothing assigned to an enum is 0, which is ProviderKind.None.
    ''' </summary>
    Public Provider As ProviderKind = Nothing
    Public ProcessEnabled As Boolean = True
    Private _version As String
    Private _varient As String
    Private _edition As String
    Public Sub New(ByVal t As String, ByVal n As String, ByVal c As String)
        Key = t
        Name = n
        SetConnectionString(c)
    End Sub
    Public Sub New(ByVal cfgcount As Integer, ByVal xmlnode As Xml.XmlNode)
        Dim xmlnodesub As Xml.XmlNode
        For Each xmlnodesub In xmlnode.ChildNodes
            ' Element names are matched case-insensitively. Unknown elements are ignored, and a
            ' repeated element overwrites the earlier value.
            Select Case xmlnodesub.Name.ToUpper
                Case "TAG"
                    Key = xmlnodesub.InnerText
                Case "NAME"
                    Name = xmlnodesub.InnerText
                Case "CONNECTION"
                    SetConnectionString(xmlnodesub.InnerText)
                Case "PROCESS"
                    ' Only "Y", in any case, enables processing; "N", empty or any other text
                    ' disables it.
                    ProcessEnabled = (xmlnodesub.InnerText.ToUpper = "Y")
            End Select
        Next
        ' Without a TAG element the key comes from the position: cfgcount 0 gives "default" and
        ' cfgcount 3 gives "db2".
        If Key = "" Then
            If cfgcount = 0 Then
                Key = "default"
            Else
                Key = "db" & (cfgcount - 1).ToString
            End If
        End If
    End Sub
    Public Function GetConnectionString() As String
        Return _connection
    End Function
    Public Sub SetConnectionString(ByVal startConnection As String)
        Dim prov As String
        ' When there is no Provider entry, an empty string comes back, which falls through to
        ' None.
        prov = ExtractConnectionDetail(startConnection, "Provider").ToUpper
        If prov = "SQLOLEDB.1" Then
            Provider = ProviderKind.SQLCLIENT
        ElseIf prov = "MICROSOFT.JET.OLEDB.4.0" Then
            Provider = ProviderKind.ACCESS
        Else
            Provider = Nothing
        End If
        _connection = startConnection

    End Sub
    Private Function ExtractConnectionDetail(ByVal con As String, ByVal section As String) As String
        Dim sectionstart As Integer
        ' The search runs on upper-cased copies, but the value is cut from the original string.
        ' For "Provider=SQLOLEDB.1;Data Source=x", sectionstart is 1 and Mid starts at 1+8+1 = 10;
        ' cutting before the ";" at position 11 leaves "SQLOLEDB.1".
        sectionstart = InStr(con.ToUpper, section.ToUpper & "=")
        If sectionstart > 0 Then
            ExtractConnectionDetail = Mid(con, sectionstart + Len(section) + 1)
            sectionstart = InStr(ExtractConnectionDetail, ";")
            If sectionstart > 0 Then ExtractConnectionDetail = Left(ExtractConnectionDetail, sectionstart - 1)
        Else
            ExtractConnectionDetail = ""
        End If
    End Function
    Public Overrides Function ToString() As String
        Return Name
    End Function
    Public Function GetProductName() As String
        Select Case Provider
            Case ProviderKind.SQLCLIENT
                Return "SQLSERVER"
            Case ProviderKind.ACCESS
                Return "ACCESS"
            Case Else
                Return "UNKNOWN"
        End Select
    End Function
    Private Sub LoadProductDetails()
        If Provider = ProviderKind.SQLCLIENT Then
            Dim cn As New OleDb.OleDbConnection(GetConnectionString)
            Dim cmd As OleDb.OleDbCommand
            Dim rdr As OleDb.OleDbDataReader = Nothing
            cn.Open()
            Try
                cmd = New OleDb.OleDbCommand("SELECT SERVERPROPERTY('productversion'),SERVERPROPERTY('productlevel'),SERVERPROPERTY('edition')")
                cmd.Connection = cn
                rdr = cmd.ExecuteReader
                If rdr.Read Then
                    _version = rdr.Item(0).ToString
                    _varient = rdr.Item(1).ToString
                    _edition = rdr.Item(2).ToString
                Else
                    _version = ""
                    _varient = ""
                    _edition = ""
                End If
            Finally
                ' If the query throws, the fields stay Nothing, so the next getter call runs it
                ' again.
                If rdr IsNot Nothing Then rdr.Close()
                cn.Close()
            End Try
        Else
            ' Other providers get empty strings, which also mark the details as already loaded.
            _version = ""
            _varient = ""
            _edition = ""
        End If
    End Sub
    Public Function GetProductVersion() As String
        ' Nothing means not yet loaded, while an empty string is a loaded result that is not
        ' queried again.
        If _version Is Nothing Then LoadProductDetails()
        Return _version
    End Function
    Public Function GetProductLevel() As String
        If _varient Is Nothing Then LoadProductDetails()
        Return _varient
    End Function
    Public Function GetEdition() As String
        If _edition Is Nothing Then LoadProductDetails()
        Return _edition
    End Function
End Class
