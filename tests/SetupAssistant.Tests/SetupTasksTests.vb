' The tasks share the installed AppConfig.xml, the ConfigTools cache and one X display, so the
' tests of this assembly run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The jobs of the Setup Assistant, through its task and control classes as the wizard joins
''' them: start and splash, the task list, the installation summary, the Windows version check, the
''' product licence, the e-mail server, the finish, opening the web application, the data export and
''' the script runner. Each test works on a fresh database (TestDatabase) and gives back the
''' installed AppConfig.xml as it found it.
''' </summary>
Public Class SetupTasksTests
    Implements IDisposable

    Private ReadOnly _configPath As String = ConfigurationManager.ConfigController.ConfigRootPath.Replace("\"c, IO.Path.DirectorySeparatorChar) & "/LanroRex/CEG3/ConfigurationInformation/AppConfig.xml"
    Private ReadOnly _config As Byte()
    Private ReadOnly _connection As String

    Private Const PlaceholderAckUrl As String = "http://yourhost/contractmanager/?"

    Public Sub New()
        _config = If(IO.File.Exists(_configPath), IO.File.ReadAllBytes(_configPath), Nothing)
        _connection = TestDatabase.Create()
        ResetConfigTools()
        ' A fresh installation's preferences, as the Finish task's HACK note describes them.
        Execute("DELETE FROM wf_prefs")
        Execute("INSERT INTO wf_prefs (ack_url, email_from_addr, smtp_server, smtp_login_required) VALUES (?, ?, ?, ?)", PlaceholderAckUrl, "youruser@yourdomain", "", "N")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _config IsNot Nothing Then IO.File.WriteAllBytes(_configPath, _config)
        ResetConfigTools()
    End Sub

    ''' <summary>ConfigTools keeps the loaded settings until its next save: drop them.</summary>
    Private Shared Sub ResetConfigTools()
        GetType(TaskOsVersion).Assembly.GetType("LanroRex.SetupAssistant.ConfigTools").GetField("configControl", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    Private Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
        TestDatabase.Execute(_connection, sql, values)
    End Sub

    ''' <summary>A control shown in a form, so that its buttons can be clicked and panels seen.</summary>
    Private Shared Function Host(ByVal ctl As Control) As Form
        TestDisplay.Ensure()
        Dim f As New Form()
        f.Controls.Add(ctl)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>A task whose status is given, standing for one of the summary's other tasks.</summary>
    Private Class FixedTask
        Inherits SetupTask
        Private ReadOnly _fixed As SetupTaskStatus
        Public Sub New(ByVal status As SetupTaskStatus)
            _fixed = status
        End Sub
        Public Overrides Sub CheckStatus()
            _status = _fixed
        End Sub
        Public Overrides Function GetNewControl(ByVal form As frmSetupAssistant) As UserControl
            Return Nothing
        End Function
        Public Overrides ReadOnly Property TaskName() As String
            Get
                Return "Fixed"
            End Get
        End Property
        Public Overrides ReadOnly Property TaskTooltip() As String
            Get
                Return ""
            End Get
        End Property
    End Class

    ' start and splash
    <Fact>
    Public Sub SplashShowsTheVersionAndOnlyTheStartupCheckAsks()
        TestDisplay.Ensure()
        Using plain As New Splash(False, False)
            plain.Show()
            Assert.Equal(LicenceService.GetVersion(), plain.lblVersion.Text)
            Assert.NotEqual("", plain.lblVersion.Text)
            Assert.False(plain.pnlPrompts.Visible)
            Assert.True(plain.tmrLanroRexConfig.Enabled)
        End Using
        Using startup As New Splash(True, True)
            startup.Show()
            Assert.True(startup.pnlPrompts.Visible)
            Assert.False(startup.tmrLanroRexConfig.Enabled)
            startup.cmdOpen.PerformClick()
            Assert.Equal(DialogResult.OK, startup.DialogResult)
        End Using
    End Sub

    ' the task list shell and "Continue Setup" of the summary
    <Fact>
    Public Sub TaskListMovesWithNextAndBackAndContinueGoesToTheNextError()
        TestDisplay.Ensure()
        Using f As New frmSetupAssistant()
            f.Show()
            Application.DoEvents()
            Dim names As New List(Of String)
            For Each lvi As ListViewItem In f.ListView1.Items
                names.Add(lvi.Text)
            Next
            Assert.Equal(New String() {"Installation Summary", "Windows Version", "IIS Web Server", "Web Site", "IIS Security", "Product Licence Key", "Database Connection", "Database Upgrade", "Activation", "Email Server", "Finish Installation"}, names.ToArray())
            Assert.Equal(0, f.ListView1.SelectedIndices(0))
            Assert.IsType(Of TaskInstallationSummaryCtl_Invalid)(f.pnlTaskSetup.Controls(0))
            Assert.Equal("Close", f.cmdClose.Text)

            f.cmdNext.PerformClick()
            Assert.Equal(1, f.ListView1.SelectedIndices(0))
            Assert.IsType(Of TaskOSVersionCtl)(f.pnlTaskSetup.Controls(0))
            f.cmdBack.PerformClick()
            Assert.Equal(0, f.ListView1.SelectedIndices(0))

            Dim firstError As Integer = -1
            For j As Integer = 1 To f.ListView1.Items.Count - 1
                If Not SetupTaskStatusHelper.IsValid(CType(f.ListView1.Items(j).Tag, SetupTask).Status) Then firstError = j : Exit For
            Next
            CType(f.pnlTaskSetup.Controls(0), TaskInstallationSummaryCtl_Invalid).cmdProceedSetup.PerformClick()
            Assert.Equal(firstError, f.ListView1.SelectedIndices(0))
            f.Close()
        End Using
    End Sub

    ' installation summary: the worst status of the other tasks, and its page
    <Fact>
    Public Sub SummaryTakesTheWorstStatusOfTheOtherTasks()
        Dim summary As New TaskInstallationSummary(New SetupTask() {})
        summary.CheckStatus()
        Assert.Equal(SetupTaskStatus.Valid, summary.Status)
        summary = New TaskInstallationSummary(New SetupTask() {New FixedTask(SetupTaskStatus.Valid), New FixedTask(SetupTaskStatus.Unknown)})
        summary.CheckStatus()
        Assert.Equal(SetupTaskStatus.Unknown, summary.Status)
        summary = New TaskInstallationSummary(New SetupTask() {New FixedTask(SetupTaskStatus.Unknown), New FixedTask(SetupTaskStatus.Invalid)})
        summary.CheckStatus()
        Assert.Equal(SetupTaskStatus.Invalid, summary.Status)
        Dim invalidPage As TaskInstallationSummaryCtl_Invalid
        TestDisplay.Ensure()
        invalidPage = CType(summary.GetNewControl(Nothing), TaskInstallationSummaryCtl_Invalid)
        Assert.Equal("LanroRex requires further setup", invalidPage.lblOverallStatus.Text)
        summary = New TaskInstallationSummary(New SetupTask() {New FixedTask(SetupTaskStatus.Invalid), New FixedTask(SetupTaskStatus.InvalidTerminal)})
        summary.CheckStatus()
        Assert.Equal(SetupTaskStatus.InvalidTerminal, summary.Status)
        invalidPage = CType(summary.GetNewControl(Nothing), TaskInstallationSummaryCtl_Invalid)
        Assert.Equal("LanroRex can not be installed", invalidPage.lblOverallStatus.Text)
    End Sub

    ' the Windows version check: a system it does not know passes
    <Fact>
    Public Sub WindowsVersionCheckPassesASystemItDoesNotKnow()
        Dim task As New TaskOsVersion()
        task.CheckStatus()
        Assert.Equal((OSInfo.Name & " " & OSInfo.Edition).Trim(), task.systemName)
        If Environment.OSVersion.Platform = PlatformID.Unix Then Assert.Equal(Environment.OSVersion.VersionString, OSInfo.Name)
        Assert.Equal(SetupTaskStatus.Valid, task.Status)
    End Sub

    ' product licence: the pasted e-mail is saved, and no key of ours is valid
    <Fact>
    Public Sub PastedLicenceIsSavedAndStaysRefused()
        TestDisplay.Ensure()
        Using New frmSetupAssistant()
            Dim ctl As New TaskProductLicenceCtl()
            Using Host(ctl)
                Clipboard.SetText("Dear customer," & vbCrLf & "CUSTOMER NAME: Alice Example" & vbCrLf & "CUSTOMER CODE: ALICE01" & vbCrLf & "LICENCE KEY: ABCD-EFGH-IJKL-MNOP" & vbCrLf & "USER KEY: QRST-UVWX" & vbCrLf & "USER OPTION: 10" & vbCrLf)
                ctl.cmdPasteDetails.PerformClick()
                ResetConfigTools()
                Assert.Equal("Alice Example", ConfigTools.ClientName)
                Assert.Equal("ALICE01", ConfigTools.ClientCode)
                Assert.Equal("ABCD-EFGH-IJKL-MNOP", ConfigTools.LicenceKey)
                Assert.Equal("QRST-UVWX", ConfigTools.UalKey)
                Assert.Equal(ConfigTools.UalTypes.TenUser, ConfigTools.UalType)
                Assert.Equal("Please enter a valid licence", ctl.lblMainSummary.Text)
                Assert.Equal("The client code or product licence key is invalid", ctl.lblSummary.Text)

                ' An empty user key keeps the one before; ENTERPRISE is the last option.
                Clipboard.SetText("USER KEY: " & vbCrLf & "USER OPTION: enterprise")
                ctl.cmdPasteDetails.PerformClick()
                ResetConfigTools()
                Assert.Equal("QRST-UVWX", ConfigTools.UalKey)
                Assert.Equal(ConfigTools.UalTypes.Enterprise, ConfigTools.UalType)
            End Using
        End Using
        Dim task As New TaskProductLicence()
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Invalid, task.Status)
        ' View/Edit shows what was saved.
        Using editor As New TaskProductLicenceEdit()
            editor.ShowLicence()
            Assert.Equal("ALICE01", editor.txtClientCode.Text)
            Assert.Equal("ABCD-EFGH-IJKL-MNOP", editor.txtYourProductLicenceKey.Text)
            Assert.Equal(5, editor.cboUalType.SelectedIndex)
        End Using
    End Sub

    ' e-mail server: valid only with a server, a real reply address and, when asked for, a login
    <Fact>
    Public Sub EmailTaskIsValidOnlyWithCompleteSettings()
        Dim connection As New TaskDatabaseConnection()
        connection.CheckStatus()
        Dim upgrade As New TaskDatabaseUpgrade(connection)
        upgrade.CheckStatus()
        Assert.Equal(SetupTaskStatus.Valid, upgrade.Status)
        Dim task As New TaskEmailServer(upgrade)
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Invalid, task.Status)

        Execute("UPDATE wf_prefs SET smtp_server = ?", "127.0.0.1")
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Invalid, task.Status)

        ' Saved as the page's Save button does.
        Dim message As String = Nothing
        LicenceService.ReadSmtpSettings("127.0.0.1", "setup@example.com", "N", "", "", "", message)
        Assert.True(String.IsNullOrEmpty(message), message)
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Valid, task.Status)

        Execute("UPDATE wf_prefs SET smtp_login_required = 'Y', smtp_login_userid = ?, smtp_login_password = ?", "mailer", "")
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Invalid, task.Status)
        Execute("UPDATE wf_prefs SET smtp_login_password = ?", "secret")
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Valid, task.Status)

        ' Without a finished database the page only says so.
        Dim noDatabase As New TaskEmailServer(New TaskDatabaseUpgrade(New TaskDatabaseConnection()))
        noDatabase.CheckStatus()
        Assert.Equal(SetupTaskStatus.Unknown, noDatabase.Status)
    End Sub

    ' finish: a fresh installation asks for the acknowledgement URL, which then completes it
    <Fact>
    Public Sub FinishAsksForTheAcknowledgementUrlOfAFreshInstallation()
        TestDisplay.Ensure()
        Dim summary As New TaskInstallationSummary(New SetupTask() {})
        summary.CheckStatus()
        Dim theEnd As New TaskTheEnd()
        theEnd.SummaryTask = summary
        theEnd.CheckStatus()
        Assert.Equal(SetupTaskStatus.Invalid, theEnd.Status)
        Assert.True(theEnd.urlRequired)
        Assert.Equal(SetupTaskStatus.Invalid, summary.Status)

        Using New frmSetupAssistant()
            Dim ctl As TaskTheEndCtl = CType(theEnd.GetNewControl(Nothing), TaskTheEndCtl)
            Using Host(ctl)
                Assert.True(ctl.pnlSetAcknowledgementUrl.Visible)
                Assert.False(ctl.pnlValid.Visible)
                Assert.Equal(IISTools.ApplicationUrl & "?", ctl.txtAcknowledgementUrl.Text)
                ctl.txtAcknowledgementUrl.Text = "http://127.0.0.1/lanrorex"
                ctl.cmdSaveAcknowledgementUrl.PerformClick()
            End Using
        End Using
        Assert.Equal("http://127.0.0.1/lanrorex?", LicenceService.GetDefaultDatabaseName())
        summary.CheckStatus()
        theEnd.CheckStatus()
        Assert.Equal(SetupTaskStatus.Valid, theEnd.Status)
        Assert.False(theEnd.urlRequired)
    End Sub

    ' open the web application: the -USER name shows on the form the links open
    <Fact>
    Public Sub OpenAppShowsTheUserNamedOnTheCommandLine()
        TestDisplay.Ensure()
        ' MyApplication_Startup sets the name on the default instance the links show.
        LanroRex.SetupAssistant.My.MyProject.Forms.frmOpenApp.p_userName = "bob"
        Dim f As frmOpenApp = LanroRex.SetupAssistant.My.MyProject.Forms.frmOpenApp
        f.Show()
        Application.DoEvents()
        Assert.Equal("bob", f.lblUserNameValue.Text)
        Assert.Equal("bob", f.txtUserName.Text)
        f.Close()
        Using withoutUser As New frmOpenApp()
            withoutUser.Show()
            Assert.Equal(Security.Principal.WindowsIdentity.GetCurrent().Name, withoutUser.lblUserNameValue.Text)
        End Using
    End Sub

    ' Open Now hands the application URL to the browser $BROWSER names (here one that records it)
    <Fact>
    Public Sub OpenNowHandsTheApplicationUrlToTheBrowser()
        TestDisplay.Ensure()
        Dim browser As String = IO.Path.Combine(TestDatabase.DataFolder, "browser")
        IO.File.WriteAllText(browser, "#!/bin/sh" & vbLf & "echo ""$1"" > ""$0.url""" & vbLf)
        Process.Start("chmod", "+x " & browser).WaitForExit()
        Environment.SetEnvironmentVariable("BROWSER", browser)
        Using f As New frmOpenApp()
            f.Show()
            f.cmdOpenNow.PerformClick()
            Assert.Equal(DialogResult.OK, f.DialogResult)
        End Using
        Dim url As String = ""
        Dim until As Date = Now.AddSeconds(10)
        Do Until url.EndsWith(vbLf) OrElse Now > until
            Threading.Thread.Sleep(100)
            If IO.File.Exists(browser & ".url") Then url = IO.File.ReadAllText(browser & ".url")
        Loop
        Assert.Equal(IISTools.ApplicationUrl & vbLf, url)
    End Sub

    ' data export of every contract and its documents to a folder
    <Fact>
    Public Sub DataExportWritesEveryContractWithItsDocuments()
        Execute("INSERT INTO co_organisation (organisation_id, name, active, bus_unit_id) VALUES (?, ?, 'Y', 7)", 1, "Acme Property")
        Execute("INSERT INTO cm_contract_type (contract_type_id, contr_type_descr, bus_unit_id, master_contract, sub_contract) VALUES (?, ?, 7, 'N', 'N')", 1, "Lease")
        Execute("INSERT INTO cm_contract (contract_id, title, summary, contract_type_id, status_type_id, bus_unit_id, other_party_id) VALUES (?, ?, ?, 1, 1, 7, 1)", 1, "Office lease", "Ten years")
        Execute("INSERT INTO cm_contract (contract_id, title, summary, contract_type_id, status_type_id, bus_unit_id, other_party_id) VALUES (?, ?, ?, 1, 1, 7, 1)", 2, "Cleaning", "Weekly")
        Execute("INSERT INTO doc_document (document_id, source_ns, source_ref, filename, description, document, dtloaded, loadedby, versionno) VALUES (?, ?, ?, ?, ?, ?, ?, 1, '1')", 1, "http://www.priritra.com/ns/data/cm_contract#contract_id", 1, "lease.txt", "Signed lease", Text.Encoding.ASCII.GetBytes("signed"), Now)
        Dim folder As String = IO.Path.Combine(TestDatabase.DataFolder, "export")

        ' As frmDataExport's Export button calls it.
        Dim count As Integer = LicenceService.ValidateDefaultDatabase(folder, ConfigTools.DatabaseConnectionString)

        Assert.Equal(2, count)
        Assert.Equal("signed", IO.File.ReadAllText(IO.Path.Combine(folder, "1", "1-lease.txt")))
        Dim contract As New Xml.XmlDocument()
        contract.Load(IO.Path.Combine(folder, "1", "contract.xml"))
        Assert.Equal("Office lease", contract.SelectSingleNode("/contract/title").InnerText)
        Assert.Equal("Acme Property", contract.SelectSingleNode("/contract/other_party").InnerText)
        Assert.Equal("1-lease.txt", contract.SelectSingleNode("/contract/documents/document/filename").InnerText)
        Assert.True(IO.File.Exists(IO.Path.Combine(folder, "2", "contract.xml")))
    End Sub

    ' the script runner: each script runs to its end, one after the other, then it closes
    <Fact>
    Public Sub ScriptRunnerRunsEachScriptAndClosesItself()
        TestDisplay.Ensure()
        Dim exeFolder As String = IO.Path.GetDirectoryName(GetType(frmExecuteScript).Assembly.Location)
        Dim script As String = IO.Path.Combine(exeFolder, "SetupTasksTests-script.sh")
        Dim marker As String = IO.Path.Combine(TestDatabase.DataFolder, "script-ran.txt")
        IO.File.WriteAllText(script, "#!/bin/sh" & vbLf & "sleep 0.2" & vbLf & "echo ran >> '" & marker & "'" & vbLf)
        Process.Start("chmod", "+x """ & script & """").WaitForExit()
        Try
            Using runner As New frmExecuteScript()
                runner.AddScript(IO.Path.GetFileName(script), frmExecuteScript.ScriptTypeEnum.LanroRexInstallerScript)
                runner.AddScript(IO.Path.GetFileName(script), frmExecuteScript.ScriptTypeEnum.LanroRexInstallerScript)
                Dim caption As String = runner.Text
                runner.ShowDialog()
                Assert.Equal(caption & "....", runner.Text)
            End Using
            Assert.Equal(New String() {"ran", "ran"}, IO.File.ReadAllLines(marker))
        Finally
            IO.File.Delete(script)
        End Try
    End Sub

End Class
