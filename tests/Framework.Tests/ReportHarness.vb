<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shared setup of the report tests: a database made by TestDatabase with a few seeded contracts,
''' an ASP.NET request whose session is started the way Global.asax's Session_Start does
''' (ContractManagerPublic.ProcessRequest), and the bytes and headers Report.aspx would send.
''' </summary>
Friend Module ReportHarness

    ''' <summary>
    ''' The request answers REMOTE_USER with this login, so the session that ProcessRequest starts
    ''' is for this user; the audit test later expects it back as user_name.
    ''' </summary>
    Public Const UserLogin As String = "admin"
    ''' <summary>
    ''' Each seeded schedule uses this value as source_ns and carries a contract id in source_ref,
    ''' which ties the schedule to that contract.
    ''' </summary>
    Public Const ContractNamespace As String = "http://www.priritra.com/ns/data/cm_contract#contract_id"

    ''' <summary>Captures what the response sends: status headers and the body.</summary>
    Public NotInheritable Class CapturedRequest
        Inherits System.Web.HttpWorkerRequest

        Private ReadOnly _query As String
        ''' <summary>
        ''' Header names match without regard to case, and a header sent twice keeps only its last
        ''' value.
        ''' </summary>
        Public ReadOnly Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Every body write, from memory or from a file, is appended here in the order it was sent.
        ''' </summary>
        Public ReadOnly Body As New IO.MemoryStream()

        Public Sub New(ByVal query As String)
            _query = query
        End Sub

        Public ReadOnly Property Text() As String
            Get
                ' The bytes are decoded as UTF-8 whatever charset the response headers declare.
                Return System.Text.Encoding.UTF8.GetString(Body.ToArray())
            End Get
        End Property

        ''' <summary>
        ''' REMOTE_USER is the only server variable with a value; every other name gets an empty
        ''' string.
        ''' </summary>
        Public Overrides Function GetServerVariable(ByVal name As String) As String
            If name = "REMOTE_USER" Then Return UserLogin
            Return ""
        End Function

        ''' <summary>
        ''' These fixed paths make the request look like /Report.aspx at the application root, with
        ''' physical paths under the temp folder.
        ''' </summary>
        Public Overrides Function GetFilePath() As String
            Return "/Report.aspx"
        End Function
        Public Overrides Function GetFilePathTranslated() As String
            Return IO.Path.Combine(IO.Path.GetTempPath(), "Report.aspx")
        End Function
        Public Overrides Function GetAppPath() As String
            Return "/"
        End Function
        Public Overrides Function GetAppPathTranslated() As String
            Return IO.Path.GetTempPath()
        End Function
        Public Overrides Function GetPathInfo() As String
            Return ""
        End Function
        ''' <summary>
        ''' EndOfRequest and FlushResponse do nothing, because the body is already captured as each
        ''' piece is sent.
        ''' </summary>
        Public Overrides Sub EndOfRequest()
        End Sub
        Public Overrides Sub FlushResponse(ByVal finalFlush As Boolean)
        End Sub
        Public Overrides Function GetHttpVerbName() As String
            Return "GET"
        End Function
        Public Overrides Function GetHttpVersion() As String
            Return "HTTP/1.1"
        End Function
        Public Overrides Function GetLocalAddress() As String
            Return "127.0.0.1"
        End Function
        Public Overrides Function GetLocalPort() As Integer
            Return 80
        End Function
        Public Overrides Function GetQueryString() As String
            Return _query
        End Function
        Public Overrides Function GetRawUrl() As String
            Return "/Report.aspx?" & _query
        End Function
        Public Overrides Function GetRemoteAddress() As String
            Return "127.0.0.1"
        End Function
        Public Overrides Function GetRemotePort() As Integer
            Return 50000
        End Function
        Public Overrides Function GetUriPath() As String
            Return "/Report.aspx"
        End Function
        Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
            ' A known header arrives as an index, and the base class's GetKnownResponseHeaderName
            ' turns it into the name used as the key.
            Headers(GetKnownResponseHeaderName(index)) = value
        End Sub
        Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
            Headers(name) = value
        End Sub
        Public Overrides Sub SendResponseFromMemory(ByVal data As Byte(), ByVal length As Integer)
            Body.Write(data, 0, length)
        End Sub
        Public Overrides Sub SendResponseFromFile(ByVal filename As String, ByVal offset As Long, ByVal length As Long)
            Using f As IO.FileStream = IO.File.OpenRead(filename)
                f.Seek(offset, IO.SeekOrigin.Begin)
                ' A negative length means "to the end of the file". For example, a 1000-byte file
                ' read from offset 200 with length -1 gets an 800-byte buffer.
                Dim data(CInt(If(length < 0, f.Length - offset, length)) - 1) As Byte
                ' A single Read may return fewer bytes than asked for, so only the count it
                ' reports is written.
                Dim read As Integer = f.Read(data, 0, data.Length)
                Body.Write(data, 0, read)
            End Using
        End Sub
        Public Overrides Sub SendResponseFromFile(ByVal handle As IntPtr, ByVal offset As Long, ByVal length As Long)
            Throw New NotSupportedException()
        End Sub
        ''' <summary>
        ''' The status is discarded, so tests can check headers and body but not the status code.
        ''' </summary>
        Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
        End Sub
    End Class

    ''' <summary>A request to Report.aspx with its own ASP.NET session.</summary>
    Public Function NewContext(ByVal worker As CapturedRequest) As System.Web.HttpContext
        Dim context As New System.Web.HttpContext(worker)
        ' The session gets a new 32-hex-digit id, an empty item collection, a 20-minute timeout
        ' and the new-session flag. It uses cookie mode, InProc storage and is not read-only, so
        ' ProcessRequest can write into it.
        Dim state As New System.Web.SessionState.HttpSessionStateContainer(Guid.NewGuid().ToString("N"), New System.Web.SessionState.SessionStateItemCollection(), New System.Web.HttpStaticObjectsCollection(), 20, True, System.Web.HttpCookieMode.UseCookies, System.Web.SessionState.SessionStateMode.InProc, False)
        ' After this call, context.Session returns the container made above.
        System.Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(context, state)
        Return context
    End Function

    ''' <summary>Session_Start: ContractManagerPublic.ProcessRequest; fails on a stored load exception.</summary>
    Public Function StartSession(ByVal context As System.Web.HttpContext) As SessionContext
        ContractManager.ContractManagerPublic.ProcessRequest(context.Session, context.Request, Nothing)
        ' A failure during session load is read from the session under "sessionloadexception".
        ' Rethrowing it here stops the test at the start instead of later on a missing session.
        Dim loadException As Exception = TryCast(context.Session("sessionloadexception"), Exception)
        If loadException IsNot Nothing Then Throw New InvalidOperationException("session start failed", loadException)
        ' CType throws if "webappsession" holds an object of another type.
        Return CType(context.Session("webappsession"), SessionContext)
    End Function

    ''' <summary>Runs one INSERT with its values as OLE DB parameters.</summary>
    Public Sub Insert(ByVal connection As OleDbConnection, ByVal table As String, ByVal columns As String, ByVal ParamArray values As Object())
        ' One positional "?" is added per value. OLE DB binds parameters by position, so the
        ' values must come in the same order as the columns.
        Dim marks As New List(Of String)
        For Each v As Object In values
            marks.Add("?")
        Next
        Using command As New OleDbCommand("INSERT INTO " & table & " (" & columns & ") VALUES (" & String.Join(", ", marks.ToArray()) & ")", connection)
            For Each v As Object In values
                ' The names p0, p1 and so on only keep the parameters distinct; binding still
                ' follows the order they are added.
                command.Parameters.AddWithValue("p" & command.Parameters.Count, v)
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' A fresh database with two contracts of one type in the unit All Business Units (3): each
    ''' with a counterparty, a start date ten days ago, a Review (not a simple date) three weeks on, a past event,
    ''' a numeric field Value and a text field Notes.
    ''' </summary>
    Public Function SeededDatabase() As String
        Dim connectionString As String = TestDatabase.Create()
        Using connection As New OleDbConnection(connectionString)
            connection.Open()
            ' Organisation 1 is the other party of both contracts, and everything seeded belongs
            ' to unit 3.
            Insert(connection, "co_organisation", "organisation_id, name, active, bus_unit_id", 1, "Acme Supplies", "Y", 3)
            Insert(connection, "cm_contract_type", "contract_type_id, contr_type_descr, bus_unit_id, master_contract, sub_contract", 1, "Supply", 3, "N", "N")
            ' Entry mode N makes Value numeric, and entry mode T makes Notes text.
            Insert(connection, "cm_text_type", "text_type_id, text_type_title, entry_mode, bus_unit_id", 1, "Value", "N", 3)
            Insert(connection, "cm_text_type", "text_type_id, text_type_title, entry_mode, bus_unit_id", 2, "Notes", "T", 3)
            Insert(connection, "wf_sched_type", "sched_type_id, sched_type_title, simple_date, bus_unit_id", 3, "Review", "N", 3)
            ' Schedule types 1 and 3 are linked to contract type 1, with sortingOrder equal to the
            ' type id, so type 1 sorts before type 3.
            For Each schedType As Integer In New Integer() {1, 3}
                Insert(connection, "cm_contract_type_sched", "contract_type_id, sched_type_id, selectionOption, sortingOrder", 1, schedType, "O", schedType)
            Next
            Insert(connection, "cm_contract_type_text", "contract_type_id, text_type_id, sortingOrder", 1, 1, 1)
            Insert(connection, "cm_contract_type_text", "contract_type_id, text_type_id, sortingOrder", 1, 2, 2)
            For id As Integer = 1 To 2
                ' "AB"(id - 1) picks the letter A for contract 1 and B for contract 2, giving the
                ' titles "Contract A" and "Contract B". Both contracts get status 1.
                Insert(connection, "cm_contract", "contract_id, title, summary, contract_type_id, status_type_id, bus_unit_id, other_party_id", id, "Contract " & "AB"(id - 1), "Summary " & id, 1, 1, 3, 1)
                ' The odd schedule ids 1 and 3 are the simple-date, type 1 schedules, dated ten
                ' days ago with status C. start_on_ref holds the same date as yyyyMMdd text.
                Insert(connection, "wf_schedule", "sched_id, source_ns, source_ref, sched_type_id, simple_date, start_on_type, start_on_ref, repeat_type, first_event_date, sched_status", 2 * id - 1, ContractNamespace, id, 1, "Y", "D", Today.AddDays(-10).ToString("yyyyMMdd"), "N", Today.AddDays(-10), "C")
                ' The even schedule ids 2 and 4 are the open (O) Review schedules. They are due at
                ' today plus 20 + id days, so contract 1 is at +21 and contract 2 at +22, which is
                ' what the date-range test picks from.
                Insert(connection, "wf_schedule", "sched_id, source_ns, source_ref, sched_type_id, simple_date, start_on_type, start_on_ref, repeat_type, first_event_date, next_event_date, sched_status", 2 * id, ContractNamespace, id, 3, "N", "D", Today.AddDays(20 + id).ToString("yyyyMMdd"), "N", Today.AddDays(20 + id), Today.AddDays(20 + id), "O")
                ' The event id equals the contract id, and each event sits on that contract's type
                ' 1 schedule: event 1 on schedule 1, event 2 on schedule 3.
                Insert(connection, "wf_sched_event", "event_id, sched_id, event_type_id, event_date, actual_event_time", id, 2 * id - 1, 1, Today.AddDays(-10), Today.AddDays(-10))
                ' The Value field is stored both as text and as a number, 100 for contract 1 and
                ' 200 for contract 2.
                Insert(connection, "cm_contract_text", "contract_id, text_type_id, text_value, numeric_value", id, 1, (100 * id).ToString(), 100 * id)
                Insert(connection, "cm_contract_text", "contract_id, text_type_id, text_value", id, 2, "Note of contract " & id)
            Next
        End Using
        Return connectionString
    End Function

    ''' <summary>The search result a contract search screen holds: every contract the user may see.</summary>
    Public Function AllContracts(ByVal session As SessionContext) As ContractSearch
        ' The user id comes from the session's raw options, so the search sees what the logged-in
        ' user may see.
        Dim search As New ContractSearch(CInt(session.Options.GetRawValue("user_id")), session.GetCurrentConnection(), EntityList.QualifyListName("AllContracts"))
        search.Load()
        Return search
    End Function

    ''' <summary>
    ''' Report.aspx?ReportName=name&amp;ReportFormat=format with the page the factory builds as the
    ''' session's current screen: ContractManagerPublic.RenderReport, which must return the name.
    ''' </summary>
    Public Function RenderReport(ByVal name As String, ByVal format As String, ByVal page As Func(Of SessionContext, ReportPage)) As CapturedRequest
        ' The report name is escaped for the query string, while the format is appended as it is.
        Dim worker As New CapturedRequest("ReportName=" & Uri.EscapeDataString(name) & "&ReportFormat=" & format)
        Dim context As System.Web.HttpContext = NewContext(worker)
        Dim session As SessionContext = StartSession(context)
        ' The factory runs before SetTemplate, so session.GetTemplate() inside it still returns
        ' the session's earlier template. The new page is then made the current screen that
        ' RenderReport reads.
        session.SetTemplate(page(session))
        ' Besides writing into the response, RenderReport must return the requested name, or the
        ' test fails here.
        Assert.Equal(name, ContractManager.ContractManagerPublic.RenderReport(context.Session, context.Request, context.Response))
        Return worker
    End Function

    ''' <summary>The search screen's report list.</summary>
    Public Function SearchReports(ByVal session As SessionContext) As ReportPage
        Return New ContractSearchDataSource(AllContracts(session), session.GetTemplate(), session)
    End Function

    ''' <summary>The report list of one contract, built on the record as the edit page holds it.</summary>
    Public Function ContractReportsOf(ByVal contractId As Integer) As Func(Of SessionContext, ReportPage)
        ' The lambda captures contractId and only runs when RenderReport invokes it on a started
        ' session. The key is looked up as text.
        Return Function(session As SessionContext) New ContractReports(AllContracts(session).GetByKey(contractId.ToString()).GetRecord(), session.GetTemplate(), session)
    End Function

    ''' <summary>
    ''' The README's install step for the user guide: the blank placeholder 005_priritraFramework/UserGuide.PDF
    ''' into the configuration root's LanroRex\CEG3 folder, where UserGuideLink reads it. Returns the source.
    ''' </summary>
    Public Function InstallUserGuide() As String
        Dim source As String = AppDomain.CurrentDomain.BaseDirectory
        ' The loop walks up from the test binaries until a folder holds the solution file. If none
        ' does, GetDirectoryName eventually returns Nothing and Path.Combine throws instead of
        ' looping forever.
        Do Until IO.File.Exists(IO.Path.Combine(source, "LanroRex.sln"))
            ' BaseDirectory ends with a separator, and GetDirectoryName of "a\b\" returns "a\b".
            ' Without the TrimEnd, the first step would not move up a level.
            source = IO.Path.GetDirectoryName(source.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        source = IO.Path.Combine(source, "005_priritraFramework", "UserGuide.PDF")
        ' Backslashes in the configured root are converted to the platform separator before the
        ' path is combined.
        Dim root As String = ConfigurationManager.ConfigController.ConfigRootPath.Replace("\"c, IO.Path.DirectorySeparatorChar)
        ' Overwrite is on, so repeated runs replace the copy left by earlier ones.
        IO.File.Copy(source, IO.Path.Combine(root, "LanroRex", "CEG3", "UserGuide.PDF"), True)
        Return source
    End Function

End Module
