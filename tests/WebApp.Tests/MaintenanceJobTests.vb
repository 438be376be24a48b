''' <summary>
''' The maintenance, workflow and contact screens of the web site (issue 9, J21-J35), through the
''' screen code as Default.aspx joins it: a main-menu choice (EditHandlerFactory's action URIs),
''' then the screen's own command names. Behind the licence check (ScreenHarness).
''' </summary>
Public Class MaintenanceJobTests

    Private Const Ns As String = "http://www.priritra.com/ns/"

    ''' <summary>The harness. Its session has no culture: under the test runner Mono reads no
    ''' appSettings, so the site's Web.config OverrideCulture (en-GB) is applied here as
    ''' CultureSelector.SelectCulture applies it on the site.</summary>
    Private Shared Function NewHarness() As ScreenHarness
        Dim h As New ScreenHarness()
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
        Return "edit_" & DataNode.QualifyWithHash(table, column)
    End Function

    ''' <summary>A menu choice whose screen shows only a status message (RenderScreen shows it instead of the content).</summary>
    Private Shared Function MenuStatus(ByVal h As ScreenHarness, ByVal actionRef As String) As String
        Try
            h.Menu(actionRef)
        Catch ex As Reflection.TargetInvocationException
        End Try
        Return CStr(GetType(ScreenBase).GetField("StatusMessage", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(h.Screen))
    End Function

    <Fact>
    Public Sub J21_J22_SecurityGroupsAndBusinessUnits()
        Dim h As ScreenHarness = NewHarness()
        ' Shipped configuration (UALS without the Enterprise value): custom security groups are refused.
        Assert.Equal("Your licence does not allow for customising security groups", MenuStatus(h, Ns & "security/sec_group"))

        Dim html As String = h.Menu(Ns & "security/sec_bus_unit")
        Assert.IsType(Of SecurityGroupScreen)(h.Screen)
        Assert.Contains("Business Unit Name", html)
        h.Post("select_NEW", "")
        Assert.IsType(Of GroupMaintenanceScreen)(h.Screen)
        ' Empty name: refused, the screen stays.
        html = h.Post("update_0", "", F("sec_group", "sec_group_descr"), "", F("sec_group", "group_email"), "")
        Assert.Contains("A value is required for this field", html)
        Assert.IsType(Of GroupMaintenanceScreen)(h.Screen)
        Assert.Equal(0L, CLng(h.Scalar("SELECT COUNT(*) FROM sec_group WHERE sec_group_descr = ''")))
        html = h.Post("update_0", "", F("sec_group", "sec_group_descr"), "Sales", F("sec_group", "group_email"), "sales@example.test")
        Assert.IsType(Of SecurityGroupScreen)(h.Screen)
        Assert.Contains("Sales", html)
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
        h.Post("select_" & id, "")
        html = h.Post("delete_0", "")
        Assert.Contains("This group may not be deleted because it has users linked to it", html)
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM sec_group WHERE sec_group_descr = 'Sales'")))
    End Sub

    <Fact>
    Public Sub J23_Users()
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
        Assert.Contains("Record Saved", html)
        Dim userId As Integer = CInt(h.Scalar("SELECT user_id FROM sec_user WHERE login = 'jsmith'"))
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM sec_user_group WHERE user_id = ? AND sec_group_id = 1", userId)))
        h.Post("ok_0", "")
        Assert.IsType(Of UserSelectionScreen)(h.Screen)
        ' Granting the user access licence past the licensed count (admin holds the only one): refused.
        h.Post("select_" & userId, "")
        html = h.Post("update_0", "", F("sec_user", "login"), "jsmith", F("sec_user", "surname"), "Smith", F("sec_user", "firstnames"), "Jo", F("sec_user", "user_email"), "jo@example.test", F("sec_user", "email_format"), "H", F("sec_user", "active"), "on", F("sec_user", "active") & "_safety", "Y", F("dummy", "ual"), "on", F("dummy", "ual") & "_safety", "Y", groups & "_1", "on", groups & "_safety", "Y")
        Assert.Contains("You may not grant a User Access Licence to this user because the allowed licence limit of 1 user has already been reached.", html)
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM app_user_access")))
    End Sub

    <Fact>
    Public Sub J25_ContractTypes()
        Dim h As ScreenHarness = NewHarness()
        h.Menu(Ns & "contractmanager/cm_contract_type")
        Assert.IsType(Of ContractTypeScreen2)(h.Screen)
        h.Post("select_NEW", "")
        Assert.IsType(Of ContractTypeScreen)(h.Screen)
        Dim html As String = h.Post("update_0", "", F("cm_contract_type", "contr_type_descr"), "")
        Assert.Contains("A value is required for this field", html)
        html = h.Post("update_0", "", F("cm_contract_type", "contr_type_descr"), "Lease", F("cm_contract_type", "def_contr_title"), "Lease of", F("cm_contract_type", "def_contract_summary"), "A lease")
        Assert.Contains("Record Saved", html)
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM cm_contract_type WHERE contr_type_descr = 'Lease'")))
    End Sub

    <Fact>
    Public Sub J33_J34_CounterpartiesAndContacts()
        Dim h As ScreenHarness = NewHarness()
        h.Menu(Ns & "contacts/co_organisation")
        Assert.IsType(Of OrganisationListPage)(h.Screen)
        h.Post("select_NEW", "")
        Assert.IsType(Of CounterpartyScreen)(h.Screen)
        Dim html As String = h.Post("update_0", "", F("co_organisation", "name"), "")
        Assert.Contains("A value is required for this field", html)
        html = h.Post("update_0", "", F("co_organisation", "name"), "Acme Ltd", F("co_organisation", "active"), "on", F("co_organisation", "active") & "_safety", "Y", F("co_organisation", "phone"), "0123")
        Assert.Equal(1L, CLng(h.Scalar("SELECT COUNT(*) FROM co_organisation WHERE name = 'Acme Ltd'")))
        Dim orgId As Integer = CInt(h.Scalar("SELECT organisation_id FROM co_organisation WHERE name = 'Acme Ltd'"))

        html = h.Menu(Ns & "contacts/co_contact")
        Assert.IsType(Of ContactsPage)(h.Screen)
        html = h.Post("autopostback_" & "edit_" & DataNode.QualifyWithHash("dummy", "organisation_id"), "", "edit_" & DataNode.QualifyWithHash("dummy", "organisation_id"), orgId.ToString(), "edit_" & DataNode.QualifyWithHash("dummy", "search_active"), "on", "edit_" & DataNode.QualifyWithHash("dummy", "search_active") & "_safety", "Y")
        h.Post("select_NEW", "", "edit_" & DataNode.QualifyWithHash("dummy", "organisation_id"), orgId.ToString(), "edit_" & DataNode.QualifyWithHash("dummy", "search_active"), "on", "edit_" & DataNode.QualifyWithHash("dummy", "search_active") & "_safety", "Y")
        Assert.IsType(Of ContactScreen)(h.Screen)
        html = h.Post("update_0", "", F("co_contact", "contact_name"), "Ann Lee", F("co_contact", "contact_email"), "not-an-address")
        Assert.Contains("'not-an-address' is not a valid email address.", html)
        html = h.Post("update_0", "", F("co_contact", "contact_name"), "Ann Lee", F("co_contact", "contact_email"), "ann@example.test")
        Assert.Equal(orgId, CInt(h.Scalar("SELECT organisation_id FROM co_contact WHERE contact_name = 'Ann Lee'")))
    End Sub

    <Fact>
    Public Sub J32_PreferencesAndTestEmail()
        Dim h As ScreenHarness = NewHarness()
        Dim html As String = h.Menu(Ns & "workflowmanager/wf_prefs")
        Assert.IsType(Of PreferencesPage)(h.Screen)
        Assert.Contains("testemail_", html)
        html = h.Post("update_0", "", F("wf_prefs", "ack_url"), "", F("wf_prefs", "email_from_addr"), "")
        Assert.Contains("A value is required for this field", html)
        ' Each tab posts only its own fields: the SMTP server is kept from its tab's refused save.
        h.Post("selecttab_SMTPServer", "")
        h.Post("update_0", "", F("wf_prefs", "smtp_server"), SmtpSink.Host)
        h.Post("selecttab_SystemEmail", "")
        h.Post("update_0", "", F("wf_prefs", "system_email"), "admin@example.test")
        h.Post("selecttab_ReminderEmails", "")
        html = h.Post("update_0", "", F("wf_prefs", "ack_url"), "http://127.0.0.1/Default.aspx", F("wf_prefs", "email_from_addr"), "reminders@example.test")
        Assert.Contains("Record Saved", html)
        Assert.Equal("reminders@example.test", CStr(h.Scalar("SELECT email_from_addr FROM wf_prefs")))
        ' The extra action Send Test Email (WebAppActionList), with the SMTP server as posted on its tab.
        h.Post("edit_0", "")
        h.Post("selecttab_SMTPServer", "")
        Using sink As New SmtpSink()
            html = h.Post("testemail_", "", F("wf_prefs", "smtp_server"), SmtpSink.Host)
            Assert.Contains("Email sent successfully to reminders@example.test", html)
            Assert.Equal(1, sink.MessagesTo("reminders@example.test").Count)
        End Using
    End Sub

    <Fact>
    Public Sub J35_AboutAndEnvironment()
        Dim h As ScreenHarness = NewHarness()
        Dim html As String = h.Menu(Ns & "contractmanager/about")
        Assert.IsType(Of AboutPanel)(h.Screen)
        Assert.Contains("Licence valid until", html)
        Assert.Contains("Current User ID", html)
        Assert.Contains("Database Version", html)
        html = h.Post("environment_", "")
        Assert.Contains("Short Date", html)
        Assert.Contains("English (United Kingdom)", html)
    End Sub

    ''' <summary>J24, J26-J31: each list opens from its menu entry and its "New"/Run screen opens.</summary>
    <Fact>
    Public Sub J24_J26_To_J31_ScreensOpen()
        Dim h As ScreenHarness = NewHarness()
        h.Menu(Ns & "applicationmanager/uals")
        Assert.IsType(Of UserLicenceScreen)(h.Screen)
        Assert.Contains("save_0", h.Html)
        h.Menu(Ns & "contractmanager/cm_role_type")
        Assert.IsType(Of RoleTypeListScreen)(h.Screen)
        h.Post("select_NEW", "")
        Assert.IsType(Of RoleTypeMaintenanceScreen)(h.Screen)
        h.Menu(Ns & "contractmanager/cm_role_type#order")
        Assert.IsType(Of RoleListPage)(h.Screen)
        h.Menu(Ns & "contractmanager/cm_text_type")
        Assert.IsType(Of UserDefinedFieldScreen)(h.Screen)
        h.Post("select_NEW", "")
        Assert.IsType(Of UserDefinedFieldPage)(h.Screen)
        h.Menu(Ns & "workflowmanager/wf_sched_type")
        Assert.IsType(Of ScheduleTypeSelectionScreen)(h.Screen)
        h.Post("select_NEW", "")
        Assert.IsType(Of ScheduleTypeScreen)(h.Screen)
        ' Shipped configuration (not Enterprise): status types are refused with the licence message.
        Assert.Equal("Your licence does not allow for customising Contract Statuses", MenuStatus(h, Ns & "contractmanager/cm_status_type"))
        h.Menu(Ns & "workflowmanager/wf_process")
        Assert.IsType(Of WorkflowProcessingScreen)(h.Screen)
    End Sub

End Class
