' Shows a contract's schedules as an editable list view built on the ContractSchedules list. Each
' row is built by BuildGroup from four field controls: schedule type, reminder, date workflow and
' schedule editor. The rows are sorted by the wf_schedule sort_order value. The summary row's
' first cell also holds a schedule summary control and a contract roles summary control.
Imports System.Web.UI.WebControls

Friend NotInheritable Class DatesSection
    Inherits ListViewBase

    Public Sub New(ByVal strName As String, ByVal objRecord As DataNode, ByVal objContext As SessionContext, ByVal objParent As ScreenBase)
        MyBase.New(strName, EntityList.QualifyListName("ContractSchedules"), objRecord, True, True, objContext, objParent)
        ' Edit mode is always on for this section, and the new-item button reads "More >>>".
        _isEditMode = True
        NewButtonText = "More >>>"
    End Sub

    Protected Overrides Function BuildGroup(ByVal objRecord As DataNode, ByVal strGroupName As String) As Collection
        Dim colFields As New Collection()

        ' The schedule type cell hides its width setting. The other three fields are added in
        ' display order after it.
        Dim objTypeCell As New ContractValueCell("Schedule Type", DataNode.QualifyWithHash("wf_schedule", "sched_type_id"), objRecord, True, 0, Context, Scripts)
        objTypeCell.ShowWidth = False
        colFields.Add(objTypeCell)
        colFields.Add(New ReminderField("Reminder", objRecord, Context, Scripts))
        colFields.Add(New ScheduleWorkflow("Date", objRecord, Context, Scripts))
        colFields.Add(New ScheduleEditorField(objRecord, Context, Scripts))

        Return colFields
    End Function

    ''' <summary>
    ''' There is no separate first-content record for this view, so Nothing is returned.
    ''' </summary>
    Protected Overrides Function GetFirstContent() As DataNode
        Return Nothing
    End Function

    Protected Overrides Sub OnDataBound()
    End Sub

    Protected Overrides Sub OnRefresh()
    End Sub

    Protected Overrides Sub AddSummaryCells(ByVal objHeaderRow As TableRow, ByVal objRow As TableRow, ByVal blnStyleOnly As Boolean)
        MyBase.AddSummaryCells(objHeaderRow, objRow, blnStyleOnly)

        Dim objRoles As ContractRolesSummary
        Dim objSchedule As New ScheduleSummaryControl(Entity, Context, Scripts)
        objRoles = New ContractRolesSummary(Entity, Context, Scripts)

        ' With blnStyleOnly set, both summary controls only style cell 0. Otherwise each one
        ' places its editor in cell 0, schedule first and roles second.
        If blnStyleOnly Then
            objSchedule.StyleControl(objRow.Cells(0))
            objRoles.StyleControl(objRow.Cells(0))
        Else
            objSchedule.ShowEditor(objRow.Cells(0))
            objRoles.ShowEditor(objRow.Cells(0))
        End If
    End Sub

    Public Overrides Function GetItems() As IEnumerable
        ' The items are read from the source record sorted by the virtual sort_order field. The
        ' True argument is passed through to GetSortedBy as given.
        Return GetSourceRecord().GetSortedBy(DataNode.QualifyVirtual("wf_schedule", "sort_order"), True)
    End Function

End Class
