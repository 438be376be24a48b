Friend NotInheritable Class ContractReports
    Inherits ReportPage

    ''' <summary>
    ''' The cover sheet and event history reports are always registered. The audit report is added
    ''' only when the database is ready.
    ''' </summary>
    Public Sub New(ByVal bo As DataNode, ByVal parent As ScreenBase, ByVal ctx As SessionContext)
        MyBase.New(DataNode.QualifyName("cm_contract"), parent, ctx)

        RegisterReportEntry(New ContractCoverSheetReport(bo, ctx), False)
        RegisterReport(New ContractEventHistoryReport(bo, ctx))
        If Session.Policy.IsDatabaseReady() Then
            ' The audit report is built from the contract's own key, tag, name and kind.
            RegisterReport(New AuditReport(bo.FindIntValue().Value, bo.GetSourceTag(), bo.GetName2(), bo.GetKind(), ctx))
        End If
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "Contract Reports"
    End Function
End Class
