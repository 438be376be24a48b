' Turns stored codes into display text and validates numeric fields for contract workflow records,
' and sends scheduled reminder e-mails. Several small classes each override one or two hooks of a
' lookup, rule or cached-field base to resolve a value from a query or from other columns of the
' row. WorkflowScheduleEvent is the central record: its constructors flag the "wf_schedule" item,
' OnFlagProcessed loads the parent schedule into it, and SendReminder then reads that schedule and
' its source entity. SendReminder decides the reminder status and due date, picks a recipient, and
' mails it with SmtpClient. When no recipient is found or sending fails, it rewrites event_type_id
' and reminder_status instead of raising.
Option Strict On
Option Explicit On

Imports System.Data.OleDb

Friend NotInheritable Class SchedTypeResolver
    Inherits CachedLookup

    Public Sub New(ByVal key As String, ByVal lookupKey As String)
        MyBase.New(DataNode.QualifyWithHash(key, lookupKey), True)
    End Sub

    ''' <summary>
    ''' Reads the wf_sched_type row whose sched_type_id equals val, and returns that schedule type's
    ''' source name. It returns an empty string when no row matches. CInt requires val to convert to
    ''' an integer.
    ''' </summary>
    Protected Overrides Function ResolveValue(ByVal val As Object, ByVal db As DataNode) As String
        Dim ads As New QueryBuilder(db.Owner)
        Dim myReader As IDataReader = ads.ReadByNumber("wf_sched_type", "sched_type_id", CInt(val))
        Dim key As String = ""
        If myReader.Read Then
            Dim sr As New ScheduleType(db.Owner, myReader)
            key = sr.GetSourceName()
        End If
        ' The reader is closed on both the found and not-found paths before the key is returned.
        myReader.Close()
        Return key
    End Function
End Class

''' <summary>
''' Fails a delete check when the watched field holds text that does not parse as a decimal. For
''' example "12a" adds an entry, while a field that HasValue reports as empty passes untouched.
''' </summary>
Friend NotInheritable Class NumericValueRule
    '--- Class to generate business logic errors based upon properties of the object rather than database values

    Inherits SqlEntityBase

    '--- Message constant for validating a number
    Public _messageFormat As String = "'{0}' must be a valid number"

    '--- Optional name used to look up the display name of the field
    Public _displayNameKey As String = Nothing

    ''' <summary>
    ''' Values holds exactly one element, the watched field name, which CanDelete reads back as
    ''' Values(0).
    ''' </summary>
    Public Sub New(ByVal detector As DataNode, ByVal dataFieldName As String)
        MyBase.New(detector)
        '--- Setup our message to specify the field being watched
        Values = New ArrayList(1)
        Values.Add(dataFieldName)
    End Sub

    ''' <summary>
    ''' Starts as True and flips to False only when a present value fails ParseNullableDecimal.
    ''' AddEntry puts this rule into c so its message can be reported.
    ''' </summary>
    Public Overrides Function CanDelete(ByVal bo As DataNode, ByVal c As ItemCollection, ByVal conn As OleDbConnection, ByVal tran As OleDbTransaction) As Boolean
        Dim res As Boolean = True

        If bo.HasValue(Values(0).ToString) Then
            If Not bo.ParseNullableDecimal(Values(0).ToString).HasValue Then
                res = False
                AddEntry(c)
            End If
        End If

        '--- Finished
        Return res
    End Function

    ''' <summary>
    ''' With no display key the message names the context's source tag. Otherwise the key is
    ''' resolved through Context.ResolveName, giving for example "'Amount' must be a valid number".
    ''' </summary>
    Public Overrides Function GetDeleteMessage() As String
        If _displayNameKey Is Nothing Then
            Return String.Format(_messageFormat, Context.GetSourceTag())
        Else
            Return String.Format(_messageFormat, Context.ResolveName(_displayNameKey))
        End If
    End Function

End Class

Friend NotInheritable Class ContractStatusType
    Inherits CriteriaLookup

    ''' <summary>
    ''' Binds the virtual system_status_code column to the hashed status_type_id column. The code
    ''' comes from cm_status_type, matching status_type_id and returning system_code.
    ''' </summary>
    Public Sub New()
        MyBase.New(DataNode.QualifyVirtual("cm_contract", "system_status_code"), DataNode.QualifyWithHash("cm_contract", "status_type_id"), "cm_status_type", "status_type_id", "system_code")
    End Sub

End Class

Friend NotInheritable Class WorkflowScheduleEvent
    Inherits DataNode
    '--- A scheduled workflow event that can send reminders

    Public Sub New(ByVal pi As DbConnectionSettings)
        ' A new record starts in the NewRecord state. It still flags the schedule item and
        ' registers itself as child under event_id, so new and loaded events follow the same
        ' lookup path.
        MyBase.New(pi)
        State = RecordState.NewRecord
        FlagName(DataNode.QualifyName("wf_schedule"))
        RegisterChild(DataNode.QualifyWithHash("wf_sched_event", "event_id"), Me)
    End Sub

    Public Sub New(ByVal pi As DbConnectionSettings, ByVal dr As IDataReader)
        MyBase.New(pi)
        ' State is set to Existing before LoadFromReader copies the columns from dr. The same flag
        ' and child registration as the new-record constructor follow.
        State = RecordState.Existing
        '--- Create from data record
        LoadFromReader(dr)
        FlagName(DataNode.QualifyName("wf_schedule"))
        RegisterChild(DataNode.QualifyWithHash("wf_sched_event", "event_id"), Me)
    End Sub

    '--- Naming aliases
    Public Overrides Function GetKind() As String
        Return "Event"
    End Function

    Protected Overrides Function GetItemName() As String
        Return "wf_sched_event"
    End Function

    Public Overrides Function GetSourceTag() As String
        ' The source tag is the decoded event_type_id, which the EventTypeResolver registered in
        ' OnItemAdded turns into a type name.
        Return GetDecodedString("event_type_id")
    End Function

    Public Overrides Function GetPathParts() As String()
        ' The record's path has a single key part, event_id.
        Dim res(0) As String
        res(0) = "event_id"
        Return res
    End Function

    Public Overrides Function GetPathSegments() As String()
        ' Dim res(-1) creates a zero-length array, so this record contributes no path segments.
        Dim res(-1) As String
        Return res
    End Function

    Public Overrides Sub OnFlagProcessed(ByVal name As String)
        Dim schedules As WorkflowSchedule
        Dim sr As ScheduleRecord
        Dim processed As String = name

        ' Reacts only to the schedule flag set in the constructors. It loads the WorkflowSchedule
        ' list for this event's sched_id and stores the first record found under the flag name. If
        ' the list is empty the item stays unset, and GetSchedule and SendReminder then get
        ' Nothing.
        If processed = DataNode.QualifyName("wf_schedule") Then
            schedules = New WorkflowSchedule(Owner, EntityList.QualifyListName("EventSchedule"), CInt(GetRawValue("sched_id")))
            schedules.Load()
            For Each sr In schedules
                SetItemValue(name, sr.GetRecord())
                Exit For
            Next
        End If
    End Sub

    Public Overrides Sub OnInitialized()
        ' Attaches a key allocator for event_id when the record is initialised, so new events get
        ' a unique id.
        AddListEntry(New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("wf_sched_event", "event_id")))
    End Sub

    Public Function GetSchedule() As ScheduleEntity
        Return CType(GetItemValue(DataNode.QualifyName("wf_schedule")), ScheduleEntity)
    End Function

    Public Overrides Sub OnItemAdded()
        ' Registers recipient resolvers for the three person columns and a type-name resolver for
        ' event_type_id, so their raw ids show as readable text.
        Me.RegisterDefinition(New RecipientField("wf_sched_event", "reminder_sent_to"))
        Me.RegisterDefinition(New RecipientField("wf_sched_event", "reminder_ack_by"))
        Me.RegisterDefinition(New RecipientField("wf_sched_event", "escalated_to"))
        RegisterDefinition(New EventTypeResolver("wf_sched_event", "event_type_id"))
    End Sub

    Public Overrides Sub OnSaved()
        ' After a save, the two virtual columns are reset to fresh builder objects.
        Me.SetItemValue(DataNode.QualifyVirtual("wf_sched_event", "reminder_info"), New ReminderEventBuilder)
        Me.SetItemValue(DataNode.QualifyVirtual("wf_sched_event", "source_ref"), New SourceRefColumn)
    End Sub

    ''' <summary>
    ''' Requires the schedule item to be loaded first through OnFlagProcessed, because
    ''' sc.GetSourceEntity is called on it directly. The source entity is registered with this event
    ''' and attached to the access rules before any lookups, because the recipient, address and body
    ''' lookups below all go through su.
    ''' </summary>
    Public Sub SendReminder(ByVal trigger As FormItem, ByVal process As AccessRules)
        Dim event_id As String
        Dim reminderOK As Boolean
        Dim processId As Integer
        Dim sendTo As String
        Dim sc As ScheduleEntity
        Dim su As WorkflowSource
        Dim timeToRepeat As DateTime

        '--- Detect Reminder events
        reminderOK = trigger = FormItem.Failed Or trigger = FormItem.RemindDone

        sc = CType(Me.GetItemValue(DataNode.QualifyName("wf_schedule")), ScheduleEntity)
        su = sc.GetSourceEntity()
        su.Register(Me)
        su.Attach(process)
        processId = CInt(GetRawValue("process_id"))
        ' event_id here is only a label built from process_id and the event number. It tags every
        ' log entry written below.
        event_id = ReminderProcessor.BuildProcessLabel(processId, "EVENT " & GetRawValue("event_id").ToString)

        '--- Setup escalation level to 0 if not yet set
        If Not HasNamedValue("escalation_level") Then
            SetValue("escalation_level", 0)
        End If

        ' Reminders stop, with status "S", when the schedule is a plain "R" type, when
        ' escalation_level has reached the number of levels su reports, or when the trigger is
        ' RemindDone, EscalateDone or Failed. Example: with 3 levels, level 0 and a Remind
        ' trigger, the else branch runs.
        If (sc.GetRawValue("reminder_type").ToString = "R" Or su.GetCount() <= CInt(GetRawValue("escalation_level")) Or trigger = FormItem.RemindDone Or trigger = FormItem.EscalateDone Or trigger = FormItem.Failed) Then
            '--- No more reminders for this event
            SetValue("reminder_status", "S")
        Else
            ' Remind waits 7 days for acknowledgement. Every other trigger reaching this branch
            ' waits 2 days.
            If trigger = FormItem.Remind Then
                '--- Set the timeout for acknowledgement to 7 days
                timeToRepeat = CDate(GetRawValue("actual_event_time")).AddDays(7)
            Else
                '--- Escalating, so set the timeout to 2 days
                timeToRepeat = CDate(GetRawValue("actual_event_time")).AddDays(2)
            End If
            ' DateSerial drops the time of day, so an event at 14:30 gets an acknowledgement due
            ' at midnight of the target day.
            SetValue("reminder_status", "A")
            '--- Need to lose the time component here
            SetValue("reminder_ack_due", DateSerial(timeToRepeat.Year, timeToRepeat.Month, timeToRepeat.Day))
        End If

        ' The recipient key comes from one of three places. Completion triggers go to the
        ' schedule's secondary role and "R" schedules go to reminder_ref. Otherwise the role is
        ' the one matching the current escalation_level.
        If trigger = FormItem.RemindDone Or trigger = FormItem.EscalateDone Then
            sendTo = sc.GetRawValue("secondary_role_ref").ToString
        ElseIf sc.GetRawValue("reminder_type").ToString = "R" Then
            sendTo = sc.GetRawValue("reminder_ref").ToString
        Else
            sendTo = sc.GetSourceEntity().GetNameForId(CInt(GetRawValue("escalation_level")))
        End If
        ' LookupLabel may throw for an unassigned role. The catch logs the error and blanks
        ' sendTo, which sends control into the no-recipient branch below, so reminder_sent_to
        ' stays unchanged.
        Try
            SetValue("reminder_sent_to", su.LookupLabel(sendTo))
        Catch ex As Exception
            ' Type 7 events are logged with the contact wording and all others with the user
            ' wording.
            If CInt(GetRawValue("event_type_id")) = 7 Then
                ApplicationLogEntry.LogException("No contact assigned to role", Nothing, event_id, Owner)
            Else
                ApplicationLogEntry.LogException("No user assigned to role", Nothing, event_id, Owner)
            End If

            sendTo = ""
        End Try

        ' With no recipient, the event is rewritten rather than mailed. Type 2 becomes 5 and type
        ' 7 becomes 8, both with the status cleared. Any other type becomes 6 with status "X".
        If sendTo = "" Then
            '--- No target user found to send email to. Log an audit event and change the failure event to the audit event
            If CInt(GetRawValue("event_type_id")) = 2 Then
                '--- Event is a failed reminder notice, so just convert to an audit event
                SetValue("event_type_id", 5)
                ApplicationLogEntry.LogException("Contract system failed to send a reminder because no role was specified", Nothing, event_id, Owner)
                SetValue("reminder_status", Nothing)
            ElseIf CInt(GetRawValue("event_type_id")) = 7 Then
                '--- Event is a failed courtesy note, so just convert to an audit event
                SetValue("event_type_id", 8)
                ApplicationLogEntry.LogException("Contract system failed to send a courtesy note because no role was specified", Nothing, event_id, Owner)
                SetValue("reminder_status", Nothing)
            Else
                '--- Event is a failed escalate, so change it to a failed reminder
                SetValue("event_type_id", 6)
                ApplicationLogEntry.LogException("Contract system failed to escalate an email because no higher role was specified", Nothing, event_id, Owner)
                SetValue("reminder_status", "X")
            End If
        ElseIf reminderOK And Not su.HasKey(sendTo) Then
            ' When the trigger was Failed or RemindDone and su has no entry for the recipient key,
            ' the event becomes type 9 and no mail is sent.
            SetValue("event_type_id", 9)
        Else
            '--- Send email - wrapped in a try statement so we can recover if the system chokes
            Dim c As New WorkflowPreferences(Owner)
            ' The server name is read before the Try so the catch can include it in the log
            ' message.
            Dim mailServer As String = c.GetSmtpServer()
            Dim sendAsHtml As Boolean

            Try

                ' A format flag of "H" sends HTML. Body and subject are both built from the same
                ' flag and trigger.
                sendAsHtml = su.LookupAlternate(sendTo) = "H"
                Dim addresses As String = su.LookupValue(sendTo)
                Dim ema As String = su.ResolveDefaultValue()

                '--- New code to send email
                Using m As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage
                    m.From = New System.Net.Mail.MailAddress(ema)

                    ' Addresses are comma-separated: the first goes to To and the rest to CC. For
                    ' example "a@x,b@x,c@x" gives To a@x and CC b@x and c@x.
                    Dim toEmail() As String = addresses.Split(",".ToCharArray)
                    m.To.Add(toEmail(0))
                    For ix As Integer = 1 To toEmail.Length - 1
                        m.CC.Add(toEmail(ix))
                    Next

                    m.IsBodyHtml = sendAsHtml
                    m.Body = su.GetFormattedValue(sendAsHtml, trigger)
                    m.Subject = su.GetFormattedValueAlt(sendAsHtml, trigger)

                    ' Credentials are applied to the client before Send. Both Using blocks dispose
                    ' the message and client whether or not sending succeeds.
                    Using email As New System.Net.Mail.SmtpClient(mailServer)
                        c.ApplySmtpCredentials(email)
                        email.Send(m)
                    End Using
                End Using

            Catch ex As Exception
                ' Any exception from the lookups, address parsing or sending ends here. Type 2
                ' becomes 5, 3 becomes 6 and 7 becomes 8, and other types keep their value.
                If CInt(GetRawValue("event_type_id")) = 2 Then
                    '--- Can't send a reminder because the email could not be posted
                    SetValue("event_type_id", 5)
                ElseIf CInt(GetRawValue("event_type_id")) = 3 Then
                    '--- Can't escalate because the email could not be posted
                    SetValue("event_type_id", 6)
                ElseIf CInt(GetRawValue("event_type_id")) = 7 Then
                    '--- Can't send a courtesy note because the email could not be posted
                    SetValue("event_type_id", 8)
                End If
                ' The status is cleared for every failure type, not just the three that are
                ' renamed.
                SetValue("reminder_status", Nothing)

                '--- Log the event
                ApplicationLogEntry.LogException("Contract Manager failed to post email to the server '" & mailServer & "'", ex, event_id, Owner)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only the actual and acknowledgement time columns map to "DMPropertyTimestamp". Every other
    ''' field gets an empty string.
    ''' </summary>
    Public Overrides Function MapFieldType(ByVal dependent As String) As String
        Dim field As String = dependent
        If field = DataNode.QualifyWithHash("wf_sched_event", "actual_event_time") Then
            Return "DMPropertyTimestamp"
        ElseIf field = DataNode.QualifyWithHash("wf_sched_event", "reminder_ack_time") Then
            Return "DMPropertyTimestamp"
        Else
            Return ""
        End If
    End Function

End Class

Friend NotInheritable Class ContractRoleList
    Inherits CachedFieldBase
    '--- Special fetch method to return the roles linked to a contract

    Public Sub New()
        MyBase.New(EntityList.QualifyListName("ContractRoles"), False)
    End Sub

    ''' <summary>
    ''' The cache key includes the contract id, so contract 42 caches under "ContractRoles42" and
    ''' contracts never share a role list.
    ''' </summary>
    Protected Overrides Function GetCacheKey(ByVal source As DataNode) As String
        '--- Key the list by the contract it belongs to
        Return "ContractRoles" & source.GetText("contract_id")
    End Function

    Protected Overrides Function CreateField(ByVal source As DataNode) As EntityField
        '--- Special fetch method to return the many linked roles to this contract
        Dim dq As New XmlListEntity(source.Owner, EntityList.QualifyListName("ContractRoles"), "cm_contract_role")

        ' The loaded roles are keyed by role_type_id. The query is limited to rows whose
        ' contract_id equals the source contract's id.
        dq.SetListKeyNamespace(DataNode.QualifyWithHash("cm_contract_role", "role_type_id"))
        dq.GetItemKind().AddCondition("contract_id", CompareOperator.Equals, New XmlFieldValue("dummy", CInt(source.GetRawValue("contract_id"))))

        dq.Load()

        ' Each role record gets five resolvers for the target's name, e-mail address, e-mail
        ' format, key and reminders-allowed flag, so those values can be looked up per role.
        For Each item As DataFieldBase In dq

            item.GetRecord().AddChild(New RoleTargetResolver(DataNode.QualifyVirtual("workflow_target", "target_name")))
            item.GetRecord().AddChild(New RoleTargetResolver(DataNode.QualifyVirtual("workflow_target", "email_address")))
            item.GetRecord().AddChild(New RoleTargetResolver(DataNode.QualifyVirtual("workflow_target", "email_format")))
            item.GetRecord().AddChild(New RoleTargetResolver(DataNode.QualifyVirtual("workflow_target", "target_key")))
            item.GetRecord().AddChild(New RoleTargetResolver(DataNode.QualifyVirtual("workflow_target", "reminders_allowed")))

        Next
        ' Wraps the loaded list as a property under this field's name for the cache to hold.
        Return New XmlBackedProperty(FieldName, dq)
    End Function

End Class

Friend NotInheritable Class ScheduleEndOn
    Inherits CachedLookup

    Public Sub New()
        MyBase.New(DataNode.QualifyWithHash("wf_schedule", "end_on_ref"))
    End Sub

    ''' <summary>
    ''' Builds a phrase from end_on_type and end_on_ref, starting from "No end date specified" for
    ''' unknown types.
    ''' </summary>
    Protected Overrides Function ResolveValue(ByVal val As Object, ByVal db As DataNode) As String
        Dim res As String
        Dim bits() As String
        Dim period As Integer
        Dim interval As String

        res = "No end date specified"

        Dim intervalType As String = db.GetText("end_on_type").ToString
        Select Case intervalType
            Case "D"
                '--- Specified date
                Dim dt As String = GetDateParameter(db.GetText("end_on_ref"))
                ' Type "D" needs an eight-digit reference, split 4/2/2 into year, month and day.
                ' Any other length keeps the default text.
                If dt.Length = 8 Then res = "Ending on " & New Date(Convert.ToInt32(dt.Substring(0, 4)), Convert.ToInt32(dt.Substring(4, 2)), Convert.ToInt32(dt.Substring(6, 2))).ToShortDateString
            Case "P"
                '--- Specified period
                res = "after an unspecified period"
                ' Type "P" expects exactly three comma-separated parts, "PERIOD", a number and a
                ' unit. "PERIOD,3,W" gives "after 3 weeks" and "PERIOD,1,M" gives "after 1 month".
                ' An unknown unit or a malformed reference gives the unspecified-period text.
                bits = db.GetText("end_on_ref").ToString.Split(",".ToCharArray)
                If bits.Length = 3 Then
                    If bits(0) = "PERIOD" And IsNumeric(bits(1)) Then
                        '--- Setup for every X days
                        period = Convert.ToInt32(bits(1))
                        interval = bits(2)
                        res = "after " & period.ToString
                        Select Case interval
                            Case "D" : res &= " day"
                            Case "W" : res &= " week"
                            Case "M" : res &= " month"
                            Case "Y" : res &= " year"
                            Case Else : res = "after an unspecified period"
                        End Select
                        ' The plural "s" is added only for counts other than one and only when a
                        ' known unit was matched.
                        If period <> 1 And res <> "after an unspecified period" Then
                            res &= "s"
                        End If
                    End If
                End If
            Case "N"
                '--- Specified repeats
                If IsNumeric(db.GetText("end_on_ref")) Then
                    res = "after " & db.GetText("end_on_ref") & " occurence"
                    If Convert.ToInt32(db.GetText("end_on_ref")) > 1 Then res &= "s"
                Else
                    res = "after an unspecified number of repeats"
                End If
            Case "C"
                '--- Specified closed
                res = "after the contract record is closed"
        End Select
        Return res
    End Function

    ''' <summary>
    ''' When the tens digit is 1 the suffix is always "th", giving 11th, 12th and 113th. Otherwise
    ''' the last digit picks st, nd or rd, or th for the rest, as in 21st, 42nd and 103rd.
    ''' </summary>
    Protected Function GetOrdinalSuffix(ByVal number As Integer) As String
        Dim lastDigit As String
        Dim res As String
        Dim txt As String
        Dim numstr As String = number.ToString
        txt = ""
        lastDigit = ""

        '--- Calculate the last character
        If Len(numstr) > 0 Then
            lastDigit = Right(numstr, 1)
        End If

        '--- Calculate the 2nd last character
        If Len(numstr) > 1 Then
            txt = Left(Right(numstr, 2), 1)
        End If

        '--- Evaluate the suffix to put on the string
        If txt = "1" Then
            res = numstr & "th"
        Else
            Select Case lastDigit
                Case "1"
                    res = numstr & "st"
                Case "2"
                    res = numstr & "nd"
                Case "3"
                    res = numstr & "rd"
                Case Else
                    res = numstr & "th"
            End Select
        End If
        Return res
    End Function

    ''' <summary>
    ''' The key combines type and reference, such as "P:PERIOD,3,W", and ignores val, so rows with
    ''' equal end settings share one cached phrase.
    ''' </summary>
    Protected Overrides Function BuildCacheKey(ByVal val As Object, ByVal db As DataNode) As String
        Dim res As String
        res = db.GetText("end_on_type") & ":" & db.GetText("end_on_ref")
        Return res
    End Function

    ''' <summary>
    ''' Returns the parameter unchanged only when it is eight characters long and numeric. Otherwise
    ''' it returns an empty string, which fails the length check in ResolveValue.
    ''' </summary>
    Private Function GetDateParameter(ByVal parameter As String) As String
        '--- Check if it is in the form YYYYMMDD
        Dim paramValue As String = ""

        If parameter.Length = 8 Then
            If IsNumeric(parameter) Then paramValue = parameter
        End If
        Return paramValue
    End Function

End Class
