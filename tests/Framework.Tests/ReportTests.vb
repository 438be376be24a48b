''' <summary>
''' Every report the site offers, run as Report.aspx runs it (RenderReport) on a database made
''' from the schema files and seeded with two contracts (ReportHarness.SeededDatabase).
''' </summary>
Public Class ReportTests

    ''' <summary>
    ''' Splits on CRLF or a bare LF and drops empty entries, so blank lines never appear in the
    ''' result. Passing this array to Assert.Contains demands a whole-line match, which is stricter
    ''' than the substring check that Assert.Contains does on worker.Text.
    ''' </summary>
    Private Shared Function Lines(ByVal worker As CapturedRequest) As String()
        Return worker.Text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub ContractListingListsEachContractOfTheSearch()
        ' Each test reseeds the two contracts, so no test sees rows that another test left behind.
        SeededDatabase()
        ' The third argument supplies the object the report is run from. SearchReports serves the
        ' listing reports, and ContractReportsOf serves reports about a single contract.
        Dim worker As CapturedRequest = RenderReport("Contract Listing", "PDF", AddressOf SearchReports)
        Assert.Equal("application/pdf", worker.Headers("Content-Type"))
        ' Both seeded contracts start ten days before today. The date is formatted with the
        ' current culture's short pattern, the same way the report prints it.
        Dim start As String = Today.AddDays(-10).ToShortDateString()
        ' Columns are separated by tabs: row number, title, supplier, status and start date. This
        ' line must match exactly, so no extra column may follow the start date.
        Assert.Contains("1" & vbTab & "Contract A" & vbTab & "Acme Supplies" & vbTab & "Open" & vbTab & start, Lines(worker))
        Assert.Contains("2" & vbTab & "Contract B" & vbTab & "Acme Supplies" & vbTab & "Open" & vbTab & start, Lines(worker))
        Assert.Contains("Total number of contracts:" & vbTab & "2", Lines(worker))
    End Sub

    <Fact>
    Public Sub FutureEventScheduleListsTheEventsOfItsDays()
        SeededDatabase()
        Dim month As CapturedRequest = RenderReport("30 Days Future Event Schedule", "XLS", AddressOf SearchReports)
        Assert.Equal("application/vnd.ms-excel", month.Headers("Content-Type"))
        Assert.Contains("1" & vbTab & "Review" & vbTab & "None" & vbTab & "Contract A" & vbTab & "Acme Supplies" & vbTab & "Summary 1", Lines(month))
        Assert.Contains("2" & vbTab & "Review" & vbTab & "None" & vbTab & "Contract B" & vbTab & "Acme Supplies" & vbTab & "Summary 2", Lines(month))
        ' The long date of today plus 21 days appears as a line of its own. This is the day
        ' heading above Contract A's Review event.
        Assert.Contains(Today.AddDays(21).ToLongDateString(), Lines(month))
        ' The Review events fall 21 and 22 days ahead (see the Next Event test), both outside a
        ' 7-day window. Neither contract should therefore appear, and only the closing line is
        ' left.
        Dim week As CapturedRequest = RenderReport("7 Days Future Event Schedule", "XLS", AddressOf SearchReports)
        Assert.DoesNotContain("Contract A", week.Text)
        Assert.Contains("End of Report", Lines(week))
    End Sub

    <Fact>
    Public Sub ContractTotalsSumTheNumericField()
        SeededDatabase()
        Dim worker As CapturedRequest = RenderReport("Contract Totals - Value", "RTF", AddressOf SearchReports)
        Assert.Equal("application/rtf", worker.Headers("Content-Type"))
        Assert.Contains("Contract A" & vbTab & "Acme Supplies" & vbTab & Today.AddDays(-10).ToShortDateString() & vbTab & "100", worker.Text)
        Assert.Contains("Contract B" & vbTab & "Acme Supplies" & vbTab & Today.AddDays(-10).ToShortDateString() & vbTab & "200", worker.Text)
        ' The seeded values are 100 and 200, so the grand total is 100 + 200 = 300.
        Assert.Contains("Total for all contracts:" & vbTab & "300", Lines(worker))
    End Sub

    <Fact>
    Public Sub ContractDetailShowsTheTextField()
        SeededDatabase()
        Dim worker As CapturedRequest = RenderReport("Contract Detail - Notes", "HTML", AddressOf SearchReports)
        Assert.Equal("text/html", worker.Headers("Content-Type"))
        Assert.Contains("<span>Contract A</span> <span>Acme Supplies</span> <span>" & Today.AddDays(-10).ToShortDateString() & "</span> <span>Note of contract 1</span>", worker.Text)
        Assert.Contains("<span>Note of contract 2</span>", worker.Text)
    End Sub

    <Fact>
    Public Sub NextEventShowsTheScheduleTypesNextDate()
        SeededDatabase()
        Dim worker As CapturedRequest = RenderReport("Next Event - Review", "PDF", AddressOf SearchReports)
        ' The next Review date is today + 21 for Contract A and today + 22 for Contract B, each
        ' following the start date on its row.
        Assert.Contains("Contract A" & vbTab & "Acme Supplies" & vbTab & Today.AddDays(-10).ToShortDateString() & vbTab & Today.AddDays(21).ToShortDateString(), worker.Text)
        Assert.Contains("Contract B" & vbTab & "Acme Supplies" & vbTab & Today.AddDays(-10).ToShortDateString() & vbTab & Today.AddDays(22).ToShortDateString(), worker.Text)
    End Sub

    <Fact>
    Public Sub CoverSheetShowsOneContractAndItsFields()
        SeededDatabase()
        Dim worker As CapturedRequest = RenderReport("Contract File Cover Sheet", "PDF", ContractReportsOf(2))
        Assert.Contains("Contract ID#" & vbTab & "2" & vbTab & "CTRCTID2", worker.Text)
        Assert.Contains("Title" & vbTab & "Contract B" & vbTab & "Type" & vbTab & "Supply", worker.Text)
        Assert.Contains("Value" & vbTab & "200", Lines(worker))
        Assert.Contains("Notes" & vbTab & "Note of contract 2", Lines(worker))
        Assert.Contains("Review" & vbTab & Today.AddDays(22).ToShortDateString(), Lines(worker))
        Assert.DoesNotContain("Note of contract 1", worker.Text)
    End Sub

    <Fact>
    Public Sub EventHistoryListsTheContractsEvents()
        SeededDatabase()
        Dim worker As CapturedRequest = RenderReport("Contract Event History", "HTML", ContractReportsOf(1))
        ' The event date uses the full ToString (date and time), unlike the short dates in the
        ' other reports. The first event row is the start date that was scheduled for contract 1.
        Assert.Contains("<p><span>1</span> <span>" & Today.AddDays(-10).ToString() & "</span> <span>Scheduled Event</span> <span>Start Date</span>", worker.Text)
        ' A second event row would mean the history included another contract's events or
        ' duplicated this one.
        Assert.DoesNotContain("<p><span>2</span>", worker.Text)
    End Sub

    <Fact>
    Public Sub ContractAuditReportListsTheContractsAuditEntries()
        ' SeededDatabase returns the connection string, and audit records are written through it.
        Dim connection As String = SeededDatabase()
        Dim settings As New DbConnectionSettings("default", "LanroRex", connection)
        ' Entries are written for records 1 and 2 of cm_contract, both by user 1. The report for
        ' contract 1 must pick out only the first entry.
        AuditLogger.WriteAuditRecord(settings, "cm_contract", AuditLogger.AuditAction.Uec, 1, 1)
        AuditLogger.WriteAuditRecord(settings, "cm_contract", AuditLogger.AuditAction.Uec, 2, 1)
        Dim worker As CapturedRequest = RenderReport("Contract Audit Report", "PDF", ContractReportsOf(1))
        Assert.Contains("Contract Audit Report" & vbTab & "ID" & vbTab & "1" & vbTab & "Description" & vbTab & "Contract A", Lines(worker))
        ' Exactly one line may end with the Change action and user admin, which proves that the
        ' record 2 entry was filtered out.
        Assert.Single(Lines(worker), Function(line) line.EndsWith(vbTab & "Change" & vbTab & "admin"))
    End Sub

    <Fact>
    Public Sub RecordAuditReportOfAnEditedRecordOnSqlServer()
        Dim connection As String = SeededDatabase()
        Dim settings As New DbConnectionSettings("default", "LanroRex", connection)
        ' EditScreen.CreateReport offers it on the SQL Server provider only, which this connection is.
        Assert.Equal(DbConnectionSettings.ProviderKind.ProjectDefinitionMode, settings.Provider)
        AuditLogger.WriteAuditRecord(settings, "cm_contract_type", AuditLogger.AuditAction.Uec, 1, 1)
        Dim worker As CapturedRequest = RenderReport("Contract Type Audit Report", "RTF", _
            Function(session As SessionContext)
                ' The contract types are loaded the way the edit screen lists them. The record
                ' with key "1" is then wrapped as the report's source, and its description reads
                ' "Supply".
                Dim types As New ContractTypeCollection(session.GetCurrentConnection(), EntityList.QualifyListName("ContractTypes"))
                types.Load()
                Return New ReportGroup(types.GetByKey("1").GetRecord(), session.GetTemplate(), session)
            End Function)
        Assert.Contains("Contract Type Audit Report" & vbTab & "ID" & vbTab & "1" & vbTab & "Description" & vbTab & "Supply", Lines(worker))
        Assert.Single(Lines(worker), Function(line) line.EndsWith(vbTab & "Change" & vbTab & "admin"))
    End Sub

    <Fact>
    Public Sub UserGuideDownloadSendsTheShippedPdf()
        ' No contracts are seeded here, because the guide does not depend on the data.
        TestDatabase.Create()
        Dim guide As String = InstallUserGuide()
        ' The format is empty because the guide is sent as a stored file, not rendered in a chosen
        ' format.
        Dim worker As CapturedRequest = RenderReport("LanroRex User Guide", "", Function(session As SessionContext) New HelpOptionsPanel(session.GetTemplate(), session))
        Assert.Equal("application/pdf", worker.Headers("Content-Type"))
        ' A byte-for-byte comparison shows the file is passed through unchanged.
        Assert.Equal(IO.File.ReadAllBytes(guide), worker.Body.ToArray())
    End Sub

End Class
