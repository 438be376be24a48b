' Shows schedule events as a list. Each row is built from a source node into six display cells in
' a fixed order, and content starts from a new workflow schedule event on the session's current
' connection. Posted form values are ignored, and the data-bound and refresh hooks do nothing.
Option Explicit On
Option Strict On

Imports System.Web

Friend NotInheritable Class ScheduleEventGrid
    Inherits ListViewBase
    Public IsEnabled As Boolean = True

    Public Sub New(ByVal src As String, ByVal dsrc As String, ByVal db As DataNode, ByVal iscont As SessionContext, ByVal domain As ScreenBase)
        MyBase.New(src, dsrc, db, False, True, iscont, domain)
        ' Turns off the base list's row selector for this grid.
        MyBase._showSelector = False
    End Sub

    Public Overrides Sub LoadPostedValue(ByVal request As HttpRequest)

    End Sub
    ''' <summary>
    ''' The ski argument is not used. The first cell is the event id, and the last two read fields
    ''' built with QualifyVirtual instead of QualifyWithHash.
    ''' </summary>
    Protected Overrides Function BuildGroup(ByVal source As DataNode, ByVal ski As String) As Collection
        Dim coll As New Collection

        Dim co_id As New ContractValueCell("Event ID", DataNode.QualifyWithHash("wf_sched_event", "event_id"), source, False, 10, MyBase.Context, MyBase.Scripts)

        coll.Add(co_id)

        coll.Add(New DateFieldControl("Date", DataNode.QualifyWithHash("wf_sched_event", "event_date"), source, False, MyBase.Context, MyBase.Scripts))
        coll.Add(New ContractValueCell("Type", DataNode.QualifyWithHash("wf_sched_event", "event_type_id"), source, False, 10, MyBase.Context, MyBase.Scripts))
        coll.Add(New ContractValueCell("Created", DataNode.QualifyWithHash("wf_sched_event", "actual_event_time"), source, False, 0, MyBase.Context, MyBase.Scripts))
        coll.Add(New ContractValueCell("Reminder Information", DataNode.QualifyVirtual("wf_sched_event", "reminder_info"), source, False, 0, MyBase.Context, MyBase.Scripts))
        coll.Add(New ContractValueCell("Ref. #", DataNode.QualifyVirtual("wf_sched_event", "source_ref"), source, False, 0, MyBase.Context, MyBase.Scripts))
        Return coll
    End Function
    Protected Overrides Function GetFirstContent() As DataNode
        Return New WorkflowScheduleEvent(MyBase.Context.GetCurrentConnection())
    End Function

    Protected Overrides Sub OnDataBound()

    End Sub

    Protected Overrides Sub OnRefresh()

    End Sub
End Class
