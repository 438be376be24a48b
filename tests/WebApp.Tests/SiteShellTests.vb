''' <summary>
''' The site's shell jobs: log-in and session start, the database chosen by ?DB=,
''' the culture per request, the page shell, main menu and navigation, the licence check
''' on every screen and the InstallCheck service. The requests go through
''' Default.aspx's own class (LanroRex.WebApp._Default) with the controls its markup declares, on a
''' session started as Global.asax's Session_Start starts it; ScreenHarness starts sessions and
''' renders screens without the page, so it does not fit this path.
''' </summary>
Public Class SiteShellTests

    Private Const MenuLock As String = "http://www.priritra.com/ns/locks/contractmanager/main"
    Private Const LicenceMessage As String = "The client code or licence key is invalid"

    ''' <summary>Default.aspx as the page parser builds it: the designer's controls in the markup's order.</summary>
    Friend Class DefaultPage
        Inherits LanroRex.WebApp._Default

        ''' <summary>The thread culture right after InitializeCulture.</summary>
        Public CultureSeen As String

        ''' <summary>
        ''' Builds the control tree that the page parser would build from Default.aspx. The base
        ''' class's designer fields (titletag, maincss, Form1, mainPanel and the literals) are then
        ''' set before any handler of the page reads them. The head goes in before the form. Every
        ''' literal goes into Form1, so Form1 must exist before the first NewLiteral call.
        ''' </summary>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' With event validation off, the page does not check the __EVENTTARGET values that
            ' Visitor.PostBack builds against values registered while the page rendered.
            EnableEventValidation = False
            Dim head As New Web.UI.HtmlControls.HtmlHead()
            titletag = New Web.UI.HtmlControls.HtmlTitle()
            titletag.Text = "LanroRex"
            head.Controls.Add(titletag)
            ' Only the ID is set here. Any href comes from the page's own code; the shell test
            ' looks for skins/Default/Styles.css in the output.
            maincss = New Web.UI.HtmlControls.HtmlLink()
            maincss.ID = "maincss"
            head.Controls.Add(maincss)
            Controls.Add(head)
            Form1 = New Web.UI.HtmlControls.HtmlForm()
            Form1.ID = "Form1"
            Form1.Enctype = "multipart/form-data"
            Controls.Add(Form1)
            ' webappcustomstyles is added before mainPanel. The form's children are therefore in
            ' this order: that literal, mainPanel, then the other five literals.
            webappcustomstyles = NewLiteral("webappcustomstyles")
            mainPanel = New Web.UI.WebControls.Panel()
            mainPanel.ID = "mainPanel"
            ' With view state off, mainPanel's content is not restored from __VIEWSTATE on a post
            ' and has to be built again on each request.
            mainPanel.EnableViewState = False
            Form1.Controls.Add(mainPanel)
            webappmischtml = NewLiteral("webappmischtml")
            webappmiscdivisions = NewLiteral("webappmiscdivisions")
            webappscripts = NewLiteral("webappscripts")
            submitProtectContainer = NewLiteral("submitProtectContainer")
            windowLayoutContainer = NewLiteral("windowLayoutContainer")
            ' The page compiler ends a page's control tree with this call.
            InitializeCulture()
        End Sub

        ''' <summary>
        ''' Creates a Literal with the given ID and appends it to Form1. It relies on Form1 having
        ''' been assigned first, so calling it earlier in FrameworkInitialize would fail with a null
        ''' reference.
        ''' </summary>
        Private Function NewLiteral(ByVal id As String) As Web.UI.WebControls.Literal
            Dim literal As New Web.UI.WebControls.Literal()
            literal.ID = id
            Form1.Controls.Add(literal)
            Return literal
        End Function

        ''' <summary>The markup says AutoEventWireup="false": the handlers are joined by Handles only.</summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Runs the site's own per-request culture code first, then records the thread culture it
        ''' left behind. A test can then read from LastPage the culture the page ran under.
        ''' </summary>
        Protected Overrides Sub InitializeCulture()
            MyBase.InitializeCulture()
            CultureSeen = Threading.Thread.CurrentThread.CurrentCulture.Name
        End Sub
    End Class

    ''' <summary>
    ''' One browser: one ASP.NET session (started on its first request, as Session_Start does) and a
    ''' log-in that nginx hands on as REMOTE_USER. Posts carry the __VIEWSTATE of the last page.
    ''' </summary>
    Friend Class Visitor
        ''' <summary>
        ''' There is one container per Visitor, and every request reuses it. Session items such as
        ''' webappsession therefore carry over between Open and PostBack, as they would on a session
        ''' kept by cookie.
        ''' </summary>
        Private ReadOnly _state As Web.SessionState.HttpSessionStateContainer
        Private ReadOnly _login As String
        ''' <summary>
        ''' Set after the first request, so Session_Start runs exactly once for each visitor.
        ''' </summary>
        Private _started As Boolean
        ''' <summary>
        ''' The session wrapper of the latest request. It stays Nothing until the first Open or
        ''' PostBack, and Session reads through it.
        ''' </summary>
        Private _session As Web.SessionState.HttpSessionState
        ''' <summary>
        ''' Sent as the Accept-Language header of every later request and can be changed between
        ''' requests.
        ''' </summary>
        Public AcceptLanguage As String = "en-US"
        ''' <summary>
        ''' The output of the last response; PostBack scrapes its hidden fields from this text.
        ''' </summary>
        Public Html As String = ""
        Public LastPage As DefaultPage

        ''' <summary>
        ''' Points the application domain's hosting data at the site folder so HttpRuntime can
        ''' resolve the application path without a real host. The folder is created first. These
        ''' values belong to the whole domain, so each new Visitor sets them again to the same
        ''' values.
        ''' </summary>
        Public Sub New(ByVal login As String)
            _login = login
            Dim appPath As String = SiteFolder()
            IO.Directory.CreateDirectory(appPath)
            AppDomain.CurrentDomain.SetData(".appPath", appPath & IO.Path.DirectorySeparatorChar)
            AppDomain.CurrentDomain.SetData(".appVPath", "/")
            AppDomain.CurrentDomain.SetData(".hostingVirtualPath", "/")
            AppDomain.CurrentDomain.SetData(".hostingInstallDir", appPath)
            ' The session ID is a Guid in "N" form (32 hex digits, no hyphens). The item
            ' collection starts empty, the timeout is 20 minutes, the session is flagged as new,
            ' and it is cookie-based, in-process and writable.
            _state = New Web.SessionState.HttpSessionStateContainer(Guid.NewGuid().ToString("N"), New Web.SessionState.SessionStateItemCollection(), New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, Web.SessionState.SessionStateMode.InProc, False)
        End Sub

        Public ReadOnly Property Session() As SessionContext
            Get
                ' Returns Nothing when no SessionContext is stored under webappsession. The test
                ' for a blank log-in checks exactly that.
                Return TryCast(_session("webappsession"), SessionContext)
            End Get
        End Property

        ''' <summary>GET /Default.aspx?query.</summary>
        Public Function Open(Optional ByVal query As String = "") As String
            ' An empty body makes SiteWorkerRequest report the verb as GET.
            Return Request(query, "")
        End Function

        ''' <summary>__doPostBack(target, argument) on the last page.</summary>
        Public Function PostBack(ByVal target As String, Optional ByVal argument As String = "") As String
            ' Rebuilds the form post a browser would send. The three hidden fields are copied from
            ' the last page when present, then __EVENTTARGET and __EVENTARGUMENT are added.
            ' Example: target "mainmenuedit_x" with no argument ends the body with
            ' "__EVENTTARGET=mainmenuedit_x&__EVENTARGUMENT=".
            Dim fields As New Text.StringBuilder
            For Each name As String In New String() {"__VIEWSTATE", "screencounter", "sessiontracker"}
                ' The pattern needs the name attribute before the value attribute within one tag.
                ' A field written the other way round does not match and is left out of the post.
                Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Html, "name=""" & name & """[^>]*value=""([^""]*)""")
                ' HtmlDecode undoes the entity escaping in the attribute (for example &amp;
                ' becomes &). UrlEncode then readies the value for the form body. A field that was
                ' not found is simply skipped.
                If m.Success Then fields.Append(name & "=" & HttpUtility.UrlEncode(HttpUtility.HtmlDecode(m.Groups(1).Value)) & "&")
            Next
            ' Appended last and without a trailing "&". The body is therefore never empty, so
            ' every PostBack is sent as a POST.
            fields.Append("__EVENTTARGET=" & HttpUtility.UrlEncode(target) & "&__EVENTARGUMENT=" & HttpUtility.UrlEncode(argument))
            Return Request("", fields.ToString())
        End Function

        ''' <summary>
        ''' Each call wraps a new SiteWorkerRequest in a new HttpContext and attaches this visitor's
        ''' session container. It runs Session_Start on the first call only, then processes a new
        ''' DefaultPage and returns the captured output.
        ''' </summary>
        Private Function Request(ByVal query As String, ByVal body As String) As String
            Dim output As New IO.StringWriter
            Dim context As New HttpContext(New SiteWorkerRequest(query, output, _login, body, AcceptLanguage))
            Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(context, _state)
            ' Set so that code reading the ambient current context while the page runs sees this
            ' request.
            HttpContext.Current = context
            _session = context.Session
            ' Session_Start runs before the page, as the runtime orders it for a new session.
            ' Later requests skip it.
            If Not _started Then
                ' Global.asax: Session_Start
                ContractManager.ContractManagerPublic.ProcessRequest(context.Session, context.Request, Nothing)
                _started = True
            End If
            ' A new page instance for each request, as the runtime makes. LastPage keeps it so
            ' tests can read fields such as CultureSeen.
            LastPage = New DefaultPage()
            CType(LastPage, IHttpHandler).ProcessRequest(context)
            ' Flushing pushes the buffered response into the worker request's StringWriter before
            ' that writer is read.
            context.Response.Flush()
            Html = output.ToString()
            Return Html
        End Function
    End Class

    ''' <summary>A request to /Default.aspx as nginx hands it on: REMOTE_USER, Accept-Language, query, posted form.</summary>
    Private Class SiteWorkerRequest
        Inherits Web.Hosting.SimpleWorkerRequest

        Private ReadOnly _login As String
        Private ReadOnly _language As String
        Private ReadOnly _body As Byte()

        ''' <summary>
        ''' The base request maps virtual path "/" to the site folder and serves Default.aspx with
        ''' the given query. The body is kept as UTF-8 bytes; an empty string gives a zero-length
        ''' array.
        ''' </summary>
        Public Sub New(ByVal query As String, ByVal output As IO.TextWriter, ByVal login As String, ByVal body As String, ByVal language As String)
            MyBase.New("/", SiteFolder(), "Default.aspx", query, output)
            _login = login
            _language = language
            _body = Text.Encoding.UTF8.GetBytes(body)
        End Sub

        Public Overrides Function GetHttpVerbName() As String
            ' The verb follows the body. Any bytes make it a POST and none make it a GET, so Open
            ' always gets and PostBack always posts.
            Return If(_body.Length > 0, "POST", "GET")
        End Function

        Public Overrides Function MapPath(ByVal path As String) As String
            ' Leading slashes are trimmed because Path.Combine would drop the site folder if its
            ' second argument were rooted. For example, "/skins/a.css" maps to the site folder
            ' joined with "skins/a.css".
            Return IO.Path.Combine(GetAppPathTranslated(), path.TrimStart("/"c))
        End Function

        Public Overrides Function GetServerVariable(ByVal name As String) As String
            ' Both server variables return the visitor's log-in. An empty log-in gives an empty
            ' string, and the page then renders the &lt;Blank&gt; message.
            If name = "REMOTE_USER" OrElse name = "AUTH_USER" Then Return _login
            Return MyBase.GetServerVariable(name)
        End Function

        Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
            ' Content-Type is sent only with a body, so the runtime parses a post as form fields.
            ' Content-Length is always sent and is "0" for a GET.
            If index = HeaderContentType AndAlso _body.Length > 0 Then Return "application/x-www-form-urlencoded"
            If index = HeaderContentLength Then Return _body.Length.ToString()
            If index = HeaderAcceptLanguage Then Return _language
            Return MyBase.GetKnownRequestHeader(index)
        End Function

        ''' <summary>
        ''' The whole body is handed over as preloaded. Together with the overrides below, all
        ''' reported lengths equal _body.Length, so the runtime never asks for more bytes from a
        ''' connection.
        ''' </summary>
        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return _body
        End Function

        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function

        Public Overrides Function GetTotalEntityBodyLength() As Integer
            Return _body.Length
        End Function

        Public Overrides Function GetPreloadedEntityBodyLength() As Integer
            Return _body.Length
        End Function
    End Class

    ''' <summary>The site's folder: "site" in the test data folder.</summary>
    Private Shared Function SiteFolder() As String
        ' Built from the environment variable named by OleDbConnection.DataFolderSetting. If that
        ' variable is unset, Path.Combine receives Nothing and throws ArgumentNullException.
        Return IO.Path.Combine(Environment.GetEnvironmentVariable(OleDbConnection.DataFolderSetting), "site")
    End Function

    ''' <summary>The last error the screens logged (APP_log), for failure messages.</summary>
    Private Shared Function LastLoggedError() As String
        ' Takes the newest APP_log row, the one with the highest log_id. ExecuteScalar returns
        ' only the first column of the first row.
        Using cxn As New OleDbConnection("Provider=SQLOLEDB.1;Integrated Security=SSPI;Persist Security Info=False;Initial Catalog=LanroRex;Data Source=localhost")
            cxn.Open()
            Return CStr(New OleDbCommand("SELECT exception_text FROM APP_log ORDER BY log_id DESC", cxn).ExecuteScalar())
        End Using
    End Function

    Private Shared Function WorkArea(ByVal html As String) As String
        ' Lazy matching with Singleline stops at the first </div> after the opening tag, even
        ' across line breaks. Content of a nested div is cut at its own closing tag. With no match
        ' the result is "", and trimming lets StartsWith checks ignore leading whitespace.
        Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(html, "<div id=""workareaDiv"">(.*?)</div>", Text.RegularExpressions.RegexOptions.Singleline)
        Return If(m.Success, m.Groups(1).Value.Trim(), "")
    End Function

    Private Shared Function Title(ByVal html As String) As String
        ' A missing title gives "" because a failed match's groups are empty. The \s* parts drop
        ' whitespace around the title text.
        Return Text.RegularExpressions.Regex.Match(html, "<title>\s*(.*?)\s*</title>", Text.RegularExpressions.RegexOptions.Singleline).Groups(1).Value
    End Function

    <Fact>
    Public Sub LoginStartsTheSessionAsTheWebServerUser()
        TestDatabase.Create()
        Dim admin As New Visitor("admin")
        Dim html As String = admin.Open()
        ' The admin's session is locked and starts on the Today panel. Its menu control, guarded
        ' by MenuLock, is visible.
        Assert.True(admin.Session.IsLocked)
        Assert.IsType(Of TodayContractsPanel)(admin.Session.GetTemplate())
        Assert.Equal("admin", admin.Session.Caption)
        Assert.Contains(">User: System Administrator</span>", html)
        Assert.Equal("LanroRex - My Contracts Today", Title(html))
        Assert.True(admin.Session.Options.controlVisible(MenuLock, "", 0))
        ' A query segment without "=" is no parameter.
        Assert.Equal("LanroRex - My Contracts Today", Title(admin.Open("x")))

        ' An unknown log-in is the GUEST row: its session is not let in.
        Dim bob As New Visitor("bob")
        ' A second Visitor has its own session container, so bob's Session_Start runs separately
        ' from admin's.
        html = bob.Open()
        Assert.False(bob.Session.IsLocked)
        Assert.IsType(Of InactiveUserScreen)(bob.Session.GetTemplate())
        Assert.StartsWith("Access Denied", WorkArea(html))
        ' The user-security menu item's postback ID must not appear for a denied session.
        Assert.DoesNotContain("mainmenuedit_http://www.priritra.com/ns/security/sec_user", html)
    End Sub

    <Fact>
    Public Sub NoWebServerUserIsNoSession()
        TestDatabase.Create()
        Dim nobody As New Visitor("")
        ' With an empty log-in no SessionContext is stored, so Session returns Nothing.
        Dim html As String = nobody.Open()
        Assert.Null(nobody.Session)
        Assert.Contains("&lt;Blank&gt;", html)
        ' The next request shows the same message.
        Assert.Contains("&lt;Blank&gt;", nobody.Open())
    End Sub

    <Fact>
    Public Sub DatabaseChosenByTag()
        TestDatabase.Create()
        Dim admin As New Visitor("admin")
        admin.Open()
        ' Before any DB= query Language is empty; asking for DB=default sets it to that tag while
        ' the session stays locked.
        Assert.Equal("", admin.Session.Language)
        Dim html As String = admin.Open("DB=default")
        Assert.Equal("default", admin.Session.Language)
        Assert.True(admin.Session.IsLocked)
        Assert.Contains(">User: System Administrator</span>", html)

        ' An unknown tag on a new session, and on a running one.
        Dim fresh As New Visitor("admin")
        ' Here DB=nope arrives on the very first request, so Session_Start sees it. The check
        ' searches the whole page and reports the page on failure.
        html = fresh.Open("DB=nope")
        Assert.True(html.Contains("Invalid database option nope"), html)
        ' On a running session the error screen says it, behind the licence message; its log row holds it.
        html = admin.Open("DB=nope")
        Assert.Equal("Contract Manager - Alert", Title(html))
        Assert.StartsWith(LicenceMessage, WorkArea(html))
        ' The work area shows only the licence message, so the database error is checked in the
        ' newest log row.
        Assert.Contains("Invalid database option nope", LastLoggedError())
    End Sub

    ''' <summary>Runs the culture path in an application domain; CulturePerRequestFromWebConfig makes it a hosted one with the site's Web.config.</summary>
    Public Class CultureProbe
        Inherits MarshalByRefObject

        ''' <summary>
        ''' Session_Start (ContractManagerPublic.ProcessRequest) with the browser's Accept-Language,
        ''' then Default.aspx's InitializeCulture (ContractManagerPublic.ReleaseSession) on a thread
        ''' that has another culture.
        ''' </summary>
        Public Function Run(ByVal browserLanguage As String) As String()
            ' The same session container arguments as Visitor uses: a new Guid ID, 20-minute
            ' timeout, cookie-based, in-process.
            Dim state As New Web.SessionState.HttpSessionStateContainer(Guid.NewGuid().ToString("N"), New Web.SessionState.SessionStateItemCollection(), New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, Web.SessionState.SessionStateMode.InProc, False)
            Dim context As New HttpContext(New SiteWorkerRequest("", New IO.StringWriter(), "admin", "", browserLanguage))
            Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(context, state)
            ' The thread is set to de-DE before Session_Start. Any other name read afterwards
            ' means the culture code changed it.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            ContractManager.ContractManagerPublic.ProcessRequest(context.Session, context.Request, Nothing)
            Dim session As SessionContext = CType(context.Session("webappsession"), SessionContext)
            Dim first As String = Threading.Thread.CurrentThread.CurrentCulture.Name
            ' The next request may run on a thread with another culture: InitializeCulture puts it back.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            ContractManager.ContractManagerPublic.ReleaseSession(context.Session)
            ' Returns, in order: the culture after Session_Start, the culture after
            ' ReleaseSession, and the renderer's CultureSource.
            Return New String() {first, Threading.Thread.CurrentThread.CurrentCulture.Name, session.Renderer.CultureSource}
        End Function
    End Class

    <Fact>
    Public Sub CulturePerRequestFromWebConfig()
        TestDatabase.Create()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        ' Climbs from the test's base directory until it reaches a folder that holds LanroRex.sln;
        ' the site's Web.config is found relative to that folder.
        Do Until IO.File.Exists(IO.Path.Combine(root, "LanroRex.sln"))
            root = IO.Path.GetDirectoryName(root.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        ' A hosted application domain as the web server makes it: the site's folder with its
        ' Web.config, and these tests' assemblies in its bin folder.
        Dim site As String = IO.Path.Combine(TestDatabase.DataFolder, "hosted")
        ' Creating bin also creates the hosted site folder itself.
        IO.Directory.CreateDirectory(IO.Path.Combine(site, "bin"))
        IO.File.Copy(IO.Path.Combine(root, "001_LanroRexWebApp", "src", "Web.config"), IO.Path.Combine(site, "Web.config"), True)
        For Each file As String In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
            IO.File.Copy(file, IO.Path.Combine(site, "bin", IO.Path.GetFileName(file)), True)
        Next
        ' CreateApplicationHost starts a new application domain rooted at the hosted folder and
        ' loads CultureProbe from its bin, which is why the DLLs were copied there. Because
        ' CultureProbe is a MarshalByRefObject, the call returns a proxy, and Run executes inside
        ' the hosted domain.
        Dim probe As CultureProbe = CType(Web.Hosting.ApplicationHost.CreateApplicationHost(GetType(CultureProbe), "/", site), CultureProbe)
        ' Under the site's Web.config the browser's fr-FR is not used. en-GB applies after
        ' Session_Start and again after the thread is reset to de-DE, and the renderer reports the
        ' override as the culture's source.
        Assert.Equal(New String() {"en-GB", "en-GB", "Override Culture Defined"}, probe.Run("fr-FR"))
        ' Without the override (this test domain has no such setting) Mono lists no installed
        ' cultures to match the browser's, so none is chosen and the thread keeps its own.
        Assert.Equal(New String() {"de-DE", "de-DE", ""}, New CultureProbe().Run("fr-FR"))
    End Sub

    <Fact>
    Public Sub ShellMenuAndNavigationWithTheLicenceMessageOnEveryScreen()
        TestDatabase.Create()
        Dim admin As New Visitor("admin")
        Dim html As String = admin.Open()
        Assert.Contains("<div id=""menuDiv"">", html)
        Assert.Contains("skins/Default/Styles.css", html)
        Assert.Contains("<input type=""hidden"" id=""WebAppSkin"" value=""Default"" />", html)
        Assert.StartsWith(LicenceMessage, WorkArea(html))

        ' Maps each menu action reference to the screen type its post must open. Two references
        ' lead to SecurityGroupScreen.
        Dim expected As New Dictionary(Of String, Type)
        expected("http://www.priritra.com/ns/contractmanager/cm_contract") = GetType(ContractSearchPage)
        expected("http://www.priritra.com/ns/contacts/co_organisation") = GetType(OrganisationListPage)
        expected("http://www.priritra.com/ns/contacts/co_contact") = GetType(ContactsPage)
        expected("http://www.priritra.com/ns/security/sec_user") = GetType(UserSelectionScreen)
        expected("http://www.priritra.com/ns/security/sec_group") = GetType(SecurityGroupScreen)
        expected("http://www.priritra.com/ns/security/sec_bus_unit") = GetType(SecurityGroupScreen)
        expected("http://www.priritra.com/ns/contractmanager/cm_contract_type") = GetType(ContractTypeScreen2)
        expected("http://www.priritra.com/ns/contractmanager/cm_role_type") = GetType(RoleTypeListScreen)
        expected("http://www.priritra.com/ns/contractmanager/cm_role_type#order") = GetType(RoleListPage)
        expected("http://www.priritra.com/ns/contractmanager/cm_text_type") = GetType(UserDefinedFieldScreen)
        expected("http://www.priritra.com/ns/workflowmanager/wf_sched_type") = GetType(ScheduleTypeSelectionScreen)
        expected("http://www.priritra.com/ns/contractmanager/cm_status_type") = GetType(ContractStatusTypeScreen)
        expected("http://www.priritra.com/ns/workflowmanager/wf_process") = GetType(WorkflowProcessingScreen)
        expected("http://www.priritra.com/ns/workflowmanager/wf_prefs") = GetType(PreferencesPage)
        expected("http://www.priritra.com/ns/applicationmanager/uals") = GetType(UserLicenceScreen)
        expected("http://www.priritra.com/ns/contractmanager/about") = GetType(AboutPanel)
        expected("http://www.priritra.com/ns/contractmanager/userguide") = GetType(HelpOptionsPanel)
        expected("http://www.priritra.com/ns/contractmanager/today") = GetType(TodayContractsPanel)

        ' Every item the rendered main menu posts, in the menu's order.
        Dim items As New List(Of String)
        ' The menu renders apostrophes as &#39;, so the pattern matches the encoded form. The lazy
        ' group ends at the first encoded apostrophe after the action reference.
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(html, "__doPostBack\(&#39;mainmenuedit_(.*?)&#39;")
            items.Add(m.Groups(1).Value)
        Next
        ' Each expected action must be in the menu. The menu may hold more items; the next loop
        ' skips those.
        For Each actionRef As String In expected.Keys
            Assert.Contains(actionRef, items)
        Next
        ' The screen left gets the menu's post as well; behind the licence message its content was
        ' never built, so each choice is made from the Today panel of a new session.
        For Each actionRef As String In items
            ' The loop follows the menu's order but checks only the mapped actions.
            If Not expected.ContainsKey(actionRef) Then Continue For
            admin = New Visitor("admin")
            admin.Open()
            html = admin.PostBack("mainmenuedit_" & actionRef)
            ' An error page fails with the newest logged exception, which says more than a failed
            ' type check would.
            If Title(html).Contains("Error") Then Assert.Fail(actionRef & ": " & LastLoggedError())
            Assert.IsType(expected(actionRef), admin.Session.GetTemplate())
            ' The page title is "LanroRex - " followed by the screen's own title.
            Assert.Equal("LanroRex - " & admin.Session.GetTemplate().GetScreenTitle(), Title(html))
            Assert.StartsWith(LicenceMessage, WorkArea(html))
            Assert.Contains(">User: System Administrator</span>", html)
        Next
    End Sub

    <Fact>
    Public Sub InstallCheck()
        ' Only the installed configuration is prepared here, not the full test database.
        TestDatabase.InstallConfiguration()
        Dim service As New LanroRex.WebApp.InstallCheck()
        Assert.Equal(6, service.IntMultiply(2, 3))
        ' Integer.MaxValue times 2 does not fit in an Integer, so the checked multiplication
        ' throws OverflowException.
        Assert.Throws(Of OverflowException)(Function() service.IntMultiply(Integer.MaxValue, 2))
        Assert.True(service.CanAccessConfig())
    End Sub

    ''' <summary>
    ''' The site as a user reaches it: start.sh on free ports with its own run folder, HTTP with
    ''' Basic authentication (REMOTE_USER), and stop.sh in the end.
    ''' </summary>
    <Fact>
    Public Sub SiteOverHttp()
        TestDatabase.Create()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(root, "LanroRex.sln"))
            root = IO.Path.GetDirectoryName(root.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        Dim host As String = IO.Path.Combine(root, "001_LanroRexWebApp", "host")
        ' Two separate free ports are taken, one for the web server and one for the FastCGI
        ' process.
        Dim webPort As Integer = FreePort()
        Dim settings As New Dictionary(Of String, String)
        settings("LANROREX_WEB_PORT") = webPort.ToString()
        settings("LANROREX_FCGI_PORT") = FreePort().ToString()
        settings("LANROREX_RUN_DIR") = IO.Path.Combine(TestDatabase.DataFolder, "web-run")
        settings(OleDbConnection.DataFolderSetting) = TestDatabase.DataFolder
        ' The site under the Setup Assistant's virtual directory, LanroRex, matched in any case as IIS does.
        Dim site As String = "http://127.0.0.1:" & webPort & "/lanrorex/"
        Dim html As String = ""
        Try
            Assert.Equal(0, RunScript(IO.Path.Combine(host, "start.sh"), settings))
            Dim status As Integer = 0
            ' Polls for up to 20 seconds every 250 ms. While the server is not yet listening,
            ' Fetch returns 0, and each try uses a fresh cookie container.
            Dim until As Date = Now.AddSeconds(20)
            Do
                status = Fetch(site & "Default.aspx", "admin:admin", New Net.CookieContainer(), Nothing, html)
                If status = 200 Then Exit Do
                Threading.Thread.Sleep(250)
            Loop While Now < until
            Assert.Equal(200, status)
            Assert.Contains(">User: System Administrator</span>", html)
            Assert.Equal("LanroRex - My Contracts Today", Title(html))
            Assert.StartsWith(LicenceMessage, WorkArea(html))

            ' The site must also answer at the root path, not only under /lanrorex/.
            Assert.Equal(200, Fetch("http://127.0.0.1:" & webPort & "/Default.aspx", "admin:admin", New Net.CookieContainer(), Nothing, html))
            ' Without an Authorization header the request gets 401, which Fetch returns rather
            ' than throwing.
            Assert.Equal(401, Fetch(site & "Default.aspx", Nothing, New Net.CookieContainer(), Nothing, html))
            Assert.Equal(200, Fetch(site & "Default.aspx?DB=nope", "admin:admin", New Net.CookieContainer(), Nothing, html))
            Assert.Contains("Invalid database option nope", html)

            ' The SOAP calls send neither credentials nor cookies and still expect 200.
            Assert.Equal(200, Fetch(site & "InstallCheck.asmx", Nothing, Nothing, "<IntMultiply xmlns=""http://lanrorex.com/""><x>2</x><y>3</y></IntMultiply>", html))
            Assert.Contains("<IntMultiplyResult>6</IntMultiplyResult>", html)
            Assert.Equal(200, Fetch(site & "InstallCheck.asmx", Nothing, Nothing, "<CanAccessConfig xmlns=""http://lanrorex.com/"" />", html))
            Assert.Contains("<CanAccessConfigResult>true</CanAccessConfigResult>", html)
        Finally
            ' Stopping runs in Finally, so the server is shut down even when an assertion fails.
            ' stop.sh's exit code is not checked.
            RunScript(IO.Path.Combine(host, "stop.sh"), settings)
        End Try
    End Sub

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system choose a free loopback port. The listener is stopped before
        ' returning so the script can bind that port.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    Private Shared Function RunScript(ByVal script As String, ByVal settings As Dictionary(Of String, String)) As Integer
        ' Runs the script through sh with its path quoted so spaces survive. UseShellExecute must
        ' be False for EnvironmentVariables to apply, and the settings are added to the inherited
        ' environment.
        Dim info As New Diagnostics.ProcessStartInfo("sh", """" & script & """")
        info.UseShellExecute = False
        For Each setting As KeyValuePair(Of String, String) In settings
            info.EnvironmentVariables(setting.Key) = setting.Value
        Next
        Using p As Diagnostics.Process = Diagnostics.Process.Start(info)
            ' Waits for the script to finish with no time limit and returns its exit code.
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>A GET, or a SOAP 1.1 call when soapCall (the Body's element) is given; returns the status.</summary>
    Private Shared Function Fetch(ByVal url As String, ByVal login As String, ByVal cookies As Net.CookieContainer, ByVal soapCall As String, ByRef body As String) As Integer
        Dim request As Net.HttpWebRequest = CType(Net.WebRequest.Create(url), Net.HttpWebRequest)
        ' Each request waits up to 10 seconds.
        request.Timeout = 10000
        request.CookieContainer = cookies
        ' Sends Basic credentials at once, as Base64 of the UTF-8 "user:password" text, without
        ' waiting for a challenge.
        If login IsNot Nothing Then request.Headers("Authorization") = "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(login))
        If soapCall IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "text/xml; charset=utf-8"
            ' SOAPAction is the service namespace followed by the first element name of soapCall,
            ' wrapped in double quotes. Example: a call starting with "<IntMultiply" gives an
            ' action ending in "/IntMultiply".
            request.Headers("SOAPAction") = """http://lanrorex.com/" & Text.RegularExpressions.Regex.Match(soapCall, "^<(\w+)").Groups(1).Value & """"
            ' Wraps the call element in a SOAP 1.1 envelope and body.
            Dim data As Byte() = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & soapCall & "</soap:Body></soap:Envelope>")
            Using stream As IO.Stream = request.GetRequestStream()
                stream.Write(data, 0, data.Length)
            End Using
        End If
        Dim response As Net.HttpWebResponse
        Try
            response = CType(request.GetResponse(), Net.HttpWebResponse)
        Catch ex As Net.WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, Net.HttpWebResponse)
        Catch ex As Net.WebException
            body = ex.Message
            Return 0
        End Try
        ' Disposing the response releases its connection after the body has been read.
        Using response
            Using reader As New IO.StreamReader(response.GetResponseStream())
                body = reader.ReadToEnd()
            End Using
            Return CInt(response.StatusCode)
        End Using
    End Function

End Class
