' Feeds C1Report the scheduled events of one contract as rows with six fixed fields. The report
' engine calls ApplyFilter with a ContractRef condition, and that call builds the row array. It
' then moves a cursor through the array with the Move methods and reads columns with
' GetFieldValue. _rows is set only in ApplyFilter, so ApplyFilter must run before EOF, MoveLast or
' GetFieldValue. Sort requests are ignored, and rows keep the order GetSortedBy returns on
' event_id.
Imports C1.C1Report

Friend NotInheritable Class EventRecordset
    Implements IC1ReportRecordset

    ''' <summary>
    ''' The index of a name here is the index GetFieldValue receives, and it must line up with
    ''' _fieldTypes.
    ''' </summary>
    Private _fieldNames As String() = New String() {"ContractRef", "event_id", "event_date", "actual_event_time", "sched_type", "reminder_info"}
    Private _fieldTypes As Type() = New Type() {GetType(String), GetType(Integer), GetType(DateTime), GetType(DateTime), GetType(String), GetType(String)}
    ''' <summary>
    ''' The cursor starts at -1, before the first row. BOF is true only at 0, and EOF only at
    ''' _rows.Length.
    ''' </summary>
    Private _position As Integer = -1
    Private _contracts As EntityList
    Private _contract As DataNode
    Private _rows As EventRow()

    Public Sub New(ByVal contracts As EntityList)
        _contracts = contracts
    End Sub

    Public Sub ApplyFilter(ByVal filter As String) Implements IC1ReportRecordset.ApplyFilter
        ' The field token, equals signs and quotes are stripped out. For example, "[ContractRef] =
        ' '42'" becomes "  42" and then "42" after Trim.
        Dim contractRef As String = filter.Replace("[ContractRef]", "").Replace("=", "").Replace("'", "").Trim()
        Dim contractId As Integer
        Dim events As New ArrayList
        Dim hasRef As Boolean = contractRef.Length > 0
        ' The text must be non-empty and numeric. Otherwise, for example with "ABC" or an empty
        ' filter, no events are added and _rows becomes an empty array.
        If hasRef And Integer.TryParse(contractRef, contractId) Then
            ' The contract is looked up by the text form of the reference, and _contract keeps the
            ' contract from the most recent filter.
            _contract = _contracts.GetByKey(contractRef).GetRecord()
            Dim schedEvent As WorkflowScheduleEvent2
            Dim query As ScheduleEventQuery = CType(_contract.GetItemValue(EntityList.QualifyListName("ContractEvents")), ScheduleEventQuery)
            For Each schedEvent In query.GetSortedBy(DataNode.QualifyWithHash("wf_sched_event", "event_id"), False)
                Dim evt As WorkflowScheduleEvent = CType(schedEvent.GetRecord(), WorkflowScheduleEvent)
                ' Each event becomes one EventRow. CDate needs both event_date and
                ' actual_event_time to hold date values.
                events.Add(New EventRow(contractRef, CInt(evt.GetDecodedString("event_id")), CDate(evt.GetRawValue("event_date")), _
                    CDate(evt.GetRawValue("actual_event_time")), evt.GetSchedule().GetDecodedString("sched_type_id"), _
                    evt.GetItemValue(DataNode.QualifyVirtual("wf_sched_event", "reminder_info")).ToString()))
            Next
        End If
        ' The array is rebuilt on every filter call, replacing the previous contract's rows;
        ' _position is not reset here.
        _rows = CType(events.ToArray(GetType(EventRow)), EventRow())
    End Sub

    Public Sub ApplySort(ByVal sort As String) Implements IC1ReportRecordset.ApplySort
    End Sub

    Public Function BOF() As Boolean Implements IC1ReportRecordset.BOF
        Return _position = 0
    End Function

    Public Function EOF() As Boolean Implements IC1ReportRecordset.EOF
        Return _position = _rows.Length
    End Function

    Public Function GetBookmark() As Integer Implements IC1ReportRecordset.GetBookmark
        Return _position
    End Function

    Public Function GetFieldNames() As String() Implements IC1ReportRecordset.GetFieldNames
        Return _fieldNames
    End Function

    Public Function GetFieldTypes() As Type() Implements IC1ReportRecordset.GetFieldTypes
        Return _fieldTypes
    End Function

    ''' <summary>
    ''' Reads a column of the current row, so _position must lie between 0 and _rows.Length - 1 and
    ''' index between 0 and 5. A name not matched below yields an empty string.
    ''' </summary>
    Public Function GetFieldValue(ByVal index As Integer) As Object Implements IC1ReportRecordset.GetFieldValue
        Dim value As Object
        Dim fieldName As String = _fieldNames(index)
        Select Case fieldName
            Case "ContractRef"
                value = _rows(_position).ContractRef
            Case "event_id"
                value = _rows(_position).EventId
            Case "event_date"
                value = _rows(_position).EventDate
            Case "actual_event_time"
                value = _rows(_position).ActualEventTime
            Case "sched_type"
                value = _rows(_position).SchedType
            Case "reminder_info"
                value = _rows(_position).ReminderInfo
            Case Else
                value = ""
        End Select
        Return value
    End Function

    Public Sub MoveFirst() Implements IC1ReportRecordset.MoveFirst
        Me.SetBookmark(0)
    End Sub

    Public Sub MoveLast() Implements IC1ReportRecordset.MoveLast
        ' With no rows this sets the cursor to -1.
        Me.SetBookmark(Me._rows.Length - 1)
    End Sub

    Public Sub MoveNext() Implements IC1ReportRecordset.MoveNext
        Me.SetBookmark(Me._position + 1)
    End Sub

    Public Sub MovePrevious() Implements IC1ReportRecordset.MovePrevious
        Me.SetBookmark(Me._position - 1)
    End Sub

    ''' <summary>
    ''' The position is stored without a range check, so the Move methods can step past either end.
    ''' </summary>
    Public Sub SetBookmark(ByVal position As Integer) Implements IC1ReportRecordset.SetBookmark
        Me._position = position
    End Sub

    ''' <summary>
    ''' Holds one event row, filled once in ApplyFilter and read by GetFieldValue.
    ''' </summary>
    Private NotInheritable Class EventRow
        Public ContractRef As String
        Public EventId As Integer
        Public EventDate As DateTime
        Public ActualEventTime As DateTime
        Public SchedType As String
        Public ReminderInfo As String

        Public Sub New(ByVal contractRef As String, ByVal eventId As Integer, ByVal eventDate As DateTime, _
                       ByVal actualEventTime As DateTime, ByVal schedType As String, ByVal reminderInfo As String)
            Me.ContractRef = contractRef
            Me.EventId = eventId
            Me.EventDate = eventDate
            Me.ActualEventTime = actualEventTime
            Me.SchedType = schedType
            Me.ReminderInfo = reminderInfo
        End Sub
    End Class

End Class
