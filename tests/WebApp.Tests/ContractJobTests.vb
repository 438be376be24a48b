''' <summary>The contract jobs of the web site, through the screen code as Default.aspx joins it.</summary>
Public Class ContractJobTests

    ''' <summary>The data namespace DataNode qualifies table and field names with.</summary>
    Private Shared ReadOnly Ns As String = DataNode.QualifyName("")
    ''' <summary>
    ''' Action URI of the Today panel, passed to h.Menu. The panel also appears as the starting
    ''' screen without a menu call, as the first test shows.
    ''' </summary>
    Private Const Today As String = "http://www.priritra.com/ns/contractmanager/today"
    ''' <summary>
    ''' Action URI of the contract search screen. SearchContractsAndOpenAResult opens it through
    ''' h.Menu and expects a ContractSearchPage.
    ''' </summary>
    Private Const Search As String = "http://www.priritra.com/ns/contractmanager/cm_contract"
    ''' <summary>
    ''' Action URI that starts the new-contract wizard. h.Menu with it yields a WizardControl whose
    ''' first step is contract type selection.
    ''' </summary>
    Private Const Wizard As String = "http://www.priritra.com/ns/contractmanager/wizards/ContractEntry/Run"

    ''' <summary>A contract type "Lease" (statuses Open/Closed, role type Manager held by users,
    ''' schedule types Start/End Date, text field Rent) as the admin screens would set it up.</summary>
    Private Shared Sub AddLeaseType(ByVal h As ScreenHarness)
        ' Contract type 1 allows both master and sub contracts ('Y', 'Y'). Every seeded row uses
        ' bus_unit_id 3, so all contracts, roles and fields below belong to one business unit.
        h.Execute("INSERT INTO cm_contract_type (contract_type_id, contr_type_descr, bus_unit_id, master_contract, sub_contract, def_contr_title) VALUES (1, 'Lease', 3, 'Y', 'Y', 'Contract title')")
        ' Status types 1 and 2 are Open and Closed. AddContract uses 1, and EditAndSaveAContract
        ' saves 2 to prove the status change is stored.
        h.Execute("INSERT INTO cm_contract_type_status (contract_type_id, status_type_id, selectionOption, sortingOrder) VALUES (1, 1, 'Y', 1)")
        h.Execute("INSERT INTO cm_contract_type_status (contract_type_id, status_type_id, selectionOption, sortingOrder) VALUES (1, 2, 'Y', 2)")
        ' role_ns is the qualified key of sec_user, so this role's role_ref is read as a user_id.
        ' AddContract writes the same role_ns, which links its role row to this type.
        h.Execute("INSERT INTO cm_role_type (role_type_id, role_type_title, role_type_descr, role_ns, escalation_order, bus_unit_id) VALUES (1, 'Manager', 'Contract manager', ?, 1, 3)", Ns & "sec_user#user_id")
        h.Execute("INSERT INTO cm_contract_type_role (contract_type_id, role_type_id, selectionOption, sortingOrder) VALUES (1, 1, 'Y', 1)")
        ' Schedule types 1 and 2 are Start and End Date. The tests use sched_type_id 2 wherever an
        ' End Date schedule is meant.
        h.Execute("INSERT INTO cm_contract_type_sched (contract_type_id, sched_type_id, selectionOption, sortingOrder) VALUES (1, 1, 'Y', 1)")
        h.Execute("INSERT INTO cm_contract_type_sched (contract_type_id, sched_type_id, selectionOption, sortingOrder) VALUES (1, 2, 'Y', 2)")
        ' entry_mode 'T' with max_length 50 makes Rent a text field. IncludeATextFieldAndSave
        ' contrasts it with a numeric type, entry_mode 'N'.
        h.Execute("INSERT INTO cm_text_type (text_type_id, text_type_title, text_type_descr, entry_mode, max_length, bus_unit_id) VALUES (1, 'Rent', 'Monthly rent', 'T', 50, 3)")
        h.Execute("INSERT INTO cm_contract_type_text (contract_type_id, text_type_id, selectionOption, sortingOrder) VALUES (1, 1, 'Y', 1)")
        ' Organisation 1 is the counterparty. AddContract points other_party_id at it for every
        ' contract.
        h.Execute("INSERT INTO co_organisation (organisation_id, name, active, bus_unit_id) VALUES (1, 'Acme Properties', 'Y', 3)")
    End Sub

    ''' <summary>An open Lease contract in which the admin (user 1) is the Manager.</summary>
    Private Shared Sub AddContract(ByVal h As ScreenHarness, ByVal id As Integer, ByVal title As String)
        ' The summary is built in SQL with the || operator from the same title, so contract 5 gets
        ' "Summary of Office lease". TodayListsMyContractAndOpensItsSummary asserts exactly that
        ' text.
        h.Execute("INSERT INTO cm_contract (contract_id, title, summary, contract_type_id, status_type_id, bus_unit_id, other_party_id) VALUES (?, ?, 'Summary of ' || ?, 1, 1, 3, 1)", id, title, title)
        ' role_ref 1 with the sec_user role_ns makes user 1 the Manager. That is why the contract
        ' shows up in the admin's MyContracts list on the Today page.
        h.Execute("INSERT INTO cm_contract_role (contract_id, role_type_id, role_ns, role_ref) VALUES (?, 1, ?, 1)", id, Ns & "sec_user#user_id")
    End Sub

    <Fact>
    Public Sub TodayListsMyContractAndOpensItsSummary()
        Dim h As New ScreenHarness()
        AddLeaseType(h)
        AddContract(h, 5, "Office lease")
        ' a review date set relative to a schedule the contract does not have
        h.Execute("INSERT INTO wf_sched_type (sched_type_id, sched_type_title, sched_type_descr, simple_date, bus_unit_id) VALUES (3, 'Review', 'Rent review', 'N', 3)")
        ' start_on_type 'R' makes this schedule relative to another schedule that contract 5
        ' lacks. The test only needs the Today page and the Schedule tab to still render with it
        ' in place.
        h.Execute("INSERT INTO wf_schedule (sched_id, source_ns, source_ref, sched_type_id, simple_date, start_on_type, start_on_ref, sched_status) VALUES (1, ?, '5', 3, 'N', 'R', 'RELATIVE,9,+,2,W', 'O')", Ns & "cm_contract#contract_id")
        Assert.IsType(Of TodayContractsPanel)(h.Screen)
        Dim html As String = h.Render()
        ' This test records no workflow run, so the panel is expected to show its not-yet-run
        ' notice. The apostrophe arrives HTML-encoded as &#39;.
        Assert.Contains("Reminder Processing hasn&#39;t been run yet", html)
        Assert.Contains("MyContracts_select_5", html)
        Assert.Contains("Office lease", html)
        ' The select command's suffix is the contract_id (5 from AddContract). Posting it moves
        ' the harness from the Today panel to ContractDetailsPage.
        html = h.Post("MyContracts_select_5", "")
        Assert.IsType(Of ContractDetailsPage)(h.Screen)
        Assert.Contains("Office lease", html)
        Assert.Contains("Summary of Office lease", html)
        ' view_0 goes from the details page to the editor. The Schedule tab must then list the
        ' Review type, even though that schedule's reference does not resolve.
        h.Post("view_0", "")
        Assert.IsType(Of ContractEditPage)(h.Screen)
        Assert.Contains("Review", h.Post("selecttab_Schedule", ""))
    End Sub

    <Fact>
    Public Sub EditAndSaveAContract()
        Dim h As New ScreenHarness()
        AddLeaseType(h)
        AddContract(h, 5, "Office lease")
        h.Post("MyContracts_select_5", "")
        Dim html As String = h.Post("edit_0", "")
        Assert.IsType(Of ContractEditPage)(h.Screen)
        ' The editor is pre-filled from the stored row. The title appears as an input value
        ' attribute, not as plain text.
        Assert.Contains("value=""Office lease""", html)
        Dim Title As String = "edit_" & Ns & "cm_contract#title"
        Dim Summary As String = "edit_" & Ns & "cm_contract#summary"
        Dim Status As String = "edit_" & Ns & "cm_contract#status_type_id"
        ' a required field left empty is refused with the screen's message
        h.Post("update_0", "", Title, "", Summary, "s", Status, "1")
        ' The empty title was refused, so the stored title is unchanged. The summary "s" and
        ' status 1 posted alongside it were not saved either.
        Assert.Equal("Office lease", h.Scalar("SELECT title FROM cm_contract WHERE contract_id = 5"))
        ' save
        h.Post("update_0", "", Title, "Head office lease", Summary, "Ten years", Status, "2")
        Assert.Equal("Head office lease", h.Scalar("SELECT title FROM cm_contract WHERE contract_id = 5"))
        ' Status 2 (Closed) was posted and is stored as a 64-bit integer, hence 2L.
        Assert.Equal(2L, h.Scalar("SELECT status_type_id FROM cm_contract WHERE contract_id = 5"))
        ' The save updates the contract without adding or dropping its role row, so the count
        ' stays 1.
        Assert.Equal(1L, h.Scalar("SELECT COUNT(*) FROM cm_contract_role WHERE contract_id = 5"))
        ' an edit is kept when another tab is opened before Save
        h.Post("edit_0", "")
        ' The new title is posted with the tab switch, not with Save. The following update_0 posts
        ' no fields, so the stored title shows the editor carried the tab-switch value into the
        ' save.
        h.Post("selecttab_Schedule", "", Title, "Main office lease")
        h.Post("update_0", "")
        Assert.Equal("Main office lease", h.Scalar("SELECT title FROM cm_contract WHERE contract_id = 5"))
        ' a delete posted on the contract page, which offers no Delete button, is refused
        h.Post("edit_0", "")
        ' The posted delete_0 command is not acted on. Both checks that follow confirm that the
        ' contract and its role row remain.
        h.Post("delete_0", "")
        Assert.Equal(1L, h.Scalar("SELECT COUNT(*) FROM cm_contract WHERE contract_id = 5"))
        Assert.Equal(1L, h.Scalar("SELECT COUNT(*) FROM cm_contract_role WHERE contract_id = 5"))
    End Sub

    <Fact>
    Public Sub SearchContractsAndOpenAResult()
        Dim h As New ScreenHarness()
        AddLeaseType(h)
        AddContract(h, 5, "Office lease")
        AddContract(h, 6, "Warehouse lease")
        ' End Date schedules: the office lease ends in 5 days, the warehouse lease in 20
        For Each ends As Integer() In New Integer()() {New Integer() {5, 5}, New Integer() {6, 20}}
            ' Each pair is {contract_id, days until end}. The first value serves as both sched_id
            ' and source_ref, and next_event_date is today plus the second value. So contract 5
            ' ends in 5 days and contract 6 in 20.
            h.Execute("INSERT INTO wf_schedule (sched_id, source_ns, source_ref, sched_type_id, simple_date, start_on_type, next_event_date, sched_status) VALUES (?, ?, ?, 2, 'Y', 'D', ?, 'O')", ends(0), Ns & "cm_contract#contract_id", ends(0), Date.Today.AddDays(ends(1)))
        Next
        Dim html As String = h.Menu(Search)
        Assert.IsType(Of ContractSearchPage)(h.Screen)
        ' Search fields live in the "dummy" table namespace. Each line of the search form is
        ' numbered with a suffix such as _0.
        Dim F As String = "edit_" & Ns & "dummy#"
        ' simple: any field contains
        html = h.Post("search_0", "", F & "search_value_0", "warehouse")
        ' Only "Warehouse lease" contains "warehouse", matched without regard to case. One item is
        ' found.
        Assert.Contains("Items found: 1", html)
        Assert.Contains("Warehouse lease", html)
        Assert.DoesNotContain("Office lease", html)
        ' advanced: title equals, and role "ASSIGNED"
        h.Post("advancedmode_0", "")
        ' EQUALS with "office LEASE" still matches "Office lease", so the comparison ignores case.
        ' The empty status_option keeps status from filtering.
        html = h.Post("search_0", "", F & "search_type_0", "-1", F & "search_mode_0", "EQUALS", F & "search_value_0", "office LEASE", F & "status_option", "")
        Assert.Contains("Items found: 1", html)
        Assert.Contains("Office lease", html)
        ' the same line switched from the title to the End Date, due in 10 days
        html = h.Post("search_0", "", F & "search_type_0", "N2", F & "search_mode_0", "DUENDAYS", F & "search_value_0", "10", F & "status_option", "")
        Assert.Contains("Items found: 1", html)
        Assert.Contains("Office lease", html)
        ' any schedule due in 10 days
        html = h.Post("search_0", "", F & "search_type_0", "-5", F & "search_mode_0", "DUENDAYS", F & "search_value_0", "10", F & "status_option", "")
        Assert.Contains("Items found: 1", html)
        Assert.Contains("Office lease", html)
        ' any field at least "T": only the warehouse lease's title
        html = h.Post("search_0", "", F & "search_type_0", "", F & "search_mode_0", "GREATERTHANOREQUALTO", F & "search_value_0", "T", F & "status_option", "")
        Assert.Contains("Items found: 1", html)
        Assert.Contains("Warehouse lease", html)
        ' the Rent text below "K": only the warehouse lease's "High"
        h.Execute("INSERT INTO cm_contract_text (contract_id, text_type_id, text_value) VALUES (5, 1, 'Low')")
        h.Execute("INSERT INTO cm_contract_text (contract_id, text_type_id, text_value) VALUES (6, 1, 'High')")
        ' "High" < "K" because 'H' < 'K', while "Low" is above it. So only contract 6 matches its
        ' Rent value.
        html = h.Post("search_0", "", F & "search_type_0", "U1", F & "search_mode_0", "LESSTHAN", F & "search_value_0", "K", F & "status_option", "")
        Assert.Contains("Items found: 1", html)
        Assert.Contains("Warehouse lease", html)
        ' With every condition empty and role_user -1, no line narrows the result, so both seeded
        ' contracts are found.
        html = h.Post("search_0", "", F & "role_user", "-1", F & "status_option", "", F & "search_type_0", "", F & "search_mode_0", "", F & "search_value_0", "")
        Assert.Contains("Items found: 2", html)
        ' an event date that is no date is refused with the screen's message
        html = h.Post("search_0", "", F & "search_type_0", "-5", F & "search_value_0", "someday", F & "status_option", "")
        Assert.Contains("Invalid date at line 1", html)
        ' related search, clear, then open a result
        html = h.Post("searchrelated_5", "")
        Assert.Contains("Items found: 1", html)
        html = h.Post("clear_0", "")
        ' After clear_0, the form no longer carries the value 5 left by the related search.
        Assert.DoesNotContain("value=""5""", html)
        h.Post("search_0", "", F & "status_option", "")
        ' The view command's suffix is the contract_id. Opening 6 lands in the editor showing its
        ' title.
        h.Post("view_6", "")
        Assert.IsType(Of ContractEditPage)(h.Screen)
        Assert.Contains("Warehouse lease", h.Render())
    End Sub

    <Fact>
    Public Sub AcknowledgeAReminderFromItsEmailLink()
        Dim h As New ScreenHarness()
        AddLeaseType(h)
        AddContract(h, 5, "Office lease")
        ' The schedule reminds user 1 ('U', 'USER,1') 14 days ahead. The event row at 179 is that
        ' reminder, already marked sent ('S').
        h.Execute("INSERT INTO wf_schedule (sched_id, source_ns, source_ref, sched_type_id, simple_date, reminder_type, reminder_ref, reminder_advance, reminder_text, sched_status) VALUES (1, ?, '5', 2, ?, 'U', 'USER,1', 14, 'Renew the lease', 'O')", Ns & "cm_contract#contract_id", New Date(2030, 1, 31))
        h.Execute("INSERT INTO wf_sched_event (event_id, sched_id, event_type_id, process_id, event_date, reminder_status, reminder_sent_to) VALUES (10, 1, 2, 1, ?, 'S', 'USER,1')", New Date(2030, 1, 31))
        ' an unknown reminder is refused with the screen's message
        Dim html As String = h.Command("acknowledge", "99")
        Assert.IsType(Of AcknowledgeReminderScreen)(h.Screen)
        Assert.Contains("99 is not a valid reminder", html)
        ' The valid case runs on a new harness seeded the same way as the first, so no state from
        ' the refused command carries over.
        h = New ScreenHarness()
        AddLeaseType(h)
        AddContract(h, 5, "Office lease")
        h.Execute("INSERT INTO wf_schedule (sched_id, source_ns, source_ref, sched_type_id, simple_date, reminder_type, reminder_ref, reminder_advance, reminder_text, sched_status) VALUES (1, ?, '5', 2, ?, 'U', 'USER,1', 14, 'Renew the lease', 'O')", Ns & "cm_contract#contract_id", New Date(2030, 1, 31))
        h.Execute("INSERT INTO wf_sched_event (event_id, sched_id, event_type_id, process_id, event_date, reminder_status, reminder_sent_to) VALUES (10, 1, 2, 1, ?, 'S', 'USER,1')", New Date(2030, 1, 31))
        html = h.Command("acknowledge", "10")
        Assert.Contains("Office lease", html)
        ' Raw apostrophes are turned into &#39; before the check, so the text matches whether the
        ' page encoded them or not.
        Assert.Contains("Click &#39;Acknowledge&#39;", html.Replace("'", "&#39;"))
        ' Posting __EVENTTARGET acknowledge is the button press. The previous Command only
        ' displayed the reminder.
        html = h.Command("acknowledge", "10", "__EVENTTARGET", "acknowledge")
        Assert.Contains("has been accepted", html)
        Assert.Equal("K", h.Scalar("SELECT reminder_status FROM wf_sched_event WHERE event_id = 10"))
        Assert.Equal("USER,1", h.Scalar("SELECT reminder_ack_by FROM wf_sched_event WHERE event_id = 10"))
        Assert.Equal(1L, h.Scalar("SELECT COUNT(*) FROM wf_sched_event WHERE sched_id = 1 AND event_type_id = 4"))
        ' a second acknowledgement is refused
        html = h.Command("acknowledge", "10", "__EVENTTARGET", "acknowledge")
        ' The event is already 'K', so a repeated press is refused.
        Assert.Contains("already been acknowledged", html)
    End Sub

    <Fact>
    Public Sub NewContractWizard()
        Dim h As New ScreenHarness()
        AddLeaseType(h)
        Dim html As String = h.Menu(Wizard)
        Dim C As String = "edit_" & Ns & "cm_contract#"
        Assert.IsType(Of WizardControl)(h.Screen)
        Assert.Contains("1: Contract Type Selection", html)
        ' This step posts contract type 1 (Lease). The following CONTINUE_8 with no fields moves
        ' on to the counterparty step.
        h.Post("CONTINUE_8", "", C & "contract_type_id", "1")
        html = h.Post("CONTINUE_8", "")
        Assert.Contains("Or enter a new counterparty", html)
        ' no counterparty chosen or entered: refused with the field's message
        html = h.Post("CONTINUE_8", "", C & "other_party_id", "", "edit_" & Ns & "dummy#OtherPartyName", "")
        Assert.Contains("A value is required for this field", html)
        ' Entering a new counterparty name instead of picking one is accepted. The wizard advances
        ' to the summary step.
        html = h.Post("CONTINUE_8", "", C & "other_party_id", "", "edit_" & Ns & "dummy#OtherPartyName", "Globex")
        Assert.Contains("Contract summary", html)
        h.Post("CONTINUE_8", "", C & "title", "Shop lease", C & "summary", "Five years")
        ' Going BACK_0 and then forward again re-posts the title and summary. This shows the
        ' wizard accepts the step a second time.
        h.Post("BACK_0", "")
        h.Post("CONTINUE_8", "", C & "title", "Shop lease", C & "summary", "Five years")
        ' The remaining steps need no input. After them the page offers FINISH_0.
        h.Post("CONTINUE_8", "")
        h.Post("CONTINUE_8", "")
        html = h.Post("CONTINUE_8", "")
        Assert.Contains("FINISH_0", html)
        ' Finish saves nothing by itself. The row only exists after the update_0 at 229.
        html = h.Post("FINISH_0", "")
        ' Finish hands the entered contract to the Contract Maintenance screen, whose Save stores it
        Assert.IsType(Of ContractEditPage)(h.Screen)
        Assert.Contains("value=""Shop lease""", html)
        h.Post("update_0", "", C & "title", "Shop lease", C & "summary", "Five years", C & "status_type_id", "1")
        Assert.Equal(1L, h.Scalar("SELECT COUNT(*) FROM cm_contract WHERE title = 'Shop lease' AND summary = 'Five years'"))
        ' The join through other_party_id shows that saving also created the organisation from the
        ' entered name and linked it.
        Assert.Equal("Globex", h.Scalar("SELECT o.name FROM cm_contract c JOIN co_organisation o ON o.organisation_id = c.other_party_id WHERE c.title = 'Shop lease'"))
    End Sub

    ''' <summary>Opens contract 5 for editing from the Today page.</summary>
    Private Shared Function EditContract(ByVal h As ScreenHarness) As String
        h.Post("MyContracts_select_5", "")
        ' This assumes contract 5 exists and is in the admin's Today list, as AddContract sets it
        ' up.
        Return h.Post("edit_0", "")
    End Function

    ''' <summary>
    ''' Namespace prefix of the entity lists. It is joined with list names such as
    ''' ContractTextFields to build posted control names.
    ''' </summary>
    Private Const L As String = "http://www.namespaces.example/ns/data/lists#"

    ''' <summary>Saves the contract editor with its summary fields as they are.</summary>
    Private Shared Function SaveContract(ByVal h As ScreenHarness) As String
        ' This overwrites the summary with "s" and the status with 1 (Open) on every call. Callers
        ' check other fields, not these.
        Return h.Post("update_0", "", "edit_" & Ns & "cm_contract#title", "Office lease", "edit_" & Ns & "cm_contract#summary", "s", "edit_" & Ns & "cm_contract#status_type_id", "1")
    End Function

    <Fact>
    Public Sub TodayListOptionsSaveAndRestoreDefaults()
        Dim h As New ScreenHarness()
        ' Posted name of the MyContracts setting, the number of contracts the Today list shows.
        Dim Cap As String = "edit_http://www.priritra.com/ns/data/setting/virtual#MyContracts"
        h.Post("MyContracts_OPTIONS", "")
        Assert.IsType(Of SettingsEditor)(h.Screen)
        ' a value out of range is refused with the screen's message
        Assert.Contains("Value must be between 1 and 100", h.Post("update_0", "", Cap, "0"))
        Assert.IsType(Of SettingsEditor)(h.Screen)
        h.Post("update_0", "", Cap, "3")
        Assert.IsType(Of TodayContractsPanel)(h.Screen)
        ' The setting is stored as text, so the check compares with "3", not a number.
        Assert.Equal("3", h.Scalar("SELECT setting_value FROM app_user_setting WHERE setting_code = 'MyContracts'"))
        Assert.Contains("value=""3""", h.Post("MyContracts_OPTIONS", ""))
        ' The defaults button refills the box with 10 even though 3 was posted. The following
        ' update stores it, as 262 checks.
        Assert.Contains("value=""10""", h.Post("restoredefaults_0", "", Cap, "3"))
        h.Post("update_0", "", Cap, "10")
        Assert.Equal("10", h.Scalar("SELECT setting_value FROM app_user_setting WHERE setting_code = 'MyContracts'"))
    End Sub

    <Fact>
    Public Sub IncludeATextFieldAndSave()
        Dim h As New ScreenHarness()
        AddLeaseType(h)
        AddContract(h, 5, "Office lease")
        EditContract(h)
        ' The NEW command on the ContractTextFields list opens the selector of text fields the
        ' contract type allows.
        h.Post("detailfield_" & L & "ContractTextFields_NEW", "")
        Assert.IsType(Of TextFieldEditor)(h.Screen)
        ' Choosing the _1_Y option includes text type 1 (Rent). Back on the editor, the row is
        ' written only by the SaveContract that follows.
        h.Post("update_0", "", "radiogroup_" & L & "ContractTextFields_1", "list_" & L & "ContractTextFields_1_Y", "radiogroup_" & L & "ContractTextFields_safety", "Y")
        Assert.IsType(Of ContractEditPage)(h.Screen)
        Dim html As String = SaveContract(h)
        Assert.Contains("Record Saved", html)
        Assert.Contains("Rent", html)
        Assert.Equal(1L, h.Scalar("SELECT COUNT(*) FROM cm_contract_text WHERE contract_id = 5 AND text_type_id = 1"))
        ' a number field added with text is refused
        h.Execute("INSERT INTO cm_text_type (text_type_id, text_type_title, text_type_descr, entry_mode, significant_figures, decimal_places, bus_unit_id) VALUES (2, 'Deposit', 'Deposit paid', 'N', 10, 2, 3)")
        h.Execute("INSERT INTO cm_contract_type_text (contract_type_id, text_type_id, selectionOption, sortingOrder) VALUES (1, 2, 'Y', 2)")
        h.Post("edit_0", "")
        h.Post("detailfield_" & L & "ContractTextFields_NEW", "")
        h.Post("update_0", "", "radiogroup_" & L & "ContractTextFields_2", "list_" & L & "ContractTextFields_2_Y", "radiogroup_" & L & "ContractTextFields_safety", "Y")
        ' "abc" is not a number, so the save is refused and no row for type 2 is written.
        html = h.Post("update_0", "", "edit_" & Ns & "cm_contract_text#numeric_value_2", "abc")
        Assert.Contains("must be a valid number", html)
        Assert.Equal(0L, h.Scalar("SELECT COUNT(*) FROM cm_contract_text WHERE contract_id = 5 AND text_type_id = 2"))
        ' a negative amount of ten figures is saved
        html = h.Post("update_0", "", "edit_" & Ns & "cm_contract_text#numeric_value_2", "-123456789.5")
        Assert.Contains("Record Saved", html)
        Assert.Equal(1L, h.Scalar("SELECT COUNT(*) FROM cm_contract_text WHERE contract_id = 5 AND text_type_id = 2"))
    End Sub

    <Fact>
    Public Sub RoleSelectorAndNewContactForARole()
        Dim h As New ScreenHarness()
        AddLeaseType(h)
        h.Execute("INSERT INTO cm_role_type (role_type_id, role_type_title, role_type_descr, role_ns, escalation_order, bus_unit_id) VALUES (2, 'Landlord contact', 'Contact at the landlord', ?, 2, 3)", Ns & "co_contact#contact_id")
        ' Role type 2's role_ns is co_contact, so its role_ref is a contact_id.
        h.Execute("INSERT INTO cm_contract_type_role (contract_type_id, role_type_id, selectionOption, sortingOrder) VALUES (1, 2, 'S', 2)")
        AddContract(h, 5, "Office lease")
        EditContract(h)
        Dim html As String = h.Post("detailfield_" & L & "ContractRoles_NEW", "")
        Assert.IsType(Of ContractRoleSelectorPage)(h.Screen)
        Assert.Contains("Manager", html)
        ' This includes role type 2 on the contract. The editor's RoleAssignment tab then offers a
        ' new-contact action for it.
        html = h.Post("update_0", "", "radiogroup_" & L & "ContractRoles_2", "list_" & L & "ContractRoles_2_Y", "radiogroup_" & L & "ContractRoles_safety", "Y")
        Assert.IsType(Of ContractEditPage)(h.Screen)
        Assert.Contains("EnterRolesNewContact_2", h.Post("selecttab_RoleAssignment", ""))
        ' The suffix and the argument are both role type 2. The AddContactRecord screen opens for
        ' that role.
        h.Post("EnterRolesNewContact_2", "2")
        Assert.IsType(Of AddContactRecord)(h.Screen)
        Dim CC As String = "edit_" & Ns & "co_contact#"
        h.Post("update_0", "", CC & "contact_name", "Jane Roe", CC & "contact_email", "jane@example.com", CC & "contact_note", "")
        SaveContract(h)
        Assert.Equal(1L, h.Scalar("SELECT COUNT(*) FROM co_contact WHERE contact_name = 'Jane Roe'"))
        ' The join on role_ref = contact_id proves that the role row points at the contact just
        ' created.
        Assert.Equal(1L, h.Scalar("SELECT COUNT(*) FROM cm_contract_role r JOIN co_contact c ON r.role_ref = c.contact_id WHERE r.contract_id = 5 AND r.role_type_id = 2"))
    End Sub

    <Fact>
    Public Sub AddASchedule()
        Dim h As New ScreenHarness()
        AddLeaseType(h)
        AddContract(h, 5, "Office lease")
        EditContract(h)
        h.Post("detailfield_" & L & "ContractSchedules_NEW", "")
        Assert.IsType(Of ScheduleSelectionForm)(h.Screen)
        ' This includes schedule type 2 (End Date). The wf_schedule row only appears after the
        ' SaveContract at 327.
        h.Post("update_0", "", "radiogroup_" & L & "ContractSchedules_2", "list_" & L & "ContractSchedules_2_Y", "radiogroup_" & L & "ContractSchedules_safety", "Y")
        Assert.IsType(Of ContractEditPage)(h.Screen)
        Assert.Contains("Record Saved", SaveContract(h))
        Assert.Equal(1L, h.Scalar("SELECT COUNT(*) FROM wf_schedule WHERE source_ref = '5' AND sched_type_id = 2"))
        ' a second Save in the same editor updates the schedule it added
        Assert.Contains("Record Saved", SaveContract(h))
        ' its start date, posted as the page's script writes it (yyyyMMdd), is saved and shown as a date
        h.Post("edit_0", "")
        h.Post("selecttab_Schedule", "")
        ' The field's suffix is schedule type 2. The date is posted in the yyyyMMdd form that the
        ' page's script produces.
        Dim html As String = h.Post("update_0", "", "sched_start_on_ref_2", "20261227")
        ' The reference is stored as the posted string, while the page shows it through
        ' ToShortDateString in the current culture.
        Assert.Equal("20261227", h.Scalar("SELECT start_on_ref FROM wf_schedule WHERE source_ref = '5'"))
        Assert.Contains(New Date(2026, 12, 27).ToShortDateString(), html)
        ' the Today page reads the event date that save stored
        Assert.Contains("Office lease", h.Menu(Today))
        ' two schedules set relative to each other are refused with the screen's message
        h.Execute("INSERT INTO wf_schedule (sched_id, source_ns, source_ref, sched_type_id, simple_date, start_on_type, start_on_ref, sched_status) VALUES (9, ?, '5', 1, 'N', 'R', 'RELATIVE,2,+,2,W', 'O')", Ns & "cm_contract#contract_id")
        ' The End Date schedule is pointed at the schedule added above, which already points back
        ' at it, so each depends on the other.
        h.Execute("UPDATE wf_schedule SET start_on_type = 'R', start_on_ref = 'RELATIVE,1,+,2,W' WHERE source_ref = '5' AND sched_type_id = 2")
        EditContract(h)
        SaveContract(h)
        ' The save itself is not checked. The circular-reference message is read from the Schedule
        ' tab opened afterwards.
        Assert.Contains("The end date has a circular reference", h.Post("selecttab_Schedule", ""))
    End Sub

    <Fact>
    Public Sub LinkAMasterContract()
        Dim h As New ScreenHarness()
        AddLeaseType(h)
        AddContract(h, 5, "Office lease")
        AddContract(h, 6, "Parking lease")
        EditContract(h)
        Dim M As String = "edit_" & Ns & "cm_contract#master_contract_id"
        Dim html As String = h.Post("detailfield_" & L & "MasterContracts_NEW", "")
        Assert.IsType(Of MasterContractEditScreen)(h.Screen)
        ' The editor offers other contracts as masters but leaves out the one being edited.
        Assert.Contains("Parking lease", html)
        Assert.DoesNotContain("Office lease", html)
        ' a contract as its own master is refused with the validator's message
        Assert.Contains("You may not select a contract as its own master", h.Post("update_0", "", M, "5"))
        Assert.IsType(Of MasterContractEditScreen)(h.Screen)
        h.Post("update_0", "", M, "6")
        Assert.IsType(Of ContractEditPage)(h.Screen)
        SaveContract(h)
        ' master_contract_id is written only by the SaveContract, after the master screen returned
        ' to the editor.
        Assert.Equal(6L, h.Scalar("SELECT master_contract_id FROM cm_contract WHERE contract_id = 5"))
    End Sub

    <Fact>
    Public Sub ViewAndRemoveAContractDocument()
        Dim h As New ScreenHarness()
        AddLeaseType(h)
        AddContract(h, 5, "Office lease")
        ' The document is linked to contract 5 through source_ns and source_ref, and its bytes are
        ' the ASCII of the text checked at 384.
        h.Execute("INSERT INTO doc_document (document_id, source_ns, source_ref, filename, description, document, dtloaded, loadedby, versionno) VALUES (1, ?, 5, 'lease.txt', 'Signed lease', ?, ?, 1, '1')", Ns & "cm_contract#contract_id", Text.Encoding.ASCII.GetBytes("LEASE TEXT"), New DateTime(2026, 1, 2))
        EditContract(h)
        Dim D As String = "detailfield_" & L & "ContractDocuments_"
        Dim html As String = h.Post("selecttab_Documents", "")
        Assert.Contains("Signed lease", html)
        Assert.Contains(D & "NEW", html)
        ' rows are keyed by their list key (a generated id), not by document_id
        Dim Key As String = Text.RegularExpressions.Regex.Match(html, "ContractDocuments_VIEWDOC_([^""]+)""").Groups(1).Value
        ' The delete command for the row uses the same generated key as its view command.
        Assert.Contains(D & "DELETE_" & Key, html)
        ' Viewing hands over to DocumentHandler. The file's bytes appear in ResponseText rather
        ' than in the rendered page.
        h.Post(D & "VIEWDOC_" & Key, "")
        Assert.IsType(Of DocumentHandler)(h.Screen)
        Assert.Contains("LEASE TEXT", h.ResponseText)
        ' the next postback is passed on to the contract editor
        h.Post(D & "DELETE_" & Key, "")
        Assert.IsType(Of ContractEditPage)(h.Screen)
        Assert.Contains("Record Saved", SaveContract(h))
        ' The document row is checked after the save, which is when its removal is expected to be
        ' stored.
        Assert.Equal(0L, h.Scalar("SELECT COUNT(*) FROM doc_document WHERE document_id = 1"))
    End Sub

    <Fact>
    Public Sub UploadAContractDocument()
        Dim h As New ScreenHarness()
        AddLeaseType(h)
        AddContract(h, 5, "Office lease")
        EditContract(h)
        Dim html As String = h.Post("detailfield_" & L & "ContractDocuments_NEW", "")
        Assert.IsType(Of ContractFileUpload)(h.Screen)
        ' The match ignores case and reads the name of the file input, which the page writes with
        ' type=file unquoted.
        Dim File As String = Text.RegularExpressions.Regex.Match(html, "type=file name=""([^""]+)""", Text.RegularExpressions.RegexOptions.IgnoreCase).Groups(1).Value
        html = h.Upload("update_0", File, "C:\docs\lease.txt", "LEASE TEXT")
        Assert.IsType(Of ContractEditPage)(h.Screen)
        Assert.Contains("Record Saved", SaveContract(h))
        ' The posted path is a full path, but only "lease.txt" is stored. The directory part is
        ' dropped.
        Assert.Equal("lease.txt", h.Scalar("SELECT filename FROM doc_document WHERE source_ref = 5"))
        Assert.Equal("LEASE TEXT", Text.Encoding.ASCII.GetString(CType(h.Scalar("SELECT document FROM doc_document WHERE source_ref = 5"), Byte())))
    End Sub

End Class
