''' <summary>
''' The maintenance, workflow and contact screens of the web site, through the
''' screen code as Default.aspx joins it: a main-menu choice (EditHandlerFactory's action URIs),
''' then the screen's own command names. Behind the licence check (ScreenHarness).
''' </summary>
Public Class MaintenanceJobTests

    ''' <summary>
    ''' Base of the menu action references. Each test appends a path such as a table name to it.
    ''' </summary>
    Private Const Ns As String = "http://www.priritra.com/ns/"

    ''' <summary>The harness. Its session has no culture: under the test runner Mono reads no
    ''' appSettings, so the site's Web.config OverrideCulture (en-GB) is applied here as
    ''' CultureSelector.SelectCulture applies it on the site.</summary>
    Private Shared Function NewHarness() As ScreenHarness
        Dim h As New ScreenHarness()
        ' A culture is set only when the session has none. The CultureSelector also becomes the
        ' session's Renderer.
        If h.Session.Culture Is Nothing Then
            Dim cultures As New CultureSelector
            cultures.SetCulture("en-GB", "Override Culture Defined")
            h.Session.Culture = cultures.AppliedCulture
            h.Session.Renderer = cultures
        End If
        Return h
    End Function

    ''' <summary>The posted name of a field of the screen's record.</summary>
    Private Shared Function F(ByVal table As String, ByVal column As String) As String
        ' Posted names of record fields are "edit_" plus the table and column joined by
        ' DataNode.QualifyWithHash.
        Return "edit_" & DataNode.QualifyWithHash(table, column)
    End Function

    ''' <summary>A menu choice whose screen shows only a status message (RenderScreen shows it instead of the content).</summary>
    Private Shared Function MenuStatus(ByVal h As ScreenHarness, ByVal actionRef As String) As String
        Try
            ' Only TargetInvocationException is swallowed, the form that an exception from a
            ' reflectively invoked screen takes. Any other exception fails the test.
            h.Menu(actionRef)
        Catch ex As Reflection.TargetInvocationException
        End Try
        ' StatusMessage is a private field of ScreenBase, so it is read by reflection from
        ' whatever screen h.Screen holds after the menu call.
        Return CStr(GetType(ScreenBase).GetField("StatusMessage", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(h.Screen))
    End Function

    <Fact>
    Public Sub SecurityGroupsAndBusinessUnits()
        Dim h As ScreenHarness = NewHarness()
        ' Shipped configuration (UALS without the Enterprise value): custom security groups are refused.
        Assert.Equal("Your licence does not allow for customising security groups", MenuStatus(h, Ns & "security/sec_group"))

        ' Unlike custom groups, business units are allowed. The list screen is a
        ' SecurityGroupScreen with a Business Unit Name column.
        Dim html As String = h.Menu(Ns & "security/sec_bus_unit")
        Assert.IsType(Of SecurityGroupScreen)(h.Screen)
        Assert.Contains("Business Unit Name", html)
        h.Post("select_NEW", "")
        Assert.IsType(Of GroupMaintenanceScreen)(h.Screen)
        ' Empty name: refused, the screen stays.
        html = h.Post("update_0", "", F("sec_group", "sec_group_descr"), "", F("sec_group", "group_email"), "")
        Assert.Contains("A value is required for this field", html)
        Assert.IsType(Of GroupMaintenanceScreen)(h.Screen)
        ' The refusal wrote nothing: no row with an empty description exists.
        Assert.Equal(0L, CLng(h.Scalar("SELECT COUNT(*) FROM sec_group WHERE sec_group_descr = ''")))
        html = h.Post("update_0", "", F("sec_group", "sec_group_descr"), "Sales", F("sec_group", "group_email"), "sales@example.test")
        Assert.IsType(Of SecurityGroupScreen)(h.Screen)
        Assert.Contains("Sales", html)
        ' A group created from the business-unit menu is stored with is_bus_unit 'Y'.
        Assert.Equal("Y", CStr(h.Scalar("SELECT is_bus_unit FROM sec_group WHERE sec_group_descr = 'Sales'")))
        ' Duplicate name: refused.
        h.Post("select_NEW", "")
        html = h.Post("update_0", "", F("sec_group", "sec_group_descr"), "Sales", F("sec_group", "group_email"), "")
        Assert.Contains("This value is already in use with another record", html)
        Assert.IsType(Of GroupMaintenanceScreen)(h.Screen)
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM sec_group WHERE sec_group_descr = 'Sales'")))
        h.Post("cancel_0", "")
        ' Delete of a unit with users linked (the creating user was linked to it): refused.
        Dim id As Integer = CInt(h.Scalar("SELECT sec_group_id FROM sec_group WHERE sec_group_descr = 'Sales'"))
        ' The select command's suffix is the group id, read back from the database.
        h.Post("select_" & id, "")
        html = h.Post("delete_0", "")
        Assert.Contains("This group may not be deleted because it has users linked to it", html)
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM sec_group WHERE sec_group_descr = 'Sales'")))
    End Sub

    <Fact>
    Public Sub Users()
        Dim h As ScreenHarness = NewHarness()
        Dim html As String = h.Menu(Ns & "security/sec_user")
        Assert.IsType(Of UserSelectionScreen)(h.Screen)
        Assert.Contains("admin", html)
        h.Post("select_NEW", "")
        Assert.IsType(Of UserMaintenanceScreen)(h.Screen)
        Dim groups As String = "list_" & EntityList.QualifyListName("UserBusinessUnitGroups3")
        ' Empty surname and a login already in use: refused with the screen's messages.
        html = h.Post("update_0", "", F("sec_user", "login"), "admin", F("sec_user", "surname"), "", F("sec_user", "firstnames"), "Jo", F("sec_user", "user_email"), "jo@example.test", F("sec_user", "email_format"), "H", F("sec_user", "active"), "on", F("sec_user", "active") & "_safety", "Y", F("dummy", "ual") & "_safety", "Y", groups & "_safety", "Y")
        Assert.Contains("This value is already in use with another record", html)
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM sec_user WHERE login = 'admin'")))
        ' A new user with a security group and no user access licence.
        html = h.Post("update_0", "", F("sec_user", "login"), "jsmith", F("sec_user", "surname"), "Smith", F("sec_user", "firstnames"), "Jo", F("sec_user", "user_email"), "jo@example.test", F("sec_user", "email_format"), "H", F("sec_user", "active"), "on", F("sec_user", "active") & "_safety", "Y", F("dummy", "ual") & "_safety", "Y", groups & "_1", "on", groups & "_safety", "Y")
        ' groups_1 "on" links the user to group 1. With no ual value posted beside its _safety
        ' marker, no licence is granted.
        Assert.Contains("Record Saved", html)
        Dim userId As Integer = CInt(h.Scalar("SELECT user_id FROM sec_user WHERE login = 'jsmith'"))
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM sec_user_group WHERE user_id = ? AND sec_group_id = 1", userId)))
        ' OK after a save returns to the user list.
        h.Post("ok_0", "")
        Assert.IsType(Of UserSelectionScreen)(h.Screen)
        ' Granting the user access licence past the licensed count (admin holds the only one): refused.
        h.Post("select_" & userId, "")
        ' This post differs from the previous save only in adding ual "on". The licence limit of 1
        ' is already taken.
        html = h.Post("update_0", "", F("sec_user", "login"), "jsmith", F("sec_user", "surname"), "Smith", F("sec_user", "firstnames"), "Jo", F("sec_user", "user_email"), "jo@example.test", F("sec_user", "email_format"), "H", F("sec_user", "active"), "on", F("sec_user", "active") & "_safety", "Y", F("dummy", "ual"), "on", F("dummy", "ual") & "_safety", "Y", groups & "_1", "on", groups & "_safety", "Y")
        Assert.Contains("You may not grant a User Access Licence to this user because the allowed licence limit of 1 user has already been reached.", html)
        ' The refusal adds no licence row, so app_user_access keeps its single row.
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM app_user_access")))
    End Sub

    <Fact>
    Public Sub ContractTypes()
        Dim h As ScreenHarness = NewHarness()
        h.Menu(Ns & "contractmanager/cm_contract_type")
        ' The menu opens a list screen (ContractTypeScreen2). Selecting NEW opens the editor
        ' (ContractTypeScreen).
        Assert.IsType(Of ContractTypeScreen2)(h.Screen)
        h.Post("select_NEW", "")
        Assert.IsType(Of ContractTypeScreen)(h.Screen)
        Dim html As String = h.Post("update_0", "", F("cm_contract_type", "contr_type_descr"), "")
        Assert.Contains("A value is required for this field", html)
        ' A description, a default title and a default summary are enough for a new type to save.
        html = h.Post("update_0", "", F("cm_contract_type", "contr_type_descr"), "Lease", F("cm_contract_type", "def_contr_title"), "Lease of", F("cm_contract_type", "def_contract_summary"), "A lease")
        Assert.Contains("Record Saved", html)
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM cm_contract_type WHERE contr_type_descr = 'Lease'")))
        ' The Master/Child tab of the stored type opens and saves.
        h.Post("ok_0", "")
        ' The id is read back by description and used as the select suffix, to reopen the stored
        ' type.
        h.Post("select_" & CStr(h.Scalar("SELECT contract_type_id FROM cm_contract_type WHERE contr_type_descr = 'Lease'")), "")
        ' edit_0 puts the opened record in edit mode before the tab is switched and saved.
        h.Post("edit_0", "")
        html = h.Post("selecttab_Master/Child", "")
        Assert.Contains("Available (is allowed to have child contracts)", html)
        ' The value "A" posted from the Master/Child tab is stored as master_contract.
        html = h.Post("update_0", "", F("cm_contract_type", "master_contract"), "A")
        Assert.Contains("Record Saved", html)
        Assert.Equal("A", CStr(h.Scalar("SELECT master_contract FROM cm_contract_type WHERE contr_type_descr = 'Lease'")))
    End Sub

    <Fact>
    Public Sub RoleTypes()
        Dim h As ScreenHarness = NewHarness()
        h.Menu(Ns & "contractmanager/cm_role_type")
        Assert.IsType(Of RoleTypeListScreen)(h.Screen)
        h.Post("select_NEW", "")
        Assert.IsType(Of RoleTypeMaintenanceScreen)(h.Screen)
        Dim userRole As String = DataNode.QualifyWithHash("sec_user", "user_id")
        ' The title is empty while role_ns is valid, so the refusal is for the title alone.
        Dim html As String = h.Post("update_0", "", F("cm_role_type", "role_type_title"), "", F("cm_role_type", "role_ns"), userRole)
        Assert.Contains("A value is required for this field", html)
        html = h.Post("update_0", "", F("cm_role_type", "role_type_title"), "Owner", F("cm_role_type", "role_type_descr"), "Contract owner", F("cm_role_type", "role_ns"), userRole)
        Assert.Contains("Record Saved", html)
        ' role_ns is stored exactly as posted, the qualified sec_user key.
        Assert.Equal(userRole, CStr(h.Scalar("SELECT role_ns FROM cm_role_type WHERE role_type_title = 'Owner'")))
        ' After a create, OK leads on to the reminder order of the role types.
        html = h.Post("ok_0", "")
        ' After a create, OK leads to RoleListPage, where the new type is listed.
        Assert.IsType(Of RoleListPage)(h.Screen)
        Assert.Contains("Owner", html)
        ' Duplicate title: refused.
        h.Menu(Ns & "contractmanager/cm_role_type")
        h.Post("select_NEW", "")
        ' Only the title repeats; the role_ns differs. Titles must be unique whatever the role_ns.
        html = h.Post("update_0", "", F("cm_role_type", "role_type_title"), "Owner", F("cm_role_type", "role_ns"), DataNode.QualifyWithHash("co_contact", "contact_id"))
        Assert.Contains("This value is already in use with another record", html)
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM cm_role_type WHERE role_type_title = 'Owner'")))
        ' Delete of a role type that a contract holds: refused (DependentRecordRule).
        Dim id As Integer = CInt(h.Scalar("SELECT role_type_id FROM cm_role_type WHERE role_type_title = 'Owner'"))
        ' A single cm_contract_role row naming the type is what this test adds before the delete.
        h.Execute("INSERT INTO cm_contract_role (contract_id, role_type_id, role_ns, role_ref) VALUES (1, ?, ?, 1)", id, userRole)
        h.Menu(Ns & "contractmanager/cm_role_type")
        h.Post("select_" & id, "")
        html = h.Post("delete_0", "")
        Assert.Contains("This role type may not be deleted as there are contracts which require it", html)
        ' The refused delete leaves the role type row in place.
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM cm_role_type WHERE role_type_id = ?", id)))
    End Sub

    <Fact>
    Public Sub RoleOrder()
        Dim h As ScreenHarness = NewHarness()
        ' Two role types with escalation orders 1 and 2, in business unit 7.
        h.Execute("INSERT INTO cm_role_type (role_type_id, role_type_title, role_type_descr, role_ns, escalation_order, bus_unit_id) VALUES (11, 'Owner', '', ?, 1, 7)", DataNode.QualifyWithHash("sec_user", "user_id"))
        h.Execute("INSERT INTO cm_role_type (role_type_id, role_type_title, role_type_descr, role_ns, escalation_order, bus_unit_id) VALUES (12, 'Supplier', '', ?, 2, 7)", DataNode.QualifyWithHash("co_contact", "contact_id"))
        Dim html As String = h.Menu(Ns & "contractmanager/cm_role_type#order")
        Assert.IsType(Of RoleListPage)(h.Screen)
        ' The list follows escalation_order, so Owner (1) comes before Supplier (2).
        Assert.True(html.IndexOf("Owner") < html.IndexOf("Supplier"))
        ' The posted order (priorityItemNo<list><position> = role type id): Supplier first.
        html = h.Post("update_0", "", "priorityItemNoRoles1", "12", "priorityItemNoRoles2", "11")
        Assert.Contains("Record Saved", html)
        ' Worked case: position 1 was posted with id 12 and position 2 with id 11. Supplier gets
        ' order 1 and Owner order 2.
        Assert.Equal(1, CInt(h.Scalar("SELECT escalation_order FROM cm_role_type WHERE role_type_id = 12")))
        Assert.Equal(2, CInt(h.Scalar("SELECT escalation_order FROM cm_role_type WHERE role_type_id = 11")))
    End Sub

    <Fact>
    Public Sub UserDefinedFields()
        Dim h As ScreenHarness = NewHarness()
        h.Menu(Ns & "contractmanager/cm_text_type")
        Assert.IsType(Of UserDefinedFieldScreen)(h.Screen)
        h.Post("select_NEW", "")
        Assert.IsType(Of UserDefinedFieldPage)(h.Screen)
        ' vis is the _safety marker of the external_visibility box, posted without the box. title
        ' and mode are reused by every post below.
        Dim title As String = F("cm_text_type", "text_type_title"), mode As String = F("cm_text_type", "entry_mode"), vis As String = F("cm_text_type", "external_visibility") & "_safety"
        Dim html As String = h.Post("update_0", "", title, "", mode, "T", vis, "Y")
        Assert.Contains("A value is required for this field", html)
        ' A drop-down list: the entry mode posts back and shows the items editor; two items added in bulk.
        h.Post("autopostback_" & mode, "", title, "Colour", mode, "D", vis, "Y")
        ' The DropDownItems tab is there because the autopostback switched the entry mode to "D".
        html = h.Post("selecttab_DropDownItems", "")
        ' The add button's name ends in a generated number, so it is read from the page rather
        ' than written out.
        Dim addButton As String = Text.RegularExpressions.Regex.Match(html, "priorityaddnew__\d+").Value
        ' The command name is empty; the add button is posted as a field instead. Its paired
        ' priorityAddValues box holds two lines, which become two items.
        h.Post("", "", addButton, "Add Items", addButton.Replace("priorityaddnew", "priorityAddValues"), "Red" & vbCrLf & "Blue")
        ' The items tab posts its rows as the browser does: order, description and availability.
        Dim items As String = "radiogroup_" & EntityList.QualifyListName("SelectedDropdownItems")
        ' The new rows carry negative ids (-1, -2), the keys posted for items not yet stored.
        ' "x_Y" marks each row available.
        html = h.Post("update_0", "", "priorityItemNo1", "-1", "priorityDescription-1", "Red", items & "_-1", "x_Y", "priorityItemNo2", "-2", "priorityDescription-2", "Blue", items & "_-2", "x_Y")
        Assert.Contains("Record Saved", html)
        Dim colourId As Integer = CInt(h.Scalar("SELECT text_type_id FROM cm_text_type WHERE text_type_title = 'Colour'"))
        ' Both items are stored against the new field's text_type_id.
        Assert.Equal(2L, CLng(h.Scalar("SELECT COUNT(*) FROM cm_drop_down_item WHERE text_type_id = ?", colourId)))
        ' Duplicate name: refused.
        h.Menu(Ns & "contractmanager/cm_text_type")
        h.Post("select_NEW", "")
        html = h.Post("update_0", "", title, "Colour", mode, "T", vis, "Y")
        ' "Colour" is taken, so the new field is refused.
        Assert.Contains("This value is already in use with another record", html)
        ' A text field holding a non-numeric contract value may not become numeric (FieldTypeChangeValidator).
        html = h.Post("update_0", "", title, "Reference", mode, "T", vis, "Y")
        ' The same open editor now saves under the unused name "Reference".
        Assert.Contains("Record Saved", html)
        Dim refId As Integer = CInt(h.Scalar("SELECT text_type_id FROM cm_text_type WHERE text_type_title = 'Reference'"))
        ' This stores the non-numeric value 'abc' for contract 5 in the new field.
        h.Execute("INSERT INTO cm_contract_text (contract_id, text_type_id, text_value) VALUES (5, ?, 'abc')", refId)
        h.Menu(Ns & "contractmanager/cm_text_type")
        h.Post("select_" & refId, "")
        html = h.Post("update_0", "", title, "Reference", mode, "N", vis, "Y")
        ' The message counts the contracts holding non-numeric values (1) and lists their ids (5).
        Assert.Contains("This field can not be converted to a numeric value due to non-numeric data in 1 contract. Affected contracts: 5", html)
        ' The refusal keeps entry_mode 'T'.
        Assert.Equal("T", CStr(h.Scalar("SELECT entry_mode FROM cm_text_type WHERE text_type_id = ?", refId)))
        ' Delete of a field that a contract holds: refused.
        h.Menu(Ns & "contractmanager/cm_text_type")
        h.Post("select_" & refId, "")
        html = h.Post("delete_0", "")
        ' Contract 5's value in this field blocks the delete.
        Assert.Contains("This user-defined field may not be deleted as there are contracts which require it", html)
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM cm_text_type WHERE text_type_id = ?", refId)))
    End Sub

    <Fact>
    Public Sub ScheduleTypes()
        Dim h As ScreenHarness = NewHarness()
        h.Menu(Ns & "workflowmanager/wf_sched_type")
        Assert.IsType(Of ScheduleTypeSelectionScreen)(h.Screen)
        h.Post("select_NEW", "")
        Assert.IsType(Of ScheduleTypeScreen)(h.Screen)
        Dim title As String = F("wf_sched_type", "sched_type_title"), simple As String = F("wf_sched_type", "simple_date")
        Dim html As String = h.Post("update_0", "", title, "", simple, "Y")
        Assert.Contains("A value is required for this field", html)
        ' "Start Date" already exists as a schedule type, so the duplicate is refused.
        html = h.Post("update_0", "", title, "Start Date", simple, "Y")
        Assert.Contains("This value is already in use with another record", html)
        html = h.Post("update_0", "", title, "Renewal", F("wf_sched_type", "sched_type_descr"), "Renewal date", simple, "Y", F("wf_sched_type", "default_reminder_text"), "Renew")
        Assert.Contains("Record Saved", html)
        ' simple_date is stored from the posted "Y".
        Assert.Equal("Y", CStr(h.Scalar("SELECT simple_date FROM wf_sched_type WHERE sched_type_title = 'Renewal'")))
        ' Deletes that a rule forbids: the end date (ScheduleTypeDeleteRule), a type that a schedule uses.
        h.Menu(Ns & "workflowmanager/wf_sched_type")
        ' The select suffix 2 is the end date type that the rule protects.
        h.Post("select_2", "")
        html = h.Post("delete_0", "")
        Assert.Contains("You may not delete the end date", html)
        Dim id As Integer = CInt(h.Scalar("SELECT sched_type_id FROM wf_sched_type WHERE sched_type_title = 'Renewal'"))
        ' A minimal schedule row using the Renewal type is enough to block its delete.
        h.Execute("INSERT INTO wf_schedule (sched_id, sched_type_id, simple_date) VALUES (1, ?, 'Y')", id)
        h.Menu(Ns & "workflowmanager/wf_sched_type")
        h.Post("select_" & id, "")
        html = h.Post("delete_0", "")
        Assert.Contains("This schedule type may not be deleted as there are schedules which require it", html)
        ' Neither refused delete removed a type, so the count stays 3. After the allowed delete at
        ' 655 it is 2.
        Assert.Equal(3L, CLng(h.Scalar("SELECT COUNT(*) FROM wf_sched_type")))
        ' A type no rule holds back is deleted.
        h.Execute("DELETE FROM wf_schedule")
        h.Menu(Ns & "workflowmanager/wf_sched_type")
        h.Post("select_" & id, "")
        h.Post("delete_0", "")
        Assert.IsType(Of ScheduleTypeSelectionScreen)(h.Screen)
        Assert.Equal(2L, CLng(h.Scalar("SELECT COUNT(*) FROM wf_sched_type")))
    End Sub

    <Fact>
    Public Sub WorkflowProcessing()
        Dim h As ScreenHarness = NewHarness()
        ' A contract whose End Date reminder (to its first user role, admin) is due today, as the batch tests seed it.
        h.Execute("UPDATE wf_prefs SET smtp_server = ?, system_email = 'ops@example.test', email_onsuccess = 'Y', ack_url = 'http://127.0.0.1/Default.aspx?'", SmtpSink.Host)
        h.Execute("INSERT INTO co_organisation (organisation_id, name) VALUES (1, 'Acme Ltd')")
        h.Execute("INSERT INTO cm_contract (contract_id, title, summary, status_type_id, bus_unit_id, other_party_id) VALUES (1, 'Office lease', 'Lease', 1, 3, 1)")
        h.Execute("INSERT INTO cm_contract_role (contract_id, role_type_id, role_ns, role_ref) VALUES (1, 1, ?, 1)", DataNode.QualifyWithHash("sec_user", "user_id"))
        ' The event is 7 days away and reminder_advance is 7, so next_reminder_date is today and
        ' the run sends the reminder now.
        h.Execute("INSERT INTO wf_schedule (sched_id, source_ns, source_ref, sched_type_id, simple_date, start_on_type, start_on_ref, reminder_type, reminder_advance, reminder_text, next_event_date, next_reminder_date, sched_status) VALUES (1, ?, 1, 2, 'Y', 'D', ?, 'E', 7, 'The lease ends soon', ?, ?, 'O')",
                  DataNode.QualifyWithHash("cm_contract", "contract_id"), Date.Today.AddDays(7).ToString("yyyyMMdd"), Date.Today.AddDays(7), Date.Today)
        Dim html As String = h.Menu(Ns & "workflowmanager/wf_process")
        Assert.IsType(Of WorkflowProcessingScreen)(h.Screen)
        Dim processId As Integer
        ' The sink is created before run_0 so it receives the run's mail. The checks run inside
        ' the Using, before it is disposed.
        Using sink As New SmtpSink()
            html = h.Post("run_0", "")
            ' The highest process_id is the run just made.
            processId = CInt(h.Scalar("SELECT MAX(process_id) FROM wf_process"))
            Assert.Equal("C", CStr(h.Scalar("SELECT process_status FROM wf_process WHERE process_id = ?", processId)))
            ' The expected subject joins the schedule type title, the contract title and the
            ' counterparty name seeded above. The admin user receives exactly one message.
            Assert.Equal("End Date: Office lease - Acme Ltd", Assert.Single(sink.MessagesTo("admin@example.com")).Header("Subject"))
            ' With email_onsuccess set to 'Y', the system address set above also receives exactly
            ' one message.
            Assert.Single(sink.MessagesTo("ops@example.test"))
        End Using
        ' The run's result page offers an events listing keyed by its process_id.
        Assert.Contains("showevents_" & processId, html)
        ' The run's events.
        html = h.Post("showevents_" & processId, "")
        Assert.IsType(Of EventListingScreen)(h.Screen)
        Assert.Contains("The following events were logged during this process:", html)
        Assert.Contains("Reminder sent", html)
        Assert.Contains("to System Administrator", html)
        ' Every mail was accepted, so the listing has no error section.
        Assert.DoesNotContain("The following errors were logged during this process:", html)
        h.Post("return_0", "")
        Assert.IsType(Of WorkflowProcessingScreen)(h.Screen)
        ' A run whose reminder mail the server refuses (a Start Date reminder due today): the listing shows the application log's errors.
        h.Execute("INSERT INTO wf_schedule (sched_id, source_ns, source_ref, sched_type_id, simple_date, start_on_type, start_on_ref, reminder_type, reminder_advance, reminder_text, next_event_date, next_reminder_date, sched_status) VALUES (2, ?, 1, 1, 'Y', 'D', ?, 'E', 7, 'Starts soon', ?, ?, 'O')",
                  DataNode.QualifyWithHash("cm_contract", "contract_id"), Date.Today.AddDays(7).ToString("yyyyMMdd"), Date.Today.AddDays(7), Date.Today)
        ' With Reject set, the sink refuses the mail. The run for the new Start Date reminder is
        ' expected to log errors.
        Using sink As New SmtpSink()
            sink.Reject = True
            h.Post("run_0", "")
        End Using
        ' The id is read again because the second run has a new, higher process_id.
        processId = CInt(h.Scalar("SELECT MAX(process_id) FROM wf_process"))
        html = h.Post("showevents_" & processId, "")
        Assert.Contains("The following errors were logged during this process:", html)
        Assert.Contains("Contract Manager failed to post email to the server '127.0.0.1'", html)
        ' Without the wf_process Edit lock (the user's locks as read at the next log-in) the screen is denied.
        h.Execute("DELETE FROM sec_key WHERE lock_ns = ?", Ns & "data/wf_process/locks/Edit")
        ' The user's options are rebuilt from the database so that the deleted lock takes effect
        ' within this session.
        h.Session.Options = New UserRecord2(h.Session.GetCurrentConnection(), h.Session.Caption)
        h.Menu(Ns & "workflowmanager/wf_process")
        ' AccessDenied is a private field of ScreenBase, read by reflection like StatusMessage.
        Assert.True(CBool(GetType(ScreenBase).GetField("AccessDenied", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(h.Screen)))
    End Sub

    <Fact>
    Public Sub CounterpartiesAndContacts()
        Dim h As ScreenHarness = NewHarness()
        h.Menu(Ns & "contacts/co_organisation")
        Assert.IsType(Of OrganisationListPage)(h.Screen)
        h.Post("select_NEW", "")
        Assert.IsType(Of CounterpartyScreen)(h.Screen)
        Dim html As String = h.Post("update_0", "", F("co_organisation", "name"), "")
        Assert.Contains("A value is required for this field", html)
        ' The active box is posted with its _safety marker. The check that follows shows the
        ' organisation row was written.
        html = h.Post("update_0", "", F("co_organisation", "name"), "Acme Ltd", F("co_organisation", "active"), "on", F("co_organisation", "active") & "_safety", "Y", F("co_organisation", "phone"), "0123")
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM co_organisation WHERE name = 'Acme Ltd'")))
        Dim orgId As Integer = CInt(h.Scalar("SELECT organisation_id FROM co_organisation WHERE name = 'Acme Ltd'"))

        html = h.Menu(Ns & "contacts/co_contact")
        Assert.IsType(Of ContactsPage)(h.Screen)
        ' This posts back the contact filter with the new organisation and the active-only box, so
        ' the list shows that organisation's contacts.
        html = h.Post("autopostback_" & "edit_" & DataNode.QualifyWithHash("dummy", "organisation_id"), "", "edit_" & DataNode.QualifyWithHash("dummy", "organisation_id"), orgId.ToString(), "edit_" & DataNode.QualifyWithHash("dummy", "search_active"), "on", "edit_" & DataNode.QualifyWithHash("dummy", "search_active") & "_safety", "Y")
        h.Post("select_NEW", "", "edit_" & DataNode.QualifyWithHash("dummy", "organisation_id"), orgId.ToString(), "edit_" & DataNode.QualifyWithHash("dummy", "search_active"), "on", "edit_" & DataNode.QualifyWithHash("dummy", "search_active") & "_safety", "Y")
        Assert.IsType(Of ContactScreen)(h.Screen)
        html = h.Post("update_0", "", F("co_contact", "contact_name"), "Ann Lee", F("co_contact", "contact_email"), "not-an-address")
        ' An email without an @ form is refused and quoted back in the message.
        Assert.Contains("'not-an-address' is not a valid email address.", html)
        html = h.Post("update_0", "", F("co_contact", "contact_name"), "Ann Lee", F("co_contact", "contact_email"), "ann@example.test")
        Assert.Equal(orgId, CInt(h.Scalar("SELECT organisation_id FROM co_contact WHERE contact_name = 'Ann Lee'")))
    End Sub

    <Fact>
    Public Sub PreferencesAndTestEmail()
        Dim h As ScreenHarness = NewHarness()
        Dim html As String = h.Menu(Ns & "workflowmanager/wf_prefs")
        Assert.IsType(Of PreferencesPage)(h.Screen)
        Assert.Contains("testemail_", html)
        ' The seed row saves as it is.
        Assert.Contains("Record Saved", h.Post("update_0", ""))
        ' edit_0 reopens the record before a save that empties two required fields.
        h.Post("edit_0", "")
        ' ack_url and email_from_addr are both required, so emptying them is refused.
        html = h.Post("update_0", "", F("wf_prefs", "ack_url"), "", F("wf_prefs", "email_from_addr"), "")
        Assert.Contains("A value is required for this field", html)
        ' Each tab posts only its own fields: the SMTP server is kept from its tab's refused save.
        h.Post("selecttab_SMTPServer", "")
        ' This save posts only the SMTP tab's field.
        h.Post("update_0", "", F("wf_prefs", "smtp_server"), SmtpSink.Host)
        h.Post("selecttab_SystemEmail", "")
        h.Post("update_0", "", F("wf_prefs", "system_email"), "admin@example.test")
        h.Post("selecttab_ReminderEmails", "")
        ' Once the Reminder Emails tab fills the required fields, the save succeeds.
        html = h.Post("update_0", "", F("wf_prefs", "ack_url"), "http://127.0.0.1/Default.aspx", F("wf_prefs", "email_from_addr"), "reminders@example.test")
        Assert.Contains("Record Saved", html)
        Assert.Equal("reminders@example.test", CStr(h.Scalar("SELECT email_from_addr FROM wf_prefs")))
        ' The extra action Send Test Email (WebAppActionList), with the SMTP server as posted on its tab.
        h.Post("edit_0", "")
        ' The SMTP tab is opened because the test email takes its server from the field posted on
        ' that tab.
        h.Post("selecttab_SMTPServer", "")
        Using sink As New SmtpSink()
            html = h.Post("testemail_", "", F("wf_prefs", "smtp_server"), SmtpSink.Host)
            ' The test email goes to the email_from_addr saved at 749. The sink received exactly
            ' one message for it.
            Assert.Contains("Email sent successfully to reminders@example.test", html)
            Assert.Equal(1, sink.MessagesTo("reminders@example.test").Count)
        End Using
        ' The stored SMTP password stays out of the page, and the box posted as shown keeps it.
        h.Execute("UPDATE wf_prefs SET smtp_login_required = 'Y', smtp_login_password = 's3cret'")
        h.Menu(Ns & "workflowmanager/wf_prefs")
        h.Post("edit_0", "")
        html = h.Post("selecttab_SMTPServer", "")
        ' The page's password input is captured to post back whatever it shows.
        Dim box As String = Text.RegularExpressions.Regex.Match(html, "<input[^>]*type=""password""[^>]*>").Value
        ' The stored password value appears nowhere in the page.
        Assert.DoesNotContain("s3cret", html)
        ' The box's shown value is posted back unchanged, and the stored password stays as it was.
        h.Post("update_0", "", F("wf_prefs", "smtp_login_password"), Text.RegularExpressions.Regex.Match(box, "value=""([^""]*)""").Groups(1).Value)
        Assert.Equal("s3cret", CStr(h.Scalar("SELECT smtp_login_password FROM wf_prefs")))
    End Sub

    <Fact>
    Public Sub AboutAndEnvironment()
        Dim h As ScreenHarness = NewHarness()
        Dim html As String = h.Menu(Ns & "contractmanager/about")
        Assert.IsType(Of AboutPanel)(h.Screen)
        Assert.Contains("Licence valid until", html)
        Assert.Contains("Current User ID", html)
        Assert.Contains("Database Version", html)
        html = h.Post("environment_", "")
        Assert.Contains("Short Date", html)
        ' The culture shown is English (United Kingdom) because NewHarness applied en-GB.
        Assert.Contains("English (United Kingdom)", html)
    End Sub

    ''' <summary>User access licences within the shipped limit of 1 are saved; the status types screen shows the licence message with the shipped configuration.</summary>
    <Fact>
    Public Sub UserAccessLicencesAndStatusTypes()
        Dim h As ScreenHarness = NewHarness()
        h.Menu(Ns & "applicationmanager/uals")
        Assert.IsType(Of UserLicenceScreen)(h.Screen)
        Dim pick As String = "list_" & EntityList.QualifyListName("LicencedUsers") & "_"
        ' Selecting users 1 and 2 exceeds the licence limit of 1, so nothing is saved.
        Dim html As String = h.Post("save_0", "", pick & "safety", "Y", pick & "1", "on", pick & "2", "on")
        Assert.Contains("Your selection exceeds the allowed number of users", html)
        ' Only user 2 is selected, which is within the limit.
        html = h.Post("save_0", "", pick & "safety", "Y", pick & "2", "on")
        Assert.Contains("Details Saved", html)
        ' The licence row for app_id 1 now names user 2.
        Assert.Equal(2L, h.Scalar("SELECT user_id FROM app_user_access WHERE app_id = 1"))
        ' Shipped configuration (not Enterprise): status types are refused with the licence message.
        Assert.Equal("Your licence does not allow for customising Contract Statuses", MenuStatus(h, Ns & "contractmanager/cm_status_type"))
    End Sub

End Class
