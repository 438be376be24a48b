' Shows workflow process records as a list view. Each record's group holds the process id, the
' processing date without time, the start and end times and the status, followed by an events
' panel for that process. The selector is turned off, posted values are not read back, and the
' data-bound and refresh steps do nothing.
Imports System.Web

Friend NotInheritable Class ProcessListView
    Inherits ListViewBase
    Public ShowSummary As Boolean = True

    Public Sub New(ByVal pName As String, ByVal pNode As DataNode, ByVal pContext As SessionContext, ByVal pScreen As ScreenBase)
        MyBase.New(pName, EntityList.QualifyListName("ProcessList"), pNode, False, True, pContext, pScreen)
        _showSelector = False
    End Sub

    Public Overrides Sub LoadPostedValue(ByVal request As HttpRequest)
    End Sub

    Protected Overrides Function BuildGroup(ByVal node As DataNode, ByVal groupName As String) As Collection
        Dim dateField As DateFieldControl
        Dim fields As New Collection
        Dim cell As ContractValueCell

        cell = New ContractValueCell("Process ID", DataNode.QualifyWithHash("wf_process", "process_id"), node, False, 10, Context, Scripts)
        AddWithoutWidth(fields, cell)
        dateField = New DateFieldControl("Date", DataNode.QualifyWithHash("wf_process", "processing_date"), node, False, Context, Scripts)
        dateField.IncludeTime = False
        fields.Add(dateField)
        cell = New ContractValueCell("Started At", DataNode.QualifyWithHash("wf_process", "process_start_time"), node, False, 0, Context, Scripts)
        AddWithoutWidth(fields, cell)
        cell = New ContractValueCell("Finished At", DataNode.QualifyWithHash("wf_process", "process_end_time"), node, False, 0, Context, Scripts)
        AddWithoutWidth(fields, cell)
        cell = New ContractValueCell("Status", DataNode.QualifyWithHash("wf_process", "process_status"), node, False, 20, Context, Scripts)
        AddWithoutWidth(fields, cell)
        ' When the node has no process_id, the panel gets -1, so a record without an id still gets
        ' an events panel and avoids a CInt conversion of a missing value.
        If node.HasNamedValue("process_id") Then
            fields.Add(New EventsPanel(CInt(node.GetRawValue("process_id")), node, Context, Scripts))
        Else
            fields.Add(New EventsPanel(-1, node, Context, Scripts))
        End If
        Return fields
    End Function

    ''' <summary>
    ''' Hides the width display on each value cell before adding it; the date field is added
    ''' directly and keeps its own setting.
    ''' </summary>
    Private Sub AddWithoutWidth(ByVal fields As Collection, ByRef cell As ContractValueCell)
        cell.ShowWidth = False
        fields.Add(cell)
    End Sub

    ''' <summary>
    ''' Starts the view from a new ProcessEntity on the session's current connection.
    ''' </summary>
    Protected Overrides Function GetFirstContent() As DataNode
        Return New ProcessEntity(Context.GetCurrentConnection())
    End Function

    Protected Overrides Sub OnDataBound()
    End Sub

    Protected Overrides Sub OnRefresh()
    End Sub
End Class
