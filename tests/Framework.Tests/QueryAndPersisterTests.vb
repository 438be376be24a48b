''' <summary>
''' What the enum joins decide: the SQL QueryBuilder writes for each operator and sort order, and
''' the statement DataPersister runs for each record state.
''' </summary>
Public Class QueryAndPersisterTests

    ''' <summary>
    ''' A subclass is used so the test can read OrderByClause, the text that AddOrderBy builds.
    ''' </summary>
    Private Class OrderText
        Inherits QueryBuilder
        Public Sub New()
            ' The SQLOLEDB provider in this connection string makes the settings the SQLCLIENT
            ' kind.
            MyBase.New(New DbConnectionSettings("default", "x", "Provider=SQLOLEDB.1;Initial Catalog=x"))
        End Sub
        Public Function Text() As String
            Return OrderByClause.ToString()
        End Function
    End Class

    <Fact>
    Public Sub EveryOperatorAndSortOrderWritesItsSql()
        Dim query As New OrderText()
        ' Each row pairs an operator with its SQL; the synonym pairs give the same symbol, and
        ' None falls back to =.
        Dim expected As Object(,) = {
            {CompareOperator.Equals, "="}, {CompareOperator.Equal, "="}, {CompareOperator.None, "="},
            {CompareOperator.GreaterThan, ">"}, {CompareOperator.GreaterThanOrEqual, ">="}, {CompareOperator.GreaterThanOrEqualTo, ">="},
            {CompareOperator.LessThan, "<"}, {CompareOperator.LessThanOrEqual, "<="}, {CompareOperator.LessThanOrEqualTo, "<="},
            {CompareOperator.NotEqual, "<>"}, {CompareOperator.NotEqualTo, "<>"},
            {CompareOperator.Like, "like"}, {CompareOperator.LikeString, "like"}}
        ' GetUpperBound(0) is the last row index, 12 for these 13 pairs.
        For i As Integer = 0 To expected.GetUpperBound(0)
            Assert.Equal(expected(i, 1), query.GetOperatorSymbol(expected(i, 0)))
        Next

        ' Standard and Default both give ASC and Descending gives DESC; clauses are joined with a
        ' comma in call order.
        query.AddOrderBy("title", LoadMode.Standard)
        query.AddOrderBy("contract_id", LoadMode.Descending)
        query.AddOrderBy("status", LoadMode.Default)
        Assert.Equal("ORDER BY title ASC, contract_id DESC, status ASC", query.Text())
    End Sub

    ''' <summary>
    ''' A new search is loaded on each call, so every read shows the table as it stands after the
    ''' latest save.
    ''' </summary>
    Private Shared Function Titles(ByVal db As DbConnectionSettings) As ContractSearch
        Dim contracts As New ContractSearch(1, db, EntityList.QualifyListName("Contracts"))
        contracts.Load()
        Return contracts
    End Function

    <Fact>
    Public Sub PersisterInsertsUpdatesAndDeletesByRecordState()
        Dim connection As String = TestDatabase.Create("Persister")
        Using cxn As New OleDbConnection(connection)
            cxn.Open()
            Dim cmd As New OleDbCommand("INSERT INTO cm_contract_type (contract_type_id, contr_type_descr, bus_unit_id, master_contract, sub_contract) VALUES (?, ?, ?, 'N', 'N')", cxn)
            cmd.Parameters.AddWithValue("contract_type_id", 1)
            cmd.Parameters.AddWithValue("contr_type_descr", "Lease")
            cmd.Parameters.AddWithValue("bus_unit_id", 7)
            cmd.ExecuteNonQuery()
            Call New OleDbCommand("INSERT INTO co_organisation (organisation_id, name, active, bus_unit_id) VALUES (1, 'Acme', 'Y', 7)", cxn).ExecuteNonQuery()
        End Using
        Dim db As New DbConnectionSettings("default", "LanroRex", connection)

        Dim contract As New Contract2(1, db)
        ' A new entity starts in insert state, so the persister turns it into an INSERT.
        Assert.Equal(RecordState.insert, contract.State)
        contract.SetValue("title", "Office lease")
        contract.SetValue("contract_type_id", 1)
        contract.SetValue("bus_unit_id", 7)
        contract.SetValue("other_party_id", 1)
        Dim persister As New DataPersister(db, True, 1)
        persister.QueueEntry(contract, False)
        persister.SaveChanges()
        Assert.Equal(1, Titles(db).Count)

        Dim stored As DataNode = Titles(db)(0).GetRecord()
        ' A record loaded from the table is in update state, so a changed value is saved with an
        ' UPDATE.
        Assert.Equal(RecordState.update, stored.State)
        stored.SetValue("title", "Warehouse lease")
        ' Each save uses a new DataPersister.
        persister = New DataPersister(db, True, 1)
        persister.QueueEntry(stored, False)
        persister.SaveChanges()
        Assert.Equal("Warehouse lease", Titles(db)(0).GetRecord().GetRawValue("title"))

        stored = Titles(db)(0).GetRecord()
        stored.BeginEdit()
        ' After BeginEdit this loaded record reports delete state, and the persister removes its
        ' row, leaving no contracts.
        Assert.Equal(RecordState.delete, stored.State)
        persister = New DataPersister(db, True, 1)
        persister.QueueEntry(stored, False)
        persister.SaveChanges()
        Assert.Equal(0, Titles(db).Count)
    End Sub

End Class
