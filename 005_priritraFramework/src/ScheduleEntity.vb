''' <summary>
''' Special table subclass for wf_schedule table that
''' join to appropriate subclasses depending on the source_entity that is linked to.
''' </summary>
Friend Class ScheduleEntity

  Inherits DataNode

  ''' <summary>
  ''' Builds a new schedule row owned by the given namespace in source_ns, and flags the
  ''' source_entity name, which OnFlagProcessed handles by attaching a WorkflowSource.
  ''' </summary>
  Public Sub New(ByVal objSettings As DbConnectionSettings, ByVal sSourceNs As String)
    MyBase.New(objSettings)
    State = RecordState.NewRecord
    SetValue("source_ns", sSourceNs)
    FlagName(QualifyName("source_entity"))
  End Sub

  ''' <summary>
  ''' Loads an existing row from the reader and flags source_entity the same way, so both
  ''' constructors end with the same source wrapper.
  ''' </summary>
  Public Sub New(ByVal objSettings As DbConnectionSettings, ByVal objPrimaryDBO As IDataReader)
    MyBase.New(objSettings)
    State = RecordState.Existing
    LoadFromReader(objPrimaryDBO)
    FlagName(QualifyName("source_entity"))
  End Sub

  Public Overrides Function GetKind() As String
    Return "Audit"
  End Function

  Protected Overrides Function GetItemName() As String
    Return "wf_schedule"
  End Function

  ''' <summary>
  ''' Picks between a bare start date and a full repeat sentence, e.g. repeat_type "W" with
  ''' repeat_ref "2" gives "Repeat every 2 weeks, starting &lt;start&gt; and ending &lt;end&gt;".
  ''' </summary>
  Public Overrides Function GetSourceTag() As String

    Dim simpleDateRepeats As String
    simpleDateRepeats = Me.GetText("simple_date")
    ' A blank simple_date counts as "N", so the row is described as repeating unless the flag is
    ' explicitly "Y".
    If simpleDateRepeats = "" Then
      simpleDateRepeats = "N"
    End If
    If simpleDateRepeats = "Y" Then
      Return Me.GetDecodedString("start_on_ref")
    Else
      Dim re As String, rv As String, st As String, ed As String
      re = Me.GetText("repeat_type")
      rv = Me.GetText("repeat_ref")

      Dim s As String
      s = ScheduleEntity.DescribeRepeat(re, rv)
      st = Me.GetDecodedString("start_on_ref")
      ed = Me.GetDecodedString("end_on_ref")
      ' DescribeRepeat returns an empty string for type "N" or any code it does not list, and then
      ' only the start date is shown.
      If (s = "") Then
        Return st
      Else
        Return String.Concat(New String() {s, ", starting ", st, " and ending ", ed})
      End If

    End If

  End Function

  ''' <summary>
  ''' Turns a repeat code and value into words. "DOM" with "2" gives "On the 2nd day of every
  ''' month", and "L" gives "On the last day of every month". Codes that are not listed return an
  ''' empty string.
  ''' </summary>
  Public Shared Function DescribeRepeat(ByVal re As String, ByVal rv As String) As String

    Dim s As String = ""
    Select Case re
      Case "N"
        s = ""
      Case "DOM"
        ' ToLower only changes the word forms "Last" and "Nth", because numeric ordinals are
        ' already lower case.
        s = "On the " & OrdinalSuffix(rv).ToLower & " day of every month"
      Case "D", "W", "F", "M", "Y"
        Dim intRepeatValue As Integer = 0
        ' A non-numeric value stays 0, which DescribeRepeatInterval renders as "Don't repeat".
        If IsNumeric(rv) Then
          intRepeatValue = CInt(rv)
        End If
        s = DescribeRepeatInterval(re, intRepeatValue)
    End Select

    Return s
  End Function

  ''' <summary>
  ''' Matches exact strings only, so "11", "12" and "13" fall to Case Else and get "th". An empty
  ''' value yields the placeholder "Nth".
  ''' </summary>
  Public Shared Function OrdinalSuffix(ByVal strNum As String) As String

    Select Case strNum
      Case "1", "21", "31"
        Return strNum & "st"
      Case "2", "22"
        Return strNum & "nd"
      Case "3", "23"
        Return strNum & "rd"
      Case "L"
        Return "Last"
      Case ""
        Return "Nth"
      Case Else
        Return strNum & "th"
    End Select

  End Function

  ''' <summary>
  ''' A count of zero or less gives "Don't repeat". A count of 1 omits both the number and the
  ''' plural, e.g. ("W", 1) gives "Repeat every week" and ("M", 3) gives "Repeat every 3 months".
  ''' </summary>
  Public Shared Function DescribeRepeatInterval(ByVal re As String, ByVal intRepeatValue As Integer) As String

    Dim strDisplay As String
    Dim sb = New Text.StringBuilder(50)

    If intRepeatValue <= 0 Then
      sb.Append("Don't repeat")
    Else

      sb.Append("Repeat every")
      If intRepeatValue > 1 Then
        sb.Append(" " & intRepeatValue.ToString)
      End If

      Select Case re
        Case "D"
          sb.Append(" day")
        Case "W"
          sb.Append(" week")
        Case "F"
          sb.Append(" fortnight")
        Case "M"
          sb.Append(" month")
        Case "Y"
          sb.Append(" year")
      End Select

      If intRepeatValue > 1 Then
        sb.Append("s")
      End If

    End If

    strDisplay = sb.ToString()
    Return strDisplay

  End Function

  ''' <summary>
  ''' Returns True if the specified user or role is assigned to the reminder
  ''' </summary>
  Public Shared Function IsMatchingReminder(ByVal objTable As DataNode, ByVal intAssignedUserOrRoleID As Integer) As Boolean
    ' The primary reminder_ref is compared only for type "R" rows. A value that fails to parse
    ' leaves the result False.
    Dim blnHasAccess As Boolean = False
    If objTable.GetText("reminder_type") = "R" Then
      Dim intReminderRoleID As Integer
      If Integer.TryParse(objTable.GetText("reminder_ref").ToString, intReminderRoleID) Then
        blnHasAccess = (intAssignedUserOrRoleID = intReminderRoleID)
      End If
    End If

    ' The secondary role is tried whenever the primary did not match, whatever the reminder type,
    ' so an "E" row with secondary_role_ref "7" still matches ID 7.
    If Not blnHasAccess And objTable.HasNamedValue("secondary_role_ref") Then
      Dim intReminderSecondaryRoleID As Integer
      If Integer.TryParse(objTable.GetText("secondary_role_ref"), intReminderSecondaryRoleID) Then
        blnHasAccess = (intAssignedUserOrRoleID = intReminderSecondaryRoleID)
      End If
    End If

    Return blnHasAccess
  End Function

  Public Shared Function IsRecordReminder(ByVal objTable As DataNode) As Boolean
    Return (objTable.GetText("reminder_type") = "R")
  End Function

  Public Shared Function IsEmailReminder(ByVal objTable As DataNode) As Boolean
    Return (objTable.GetText("reminder_type") = "E")
  End Function

  ''' <summary>
  ''' The path key is sched_id alone, and GetPathSegments adds no segments.
  ''' </summary>
  Public Overrides Function GetPathParts() As String()
    Dim keys(0) As String
    keys(0) = "sched_id"
    Return keys
  End Function

  Public Overrides Function GetPathSegments() As String()
    Return New String() {}
  End Function

  ''' <summary>
  ''' Stores a WorkflowSource wrapping this record under the flagged name. GetSourceEntity reads
  ''' this value back with DirectCast.
  ''' </summary>
  Public Overrides Sub OnFlagProcessed(ByVal sName As String)
    If sName = QualifyName("source_entity") Then
      Me.SetItemValue(sName, New WorkflowSource(Me))
    End If
  End Sub

  Public Function GetSourceEntity() As WorkflowSource
    Return DirectCast(Me.GetItemValue(QualifyName("source_entity")), WorkflowSource)
  End Function

  ''' <summary>
  ''' Registers key allocation for sched_id and for source_ref, the latter taking its namespace from
  ''' source_ns. It also registers the required sched_type_id, the relation to wf_sched_type on
  ''' matching sched_type_id, and the start, simple_date and event entries below.
  ''' </summary>
  Public Overrides Sub OnInitialized()
    Me.AddListEntry(New UniqueKeyAllocator(Me, QualifyWithHash("wf_schedule", "sched_id")))
    Me.AddListEntry(New UniqueKeyAllocator(Me, "NSFROMFIELD:source_ns", QualifyWithHash("wf_schedule", "source_ref")))
    AddListEntry(New RequiredValueRule(Me, QualifyWithHash("wf_schedule", "sched_type_id")))

    Dim schedTypeRelation As New ConditionalRelation(Me, "wf_sched_type")
    schedTypeRelation.AddUniqueField(QualifyWithHash("wf_schedule", "sched_type_id"), QualifyWithHash("wf_sched_type", "sched_type_id"))
    AddListEntry(schedTypeRelation)

    Dim startRule As New RequiredFieldRule(Me, QualifyWithHash("wf_schedule", "start_on_ref"))
    ' The chain pairs the start_on_ref rule with a filter on the virtual mandatory column equal to
    ' "Y".
    Dim mandatoryFilter As New ColumnFilter(QualifyVirtual("wf_schedule", "mandatory"), FieldKind.Equal, "Y")
    Dim startChain As New RecordFilterChain(Me, startRule, mandatoryFilter)
    AddListEntry(startChain)

    AddListEntry(New RequiredFieldRule(Me, QualifyWithHash("wf_schedule", "simple_date")))
    ' simple_date is both required and restricted to yes/no values.
    AddListEntry(New YesNoValidator(Me, QualifyWithHash("wf_schedule", "simple_date")))
    AddListEntry(New EventSchedule(Me))
  End Sub

  ''' <summary>
  ''' Registers display definitions for the start and end dates, the schedule type name and
  ''' resolver, the reminder text and, through RangeRule, the repeat description.
  ''' </summary>
  Public Overrides Sub OnItemAdded()
    Me.RegisterDefinition(New ScheduleStartOnField())
    Me.RegisterDefinition(New ScheduleEndOn())
    Me.RegisterDefinition(New ScheduleTypeNameLookup("wf_schedule", "sched_type_id"))
    RegisterDefinition(New SchedTypeResolver("wf_schedule", "sched_type_id"))
    RegisterDefinition(New ReminderTextResolver())
    RegisterDefinition(New RangeRule())
  End Sub

  ''' <summary>
  ''' The source name is the raw sched_type_id text, not a looked-up type name.
  ''' </summary>
  Public Overrides Function GetSourceName() As String
    Return Me.GetStringValue("sched_type_id")
  End Function

  ''' <summary>
  ''' Moves a date by whole periods. "-" subtracts and any other direction adds. Day and week moves
  ''' are exact; month and year moves keep the day of month where the target month allows it. Any
  ''' other period type leaves the result at the default DateTime value.
  ''' </summary>
  Public Shared Function AddPeriods(ByVal dtStart As DateTime, ByVal sDirection As String, ByVal intCount As Integer, ByVal sPeriodType As String, ByVal blnRollOver As Boolean) As DateTime
    Dim dtResult As DateTime
    Dim intDays As Integer
    Dim dtTarget As DateTime
    Dim intMonths As Integer
    Dim dtMonthStart As DateTime

    Select Case sPeriodType
      Case "D", "W"
        intDays = intCount
        If sPeriodType = "W" Then
          intDays = intDays * 7
        End If
        If sDirection = "-" Then
          intDays = -intDays
        End If
        dtResult = DateAdd(DateInterval.Day, intDays, dtStart)
      Case "M", "Y"
        ' Stepping from the 1st stops DateAdd from clamping the day during the month shift, so the
        ' start day is re-applied afterwards against the target month.
        dtMonthStart = DateSerial(dtStart.Year, dtStart.Month, 1)
        intMonths = intCount
        If sPeriodType = "Y" Then
          intMonths = intMonths * 12
        End If
        If sDirection = "-" Then
          intMonths = -intMonths
        End If
        dtTarget = DateAdd(DateInterval.Month, intMonths, dtMonthStart)
        ' Example: a start on the 31st moved into a 30-day month gives the 30th, or the 1st of the
        ' following month when blnRollOver is set.
        If DateTime.DaysInMonth(dtTarget.Year, dtTarget.Month) < dtStart.Day Then
          dtResult = DateSerial(dtTarget.Year, dtTarget.Month, DateTime.DaysInMonth(dtTarget.Year, dtTarget.Month))
          If blnRollOver Then
            dtResult = DateAdd(DateInterval.Day, 1, dtResult)
          End If
        Else
          dtResult = DateSerial(dtTarget.Year, dtTarget.Month, dtStart.Day)
        End If
    End Select

    Return dtResult
  End Function

  ''' <summary>
  ''' Occurrence 1 is the first date. For D/W/M/Y each occurrence is computed from dtStart, not from
  ''' the previous one, so "W" with value "2" and occurrence 3 lands 4 weeks after the start. Month
  ''' clamping therefore never accumulates: a monthly series from the 31st returns to the 31st
  ''' whenever a month has one.
  ''' </summary>
  Public Shared Function ComputeOccurrence(ByVal dtStart As DateTime, ByVal sRepeatType As String, ByVal sRepeatValue As String, ByVal intOccurrence As Integer, ByVal blnRollOver As Boolean) As DateTime
    Dim dtResult As DateTime
    Dim intMonthDays As Integer
    Dim blnInStartMonth As Boolean
    Dim dtFirst As DateTime
    Dim dtNextMonth As DateTime
    Dim dtTarget As DateTime
    Dim dtMonthStart As DateTime
    Dim intMonthOffset As Integer

    Select Case sRepeatType
      Case "D", "W", "M", "Y"
        dtResult = AddPeriods(dtStart, "+", CInt(sRepeatValue) * (intOccurrence - 1), sRepeatType, blnRollOver)
      Case "F"
        ' A fortnight is handled as twice the value in weeks.
        dtResult = AddPeriods(dtStart, "+", 2 * CInt(sRepeatValue) * (intOccurrence - 1), "W", blnRollOver)
      Case "DOM"
        ' The first DOM occurrence is the chosen day in the start month, unless that day falls
        ' before the start. Example: a start on the 20th with day "15" moves the first occurrence
        ' to the 15th of the next month. "L" always stays in the start month.
        blnInStartMonth = True
        intMonthDays = DateTime.DaysInMonth(dtStart.Year, dtStart.Month)
        If sRepeatValue = "L" Then
          dtFirst = DateSerial(dtStart.Year, dtStart.Month, intMonthDays)
        Else
          dtFirst = BuildMonthDate(dtStart.Year, dtStart.Month, sRepeatValue, blnRollOver)
          If dtFirst < dtStart Then
            dtNextMonth = DateAdd(DateInterval.Month, 1, DateSerial(dtStart.Year, dtStart.Month, 1))
            dtFirst = BuildMonthDate(dtNextMonth.Year, dtNextMonth.Month, sRepeatValue, blnRollOver)
            blnInStartMonth = False
          End If
        End If

        If intOccurrence = 1 Then
          dtResult = dtFirst
        Else
          ' When the first occurrence moved to the next month, occurrence n sits n months after
          ' the start month rather than n−1. Example: start on the 20th, day "15", occurrence 3
          ' gives the 15th three months on.
          intMonthOffset = intOccurrence
          If blnInStartMonth Then
            intMonthOffset = intMonthOffset - 1
          End If
          dtMonthStart = DateSerial(dtStart.Year, dtStart.Month, 1)
          dtTarget = DateAdd(DateInterval.Month, intMonthOffset, dtMonthStart)
          If sRepeatValue = "L" Then
            dtResult = DateSerial(dtTarget.Year, dtTarget.Month, DateTime.DaysInMonth(dtTarget.Year, dtTarget.Month))
          Else
            dtResult = BuildMonthDate(dtTarget.Year, dtTarget.Month, sRepeatValue, blnRollOver)
          End If
        End If
    End Select

    Return dtResult
  End Function

  ''' <summary>
  ''' A day beyond the month's length resolves to the 1st of the next month with rollover, or
  ''' otherwise to the last day. Example: "31" in a 30-day month gives the 1st of the next month or
  ''' the 30th.
  ''' </summary>
  Public Shared Function BuildMonthDate(ByVal intYear As Integer, ByVal intMonth As Integer, ByVal sDay As String, ByVal blnRollOver As Boolean) As DateTime
    Dim intMonthDays As Integer = DateTime.DaysInMonth(intYear, intMonth)
    Dim dtResult As DateTime

    If sDay = "L" Then
      dtResult = DateSerial(intYear, intMonth, intMonthDays)
    ElseIf CInt(sDay) > intMonthDays Then
      dtResult = DateAdd(DateInterval.Month, 1, DateSerial(intYear, intMonth, 1))
      If Not blnRollOver Then
        dtResult = DateAdd(DateInterval.Day, -1, dtResult)
      End If
    Else
      dtResult = DateSerial(intYear, intMonth, CInt(sDay))
    End If

    Return dtResult
  End Function

  ''' <summary>
  ''' Adds the start-date and end-date resolvers as children once the row is saved.
  ''' </summary>
  Public Overrides Sub OnSaved()
    Me.AddChild(New ScheduleStartDateField())
    Me.AddChild(New EndDateScheduleResolver())
  End Sub

  Public Overrides Function GetBusUnitId() As Integer
    Dim blnHasNamespace As Boolean = Me.HasNamedValue("source_ns")
    Dim blnHasSource As Boolean = blnHasNamespace And Me.HasNamedValue("source_ref")
    Return MyBase.GetBusUnitId()
  End Function

End Class

''' <summary>
''' Resolves the display text of a workflow schedule's repeat range (repeat_type with repeat_ref),
''' as ScheduleEntity.DescribeRepeat words it.
''' </summary>
Friend NotInheritable Class RangeRule
  Inherits CachedLookup

  ''' <summary>
  ''' Binds the lookup to the repeat_ref column.
  ''' </summary>
  Public Sub New()
    MyBase.New(DataNode.QualifyWithHash("wf_schedule", "repeat_ref"))
  End Sub

  ''' <summary>
  ''' Ignores the passed value and rereads both repeat fields from the node, so the text also
  ''' reflects the row's repeat_type.
  ''' </summary>
  Protected Overrides Function ResolveValue(ByVal pobjValue As Object, ByVal pobjNode As DataNode) As String
    Return ScheduleEntity.DescribeRepeat(pobjNode.GetText("repeat_type"), pobjNode.GetText("repeat_ref"))
  End Function

End Class
