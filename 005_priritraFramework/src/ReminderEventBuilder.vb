''' <summary>
''' Builds a text field that describes a scheduled event's reminder outcome, for the virtual
''' reminder_info field of wf_sched_event. CreateField branches first on reminder_status when the
''' node has one, and within some statuses also on event_type_id. A node without a status is
''' described from event_type_id alone. Each branch joins fixed phrases with decoded node values
''' into one string, which is returned as a TextProperty under this field's name.
''' </summary>
Friend NotInheritable Class ReminderEventBuilder
    Inherits CachedFieldBase

    Public Sub New()
        MyBase.New(DataNode.QualifyVirtual("wf_sched_event", "reminder_info"), False)
    End Sub

    ' Determine the cache key
    Protected Overrides Function GetCacheKey(ByVal a As DataNode) As String
        ' Every node gets the same cache key.
        Return "X"
    End Function

    Protected Overrides Function CreateField(ByVal a As DataNode) As EntityField
        Dim b_content As String = ""
        Dim write_type As String
        Dim a_reminder() As String

        ' The presence of reminder_status decides the whole branch: with it, the text depends on
        ' the status letter; without it, on the event type.
        If a.HasNamedValue("reminder_status") Then
            write_type = CStr(a.GetRawValue("reminder_status"))
            ' Output is in the form of :  "Reminder sent 15-Jun-2004 10:30:56 to <recipient>"
            Select Case write_type
                Case "E"
                    ' Escalation Sent.. Date of Reminder, recipient, Due date, date of escalation, notification object
                    ReDim a_reminder(7)
                    a_reminder(0) = "Reminder sent "
                    a_reminder(1) = a.GetDecodedString("actual_event_time")
                    a_reminder(2) = " to "
                    a_reminder(3) = a.GetDecodedString("reminder_sent_to")
                    a_reminder(4) = ". Escalated to "
                    a_reminder(5) = a.GetDecodedString("escalated_to")
                    a_reminder(6) = " because it was not acknowledged by the due date "
                    a_reminder(7) = a.GetDecodedString("reminder_ack_due")
                    ' Example: sent at 10:30 to ops, escalated to lead, due at 12:00 gives
                    ' "Reminder sent 10:30 to ops. Escalated to lead because it was not
                    ' acknowledged by the due date 12:00".
                    b_content = String.Concat(a_reminder)
                Case "A"
                    ' event_type_id must convert to Integer; CInt throws for values that cannot be
                    ' converted, such as DBNull.
                    If CInt(a.GetRawValue("event_type_id")) = 3 Then  'It's a reminder escalation
                        ReDim a_reminder(8)
                        a_reminder(0) = "Reminder escalated "
                        a_reminder(1) = a.GetDecodedString("actual_event_time")
                        a_reminder(2) = " to "
                        a_reminder(3) = a.GetDecodedString("reminder_sent_to")
                        a_reminder(4) = ". Acknowledgement is due on "
                        a_reminder(5) = a.GetDecodedString("reminder_ack_due")
                        a_reminder(6) = ". Original reminder is event id "
                        a_reminder(7) = a.GetDecodedString("escalate_from_id")
                        a_reminder(8) = "."
                        b_content = String.Concat(a_reminder)
                    Else
                        ReDim a_reminder(5)
                        a_reminder(0) = "Reminder sent "
                        a_reminder(1) = a.GetDecodedString("actual_event_time")
                        a_reminder(2) = " to "
                        a_reminder(3) = a.GetDecodedString("reminder_sent_to")
                        a_reminder(4) = ". Acknowledgement is due on "
                        a_reminder(5) = a.GetDecodedString("reminder_ack_due")
                        b_content = String.Concat(a_reminder)
                    End If

                Case "S" ' No acknowledgement required
                    ' Under status S, event types 7 and 9 produce courtesy-note text; every other
                    ' type gives a reminder that needs no acknowledgement.
                    If CInt(a.GetRawValue("event_type_id")) = 7 Then
                        ReDim a_reminder(4)
                        a_reminder(0) = "Courtesy note sent "
                        a_reminder(1) = a.GetDecodedString("actual_event_time")
                        a_reminder(2) = " to "
                        a_reminder(3) = a.GetDecodedString("reminder_sent_to")
                        a_reminder(4) = "."
                        b_content = String.Concat(a_reminder)
                    ElseIf CInt(a.GetRawValue("event_type_id")) = 9 Then
                        ' Unlike type 9 in the branch without a status, this text names the
                        ' recipient.
                        b_content = String.Concat("Courtesy note not sent. Feature disabled for ", a.GetDecodedString("reminder_sent_to"), ".")
                    Else
                        ReDim a_reminder(4)
                        a_reminder(0) = "Reminder sent "
                        a_reminder(1) = a.GetDecodedString("actual_event_time")
                        a_reminder(2) = " to "
                        a_reminder(3) = a.GetDecodedString("reminder_sent_to")
                        a_reminder(4) = ". No acknowledgement required."
                        b_content = String.Concat(a_reminder)
                    End If

                Case "K"    ' 2095 - now split out into a seperate case for acknowedgement
                    ' Acknowledgement  -- Including reminder details acknowledged at, at, by and date / time of original recipeint 
                    ReDim a_reminder(7)
                    a_reminder(0) = "Reminder sent "
                    a_reminder(1) = a.GetDecodedString("actual_event_time")
                    a_reminder(2) = " to "
                    a_reminder(3) = a.GetDecodedString("reminder_sent_to")
                    a_reminder(4) = " and acknowledged "
                    ' Besides the send details, this case adds when and by whom the reminder was
                    ' acknowledged.
                    a_reminder(5) = a.GetDecodedString("reminder_ack_time")
                    a_reminder(6) = " by "
                    a_reminder(7) = a.GetDecodedString("reminder_ack_by")
                    b_content = String.Concat(a_reminder)
                Case "X"    ' Reminder escalation has been cancelled because the highest level recipient has already received a reminder
                    ' Only the event time is included; no recipient is named.
                    b_content = String.Concat("Reminder escalation cancelled ", a.GetDecodedString("actual_event_time"), " because the highest level recipient has already been reminded.")
                Case "C"    ' 2214 - reminder escalation has been cancelled because there is no higight level recipient
                    ReDim a_reminder(4)
                    a_reminder(0) = "Reminder sent "
                    a_reminder(1) = a.GetDecodedString("actual_event_time")
                    a_reminder(2) = " to "
                    a_reminder(3) = a.GetDecodedString("reminder_sent_to")
                    ' Starts like a plain reminder, then adds the cancelled-escalation note.
                    a_reminder(4) = ". Escalation was attempted but cancelled due to the lack of a higher-level recipient."
                    b_content = String.Concat(a_reminder)
            End Select
        Else ' No reminder sent ... Must have been an error with the sending of email 
            ' Retrieve the recipients email address that has caused the error 
            If CInt(a.GetRawValue("event_type_id")) = 5 Then
                ' Without a status, types 5, 6 and 8 report a failed email and name the recipient,
                ' 4 reports an acknowledgement, 9 reports a blocked courtesy note, and any other
                ' type falls back to generic text.
                b_content = String.Concat("Email Transmission Error. Unable to send reminder email to ", a.GetDecodedString("reminder_sent_to"), ".")
            ElseIf CInt(a.GetRawValue("event_type_id")) = 6 Then
                b_content = String.Concat("Email Transmission Error. Unable to send escalation email to ", a.GetDecodedString("reminder_sent_to"), ".")
            ElseIf CInt(a.GetRawValue("event_type_id")) = 8 Then
                b_content = String.Concat("Email Transmission Error. Unable to send courtesy note to ", a.GetDecodedString("reminder_sent_to"), ".")
            ElseIf CInt(a.GetRawValue("event_type_id")) = 4 Then
                b_content = String.Concat("Reminder acknowledged ", a.GetDecodedString("actual_event_time"), " by ", a.GetDecodedString("reminder_ack_by"))
            ElseIf CInt(a.GetRawValue("event_type_id")) = 9 Then
                ' 2568 - don't send a courtesy note to the counterarty if the feature has been disabled on their side
                b_content = "Courtesy Note Blocked because the feature has been disabled for this counterparty."
            Else
                ' This generic fallback means a node without a status always receives some text.
                b_content = "Scheduled Event"
            End If
        End If

        ' A field is returned in every case, holding an empty string when the status matched no
        ' case.
        Return New TextProperty(MyBase.FieldName, b_content)
    End Function
End Class
