' Shows every schedule type from the AllScheduleTypes list as a picklist. A select action opens a
' ScheduleTypeScreen for the chosen row, or for a new record, as the session's current template,
' with this picklist as its parent screen.
Imports System.Web

Friend NotInheritable Class ScheduleTypeSelectionScreen
    Inherits PicklistControl

    Sub New(ByVal parent As ScreenBase, ByVal context As SessionContext)
        MyBase.New(ContainerKind.List, DataNode.QualifyName("wf_sched_type"), parent, context)
        Me.AddColumn(FieldKind2.Label, "", "Schedule Type")
        ' The business unit column is added only in the enterprise edition, so the number of
        ' columns differs between editions.
        If Session.Policy.IsEnterpriseEdition() Then
            Me.AddColumn(FieldKind2.DbCombo, "bus_unit_id", "Business Unit")
        End If
        Me.AddColumn(FieldKind2.Image, "", "")

        _records = New ScheduleType2(Session.GetCurrentConnection(), EntityList.QualifyListName("AllScheduleTypes"))
        _records.Load()
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "Schedule Type Selection Screen"
    End Function

    Protected Overrides Sub HandleAction(ByVal request As HttpRequest, ByVal action As String, ByVal id As String, ByVal strFilter As String)
        Dim cmd As String = action

        If cmd = "select" Then
            Dim screen As ScheduleTypeScreen
            Dim sched As ScheduleType

            ' The id NEW marks the create row, which opens in CreateNew mode. Any other id is
            ' looked up in the loaded list and opened in Edit mode. Actions other than select do
            ' nothing.
            If id = "NEW" Then
                sched = New ScheduleType(Session.GetCurrentConnection())
                screen = New ScheduleTypeScreen(sched, Session, Me, ScreenMode.CreateNew)
            Else
                screen = New ScheduleTypeScreen(_records.GetByKey(id).GetRecord(), Session, Me, ScreenMode.Edit)
            End If
            Session.SetTemplate(screen)

        End If
    End Sub
End Class
