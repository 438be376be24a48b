''' <summary>
''' Supplies the C1 report engine with one row per scheduled contract event that falls between two
''' dates. The constructor goes through the contracts whose system status is "O" and steps each of
''' their schedules through its successive next_event_date values. It keeps the occurrences inside
''' the range and sorts them. The report then moves a cursor with MoveFirst and MoveNext and reads
''' each column by index through GetFieldValue. GetFieldValue maps the names in fields to values
''' from the contract, the schedule or the stored event date.
''' </summary>
Friend NotInheritable Class ContractReportRecordset
  Implements C1.C1Report.IC1ReportRecordset

  ''' <summary>
  ''' One event occurrence. It sorts by event date, then contract_id, then sched_type_id, so events
  ''' on the same day are grouped by contract.
  ''' </summary>
  Private NotInheritable Class ScheduleEntry
    Implements IComparable

    Public _contract As DataNode
    Public _schedule As DataNode
    Public _eventDate As DateTime

    Public Sub New(ByVal theContract As DataNode, ByVal theSchedule As DataNode, ByVal dt As DateTime)
      Me._contract = theContract
      Me._schedule = theSchedule
      Me._eventDate = dt
    End Sub

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

      Dim result As Integer = 0
      ' If the other object is not a ScheduleEntry, the comparison leaves result at 0 and the two
      ' are treated as equal.
      If TypeOf obj Is ScheduleEntry Then
        Dim x As ScheduleEntry = CType(obj, ScheduleEntry)

        If Me._eventDate < x._eventDate Then
          result = -1
        ElseIf Me._eventDate > x._eventDate Then
          result = +1
        ElseIf CType(Me._contract.GetRawValue("contract_id"), Integer) < CType(x._contract.GetRawValue("contract_id"), Integer) Then
          result = -1
        ElseIf CType(Me._contract.GetRawValue("contract_id"), Integer) > CType(x._contract.GetRawValue("contract_id"), Integer) Then
          result = +1
        ElseIf CType(Me._schedule.GetRawValue("sched_type_id"), Integer) < CType(x._schedule.GetRawValue("sched_type_id"), Integer) Then
          result = -1
        ElseIf CType(Me._schedule.GetRawValue("sched_type_id"), Integer) > CType(x._schedule.GetRawValue("sched_type_id"), Integer) Then
          result = +1
        Else
          result = 0
        End If

      End If
      Return result

    End Function
  End Class


  ''' <summary>
  ''' fields and types are parallel by index, and the report pairs each name with its type. For
  ''' example, index 6 "StartDate" is DateTime and index 0 "ContractId" is Int32. Any new column
  ''' must be added at the same position in both arrays.
  ''' </summary>
  Private fields() As String = New String() {"ContractId", "Title", "BusinessUnit", "ContractType", "ContractStatus", "OtherPartyName", "StartDate", "Summary", "EventDate", "EventType", "EventMessage", "EventYear", "EventMonthName", "EventDay", "EventOwner", "EventMonth"}
  Private types() As Type = New Type() {GetType(Int32), GetType(String), GetType(String), GetType(String), GetType(String), GetType(String), GetType(DateTime), GetType(String), GetType(DateTime), GetType(String), GetType(String), GetType(Int32), GetType(String), GetType(Int32), GetType(String), GetType(Int32)}


  ''' <summary>
  ''' Stays at -1 until MoveFirst or SetBookmark is called. EOF compares this index against
  ''' recordcount.
  ''' </summary>
  Private currentRowIndex As Integer = -1
  Private recordcount As Integer = 0
  Private events() As ScheduleEntry

  Public Sub New(ByVal theContracts As EntityList, ByVal startDate As DateTime, ByVal endDate As DateTime)

    'get all the contracts
    'their schedules
    'put them in the list

    Dim myList As New ArrayList
    Dim bulk As New ItemCollection
    Dim oCollection As DataFieldBase
    Dim oCollection2 As DataFieldBase
    Dim theSchedules As EntityList
    Dim oneSchedule As EventSchedule
    Dim theContractSchedule As DataNode

    For Each oCollection In theContracts

      ' Only contracts whose system status code is "O" contribute events. Their schedules come
      ' from the ContractSchedules list on the contract record.
      If oCollection.GetRecord().GetItemValue(DataNode.QualifyVirtual("cm_contract", "system_status_code")).ToString = "O" Then
        theSchedules = CType(oCollection.GetRecord().GetItemValue(EntityList.QualifyListName("ContractSchedules")), EntityList)

        For Each oCollection2 In theSchedules
          theContractSchedule = New ObjectDefinition(oCollection2.GetRecord())
          oneSchedule = New EventSchedule(theContractSchedule)

          oneSchedule.MarkDirty()

          ' A schedule with no next_event_date gets one CanDelete call first. The loop below then
          ' checks again whether a next date now exists.
          If theContractSchedule.HasNamedValue("next_event_date") = False Then

            'will need to update the schedule
            oneSchedule.CanDelete(theContractSchedule, bulk, Nothing, Nothing)

          End If

          ' Each pass records the current next_event_date as last_event_date and keeps it if it
          ' lies in range. The loop ends only when next_event_date is missing or a date after
          ' endDate is reached, so it relies on the CanDelete call at the bottom to move the
          ' schedule on. For example, with the range Jan 1 to Mar 31 and monthly dates from Dec
          ' 15, the Dec 15 date is skipped, Jan 15, Feb 15 and Mar 15 are kept, and Apr 15 ends
          ' the loop.
          Do While theContractSchedule.HasNamedValue("next_event_date")

            Dim theEventDate As Date = CDate(theContractSchedule.GetRawValue("next_event_date"))
            theContractSchedule.SetValue("last_event_date", theEventDate)

            ' Both ends of the range are inclusive. Dates before startDate fall through to the
            ' advance step without being added.
            If theEventDate >= startDate And theEventDate <= endDate Then
              myList.Add(New ScheduleEntry(oCollection.GetRecord(), theContractSchedule, theEventDate))

            ElseIf theEventDate > endDate Then
              Exit Do
            End If

            'will need to update the schedule
            oneSchedule.CanDelete(theContractSchedule, bulk, Nothing, Nothing)

          Loop

        Next
      End If

    Next

    Me.recordcount = myList.Count
    ' Converting with the element type gives a typed ScheduleEntry array. Array.Sort then orders
    ' it through ScheduleEntry.CompareTo.
    Me.events = CType(myList.ToArray(GetType(ScheduleEntry)), ScheduleEntry())

    Array.Sort(Me.events)

  End Sub


  ''' <summary>
  ''' Filter and sort requests have no effect here. Rows keep the order set by the sort in the
  ''' constructor.
  ''' </summary>
  Public Sub ApplyFilter(ByVal filter As String) Implements C1.C1Report.IC1ReportRecordset.ApplyFilter
  End Sub

  Public Sub ApplySort(ByVal sort As String) Implements C1.C1Report.IC1ReportRecordset.ApplySort
  End Sub

  Public Function BOF() As Boolean Implements C1.C1Report.IC1ReportRecordset.BOF
    Return Me.currentRowIndex = 0
  End Function

  ''' <summary>
  ''' True once the cursor is one past the last row. With no events, recordcount is 0, so EOF is
  ''' true right after MoveFirst.
  ''' </summary>
  Public Function EOF() As Boolean Implements C1.C1Report.IC1ReportRecordset.EOF
    Return Me.currentRowIndex = Me.recordcount
  End Function

  Public Function GetBookmark() As Integer Implements C1.C1Report.IC1ReportRecordset.GetBookmark
    Return Me.currentRowIndex

  End Function

  Public Function GetFieldNames() As String() Implements C1.C1Report.IC1ReportRecordset.GetFieldNames
    Return Me.fields
  End Function

  Public Function GetFieldTypes() As System.Type() Implements C1.C1Report.IC1ReportRecordset.GetFieldTypes
    Return Me.types
  End Function

  ''' <summary>
  ''' Reads from the entry at currentRowIndex, so the cursor must lie between 0 and recordcount
  ''' minus 1. The index picks a name from fields, and the Select Case branches on that name.
  ''' </summary>
  Public Function GetFieldValue(ByVal fieldIndex As Integer) As Object Implements C1.C1Report.IC1ReportRecordset.GetFieldValue
    Dim myname As String = fields(fieldIndex)
    Dim theResult As Object
    Dim s As String


    Select Case myname
      Case "ContractId"
        theResult = events(Me.currentRowIndex)._contract.GetRawValue("contract_id")
      Case "StartDate"
        ' Returns Nothing when the contract has no start date, so the report sees an empty date
        ' rather than a default one.
        s = DataNode.QualifyVirtual("cm_contract", "start_date")
        If Not Me.events(Me.currentRowIndex)._contract.HasValue(s) Then
          theResult = Nothing
        Else
          theResult = events(currentRowIndex)._contract.GetItemValue(s)
        End If

      Case "Title"
        theResult = events(currentRowIndex)._contract.GetText("title")
      Case "BusinessUnit"
        theResult = events(currentRowIndex)._contract.GetDecodedString("bus_unit_id")
      Case "ContractType"
        theResult = events(currentRowIndex)._contract.GetDecodedString("contract_type_id")
      Case "ContractStatus"
        theResult = events(currentRowIndex)._contract.GetDecodedString("status_type_id")
      Case "OtherPartyName"
        theResult = events(currentRowIndex)._contract.GetDecodedString("other_party_id")
      Case "Summary"
        ' A missing summary becomes an empty string instead of Nothing.
        If events(currentRowIndex)._contract.HasNamedValue("summary") Then
          theResult = events(currentRowIndex)._contract.GetRawValue("summary")
        Else
          theResult = ""
        End If
      Case "EventDate"
        theResult = events(currentRowIndex)._eventDate

      Case "EventType"
        theResult = events(currentRowIndex)._schedule.GetDecodedString("sched_type_id")
      Case "EventMessage"
        theResult = events(currentRowIndex)._schedule.GetDecodedString("reminder_text")
      Case "EventYear"
        theResult = events(currentRowIndex)._eventDate.Year
      Case "EventMonth"
        theResult = events(currentRowIndex)._eventDate.Month
      Case "EventMonthName"
        ' "MMMM" gives the full month name in the current culture. EventMonth gives the same month
        ' as a number.
        theResult = events(currentRowIndex)._eventDate.ToString("MMMM")
      Case "EventDay"
        theResult = events(currentRowIndex)._eventDate.Day

      ' Starts as "None". For reminder types "N" and "E` it takes the decoded role_ref of the
      ' first contract role. For "R" it takes the role whose key equals reminder_ref. Any other
      ' type, or no matching role, keeps "None".
      Case "EventOwner"

        theResult = "None"

        Dim theContractRoles As EntityList = CType(events(currentRowIndex)._contract.GetItemValue(EntityList.QualifyListName("ContractRoles")), EntityList)
        Select Case events(currentRowIndex)._schedule.GetText("reminder_type").ToString
          Case "N", "E"
            Dim oLoopingCollection As DataFieldBase

            For Each oLoopingCollection In theContractRoles
              theResult = oLoopingCollection.GetRecord().GetDecodedString("role_ref")
              Exit For
            Next

          Case "R"
            Dim pin As String = events(currentRowIndex)._schedule.GetText("reminder_ref")
            If theContractRoles.ContainsKey(pin) Then
              theResult = theContractRoles.GetByKey(pin).GetRecord().GetDecodedString("role_ref")
            End If
        End Select

      ' A field name with no branch yields an empty string.
      Case Else
        theResult = ""

    End Select


    Return theResult


  End Function

  Public Sub MoveFirst() Implements C1.C1Report.IC1ReportRecordset.MoveFirst
    Me.currentRowIndex = 0
  End Sub

  Public Sub MoveLast() Implements C1.C1Report.IC1ReportRecordset.MoveLast
    ' Uses the array length. With no events this sets the index to -1.
    Me.currentRowIndex = Me.events.Length - 1
  End Sub

  Public Sub MoveNext() Implements C1.C1Report.IC1ReportRecordset.MoveNext
    Me.currentRowIndex += 1
  End Sub

  Public Sub MovePrevious() Implements C1.C1Report.IC1ReportRecordset.MovePrevious
    Me.currentRowIndex -= 1
  End Sub

  ''' <summary>
  ''' Restores a position previously read with GetBookmark. The value is not range-checked.
  ''' </summary>
  Public Sub SetBookmark(ByVal position As Integer) Implements C1.C1Report.IC1ReportRecordset.SetBookmark
    Me.currentRowIndex = position
  End Sub

End Class
