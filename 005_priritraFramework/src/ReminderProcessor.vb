''' <summary>
''' Runs one reminder batch for a given date. It saves a process row, creates and sends reminder
''' events for each schedule that is due, then creates escalation events for each acknowledgement
''' that is due, and finally closes the process row and sends a summary email. The process entity
''' created in ProcessReminders is shared state: CreateEscalation and ScheduleNextReminder read its
''' process_id, so a run must have started before either is called. New events follow one pattern:
''' save, mark Modified, send the reminder, then save again alongside the record they update.
''' Failures are logged with a process label, and the summary email is attempted whether processing
''' succeeded or not.
''' </summary>
Friend NotInheritable Class ReminderProcessor

  ''' <summary>
  ''' Process row for the current run; it stays Nothing until ProcessReminders creates it, so
  ''' calling the public event methods first fails when they read process_id.
  ''' </summary>
  Protected _process As ProcessEntity
  Protected _today As DateTime
  Protected _auditDate As DateTime
  Protected _lastCheckDate As DateTime
  ''' <summary>
  ''' Taken from the identity's Owner and passed to every entity, query and persister in the class.
  ''' </summary>
  Protected _dataContext As DbConnectionSettings
  Protected _appInfo As AccessRules

#Region "Constructor"

  Public Sub New(ByVal pIdentity As AccessRules)
    _appInfo = pIdentity
    _dataContext = pIdentity.Owner
  End Sub
#End Region

#Region "Public Methods"

  Public Sub RunForToday()

    ' today's date
    _today = DateSerial(Now.Year, Now.Month, Now.Day)

    ' Because _today has no time part, a next_reminder_date of today at 09:00 compares greater
    ' than processDate and is not yet treated as due.
    ProcessReminders(_today)

  End Sub

#End Region

#Region "Protected Methods"

  Protected Sub ProcessReminders(ByVal processDate As Date)
    ' Stays -1 if creating or saving the process row throws, so the log label becomes "Process -1;
    ' Reminder Processing" and the summary is built for -1.
    Dim processId As Integer = -1

    Try

      _process = New ProcessEntity(_dataContext)
      ' The row is saved with status "P" before any event refers to its process_id, then marked
      ' Modified so the closing save at the end of the run updates it.
      Dim persister As New DataPersister(_dataContext, True)
      persister.AddEntry(_process)
      _process.SetValue("process_status", "P")
      persister.SaveChanges()
      persister = Nothing
      _process.State = RecordState.Modified

      processId = CInt(_process.GetRawValue("process_id"))

      ' Both loops sit inside the single Try, so an exception on any schedule or acknowledgement
      ' skips every remaining item and the closing save.
      Dim schedItems As New WorkflowSchedule(_dataContext, EntityList.QualifyListName("SchedulesDue"), Nothing, processDate, WorkflowSchedule.ScheduleOption.Default)
      schedItems.Load()

      For Each item As ScheduleRecord In schedItems

        ScheduleNextReminder(CType(item.GetRecord(), ScheduleEntity), processDate)

      Next

      Dim ackItems As New ScheduleEventQuery(_dataContext, EntityList.QualifyListName("AcknowledgementsDue"))
      ackItems.FilterDueReminders(processDate)

      For Each item As WorkflowScheduleEvent2 In ackItems
        CreateEscalation(CType(item.GetRecord(), WorkflowScheduleEvent))
      Next

      ' Reached only when every item succeeded; after an exception the row keeps status "P" and
      ' has no end time.
      persister = New DataPersister(_dataContext, True)
      persister.AddEntry(_process)
      _process.AddChild(New DateFieldValue(DataNode.QualifyWithHash("wf_process", "process_end_time"), Now))
      _process.SetValue("process_status", "C")
      persister.SaveChanges()
      persister = Nothing

    Catch ex As Exception

      ApplicationLogEntry.LogException("An error occurred during processing", ex, BuildProcessLabel(processId, "Reminder Processing"), _dataContext)

    Finally

      ' send process summary
      Try

        ' Runs from Finally after success or failure; its own Try logs an email failure rather
        ' than letting it escape.
        Dim es As New ReminderProcessor2(processId, _appInfo)
        es.SendSummaryEmail()

      Catch pse As Exception

        ApplicationLogEntry.LogException("Unable to send processing summary email", pse, BuildProcessLabel(processId, "Reminder Processing"), _dataContext)

      End Try

    End Try

  End Sub

  ''' <summary>
  ''' For example, 42 and "Reminder Processing" give "Process 42; Reminder Processing".
  ''' </summary>
  Public Shared Function BuildProcessLabel(ByVal processId As Integer, ByVal messageName As String) As String
    Return "Process " & processId.ToString & "; " & messageName
  End Function

  Public Sub CreateEscalation(ByVal pEvent As WorkflowScheduleEvent)

    pEvent.State = RecordState.Modified
    Dim schedule As ScheduleEntity = pEvent.GetSchedule()

    ' create new event
    Dim newEvent As New WorkflowScheduleEvent(_dataContext)

    'Set the next event type (new event)
    newEvent.SetValue("event_type_id", 3)
    newEvent.SetValue("sched_id", pEvent.GetRawValue("sched_id"))

    'Set the next event date (reminder due date)
    newEvent.AddChild(New DateTimeValue(DataNode.QualifyWithHash("wf_sched_event", "event_date"), CDate(pEvent.GetRawValue("event_date"))))
    newEvent.AddChild(New DateFieldValue(DataNode.QualifyWithHash("wf_sched_event", "actual_event_time"), Now))
    newEvent.SetValue("process_id", _process.GetRawValue("process_id"))
    newEvent.SetValue("escalate_from_id", pEvent.GetRawValue("event_id"))

    ' A source event without escalation_level yields level 1; a source at level 2 yields level 3.
    Dim escLvl As Integer = 1

    If pEvent.HasNamedValue("escalation_level") Then
      escLvl = CInt(pEvent.GetRawValue("escalation_level")) + 1
    End If

    newEvent.SetValue("escalation_level", escLvl)

    ' save in database 
    Dim upd As New DataPersister(_dataContext, True)
    ' Saved before SendReminder so that newEvent has an event_id by the time it is copied into the
    ' source's escalate_event_id.
    upd.AddEntry(newEvent)
    upd.SaveChanges()

    newEvent.SendReminder(FormItem.Escalation, _appInfo)

    ' The branch reads newEvent after SendReminder. If event_type_id is still 3, the source event
    ' records the target and gets "E". Otherwise, a reminder_status of "X" sets the source to "C",
    ' and anything else leaves the source's status unchanged.
    If CInt(newEvent.GetRawValue("event_type_id")) = 3 Then

      pEvent.SetValue("escalate_event_id", newEvent.GetRawValue("event_id"))
      pEvent.SetValue("escalated_to", newEvent.GetRawValue("reminder_sent_to"))
      pEvent.SetValue("reminder_status", "E")

    ElseIf CStr(newEvent.GetRawValue("reminder_status")) = "X" Then

      pEvent.SetValue("reminder_status", "C")

    End If


    ' update and save the event
    newEvent.State = RecordState.Modified
    pEvent.State = RecordState.Modified

    ' Both events are saved together, so newEvent's values after the send are stored along with
    ' the source's updates.
    upd = New DataPersister(_dataContext, True)
    upd.AddEntry(pEvent)
    upd.AddEntry(newEvent)
    upd.SaveChanges()


  End Sub

  ''' <summary>
  ''' Handles one schedule in up to three steps: a reminder when no next_reminder_id is set and
  ''' next_reminder_date has passed; an event for the secondary role when that reminder left an open
  ''' event; and a primary event when next_event_date has passed, followed by a recursive call on
  ''' the updated schedule.
  ''' </summary>
  Public Sub ScheduleNextReminder(ByVal pSched As ScheduleEntity, ByVal pProcessDate As DateTime)

    Dim fulfilled As Boolean = False

    Dim stopCurrentEvent As Boolean = False

    Dim newEvent As WorkflowScheduleEvent = Nothing

    ' if the schedule does not have a next reminder
    ' and the next reminder date is in the past
    If Not pSched.HasNamedValue("next_reminder_id") And _
      pSched.HasNamedValue("next_reminder_date") Then
      Dim nrd As DateTime = CDate(pSched.GetRawValue("next_reminder_date"))

      ' With the same processDate, a reminder date one day earlier qualifies, an equal one
      ' qualifies, and one a day later does not.
      If nrd <= pProcessDate Then

        newEvent = New WorkflowScheduleEvent(Me._dataContext)

        ' The same IsReady check recurs below to choose the FormItem, keeping type 7 with
        ' ExpirationNotice and type 2 with Reminder.
        If pSched.GetSourceEntity().IsReady() Then

          newEvent.SetValue("event_type_id", 7)

        Else

          newEvent.SetValue("event_type_id", 2)

        End If

        newEvent.SetValue("sched_id", pSched.GetRawValue("sched_id"))
        newEvent.SetValue("event_date", pSched.GetRawValue("next_event_date"))
        newEvent.AddChild(New DateFieldValue(DataNode.QualifyWithHash("wf_sched_event", "actual_event_time"), Now))
        newEvent.SetValue("process_id", _process.GetRawValue("process_id"))

        Dim bu As New DataPersister(_dataContext, True)
        bu.AddEntry(newEvent)
        bu.SaveChanges()

        newEvent.State = RecordState.Modified

        If pSched.GetSourceEntity().IsReady() Then

          newEvent.SendReminder(FormItem.ExpirationNotice, _appInfo)

        Else

          newEvent.SendReminder(FormItem.Reminder, _appInfo)

        End If

        ' A known code clears next_reminder_id and sets fulfilled, which skips the primary step.
        ' Otherwise the schedule points at this event and stopCurrentEvent enables the secondary
        ' step.
        If EventTypeRecord2.IsKnownEventCode(CInt(newEvent.GetRawValue("event_type_id"))) Then

          pSched.SetValue("next_reminder_id", Nothing)
          fulfilled = True

        Else

          pSched.SetValue("next_reminder_id", newEvent.GetRawValue("event_id"))
          stopCurrentEvent = True

        End If

        pSched.State = RecordState.Modified

        bu = New DataPersister(_dataContext, True)
        bu.AddEntry(pSched)
        bu.AddEntry(newEvent)

        bu.SaveChanges()

      End If

    End If

    ' if stopCurrentEvent is true and there is a secondary role
    ' then set the event
    If stopCurrentEvent And pSched.HasNamedValue("secondary_role_ref") Then

      ' setup a new event for the secondary event
      Dim se As New WorkflowScheduleEvent(Me._dataContext)
      Dim roleId As String
      Dim eventType As FormItem

      ' get secondary role
      roleId = pSched.GetRawValue("secondary_role_ref").ToString()

      eventType = pSched.GetSourceEntity().FindItem(roleId)

      ' Only Expiration and ReminderDue map to a type id; for any other FormItem, se is saved and
      ' sent without an event_type_id.
      Select Case eventType

        Case FormItem.Expiration

          se.SetValue("event_type_id", 7)

        Case FormItem.ReminderDue

          se.SetValue("event_type_id", 2)

      End Select

      se.SetValue("sched_id", pSched.GetRawValue("sched_id"))
      ' newEvent is always set here, because stopCurrentEvent is only raised in the reminder step
      ' that creates it.
      se.SetValue("event_date", newEvent.GetRawValue("event_date"))
      se.AddChild(New DateFieldValue(DataNode.QualifyWithHash("wf_sched_event", "actual_event_time"), Now))
      se.SetValue("process_id", _process.GetRawValue("process_id"))

      Dim bu As New DataPersister(_dataContext, True)
      bu.AddEntry(se)
      bu.SaveChanges()

      se.State = RecordState.Modified

      se.SendReminder(eventType, _appInfo)

      bu = New DataPersister(_dataContext, True)
      bu.AddEntry(se)
      bu.SaveChanges()

    End If

    ' do the primary schedule if not already fulfilled
    If Not fulfilled And pSched.HasNamedValue("next_event_date") Then

      Dim nextEventDate As DateTime = CDate(pSched.GetRawValue("next_event_date"))

      If nextEventDate <= pProcessDate Then

        Dim nextEvent As New WorkflowScheduleEvent(_dataContext)
        nextEvent.SetValue("event_type_id", 1)
        nextEvent.SetValue("sched_id", pSched.GetRawValue("sched_id"))
        nextEvent.SetValue("event_date", nextEventDate)
        nextEvent.AddChild(New DateFieldValue(DataNode.QualifyWithHash("wf_sched_event", "actual_event_time"), Now))
        nextEvent.SetValue("process_id", _process.GetRawValue("process_id"))

        ' Clearing next_reminder_id lets the recursive call below run the reminder step again for
        ' this schedule.
        pSched.SetValue("next_reminder_id", Nothing)
        pSched.SetValue("last_event_date", nextEventDate)

        If Not pSched.HasNamedValue("first_event_date") Then
          pSched.SetValue("first_event_date", nextEventDate)
        End If

        Dim bu As New DataPersister(_dataContext, True)
        bu.AddEntry(nextEvent)
        bu.AddEntry(pSched)
        bu.SaveChanges()

        ' Recurses with the same processDate so the updated schedule is re-evaluated.
        ScheduleNextReminder(pSched, pProcessDate)

      End If

    End If

  End Sub

  ''' <summary>
  ''' Returns the first record of the "NextScheduleEvent" list for the schedule id in the order Load
  ''' yields it, or Nothing when the list is empty.
  ''' </summary>
  Protected Function FindNextScheduleEvent(ByVal pSchedId As Integer) As WorkflowScheduleEvent

    Dim list As ScheduleEventQuery

    list = New ScheduleEventQuery(_dataContext, EntityList.QualifyListName("NextScheduleEvent"), pSchedId, ScheduleEventQuery.FilterField.ScheduleId)
    list.Load()
    For Each ev As WorkflowScheduleEvent2 In list
      Return CType(ev.GetRecord(), WorkflowScheduleEvent)
    Next

    Return Nothing

  End Function

#End Region

End Class
