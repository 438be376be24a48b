' Groups related reports together in one megareport

Friend NotInheritable Class ContractSearchDataSource

    Inherits ReportPage

    Public Sub New(ByVal search As ContractSearch, ByVal parent As ScreenBase, ByVal session As SessionContext)

        MyBase.New(DataNode.QualifyName("cm_contract"), parent, session)

        ' Registers the contract listing, then six future-event schedule reports that differ only
        ' in their numeric argument.
        RegisterReport(New ContractListingReport(search, session))
        RegisterReport(New FutureEventScheduleReport(search, 7, session))
        RegisterReport(New FutureEventScheduleReport(search, 30, session))
        RegisterReport(New FutureEventScheduleReport(search, 60, session))
        RegisterReport(New FutureEventScheduleReport(search, 90, session))
        RegisterReport(New FutureEventScheduleReport(search, 180, session))
        RegisterReport(New FutureEventScheduleReport(search, 370, session))

        ' Text types whose entry mode equals "N" and that appear on the user's contracts in their
        ' business units each get a totals comparison report.
        Dim textTypes As New SelectableList(session.GetCurrentConnection(), EntityList.QualifyListName("NumericTypes"))

        ' Text types used by the user's contracts
        textTypes.AddContractTextFilter(session.Options.GetBusinessUnits(), session.Options)
        textTypes.FilterByEntryModeEqual()

        textTypes.Load()

        For Each row As TextTypeRecord In textTypes
            Dim tt As UserDefinedTextField = DirectCast(row.GetRecord(), UserDefinedTextField)
            RegisterReport(New ContractTotalsComparer(search, tt, session))
        Next

        ' The variable is reused for the complementary set, entry mode not equal to "N", and each
        ' of those gets a detail report instead.
        textTypes = New SelectableList(session.GetCurrentConnection(), EntityList.QualifyListName("NonNumericTypes"))

        ' Text types used by the user's contracts
        textTypes.AddContractTextFilter(session.Options.GetBusinessUnits(), session.Options)
        textTypes.FilterByEntryModeNotEqual()

        textTypes.Load()

        For Each row As TextTypeRecord In textTypes
            Dim tt As UserDefinedTextField = DirectCast(row.GetRecord(), UserDefinedTextField)
            RegisterReport(New ContractDetailReport(search, tt, session))
        Next

        ' Schedule types visible under the user's business-unit security, with the simple date
        ' filter applied, each get a detail report through the schedule-type overload.
        Dim scheduleTypes As New ScheduleType2(session.GetCurrentConnection(), EntityList.QualifyListName("ScheduleTypes"))
        scheduleTypes.ApplyBusUnitSecurity(session.Options.GetBusinessUnits(), session.Options)
        scheduleTypes.AddSimpleDateFilter()
        ' Each Load here queries the database while the page is being constructed.
        scheduleTypes.Load()

        For Each row As ScheduleTypeRecord In scheduleTypes
            Dim st As ScheduleType = DirectCast(row.GetRecord(), ScheduleType)
            RegisterReport(New ContractDetailReport(search, st, session))
        Next

    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "Contract Listing Reports"
    End Function

End Class
