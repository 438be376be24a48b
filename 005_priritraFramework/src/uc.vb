' Provides three separate pieces of a workflow web application: a screen that shows a reminder and
' lets the user acknowledge it, a delete rule that rejects a record whose business-unit list is
' empty, and a read-only report recordset over contract records. The screen loads its reminder
' once and caches it. Its rendering in AddScreenContent depends on the form state that
' ProcessCommand sets, so ProcessCommand must run first for an Acknowledge click to take effect.
' Acknowledging updates the reminder, creates a separate schedule event, saves both through one
' persister and lists any errors it returns. The recordset copies records into an array at
' construction and serves field values for the row its cursor points at.
Imports System.Web.UI.WebControls

''' <summary>
''' Screen that shows one reminder's details and its acknowledgement status, offers an Acknowledge
''' button while the reminder is open, and records the acknowledgement on the next render after that
''' button is clicked.
''' </summary>
Friend NotInheritable Class AcknowledgeReminderScreen
    Inherits CommandScreenBase

    ''' <summary>
    ''' Parsed with CInt wherever a numeric id is needed, so it is only used after IsValidReminder
    ''' has confirmed it is numeric.
    ''' </summary>
    Protected _reminderId As String
    ''' <summary>
    ''' Same text as _reminderId, kept for display; it is HTML-encoded before it is placed in the
    ''' invalid-reminder message.
    ''' </summary>
    Protected _reminderIdText As String
    Protected _reminderRecord As WorkflowScheduleEvent
    Protected _isAcknowledged As Boolean = False
    ''' <summary>
    ''' Filled by GetReminder on first use; stays Nothing when the query finds no matching event.
    ''' </summary>
    Protected _cachedRecord As WorkflowScheduleEvent
    ''' <summary>
    ''' Set after the first load attempt, even an empty one, so a missing reminder is not queried
    ''' again.
    ''' </summary>
    Protected _recordLoaded As Boolean = False
    Protected _statusMessage As String
    ''' <summary>
    ''' Holds errors from a failed save; each message becomes a numbered row under the status text.
    ''' </summary>
    Protected _errorMessages As Collection = New Collection
    ''' <summary>
    ''' Switched to ConfirmAcknowledge by ProcessCommand and reset to Normal after a successful
    ''' save, which stops the next render from saving again.
    ''' </summary>
    Protected _acknowledgeState As FormState = FormState.Normal

    Protected _commands As Collection = New Collection

    Enum FormState
        Normal
        ConfirmAcknowledge
    End Enum

    Public Sub New(ByVal aId As String, ByVal parentScreen As ScreenBase, ByVal context As SessionContext)
        MyBase.New(parentScreen, context)
        _reminderIdText = aId
        _reminderId = aId
    End Sub

    Protected Overrides Sub AddScreenContent(ByVal ctl As System.Web.UI.WebControls.WebControl)

        Dim tblrow As TableRow
        Dim tblcell As TableCell
        Dim tblctrl As Table

        ' Rebuilt on every render so buttons from an earlier render are not added twice.
        _commands = New Collection

        Dim close As String = "Ok"
        Dim closeDescription As String = "Return to the previous screen"
        Dim showDetails As Boolean = False

        ' The order of checks matters: IsAccessDenied calls CInt on the id, which works only once
        ' IsValidReminder has confirmed it is numeric and that a record exists.
        If Not IsValidReminder(_reminderId) Then
            _statusMessage = "This reminder could not be acknowledged because " & System.Web.HttpUtility.HtmlEncode(_reminderIdText) & " is not a valid reminder"
        ElseIf IsAccessDenied(CInt(_reminderId)) Then
            _statusMessage = "Access Denied - You may not acknowledge this event"
        Else
            ' A reminder counts as acknowledged when the ack time value is present; the status
            ' code is not checked here.
            Dim alreadyAcknowledged As Boolean = GetReminder().HasNamedValue("reminder_ack_time")
            showDetails = True

            Select Case _acknowledgeState
                Case FormState.Normal
                    If alreadyAcknowledged Then
                        _statusMessage = "This reminder was acknowledged on " & GetReminder().GetDecodedString("reminder_ack_time") & " by " & GetReminder().GetDecodedString("reminder_ack_by") & "."
                    ElseIf GetReminder().GetDecodedString("reminder_ack_by") = GetReminder().GetDecodedString("reminder_sent_to") Then
                        _statusMessage = "Click 'Acknowledge' to acknowledge this reminder"
                        _commands.Add(New CommandButton("Acknowledge", "acknowledge", "Acknowledge this reminder"))
                        close = "Don't Acknowledge"
                        closeDescription = "Return to the previous screen without acknowledging this reminder"
                    Else
                        _statusMessage = "Click 'Acknowledge' to acknowledge this reminder on behalf of " & GetReminder().GetDecodedString("reminder_sent_to")
                        _commands.Add(New CommandButton("Acknowledge", "acknowledge", "Acknowledge this reminder"))
                        close = "Don't Acknowledge"
                        closeDescription = "Return to the previous screen without acknowledging this reminder"
                    End If

                ' Reached after ProcessCommand handled an "acknowledge" token; the
                ' already-acknowledged check is repeated so a second click cannot overwrite the
                ' first acknowledgement.
                Case FormState.ConfirmAcknowledge
                    If alreadyAcknowledged Then
                        _statusMessage = "Acknowledgement of this reminder could not be processed because this reminder has already been acknowledged on " & GetReminder().GetDecodedString("reminder_ack_time") & " by " & GetReminder().GetDecodedString("reminder_ack_by") & "."
                    Else
                        ' One timestamp is reused for the reminder's ack time and for the new
                        ' event's dates, so the two records match exactly.
                        Dim ackTime As DateTime = Now
                        ' The reminder is flagged Modified so the persister writes it as an
                        ' update.
                        GetReminder().State = RecordState.Modified
                        GetReminder().AddChild(New DateFieldValue(DataNode.QualifyWithHash("wf_sched_event", "reminder_ack_time"), ackTime))
                        ' The acknowledger is stored as "USER," followed by the session user id;
                        ' for example, user id 42 gives "USER,42".
                        GetReminder().SetValue("reminder_ack_by", "USER," & Session.Options.GetRawValue("user_id").ToString())
                        GetReminder().SetValue("reminder_status", "K")

                        ' A new schedule event records the acknowledgement. It is tied to the same
                        ' schedule through sched_id and carries the same acknowledger value.
                        Dim ackEvent As WorkflowScheduleEvent = New WorkflowScheduleEvent(Session.GetCurrentConnection())
                        ackEvent.SetValue("event_type_id", 4)
                        ackEvent.SetValue("sched_id", GetReminder().GetRawValue("sched_id"))
                        ackEvent.AddChild(New DateTimeValue(DataNode.QualifyWithHash("wf_sched_event", "event_date"), ackTime))
                        ackEvent.AddChild(New DateFieldValue(DataNode.QualifyWithHash("wf_sched_event", "actual_event_time"), ackTime))
                        ackEvent.SetValue("process_id", 0)
                        ackEvent.SetValue("reminder_ack_by", "USER," & Session.Options.GetRawValue("user_id").ToString())

                        Dim success As Boolean = False
                        ' Both records go through one persister, so one SaveChanges call writes
                        ' the reminder update and the new event together.
                        Dim persister As DataPersister = New DataPersister(Session.GetCurrentConnection(), True)
                        persister.AddEntry(GetReminder())
                        persister.AddEntry(ackEvent)
                        Dim results As ItemCollection = persister.SaveChanges()

                        ' success becomes True when any result reports Success, even if other
                        ' results report errors. Every error is kept for display.
                        For Each param As QueryParameters In results
                            Select Case param.Context
                                Case MessageKind.DatabaseError
                                    _errorMessages.Add("DATABASE ERROR:" & param.Key)
                                Case MessageKind.ValidationError
                                    _errorMessages.Add("VALIDATION ERROR:" & param.Label & ":" & param.Key)
                                Case MessageKind.Success
                                    success = True
                                    _acknowledgeState = FormState.Normal
                            End Select
                        Next

                        If success Then
                            _statusMessage = "The acknowledgement for this reminder has been accepted from " & GetReminder().GetDecodedString("reminder_ack_by") & " at " & GetReminder().GetDecodedString("reminder_ack_time")
                        Else
                            _statusMessage = "The acknowledgement for this reminder could not be accepted because the following errors occurred:"
                            _isAcknowledged = False
                        End If
                    End If
            End Select
        End If

        Dim dataTable As Table
        Dim row As TableRow
        Dim cell As TableCell

        dataTable = New Table()

        ' Detail rows are drawn only when the reminder is valid and accessible; otherwise the
        ' table holds just the status message.
        If showDetails Then
            row = New TableRow()
            dataTable.Rows.Add(row)

            cell = New TableCell()
            row.Cells.Add(cell)
            cell.ColumnSpan = 1
            cell.CssClass = "editfieldtitle"
            cell.Text = GetReminder().GetSchedule().GetSourceEntity().GetDescription() & " ID"

            cell = New TableCell()
            row.Cells.Add(cell)
            cell.ColumnSpan = 1
            cell.CssClass = "editnotallowedfieldvalue"
            cell.Text = GetReminder().GetSchedule().GetText("source_ref")

            row = New TableRow()
            dataTable.Rows.Add(row)

            cell = New TableCell()
            row.Cells.Add(cell)
            cell.ColumnSpan = 1
            cell.CssClass = "editfieldtitle"
            cell.Text = GetReminder().GetSchedule().GetSourceEntity().GetDescription()

            cell = New TableCell()
            row.Cells.Add(cell)
            cell.ColumnSpan = 1
            cell.CssClass = "editnotallowedfieldvalue"
            cell.Text = GetReminder().GetSchedule().GetSourceEntity().GetSourceTag()

            row = New TableRow()
            dataTable.Rows.Add(row)

            cell = New TableCell
            row.Cells.Add(cell)
            cell.ColumnSpan = 1
            cell.CssClass = "editfieldtitle"
            cell.Text = "Event"

            cell = New TableCell
            row.Cells.Add(cell)
            cell.ColumnSpan = 1
            cell.CssClass = "editnotallowedfieldvalue"
            cell.Text = GetReminder().GetSchedule().GetDecodedString("sched_type_id")

            row = New TableRow()
            dataTable.Rows.Add(row)

            cell = New TableCell
            row.Cells.Add(cell)
            cell.ColumnSpan = 1
            cell.CssClass = "editfieldtitle"
            cell.Text = "Event Date"

            cell = New TableCell
            row.Cells.Add(cell)
            cell.ColumnSpan = 1
            cell.CssClass = "editnotallowedfieldvalue"
            ' The raw event_date is converted with CDate and shown as a short date, so this row
            ' expects the value to be present.
            cell.Text = CDate(GetReminder().GetRawValue("event_date")).ToShortDateString

            ' The Message row is added only when the schedule has non-empty reminder_text.
            If GetReminder().GetSchedule().GetText("reminder_text") <> "" Then

                row = New TableRow
                dataTable.Rows.Add(row)

                cell = New TableCell
                row.Cells.Add(cell)
                cell.ColumnSpan = 1
                cell.CssClass = "editfieldtitle"
                cell.Text = "Message"

                cell = New TableCell
                row.Cells.Add(cell)
                cell.ColumnSpan = 1
                cell.CssClass = "editnotallowedfieldvalue"
                cell.Text = GetReminder().GetSchedule().GetDecodedString("reminder_text")

            End If
        End If

        Dim literal As Literal

        literal = New Literal()
        row = New TableRow()
        dataTable.Rows.Add(row)

        cell = New TableCell()
        row.Cells.Add(cell)
        cell.ColumnSpan = 2
        ' The status cell takes the error style when the save produced any error messages, and the
        ' help style otherwise.
        If _errorMessages.Count > 0 Then
            cell.CssClass = "editscreenmessages"
        Else
            cell.CssClass = "editfieldhelp"
        End If
        cell.Text = _statusMessage

        ' Errors are numbered from 1, one row each: a number cell followed by a message cell.
        Dim item As Integer = 0
        For Each message As String In _errorMessages
            item = item + 1
            row = New TableRow()
            dataTable.Rows.Add(row)
            cell = New TableCell()
            row.Cells.Add(cell)
            cell.CssClass = "editscreenmessages"
            cell.Text = item.ToString
            cell = New TableCell()
            row.Cells.Add(cell)
            cell.CssClass = "editscreenmessages"
            cell.Text = message
        Next

        ctl.Controls.Add(dataTable)

        ' The close/return button is offered only when this screen is nested. Its caption reads
        ' "Don't Acknowledge" while acknowledging is still possible.
        If IsNested() Then
            _commands.Add(New CommandButton(close, "return", closeDescription))
        End If

        tblctrl = New Table()
        ctl.Controls.Add(tblctrl)
        tblrow = New TableRow()
        tblctrl.Rows.Add(tblrow)
        ' All command buttons sit in one row, one cell each. Acknowledge, when present, comes
        ' before the close button because close is added last.
        For Each a As Object In _commands
            tblcell = New TableCell()
            tblrow.Cells.Add(tblcell)
            tblcell.Controls.Add(a)
        Next a

    End Sub

    ''' <summary>
    ''' Empty body; this screen does not react to events passed through this hook.
    ''' </summary>
    Protected Overrides Sub ProcessEvent(ByVal request As System.Web.HttpRequest, ByVal response As System.Web.HttpResponse, ByVal userId As String, ByVal action As String, ByVal ctl As String)
    End Sub

    ''' <summary>
    ''' The action is split on commas and the tokens are checked in order. The first "return" or
    ''' "acknowledge" token ends the scan, and other tokens are skipped; for example,
    ''' "x,acknowledge,return" only sets the confirm state.
    ''' </summary>
    Public Sub ProcessCommand(ByVal request As System.Web.HttpRequest, ByVal response As System.Web.HttpResponse, ByVal action As String, ByVal controlId As String)

        Dim PostBackInfo As String = action
        Dim tokens() As String = PostBackInfo.Split(",".ToCharArray)
        Dim item As String
        For Each item In tokens
            Select Case item
                Case "return"
                    ' When a parent screen exists, navigates back to it, then always redirects to
                    ' the default page for the current connection key.
                    If Not Me.Parent Is Nothing Then Me.NavigateBack()
                    response.Redirect("default.aspx?DB=" & Session.GetCurrentConnection().Key)
                    Exit For
                Case "acknowledge"
                    _acknowledgeState = FormState.ConfirmAcknowledge
                    Exit For
                Case Else

            End Select
        Next

    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "Reminder Acknowledgement Screen"
    End Function

    ''' <summary>
    ''' A reminder is valid only when the id is numeric and a matching event record loads; the
    ''' numeric check comes first so GetReminder's CInt never sees non-numeric text.
    ''' </summary>
    Private Function IsValidReminder(ByVal id As String) As Boolean
        Dim result As Boolean = False
        If IsNumeric(id) Then
            If GetReminder() IsNot Nothing Then
                result = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Access is denied when no record loads, or when the session options reject select access to
    ''' the source entity behind the reminder's schedule.
    ''' </summary>
    Private Function IsAccessDenied(ByVal id As Integer) As Boolean
        Dim result As Boolean
        If GetReminder() Is Nothing Then
            result = True
        Else
            Dim schedule As ScheduleEntity = GetReminder().GetSchedule()
            Dim source As WorkflowSource = schedule.GetSourceEntity()
            result = Not Session.Options.CheckSelect(source)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Loads lazily through a schedule-event query filtered by event id and keeps only the first
    ''' row. Every later call returns the cached record, even if that record is Nothing.
    ''' </summary>
    Private Function GetReminder() As WorkflowScheduleEvent
        If Not _recordLoaded Then
            Dim connection As DbConnectionSettings = Session.GetCurrentConnection()
            Dim listName As String = EntityList.QualifyListName("AcknowledgeEvent")
            Dim query As ScheduleEventQuery = New ScheduleEventQuery(connection, listName, CInt(_reminderId), ScheduleEventQuery.FilterField.EventId)
            query.Load()
            For Each entry As WorkflowScheduleEvent2 In query
                _cachedRecord = CType(entry.GetRecord(), WorkflowScheduleEvent)
                Exit For
            Next
            _recordLoaded = True
        End If
        Return _cachedRecord
    End Function

    ''' <summary>
    ''' This screen turns off the base screen's connection reset option and its screen counter
    ''' display and validation.
    ''' </summary>
    Protected Overrides Function ShouldShowConnectionReset() As Boolean
        Return False
    End Function

    Protected Overrides Function ValidatesScreenCounter() As Boolean
        Return False
    End Function

    Protected Overrides Function ShowScreenCounter() As Boolean
        Return False
    End Function

End Class

''' <summary>
''' Rule that blocks a delete when the record's editing-user business units list exists but is
''' empty; Values(0) holds that list's qualified name.
''' </summary>
Friend NotInheritable Class BusinessUnitRule
    Inherits SqlEntityBase

    Public Sub New(ByVal node As DataNode)
        MyBase.New(node)
        Values = New ArrayList
        Values.Add(EntityList.QualifyListName("EditingUserBusinessUnits"))
    End Sub

    Public Overrides Function GetDeleteMessage() As String
        Return "At least one accessible business unit must be selected"
    End Function

    ''' <summary>
    ''' Returns True when the record has no such list value or the list has entries. On failure it
    ''' passes the item collection to AddEntry before returning False; GetDeleteMessage supplies the
    ''' text for that case.
    ''' </summary>
    Public Overrides Function CanDelete(ByVal r As DataNode, ByVal x As ItemCollection, ByVal c As System.Data.OleDb.OleDbConnection, _
                                               ByVal t As System.Data.OleDb.OleDbTransaction) As Boolean
        Dim inputIsValid As Boolean = True
        If r.HasValue(Values(0).ToString) Then
            Dim cbu As EntityList = CType(r.GetItemValue(Values(0).ToString), EntityList)
            inputIsValid = cbu.Count > 0
        End If
        If Not inputIsValid Then AddEntry(x)
        Return inputIsValid
    End Function

End Class

''' <summary>
''' Report recordset over contract records. Rows are fixed when the object is built, and the report
''' engine moves a cursor over them and asks for field values by index.
''' </summary>
Friend NotInheritable Class ContractRecordset
    Implements C1.C1Report.IC1ReportRecordset

    ''' <summary>
    ''' Matches fieldTypes index by index; GetFieldValue picks a value by looking up the name at the
    ''' requested index.
    ''' </summary>
    Private fieldNames() As String = {"ContractId", "Title", "BusinessUnit", "ContractType", _
                                      "ContractStatus", "OtherPartyName", "StartDate", "Summary", _
                                      "CustomNumericValue", "CustomTextValue", "MasterContractDescription"}

    Private fieldTypes() As System.Type = {GetType(Integer), GetType(String), GetType(String), GetType(String), _
                                           GetType(String), GetType(String), GetType(Date), GetType(String), _
                                           GetType(Decimal), GetType(String), GetType(String)}
    ''' <summary>
    ''' Cursor over data. It starts at -1, before any row, until MoveFirst or SetBookmark places it.
    ''' </summary>
    Private position As Integer = -1
    Private data() As DataNode
    ''' <summary>
    ''' Number of filled slots in data, and the EOF position.
    ''' </summary>
    Private count As Integer = 0

    ' public access to the the current Numeric and Text field to print
    ' in the report.
    Public _customNumericFieldId As Integer? = Nothing
    Public _customTextFieldId As Integer? = Nothing
    ''' <summary>
    ''' Used only for the CustomTextValue column, and only when _customTextFieldId is Nothing; it
    ''' picks which schedule's next event date fills that column.
    ''' </summary>
    Public _scheduleId As Integer? = Nothing

    Public Sub New(ByVal views As EntityList)
        MyBase.New()
        Sort(views, Nothing)
    End Sub

    Public Sub New(ByVal views As EntityList, ByVal comparer As IComparer)
        MyBase.New()
        Sort(views, comparer)
    End Sub

    Private Sub Sort(ByVal views As EntityList, ByVal comparer As IComparer)

        ' ReDim makes views.Count + 1 slots (for example, 3 views give indexes 0 to 3); count, not
        ' the array length, marks how many are filled.
        ReDim data(views.Count)

        ' if no comparer then just get the list as is
        If comparer Is Nothing Then
            For Each c As DataFieldBase In views
                Me.data(count) = c.GetRecord
                count += 1
            Next
        Else
            ' else get it as is but then sort it
            For Each c As DataFieldBase In views.GetSortedWith(comparer)
                Me.data(count) = c.GetRecord
                count += 1
            Next
        End If


    End Sub

    ' This is C1.C1Report.IC1ReportRecordset
    Public Sub ApplyFilter(ByVal filterExpression As String) Implements C1.C1Report.IC1ReportRecordset.ApplyFilter
    End Sub

    Public Sub ApplySort(ByVal sortExpression As String) Implements C1.C1Report.IC1ReportRecordset.ApplySort
    End Sub

    ' Determines whether current position is beginning of file.
    Public Function BOF() As Boolean Implements C1.C1Report.IC1ReportRecordset.BOF
        Return (position = 0)
    End Function

    ' Determines whether current position is end of file.
    Public Function EOF() As Boolean Implements C1.C1Report.IC1ReportRecordset.EOF
        ' EOF is one past the last row; with 3 records, rows are 0 to 2 and EOF is true at
        ' position 3.
        Return (position = count)
    End Function

    Public Function GetBookmark() As Integer Implements C1.C1Report.IC1ReportRecordset.GetBookmark
        Return position
    End Function

    Public Function GetFieldNames() As String() Implements C1.C1Report.IC1ReportRecordset.GetFieldNames
        Return fieldNames
    End Function

    Public Function GetFieldTypes() As System.Type() Implements C1.C1Report.IC1ReportRecordset.GetFieldTypes
        Return fieldTypes
    End Function

    ''' <summary>
    ''' Reads from data(position), so the cursor must be on a filled row (0 to count - 1) before
    ''' this is called.
    ''' </summary>
    Public Function GetFieldValue(ByVal idx As Integer) As Object Implements C1.C1Report.IC1ReportRecordset.GetFieldValue
        Select Case fieldNames(idx)
            Case "ContractId"
                Return data(position).GetRawValue("contract_id")
            Case "StartDate"
                ' The start date is read through a qualified virtual field name, and Nothing is
                ' returned when the contract has no start date.
                Dim dateField As String = DataNode.QualifyVirtual("cm_contract", "start_date")
                If (data(position).HasValue(dateField)) Then
                    Return data(position).GetItemValue(dateField)
                Else
                    Return Nothing
                End If
            Case Else
                If fieldNames(idx) = "Title" Then
                    Return data(position).GetText("title")
                ElseIf fieldNames(idx) = "BusinessUnit" Then
                    Return data(position).GetDecodedString("bus_unit_id")
                ElseIf fieldNames(idx) = "ContractType" Then
                    Return data(position).GetDecodedString("contract_type_id")
                ElseIf fieldNames(idx) = "ContractStatus" Then
                    Return data(position).GetDecodedString("status_type_id")
                ElseIf fieldNames(idx) = "OtherPartyName" Then
                    Return data(position).GetDecodedString("other_party_id")
                ElseIf fieldNames(idx) = "Summary" Then
                    ' A missing summary is returned as an empty string instead of Nothing.
                    If data(position).HasNamedValue("summary") Then
                        Return data(position).GetRawValue("summary")
                    Else
                        Return ""
                    End If
                ElseIf fieldNames(idx) = "CustomNumericValue" Then
                    ' The numeric value comes from the contract's text-field list entry keyed by
                    ' _customNumericFieldId. Nothing is returned when no id is set, no entry
                    ' matches, or the entry has no numeric value.
                    If _customNumericFieldId IsNot Nothing Then
                        Dim rs1 As EntityList = CType(data(position).GetItemValue(EntityList.QualifyListName("ContractTextFields")), EntityList)
                        Dim r1 As DataFieldBase = rs1.GetByKey(_customNumericFieldId.Value.ToString)
                        If (r1 Is Nothing) Then Return Nothing
                        If r1.GetRecord.HasNamedValue("numeric_value") Then
                            Return r1.GetRecord.GetRawValue("numeric_value")
                        End If
                        Return Nothing
                    Else
                        Return Nothing
                    End If
                ElseIf fieldNames(idx) = "CustomTextValue" Then
                    ' Prefers the entry's text_value; if that is absent, it falls back to the
                    ' decoded drop-down item, and returns Nothing when neither exists.
                    If _customTextFieldId IsNot Nothing Then
                        Dim rs1 As EntityList = CType(data(position).GetItemValue(EntityList.QualifyListName("ContractTextFields")), EntityList)
                        Dim r1 As DataFieldBase = rs1.GetByKey(_customTextFieldId.Value.ToString)
                        If (r1 Is Nothing) Then Return Nothing
                        If r1.GetRecord.HasNamedValue("text_value") Then
                            Return r1.GetRecord.GetRawValue("text_value")
                        End If
                        If r1.GetRecord.HasNamedValue("drop_down_item_id") Then
                            Return r1.GetRecord.GetDecodedString("drop_down_item_id")
                        End If
                        Return Nothing
                    ElseIf _scheduleId IsNot Nothing Then
                        Dim ss1 As WorkflowSchedule = CType(data(position).GetItemValue(EntityList.QualifyListName("ContractSchedules")), WorkflowSchedule)
                        Dim s1 As ScheduleRecord = CType(ss1.GetByKey(_scheduleId.Value.ToString), ScheduleRecord)
                        Dim scheduleData As String = Nothing
                        If s1 IsNot Nothing Then
                            Dim schedule As ScheduleEntity = CType(s1.GetRecord, ScheduleEntity)
                            If (schedule.HasNamedValue("next_event_date")) Then
                                scheduleData = schedule.GetDecodedString("next_event_date")
                            End If
                        End If
                        Return scheduleData
                    Else
                        Return Nothing
                    End If
                ElseIf fieldNames(idx) = "MasterContractDescription" Then
                    ' Formatted as id, " - ", then the master contract's source tag; for example,
                    ' id 12 with tag "Supply" gives "12 - Supply".
                    If Me.data(position).HasNamedValue("master_contract_id") Then
                        Dim masterContractId As Integer = CInt(Me.data(position).GetRawValue("master_contract_id"))
                        Dim masterContracts As EntityList = CType(Me.data(position).GetItemValue(EntityList.QualifyListName("MasterContracts")), EntityList)
                        If masterContracts.ContainsKey(masterContractId.ToString) Then
                            Dim masterContractDescription As String = masterContracts.GetByKey(masterContractId.ToString).GetRecord.GetSourceTag()
                            Return masterContractId.ToString + " - " + masterContractDescription
                        Else
                            ' Some contract has an id for a MasterContract that no longer exists!
                            Return Me.data(position).HasNamedValue("master_contract_id")
                        End If
                    Else
                        Return ""
                    End If
                Else
                    Return ""
                End If
        End Select

    End Function

    ''' <summary>
    ''' Move methods only change the cursor; they do no bounds checks, and EOF and BOF read the
    ''' position directly.
    ''' </summary>
    Public Sub MoveFirst() Implements C1.C1Report.IC1ReportRecordset.MoveFirst
        position = 0
    End Sub

    Public Sub MoveLast() Implements C1.C1Report.IC1ReportRecordset.MoveLast
        ' With an empty list this gives -1.
        position = count - 1
    End Sub

    Public Sub MoveNext() Implements C1.C1Report.IC1ReportRecordset.MoveNext
        position += 1
    End Sub

    Public Sub MovePrevious() Implements C1.C1Report.IC1ReportRecordset.MovePrevious
        position -= 1
    End Sub

    ''' <summary>
    ''' Bookmarks are plain row indexes, the same values GetBookmark returns.
    ''' </summary>
    Public Sub SetBookmark(ByVal bookmark As Integer) Implements C1.C1Report.IC1ReportRecordset.SetBookmark
        position = bookmark
    End Sub

End Class
