''' <summary>
''' The rules the report recordsets follow when the renderer walks them: which rows a filter
''' gives, their order, and the bookmark (BOF at row 0, EOF one past the last row).
''' </summary>
Public Class ReportRecordsetTests

    ''' <summary>
    ''' Each test seeds a fresh database, so rows one test inserts never reach another. The
    ''' assembly-level attribute keeps the tests from running at the same time.
    ''' </summary>
    Private Shared Function NewSession() As SessionContext
        SeededDatabase()
        Return StartSession(NewContext(New CapturedRequest("")))
    End Function

    ''' <summary>The value of one named column on every row, walked as the renderer walks them.</summary>
    Private Shared Function Column(ByVal rs As C1.C1Report.IC1ReportRecordset, ByVal name As String) As List(Of String)
        Dim values As New List(Of String)
        ' The column is matched by exact name. A name that is not found gives index -1.
        Dim index As Integer = Array.IndexOf(rs.GetFieldNames(), name)
        ' MoveFirst comes first so a recordset already walked by an earlier call is read again
        ' from the start.
        rs.MoveFirst()
        While Not rs.EOF()
            values.Add(Convert.ToString(rs.GetFieldValue(index)))
            rs.MoveNext()
        End While
        Return values
    End Function

    <Fact>
    Public Sub ContractRecordsetKeepsTheListOrderOrSortsWithTheComparerAndIgnoresFilters()
        Dim session As SessionContext = NewSession()
        Dim search As ContractSearch = AllContracts(session)
        Dim list As New XmlListEntity(session.GetCurrentConnection(), EntityList.QualifyListName("Contract"), "cm_contract")
        list.SetListKeyNamespace(DataNode.QualifyWithHash("cm_contract", "contract_id"))
        list.AddItem(New ObjectDefinition(search.GetByKey("2").GetRecord()))
        list.AddItem(New ObjectDefinition(search.GetByKey("1").GetRecord()))

        ' Without a comparer, the recordset keeps the list order 2, 1, and the filter and sort
        ' applied next change nothing.
        Dim asListed As New ContractRecordset(list)
        asListed.ApplyFilter("[ContractId] = 1")
        asListed.ApplySort("ContractId DESC")
        Assert.Equal({"2", "1"}, Column(asListed, "ContractId"))
        ' With the listing report as comparer, rows come out by ascending id and titles follow
        ' their contracts.
        Dim sorted As New ContractRecordset(list, New ContractListingReport(search, session))
        Assert.Equal({"1", "2"}, Column(sorted, "ContractId"))
        Assert.Equal({"Contract A", "Contract B"}, Column(sorted, "Title"))

        ' The bookmark is the row index. Row 0 reports BOF, and on two rows MoveLast lands on 1
        ' while one more MoveNext gives EOF.
        sorted.MoveFirst()
        Assert.True(sorted.BOF())
        sorted.MoveNext()
        Assert.Equal(1, sorted.GetBookmark())
        Assert.False(sorted.BOF() Or sorted.EOF())
        sorted.SetBookmark(0)
        Assert.Equal(1, CInt(sorted.GetFieldValue(0)))
        sorted.MoveLast()
        Assert.Equal(1, sorted.GetBookmark())
        sorted.MoveNext()
        Assert.True(sorted.EOF())
    End Sub

    <Fact>
    Public Sub ContractTextRecordsetFiltersOnOneContract()
        Dim session As SessionContext = NewSession()
        Dim rs As New ContractTextRecordset(AllContracts(session), True, False, True)
        rs.ApplyFilter("[Contract_Id] = '2'")
        ' Contract 2 gives its two text fields first, then its two schedules, matching the
        ' sortingOrder values seeded for contract type 1.
        Assert.Equal({"Value", "Notes", "Start Date", "Review"}, Column(rs, "TextType"))
        ' Only the first two rows are compared, since the schedule rows hold dates.
        Assert.Equal({"200", "Note of contract 2"}, Column(rs, "TextValue").Take(2))

        ' An empty id matches no contract. MoveFirst then gives EOF at once, and MoveLast leaves
        ' the bookmark at -1.
        rs.ApplyFilter("[Contract_Id] = ''")
        rs.MoveFirst()
        Assert.True(rs.EOF())
        rs.MoveLast()
        Assert.Equal(-1, rs.GetBookmark())
    End Sub

    <Fact>
    Public Sub EventRecordsetFiltersOnOneContractNewestEventFirst()
        Dim session As SessionContext = NewSession()
        Using connection As New OleDbConnection(session.GetCurrentConnection().GetConnectionString())
            connection.Open()
            ' Event 3, five days ago, is added on schedule 2, the Review of contract 1, so
            ' contract 1 now has two events.
            Insert(connection, "wf_sched_event", "event_id, sched_id, event_type_id, event_date, actual_event_time", 3, 2, 1, Today.AddDays(-5), Today.AddDays(-5))
        End Using
        Dim rs As New EventRecordset(AllContracts(session))
        rs.ApplyFilter("[ContractRef] = '1'")
        ' Newest first: event 3 (five days ago) comes before event 1 (ten days ago).
        Assert.Equal({"3", "1"}, Column(rs, "event_id"))
        Assert.Equal({"Review", "Start Date"}, Column(rs, "sched_type"))
        rs.ApplyFilter("[ContractRef] = '2'")
        Assert.Equal({"2"}, Column(rs, "event_id"))
        ' An empty filter yields no rows at all, not every row.
        rs.ApplyFilter("")
        Assert.Empty(Column(rs, "event_id"))
    End Sub

    <Fact>
    Public Sub AuditLogRecordsetReloadsOnEachFilterNewestFirst()
        Dim session As SessionContext = NewSession()
        Dim query As New AuditQuery(session.GetCurrentConnection(), EntityList.QualifyListName("AuditList"))
        query.SetAuditSource("cm_contract")
        query.SetAuditReference(1)
        Dim rs As New AuditLogRecordset(query)
        ' The records are written after the recordset is made. The test shows that only
        ' ApplyFilter loads them.
        AuditLogger.WriteAuditRecord(session.GetCurrentConnection(), "cm_contract", AuditLogger.AuditAction.Uea, 1, 1)
        AuditLogger.WriteAuditRecord(session.GetCurrentConnection(), "cm_contract", AuditLogger.AuditAction.Uec, 2, 1)
        rs.ApplyFilter("[audit_Ref] = 1")
        ' The record with reference 2 is excluded by the filter, and action Uea appears as "Add".
        Assert.Equal({"Add"}, Column(rs, "audit_type"))
        AuditLogger.WriteAuditRecord(session.GetCurrentConnection(), "cm_contract", AuditLogger.AuditAction.Uec, 1, 1)
        ' The third record appears only because the filter is applied again, which reloads the
        ' query.
        rs.ApplyFilter("[audit_Ref] = 1")
        Assert.Equal({"Change", "Add"}, Column(rs, "audit_type"))
        Assert.Equal({"admin", "admin"}, Column(rs, "user_name"))
    End Sub

    <Fact>
    Public Sub ItemReportRecordsetHasTheOneItem()
        ' The recordset holds a single row built from these arguments, with the extended name made
        ' from the label plus " Audit Report".
        Dim rs As New ItemReportRecordset(7, "Supply", "cm_contract_type", "Contract Type")
        Assert.Equal({"Contract Type Audit Report"}, Column(rs, "extended_report_name"))
        Assert.Equal({"Supply"}, Column(rs, "item_description"))
        ' With one row, MoveLast stays on row 0, which reports BOF.
        rs.MoveLast()
        Assert.True(rs.BOF())
        Assert.Equal(7, CInt(rs.GetFieldValue(0)))
    End Sub

    <Fact>
    Public Sub ContractReportRecordsetListsOpenContractsEventsInTheRangeByDate()
        Dim session As SessionContext = NewSession()
        Using connection As New OleDbConnection(session.GetCurrentConnection().GetConnectionString())
            connection.Open()
            ' Contract 3 has status 2 while the seeded contracts have status 1. Its Review at +21
            ' falls inside the range below, so its absence there comes from the status alone.
            Insert(connection, "cm_contract", "contract_id, title, contract_type_id, status_type_id, bus_unit_id, other_party_id", 3, "Contract C", 1, 2, 3, 1)
            Insert(connection, "wf_schedule", "sched_id, source_ns, source_ref, sched_type_id, simple_date, start_on_type, start_on_ref, repeat_type, first_event_date, next_event_date, sched_status", 5, ContractNamespace, 3, 3, "N", "D", Today.AddDays(21).ToString("yyyyMMdd"), "N", Today.AddDays(21), Today.AddDays(21), "O")
        End Using
        Dim search As ContractSearch = AllContracts(session)
        Assert.Equal(3, search.Count)

        Dim rs As New ContractReportRecordset(search, Today, Today.AddDays(30))
        Assert.Equal({"1", "2"}, Column(rs, "ContractId"))
        ' EventDay is the day of the month as text, in date order: day 21 for contract 1, then day
        ' 22 for contract 2.
        Assert.Equal({Today.AddDays(21).Day.ToString(), Today.AddDays(22).Day.ToString()}, Column(rs, "EventDay"))
        Assert.Equal({"Review", "Review"}, Column(rs, "EventType"))
        ' A range whose start and end are both +22 still includes day 22, so the bounds are
        ' inclusive.
        Assert.Equal({"2"}, Column(New ContractReportRecordset(search, Today.AddDays(22), Today.AddDays(22)), "ContractId"))
        ' The range ends at +20, before both Reviews, and the start-date events ten days ago fall
        ' before its start.
        Assert.Empty(Column(New ContractReportRecordset(search, Today, Today.AddDays(20)), "ContractId"))
    End Sub

End Class
