''' <summary>
''' The reminder batch (002 LanroRexProcessor → ContractManagerPublic.ProcessDatabase →
''' ReminderProcessor.RunForToday) on a database made from the schema files, mailing to an SMTP sink
''' on 127.0.0.1 that wf_prefs.smtp_server names. Each test seeds contract 1 "Office lease" (other
''' party Acme Ltd, business unit 3) and its roles with plain INSERTs and runs the day's processing as
''' the program does, on its own catalog (the program's default database, Initial Catalog=LanroRex,
''' is used by other tests at the same time).
''' </summary>
<Collection("SMTP sink")>
Public Class ReminderBatchTests

    ''' <summary>
    ''' These namespace strings come from the table and key column; a role's role_ns says whether
    ''' role_ref is a user or a contact id, and a schedule's source_ns says which kind of entity
    ''' source_ref names.
    ''' </summary>
    Private Shared ReadOnly UserNs As String = DataNode.QualifyWithHash("sec_user", "user_id")
    Private Shared ReadOnly ContactNs As String = DataNode.QualifyWithHash("co_contact", "contact_id")
    Private Shared ReadOnly ContractNs As String = DataNode.QualifyWithHash("cm_contract", "contract_id")
    ''' <summary>
    ''' RunForToday reads the app_application row with this app_ns, so the schema seed must contain
    ''' it or reader.Read() fails.
    ''' </summary>
    Private Const AppNs As String = "http://www.vendor.example/ns/vendorapp"

    Private ReadOnly _connection As String
    ''' <summary>
    ''' Taken once per instance, so the seeded dates and the asserted dates count from the same day.
    ''' </summary>
    Private ReadOnly _today As Date = Date.Today

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test seeds its own Reminders database
    ''' before adding roles and schedules.
    ''' </summary>
    Public Sub New()
        _connection = TestDatabase.Create("Reminders")
        ' Mail goes to the sink's host, a summary is sent on success and on error, and the
        ' acknowledgement URL ends in ? so the link's query parameters can be appended.
        Execute("UPDATE wf_prefs SET smtp_server = ?, system_email = ?, email_onsuccess = 'Y', email_onerror = 'Y', ack_url = ?", SmtpSink.Host, "ops@example.test, boss@example.test", "http://127.0.0.1/Default.aspx?")
        Execute("INSERT INTO co_organisation (organisation_id, name) VALUES (?, ?)", 1, "Acme Ltd")
        ' The contact is active and flagged for courtesy notes.
        Execute("INSERT INTO co_contact (contact_id, organisation_id, contact_name, contact_email, active, CourtesyNoteFlag) VALUES (?, ?, ?, ?, 'Y', 'Y')", 1, 1, "Carol Contact", "carol@example.test")
        ' User 3 sits in business unit 3 with text mail; users 1 and 2 come from the schema seed.
        Execute("INSERT INTO sec_user (user_id, login, surname, firstnames, user_email, email_format, active, bus_unit_id) VALUES (?, ?, ?, ?, ?, 'T', 'Y', 3)", 3, "jo", "Manager", "Jo", "jo@example.test")
        ' Contract 1 is in business unit 3 with party 1; reminder subjects read schedule type,
        ' title and party name.
        Execute("INSERT INTO cm_contract (contract_id, title, summary, status_type_id, bus_unit_id, other_party_id) VALUES (?, ?, ?, 1, 3, 1)", 1, "Office lease", "Lease of the office")
    End Sub

#Region "Helpers"

    Private Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
        TestDatabase.Execute(_connection, sql, values)
    End Sub

    Private Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Return TestDatabase.Scalar(_connection, sql, values)
    End Function

    ''' <summary>The contract's role of that type, held by a user or a contact.</summary>
    Private Sub AddRole(ByVal roleTypeId As Integer, ByVal ns As String, ByVal holder As Integer)
        ' The role is stored as a namespace plus an id; the mail records it as USER or CONTACT
        ' followed by that id.
        Execute("INSERT INTO cm_contract_role (contract_id, role_type_id, role_ns, role_ref) VALUES (1, ?, ?, ?)", roleTypeId, ns, holder)
    End Sub

    ''' <summary>An open schedule of contract 1 whose event is a week ahead; reminderType E mails
    ''' the contract's user roles by escalation level, R the role reminderRef.</summary>
    Private Sub AddSchedule(ByVal schedId As Integer, ByVal schedTypeId As Integer, ByVal reminderType As String, ByVal reminderRef As String, ByVal secondaryRoleRef As String, ByVal nextReminderDate As Date, Optional ByVal nextReminderId As Object = Nothing)
        ' start_on_ref holds the event date as yyyyMMdd text while next_event_date holds it as a
        ' date; sched_status O keeps the schedule open for the run.
        Dim eventDate As Date = _today.AddDays(7)
        Execute("INSERT INTO wf_schedule (sched_id, source_ns, source_ref, sched_type_id, simple_date, start_on_type, start_on_ref, reminder_type, reminder_ref, reminder_advance, reminder_text, secondary_role_ref, secondary_text, next_event_date, next_reminder_date, next_reminder_id, sched_status) " &
                "VALUES (?, ?, 1, ?, 'Y', 'D', ?, ?, ?, 7, ?, ?, ?, ?, ?, ?, 'O')",
                schedId, ContractNs, schedTypeId, eventDate.ToString("yyyyMMdd"), reminderType, reminderRef, "The lease ends soon", secondaryRoleRef, "For your information", eventDate, nextReminderDate, nextReminderId)
    End Sub

    ''' <summary>A reminder sent yesterday at escalation level 0 whose acknowledgement was due yesterday.</summary>
    Private Sub AddOverdueReminder(ByVal eventId As Integer, ByVal schedId As Integer)
        ' Event type 2 with status A awaits acknowledgement, sent to USER,1 at level 0 and due
        ' yesterday, so today's run finds it overdue.
        Execute("INSERT INTO wf_sched_event (event_id, sched_id, event_type_id, process_id, event_date, actual_event_time, escalation_level, reminder_status, reminder_sent_to, reminder_ack_due) VALUES (?, ?, 2, 0, ?, ?, 0, 'A', 'USER,1', ?)",
                eventId, schedId, _today.AddDays(7), _today.AddDays(-1).AddHours(9), _today.AddDays(-1))
    End Sub

    ''' <summary>The day's run as ContractManagerPublic.ProcessDatabase does it: the application of
    ''' the database (app_application by its namespace) and the ReminderProcessor on it.</summary>
    Private Function RunForToday() As Integer
        Dim db As New DbConnectionSettings("default", "Reminders", _connection)
        Dim query As New QueryBuilder(db)
        ' Keeping the connection is switched on before the read and ended only after AccessRules
        ' has taken the current row.
        query.EnableKeepConnection()
        Dim reader As IDataReader = query.ReadByText("app_application", "app_ns", AppNs)
        Assert.True(reader.Read())
        Dim application As New AccessRules(db, reader)
        query.CloseConnection()
        Dim processor As New ReminderProcessor(application)
        processor.RunForToday()
        ' The run's process is taken to be the newest wf_process row.
        Return CInt(Scalar("SELECT MAX(process_id) FROM wf_process"))
    End Function

    Private Function EventValue(ByVal column As String, ByVal where As String, ByVal ParamArray values() As Object) As Object
        ' column and where are pasted into the SQL text, and values bind to the ? marks in where.
        Return Scalar("SELECT " & column & " FROM wf_sched_event WHERE " & where, values)
    End Function

    Private Function LogCount(ByVal messageStart As String) As Integer
        ' Counts error entries whose message starts with the given text; an empty start counts
        ' every error entry.
        Return CInt(Scalar("SELECT COUNT(*) FROM APP_log WHERE log_type = 'E' AND message LIKE ?", messageStart & "%"))
    End Function

#End Region

#Region "A day's run"

    <Fact>
    Public Sub DueReminderIsMailedAndRecordedAndOverdueAcknowledgementIsEscalated()
        AddRole(1, UserNs, 1)     ' admin@example.com, HTML
        AddRole(2, UserNs, 2)     ' guest@example.com, text
        ' Schedule 1, type 2, is due today with no earlier reminder, so it is mailed at level 0 to
        ' user role 1.
        AddSchedule(1, 2, "E", Nothing, Nothing, _today)
        ' Schedule 2 already points at overdue event 50, so this run escalates that event rather
        ' than sending a fresh reminder.
        AddSchedule(2, 1, "E", Nothing, Nothing, _today.AddDays(-8), 50)
        AddOverdueReminder(50, 2)

        Dim processId As Integer
        Using sink As New SmtpSink()
            processId = RunForToday()

            ' The process row: today, completed.
            Assert.Equal("C", Scalar("SELECT process_status FROM wf_process WHERE process_id = ?", processId))
            ' The process row is dated today.
            Assert.Equal(_today, CDate(Scalar("SELECT processing_date FROM wf_process WHERE process_id = ?", processId)))

            ' The due reminder: a type 2 event to the first user role, awaiting acknowledgement for 7 days.
            Dim reminderId As Integer = CInt(EventValue("event_id", "sched_id = 1 AND process_id = ?", processId))
            Assert.Equal(2, CInt(EventValue("event_type_id", "event_id = ?", reminderId)))
            Assert.Equal("A", EventValue("reminder_status", "event_id = ?", reminderId))
            Assert.Equal("USER,1", EventValue("reminder_sent_to", "event_id = ?", reminderId))
            ' A first reminder that is not at the last user role awaits acknowledgement for 7
            ' days.
            Assert.Equal(_today.AddDays(7), CDate(EventValue("reminder_ack_due", "event_id = ?", reminderId)))
            ' The schedule now points at the event just created.
            Assert.Equal(reminderId, CInt(Scalar("SELECT next_reminder_id FROM wf_schedule WHERE sched_id = 1")))
            Dim reminder As SmtpSink.Message = Assert.Single(sink.MessagesTo("admin@example.com"))
            Assert.Equal("lanrorex@example.com", reminder.From)
            ' Schedule type 2 reads End Date and type 1 Start Date; the subject adds the contract
            ' title and the other party.
            Assert.Equal("End Date: Office lease - Acme Ltd", reminder.Header("Subject"))
            Assert.Contains("You are reminded that the event 'End Date'", reminder.Body)
            ' The link is the ack_url followed by cmd=acknowledge, the event id as ref and the
            ' database key as DB.
            Assert.Contains("http://127.0.0.1/Default.aspx?cmd=acknowledge&ref=" & reminderId & "&DB=default", reminder.Body)

            ' The overdue acknowledgement: escalated to the next user role with a type 3 event.
            Dim escalationId As Integer = CInt(EventValue("escalate_event_id", "event_id = 50"))
            ' Event 50 moves from A to E and names the next user role; the new type 3 event at
            ' level 1 links back to it through escalate_from_id.
            Assert.Equal("E", EventValue("reminder_status", "event_id = 50"))
            Assert.Equal("USER,2", EventValue("escalated_to", "event_id = 50"))
            Assert.Equal(3, CInt(EventValue("event_type_id", "event_id = ?", escalationId)))
            Assert.Equal(1, CInt(EventValue("escalation_level", "event_id = ?", escalationId)))
            Assert.Equal(50, CInt(EventValue("escalate_from_id", "event_id = ?", escalationId)))
            Dim escalation As SmtpSink.Message = Assert.Single(sink.MessagesTo("guest@example.com"))
            Assert.Equal("Start Date: Office lease - Acme Ltd", escalation.Header("Subject"))
            Assert.Contains("This reminder was originally sent to System Administrator but was not acknowledged", escalation.Body)

            ' The summary to wf_prefs.system_email: the first address in To, the rest in Cc.
            Dim summary As SmtpSink.Message = Assert.Single(sink.MessagesTo("ops@example.test"))
            Assert.Contains("boss@example.test", summary.Recipients)
            Assert.Equal("boss@example.test", summary.Header("Cc"))
            Assert.Equal("OK: LanroRex - Processing Summary for " & _today.ToShortDateString, summary.Header("Subject"))
            ' Exactly three mails: the reminder, the escalation and the summary, so schedule 2
            ' produced no second reminder.
            Assert.Equal(3, sink.Messages.Count)
        End Using
        ' The whole run logged no error entry.
        Assert.Equal(0, LogCount(""))
    End Sub

#End Region

#Region "Reminder status and acknowledgement due dates"

    <Fact>
    Public Sub EscalationBelowTheLastUserRoleAwaitsAcknowledgementForTwoDays()
        AddRole(1, UserNs, 1)
        AddRole(2, UserNs, 2)
        ' With three user roles, the level 1 escalation is not yet the last level.
        AddRole(3, UserNs, 3)
        AddSchedule(2, 1, "E", Nothing, Nothing, _today.AddDays(-8), 50)
        AddOverdueReminder(50, 2)
        Using sink As New SmtpSink()
            RunForToday()
            Dim escalationId As Object = EventValue("escalate_event_id", "event_id = 50")
            Assert.Equal("A", EventValue("reminder_status", "event_id = ?", escalationId))
            ' Below the last level an escalation awaits acknowledgement for 2 days, not the 7 of a
            ' first reminder, and the mail states the date in short form.
            Assert.Equal(_today.AddDays(2), CDate(EventValue("reminder_ack_due", "event_id = ?", escalationId)))
            Assert.Contains("must be acknowledged on or before " & _today.AddDays(2).ToShortDateString, Assert.Single(sink.MessagesTo("guest@example.com")).Body)
        End Using
    End Sub

    <Fact>
    Public Sub ReminderToTheLastUserRoleAndSecondaryCopyNeedNoAcknowledgement()
        AddRole(1, UserNs, 1)
        AddRole(3, ContactNs, 1)
        ' The reminder date was yesterday and is still handled today; secondary_role_ref 3 names
        ' the role the contact holds.
        AddSchedule(1, 2, "E", Nothing, "3", _today.AddDays(-1))
        Using sink As New SmtpSink()
            Dim processId As Integer = RunForToday()
            ' Only one user role: level 0 is the last, so the reminder stops there.
            Assert.Equal("S", EventValue("reminder_status", "sched_id = 1 AND event_type_id = 2 AND process_id = ?", processId))
            ' Status S with no due date means nothing further is awaited.
            Assert.True(IsDBNull(EventValue("reminder_ack_due", "sched_id = 1 AND event_type_id = 2 AND process_id = ?", processId)))
            ' The secondary role is a contact: a courtesy note (type 7) with the secondary text.
            Assert.Equal("S", EventValue("reminder_status", "sched_id = 1 AND event_type_id = 7"))
            Assert.Equal("CONTACT,1", EventValue("reminder_sent_to", "sched_id = 1 AND event_type_id = 7"))
            Dim note As SmtpSink.Message = Assert.Single(sink.MessagesTo("carol@example.test"))
            Assert.Contains("This is a courtesy message from", note.Body)
            Assert.Contains("For your information", note.Body)
            Assert.Contains("This reminder does not need to be acknowledged.", note.Body)
        End Using
    End Sub

#End Region

#Region "Recipient choice"

    <Fact>
    Public Sub RoleReminderGoesToItsRoleAndAContactFollowerGetsACourtesyNote()
        AddRole(1, UserNs, 1)
        AddRole(4, UserNs, 3)
        AddRole(5, ContactNs, 1)
        ' With reminder type R, reminder_ref is a role type number: role 4 is held by user 3 and
        ' role 5 by the contact.
        AddSchedule(1, 2, "R", "4", Nothing, _today)
        AddSchedule(2, 1, "R", "5", Nothing, _today)
        Using sink As New SmtpSink()
            RunForToday()
            ' reminder_ref names the role, not the escalation level.
            Assert.Equal("USER,3", EventValue("reminder_sent_to", "sched_id = 1"))
            ' A user in the named role gets an ordinary type 2 reminder with the usual subject.
            Assert.Equal(2, CInt(EventValue("event_type_id", "sched_id = 1")))
            Assert.Equal("End Date: Office lease - Acme Ltd", Assert.Single(sink.MessagesTo("jo@example.test")).Header("Subject"))
            ' A contact in the reminder role follows the contract: type 7, and the subject names the database.
            Assert.Equal(7, CInt(EventValue("event_type_id", "sched_id = 2")))
            Assert.DoesNotContain("Acme Ltd", Assert.Single(sink.MessagesTo("carol@example.test")).Header("Subject"))
            ' User 1 holds role 1 but receives nothing, since R reminders ignore escalation order.
            Assert.Empty(sink.MessagesTo("admin@example.com"))
        End Using
    End Sub

    <Fact>
    Public Sub MailIsSentFromTheBusinessUnitWithItsAddressesSplitIntoToAndCc()
        ' Group 3 matches the contract's business unit 3, so its address becomes the sender.
        Execute("UPDATE sec_group SET group_email = ? WHERE sec_group_id = 3", "contracts@example.test")
        ' With two comma-separated user addresses, the first goes in To and the rest in Cc.
        Execute("UPDATE sec_user SET user_email = ? WHERE user_id = 1", "first@example.test,second@example.test")
        AddRole(1, UserNs, 1)
        AddSchedule(1, 2, "E", Nothing, Nothing, _today)
        Using sink As New SmtpSink()
            RunForToday()
            Dim reminder As SmtpSink.Message = Assert.Single(sink.MessagesTo("first@example.test"))
            Assert.Equal("contracts@example.test", reminder.From)
            Assert.Equal("first@example.test", reminder.Header("To"))
            Assert.Equal("second@example.test", reminder.Header("Cc"))
        End Using
    End Sub

    <Fact>
    Public Sub SmtpLoginSettingsAreSentToTheServer()
        ' With login required, the stored user id and password are sent for the reminder and for
        ' the summary alike.
        Execute("UPDATE wf_prefs SET smtp_login_required = 'Y', smtp_login_userid = ?, smtp_login_password = ?", "mailer", "s3cret")
        AddRole(1, UserNs, 1)
        AddSchedule(1, 2, "E", Nothing, Nothing, _today)
        Using sink As New SmtpSink()
            RunForToday()
            Dim reminder As SmtpSink.Message = Assert.Single(sink.MessagesTo("admin@example.com"))
            Assert.Equal("mailer", reminder.AuthUser)
            Assert.Equal("s3cret", reminder.AuthPassword)
            Assert.Equal("mailer", Assert.Single(sink.MessagesTo("ops@example.test")).AuthUser)
        End Using
    End Sub

#End Region

#Region "A failed send converts the event type"

    <Fact>
    Public Sub RefusedReminderBecomesAFailedReminderAndTheSummarySaysError()
        AddRole(1, UserNs, 1)
        AddRole(2, UserNs, 2)
        AddSchedule(1, 2, "E", Nothing, Nothing, _today)
        AddSchedule(2, 1, "E", Nothing, Nothing, _today.AddDays(-8), 50)
        AddOverdueReminder(50, 2)
        Using sink As New SmtpSink()
            ' The sink refuses every message.
            sink.Reject = True
            Dim processId As Integer = RunForToday()
            ' 2 → 5 and 3 → 6, with no status; the run still completes.
            Assert.Equal(5, CInt(EventValue("event_type_id", "sched_id = 1 AND process_id = ?", processId)))
            Assert.True(IsDBNull(EventValue("reminder_status", "sched_id = 1 AND process_id = ?", processId)))
            Assert.True(IsDBNull(Scalar("SELECT next_reminder_id FROM wf_schedule WHERE sched_id = 1")))
            Assert.Equal(6, CInt(EventValue("event_type_id", "escalate_from_id = 50")))
            ' Event 50 stays awaiting acknowledgement, the process still completes, and two
            ' failures are logged with this wording.
            Assert.Equal("A", EventValue("reminder_status", "event_id = 50"))
            Assert.Equal("C", Scalar("SELECT process_status FROM wf_process WHERE process_id = ?", processId))
            Assert.Equal(2, LogCount("Contract Manager failed to post email to the server '127.0.0.1'"))
            Assert.Empty(sink.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub ReminderWithoutARecipientBecomesAFailedReminder()
        ' The contract has no user role to remind.
        AddRole(3, ContactNs, 1)
        ' Type E chooses among user roles by level, and the only role here belongs to a contact,
        ' so nobody qualifies.
        AddSchedule(1, 2, "E", Nothing, Nothing, _today)
        Using sink As New SmtpSink()
            Dim processId As Integer = RunForToday()
            Assert.Equal(5, CInt(EventValue("event_type_id", "sched_id = 1 AND process_id = ?", processId)))
            Assert.Equal(1, LogCount("Contract system failed to send a reminder because no role was specified"))
            Dim summary As SmtpSink.Message = Assert.Single(sink.MessagesTo("ops@example.test"))
            ' The logged failure turns the summary subject to ERROR:, and the summary is the only
            ' mail sent.
            Assert.StartsWith("ERROR: ", summary.Header("Subject"))
            Assert.Equal(1, sink.Messages.Count)
        End Using
    End Sub

#End Region

    <Fact>
    Public Sub UnknownDatabaseTagIsRefused()
        ' The configuration is installed first so ProcessDatabase can look the tag up and refuse
        ' nosuch with this exact message.
        TestDatabase.InstallConfiguration()
        Dim ex As FlaggedException = Assert.Throws(Of FlaggedException)(Sub() ContractManager.ContractManagerPublic.ProcessDatabase("nosuch"))
        Assert.Equal("Invalid database option nosuch", ex.Message)
    End Sub

End Class
