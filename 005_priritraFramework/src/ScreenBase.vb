' Base class for web screens stacked into a parent chain, where each screen handles one postback
' and then renders itself into a shared page header. HandleRequest decodes the postback fields and
' copies the request parameters into the session. It then either runs a layout command or sends
' the event through the main menu and the subclass's ProcessEvent. RenderScreen rebuilds the page:
' logo, title and menu, then one work-area block chosen by a fixed priority of blocking messages
' or the subclass content, then queued scripts and panels. A hidden screen counter written by
' RenderScreen and compared with Session.Depth on the next request detects posts from stale
' browser pages, while the saved parameter set lets an identical resubmission through.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls

Friend MustInherit Class ScreenBase

    ''' <summary>
    ''' 1 for a root screen; the child constructor sets it to the parent's Depth plus 1, and
    ''' IsNested, NavigateBack and ReturnToRoot all test it against 1.
    ''' </summary>
    Public Depth As Integer = 1
    ''' <summary>
    ''' Panels queued through AddPanel; RenderScreen moves them into header.Action() in the order
    ''' they were added.
    ''' </summary>
    Protected ExtraPanels As New ArrayList
    ''' <summary>
    ''' Inline script bodies keyed by caller-chosen names, so a second add with the same key is
    ''' ignored; InlineScriptLength sums the added text to presize the builder in RenderScreen.
    ''' </summary>
    Protected InlineScripts As New Hashtable
    Protected ScriptFiles As New Hashtable
    Protected InlineScriptLength As Integer = 0
    ''' <summary>
    ''' Raw HTML added through AddHtmlFragment; RenderScreen writes them one per line into
    ''' header.Subtitle(), in insertion order, and only when HtmlFragmentLength is above zero.
    ''' </summary>
    Protected HtmlFragments As New ArrayList
    Protected HtmlFragmentLength As Integer = 0
    Public Parent As ScreenBase
    ''' <summary>
    ''' Set by DenyAccess; RenderScreen then shows "Access Denied" followed by AccessDeniedDetail
    ''' instead of the screen content.
    ''' </summary>
    Protected AccessDenied As Boolean = False
    Public Session As SessionContext
    Protected IsDirty As Boolean = False
    Private StatusMessage As String = Nothing
    ''' <summary>
    ''' Prompting lasts from a main menu click that ShouldConfirmExit held back until the user's Yes
    ''' or No on the next request; while it is set, the menu is hidden and the work area asks for
    ''' confirmation.
    ''' </summary>
    Protected Enum ExitPromptState
        NotPrompting
        Prompting
    End Enum
    Protected ExitPrompt As ExitPromptState = ExitPromptState.NotPrompting
    ''' <summary>
    ''' Handler, Request, ScreenName, ScreenArgument and EventArgument hold the main menu request
    ''' captured by TryHandleMainMenu, so ApplyPendingAction can replay it now or on a later request
    ''' after the exit prompt.
    ''' </summary>
    Protected Handler As RequestHandler
    Protected Request As HttpRequest
    Protected ScreenName As String
    Protected ScreenArgument As String
    Protected EventArgument As String
    ''' <summary>
    ''' Taken from the hidden screencounter field on each request, or -1 when the field is missing
    ''' or EXEMPT; child screens start with the parent's value.
    ''' </summary>
    Public ScreenCounter As Integer = 0
    ''' <summary>
    ''' Set when the connection reset message is shown; the next "return" menu command then goes to
    ''' the root screen instead of one level back.
    ''' </summary>
    Protected ReturnPending As Boolean = False
    ''' <summary>
    ''' Top-level menu items and an index of them by menu key, built by the root constructor and
    ''' passed by reference to every child screen.
    ''' </summary>
    Protected MenuItems As MenuItem2()
    Protected MenuNodeIndex As Hashtable
    ''' <summary>
    ''' True when the request carried no screen counter or sent EXEMPT; it makes IsCounterCurrent
    ''' true, so no stale-page check applies.
    ''' </summary>
    Protected ScreenCounterExempt As Boolean = False
    Protected PreviousCounter As Integer = -1
    Protected ShowMainMenu As Boolean = True
    Protected AccessDeniedDetail As String = ""

    ''' <summary>
    ''' Gets the control name and id split from __EVENTTARGET; HandleRequest calls it for every
    ''' request without a cmd, including after the main menu has already handled the event, except
    ''' when the user confirms the exit prompt.
    ''' </summary>
    Protected MustOverride Sub ProcessEvent(ByVal httpRequest As System.Web.HttpRequest, ByVal response As HttpResponse, ByVal controlName As String, ByVal controlId As String, ByVal controlArg As String)
    ''' <summary>
    ''' Called only when none of RenderScreen's blocking messages applies, and after Session.Depth
    ''' has been incremented for this render.
    ''' </summary>
    Protected MustOverride Sub AddScreenContent(ByVal container As Web.UI.WebControls.WebControl)
    Public MustOverride Function GetScreenTitle() As String


    ''' <summary>
    ''' Root screen: Depth stays 1 and Parent stays Nothing, and this is the only constructor that
    ''' loads the menu from the database.
    ''' </summary>
    Public Sub New(ByVal context As SessionContext)
        Session = context
        LoadMenuItems()
    End Sub

    ''' <summary>
    ''' Child screen: inherits the parent's counter and exemption and shares its menu array and
    ''' index, so menu expansion toggled on any screen in the chain affects all of them.
    ''' </summary>
    Public Sub New(ByVal parentScreen As ScreenBase, ByVal context As SessionContext)
        Parent = parentScreen
        Depth = Parent.Depth + 1
        Session = context
        ScreenCounter = Parent.ScreenCounter
        MenuItems = parentScreen.MenuItems
        MenuNodeIndex = parentScreen.MenuNodeIndex
        ScreenCounterExempt = Parent.ScreenCounterExempt
    End Sub

    ''' <summary>
    ''' Builds the top-level menu from the children of the policy's main menu path, using the
    ''' session's current connection; children of kind returnToPrevious are left out of both the
    ''' array and the index.
    ''' </summary>
    Protected Overridable Sub LoadMenuItems()
        Dim items As New ArrayList

        ' Only these top-level items are indexed, so FindMenuItem resolves keys of direct children
        ' of the root menu.
        MenuNodeIndex = New Hashtable

        Dim menuPath As String = Session.Policy.GetMainMenu().GetPath()

        Dim rootMenu As MenuItem2 = New MenuItem2(menuPath, Session.GetCurrentConnection())

        For Each child As MenuItem2 In rootMenu.GetChildren()
            If Not (child.GetActionType() = MenuItemKind.returnToPrevious) Then
                items.Add(child)
                IndexMenuItem(child)
            End If
        Next

        MenuItems = DirectCast(items.ToArray(GetType(MenuItem2)), MenuItem2())

    End Sub


    Public Function GetDepth() As Integer

        Return Depth

    End Function

    ''' <summary>
    ''' Depth 1 means a root screen; any deeper screen is nested under a Parent.
    ''' </summary>
    Public Function IsNested() As Boolean
        If Depth = 1 Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Must run before RenderScreen on each postback: it sets the counter state, Session.Text and
    ''' Session.Attributes that RenderScreen reads.
    ''' </summary>
    Public Sub HandleRequest(ByVal httpRequest As HttpRequest, ByVal response As HttpResponse)

        Dim cmd As String
        Dim ref As String
        Dim ctltarg As String
        Dim ctlarg As String

        ' Missing postback fields become empty strings, so the later Length checks and Split never
        ' see Nothing.
        If httpRequest("__EVENTARGUMENT") Is Nothing Then
            ctlarg = ""
        Else
            ctlarg = httpRequest("__EVENTARGUMENT")
        End If

        If httpRequest("__EVENTTARGET") Is Nothing Then
            ctltarg = ""
        Else
            ctltarg = httpRequest("__EVENTTARGET")
        End If

        If httpRequest("cmd") Is Nothing Then
            cmd = ""
        Else
            cmd = httpRequest("cmd")
        End If

        If httpRequest("ref") Is Nothing Then
            ref = ""
        Else
            ref = httpRequest("ref")
        End If

        ' Example: a field value of "5" sets ScreenCounter to 5 and turns checking on, while a
        ' missing field or "EXEMPT" turns checking off with -1; any other non-numeric value makes
        ' CInt throw.
        If httpRequest("screencounter") Is Nothing Then
            ScreenCounterExempt = True
            ScreenCounter = -1
        Else
            Dim counter As String = httpRequest("screencounter")
            If counter = "EXEMPT" Then
                ScreenCounter = -1
                ScreenCounterExempt = True
            Else
                ScreenCounter = CInt(counter)
                ScreenCounterExempt = False
            End If
        End If

        ' Session.Text is later compared with GetTimestampText in RenderScreen; a page rendered
        ' before the timestamp changed posts back an older tracker value and triggers the
        ' connection reset message.
        If Not (httpRequest("sessiontracker") Is Nothing) Then
            Session.Text = httpRequest("sessiontracker")
        Else
            Session.Text = Session.GetTimestampText()
        End If

        ' Session.Parameters must already be set before the first request, because its Count sizes
        ' the new table; Parameters holds the previous request's snapshot, assigned at the end of
        ' RenderScreen.
        Session.Attributes = New Hashtable(Session.Parameters.Count)

        ' This screen should only process an action if...
        ' ... there is an action to process
        ' ... it is safe to process the action bearing in mind the screen state
        '       (ie. if we have re-entered a screen take a safer tack and think extra
        '        carefully before potentially allowing an update to occur)

        For Each key As String In httpRequest.Params.AllKeys

            ' These three server-variable keys are left out of the snapshot, so
            ' ParametersUnchanged compares everything else.
            Select Case key
                Case "ALL_HTTP", "ALL_RAW", "HTTP_ACCEPT"

                Case Else

                    ' NameValueCollection keys are unique and Item joins repeated values with
                    ' commas, so Add never meets a duplicate key here; Nothing keys are skipped
                    ' because Hashtable rejects them.
                    If Not (key Is Nothing) Then
                        Session.Attributes.Add(key, httpRequest.Item(key))
                    End If

            End Select

        Next

        ' Actions run only if this screen does not validate counters or the posted counter matches
        ' Session.Depth; otherwise the request is ignored here and RenderScreen shows the
        ' stale-page message.
        If (Not ValidatesScreenCounter() Or IsCounterCurrent(ScreenCounter, Session.Depth)) Then

            ' Determine if there is an action to execute...
            If cmd.Length > 0 Then

                ' Ok, so we want to execute an action in response to some user 
                ' input

                If Not (Session.Layout Is Nothing) Then

                    ' With no Layout set, a cmd request does nothing, and neither ProcessEvent nor
                    ' the main menu sees it.
                    Session.Layout.ExecuteCommand(httpRequest, response, cmd, ref, ctltarg, ctlarg, Session)

                End If


            Else

                ' ... OTHERWISE there is NO COMMAND to process i.e. this screen is
                ' just being re-displayed after flipping to another screen and then
                ' back again.

                Dim array As String() = Split(ctltarg, "_")
                Dim ctlname As String = ""
                Dim ctlid As String = ""

                ' Example: a target of "mainmenuedit_ab_c" gives ctlname "mainmenuedit" and ctlid
                ' "ab_c", because every part after the first is rejoined with underscores; an
                ' empty target gives an empty ctlname.
                If array.Length > 0 Then
                    ctlname = array(0)
                End If

                If array.Length > 1 Then
                    ctlid = array(1)
                    Dim iter As Integer
                    For iter = 2 To array.Length - 1
                        ctlid = ctlid & "_" & array(iter)
                    Next
                End If

                ' "confirmmenu" and "rejectmenu" are the targets of the Yes and No buttons that
                ' RenderScreen shows while prompting; any target other than confirmmenu counts as
                ' No.
                If ExitPrompt = ExitPromptState.Prompting Then

                    ' The user has selected a main menu option from the confirm exit page
                    If ctlname = "confirmmenu" Then
                        ApplyPendingAction()
                    Else
                        ' The user has decided not to select a main menu option after all
                        ExitPrompt = ExitPromptState.NotPrompting
                        ProcessEvent(httpRequest, response, ctlname, ctlid, ctlarg)
                    End If


                Else

                    ' The main menu gets the event first, but ProcessEvent still runs either way,
                    ' so subclasses see main menu events too.
                    Dim executeresult As Boolean = TryHandleMainMenu(httpRequest, ctlname, ctlid, ctlarg)
                    ProcessEvent(httpRequest, response, ctlname, ctlid, ctlarg)

                End If

            End If


        End If

    End Sub

    ''' <summary>
    ''' Returns True when controlName starts with "MAINMENU" in any case and is longer than it.
    ''' Example: a menu link posting "mainmenuedit_42" gives cmd "edit" and controlId "42"; a
    ''' handler registered under "edit" in PropertyRegistry receives it, otherwise
    ''' ApplyPendingAction handles "menu" and "return" itself.
    ''' </summary>
    Protected Function TryHandleMainMenu(ByVal httpRequest As System.Web.HttpRequest, ByVal controlName As String, ByVal controlId As String, ByVal controlArg As String) As Boolean
        Dim status As Boolean = False

        If controlName.Length > Len("MAINMENU") Then
            If Left(controlName, Len("MAINMENU")).ToUpper = "MAINMENU" Then
                Dim cmd As String = Right(controlName, controlName.Length - Len("MAINMENU"))
                status = True
                ' Cleared first so a handler from an earlier click is not replayed when the new
                ' cmd has none registered.
                Handler = Nothing
                If Session.PropertyRegistry.ContainsKey(cmd) = True Then
                    Handler = CType(Session.PropertyRegistry.Item(cmd), RequestHandler)
                End If
                Request = httpRequest
                ScreenName = cmd
                ScreenArgument = controlId
                EventArgument = controlArg
                ' When confirmation is needed, nothing runs now; the captured fields wait for the
                ' next request's confirmmenu.
                If ShouldConfirmExit() Then
                    ExitPrompt = ExitPromptState.Prompting
                Else
                    ApplyPendingAction()
                End If
            End If
        End If

        Return status

    End Function

    ''' <summary>
    ''' Replays the captured main menu request: a registered handler gets it with this screen,
    ''' otherwise "menu" toggles the expansion of the indexed item and "return" goes back; any other
    ''' name does nothing.
    ''' </summary>
    Protected Sub ApplyPendingAction()

        If Not (Handler Is Nothing) Then

            Handler.ProcessRequest(Request, ScreenName, ScreenArgument, EventArgument, Session, Me, True)

        Else
            Dim b As String = ScreenName
            Select Case b
                Case "menu"
                    Dim item As MenuItem2 = FindMenuItem(ScreenArgument)
                    item.ToggleExpanded()
                Case "return"
                    ' ReturnPending is set only by the connection reset branch of RenderScreen and
                    ' is used up by the first return that follows.
                    If ReturnPending Then
                        ReturnPending = False
                        ReturnToRoot()
                    Else
                        NavigateBack()
                    End If
                Case Else

            End Select
        End If

        ' Cleared on every path, so a confirmed action also ends the prompt.
        ExitPrompt = ExitPromptState.NotPrompting

    End Sub

    ''' <summary>
    ''' Walks up the Parent chain until it reaches a screen at depth 1 and makes that screen this
    ''' one's Parent; Depth itself is left unchanged.
    ''' </summary>
    Public Sub AttachToRoot()
        Dim screen As ScreenBase = Me
        Dim flag As Boolean = False
        While flag = False
            If screen.IsNested = True Then
                screen = screen.Parent
            Else
                Parent = screen
                flag = True
            End If

        End While
    End Sub


    ''' <summary>
    ''' Subclasses return True to make main menu clicks ask "Do you wish to exit this screen?"
    ''' before the pending action runs.
    ''' </summary>
    Protected Overridable Function ShouldConfirmExit() As Boolean

        Return False

    End Function


    ''' <summary>
    ''' RenderScreen shows the menu and user label only when this returns True.
    ''' </summary>
    Protected Overridable Function IsIdle() As Boolean

        Return (ExitPrompt = ExitPromptState.NotPrompting)

    End Function


    ''' <summary>
    ''' Rebuilds the whole header container on each call; the work area gets the first matching item
    ''' in this order: version mismatch, access denied, licence problem, not activated, policy
    ''' failure, connection reset, stale page, user limit exceeded, no user access licence, exit
    ''' prompt, status message, and otherwise the subclass content.
    ''' </summary>
    Public Sub RenderScreen(ByVal header As PageHeader)

        ' Clearing first means controls from a previous render of this or another screen never
        ' stay on the page.
        header.Container().Controls.Clear()

        Dim pge As HttpRequest = header.Container().Page.Request

        Dim msg As New Panel
        Dim screentitlediv As Panel = msg
        screentitlediv.ID = "screenTitleDiv"
        screentitlediv.CssClass = "webapplogo"
        Dim xtra As String = ""
        Dim xtraclass As String = ""
        header.Container().Controls.Add(screentitlediv)

        Dim titletext As New Literal
        titletext.Text = "<a id=""logolink"" " & xtra & " href=""http://" & _
         WebAppManager.WebAppSkin.GetProductHost() & """ target=""_blank""><img id=""screenTitleImage"" src=""skins/" & _
         WebAppManager.WebAppSkin.SkinName & "/" & _
         WebAppManager.WebAppSkin.GetLogoImage() & """ alt=""" & Session.Policy.GetSourceTag() & """ " & xtraclass & " /></a>"
        msg.Controls.Add(titletext)

        Dim subheadingdiv As New Panel
        subheadingdiv.ID = "subheadingDiv"
        header.Container().Controls.Add(subheadingdiv)

        Dim subheadingtbl As New Table
        subheadingtbl.ID = "subheadingTable"
        Dim subheadingtr As New TableRow
        subheadingtbl.Rows.Add(subheadingtr)
        Dim subheadingtc As New TableCell
        subheadingtc.ID = "subheadingCell"
        subheadingtr.Cells.Add(subheadingtc)
        subheadingtc.Text = GetScreenTitle()
        subheadingdiv.Controls.Add(subheadingtbl)

        Dim menudiv As New Panel

        If IsIdle() And (ExitPrompt = ExitPromptState.NotPrompting) Then
            menudiv.ID = "menuDiv"
            header.Container().Controls.Add(menudiv)

            Dim menutable As New Table
            menutable.ID = "menuTab"
            menudiv.Controls.Add(menutable)
            Dim menutr As TableRow
            Dim menutc As TableCell


            ' add the main menu
            If ShowMainMenu Then
                menutr = New TableRow
                menutable.Rows.Add(menutr)
                menutc = New TableCell
                menutc.HorizontalAlign = HorizontalAlign.Left
                menutr.Cells.Add(menutc)
                BuildMainMenu(MenuItems, menutc)
            End If

            ' User label
            menutr = New TableRow
            menutable.Rows.Add(menutr)
            menutc = New TableCell
            menutc.HorizontalAlign = HorizontalAlign.Left
            menutc.CssClass = "loggedinas"

            ' A locked session shows the source tag from Session.Options as the user name,
            ' otherwise the Caption; the tooltip is the Caption in both cases.
            If Session.IsLocked Then
                menutc.Text = "<span title=""" & Session.Caption & """>User: " & Session.Options.GetSourceTag() & "</span>"
            Else
                menutc.Text = "<span title=""" & Session.Caption & """>User: " & Session.Caption & "</span>"
            End If

            menutr.Cells.Add(menutc)

        End If


        ' Add the screen container panel
        Dim workareadiv As New Panel
        workareadiv.ID = "workareaDiv"
        header.Container().Controls.Add(workareadiv)

        ' Display a message if the software has not been registered or if
        ' the trial period has expired
        Dim licencing_NoLicence_Custom As Boolean = False
        Dim licencing_NoLicence_Msg As String = ""
        Dim licencing_AboutToExpire_Custom As Boolean = False

        ' Session.IsDirty marks that the licence was checked once in this session, and IsReset
        ' records whether that check passed. Later renders recheck only when it failed, so the
        ' about-to-expire notice appears only on the first render.
        If Session.IsDirty = True Then

            ' we know if the licence cookie is good....
            If Session.IsReset = False Then

                ' The cookie is stale or not present, fall back on old methods.
                Dim licencing_Setting As ProductLicenceSetting = DirectCast(Session.Policy._configController.getSetting("PRODUCTLICENCE"), ProductLicenceSetting)
                Dim licencing_Controller As LicenseKey = DirectCast(licencing_Setting.getAuthorisationController(), LicenseKey)

                If licencing_Controller.IsValid() = False Then
                    licencing_NoLicence_Custom = True
                    licencing_NoLicence_Msg = "The client code or licence key is invalid<BR><BR>Client Code: " & licencing_Controller.GetLicenseData() & "<BR>Licence Key: " & licencing_Controller.StringValue
                Else
                    If licencing_Controller.IsExpired() Then
                        licencing_NoLicence_Custom = True
                        licencing_NoLicence_Msg = "Your trial period expired on " & licencing_Controller.GetExpiryDate().ToLongDateString & ". Please go to <a href=""http://www.licensing.example/"" target=""_blank"">www.licensing.example</a> if you wish to purchase a licence.<br/><br/>"
                    End If
                End If
            End If

        Else
            ' should only ever set the cookie once per the execution of this application

            Dim licencing_Setting As ProductLicenceSetting = DirectCast(Session.Policy._configController.getSetting("PRODUCTLICENCE"), ProductLicenceSetting)
            Dim licencing_Controller As LicenseKey = DirectCast(licencing_Setting.getAuthorisationController(), LicenseKey)

            ' An invalid key wins over expiry; an expiring-soon licence still counts as passed, so
            ' IsReset becomes True.
            If licencing_Controller.IsValid() = False Then
                licencing_NoLicence_Custom = True
                licencing_NoLicence_Msg = "The client code or licence key is invalid<BR><BR>Client Code: " & licencing_Controller.GetLicenseData() & "<BR>Licence Key: " & licencing_Controller.StringValue
                Session.IsReset = False
            Else
                If licencing_Controller.IsExpired() Then
                    licencing_NoLicence_Custom = True
                    licencing_NoLicence_Msg = "Your trial period expired on " & licencing_Controller.GetExpiryDate().ToLongDateString & ". Please go to <a href=""http://www.licensing.example/"" target=""_blank"">www.licensing.example</a> if you wish to purchase a licence.<br/><br/>"
                    Session.IsReset = False
                ElseIf licencing_Controller.IsExpiringSoon() Then
                    licencing_AboutToExpire_Custom = True
                    licencing_NoLicence_Msg = "Your trial period is due to expire on " & licencing_Controller.GetExpiryDate().ToLongDateString & ".  Please go to <a href=""http://www.licensing.example/"" target=""_blank"">www.licensing.example</a> if you wish to purchase a licence.<br/><br/>"
                    Session.IsReset = True
                Else
                    Session.IsReset = True
                End If
            End If

            Session.IsDirty = True

        End If

        Dim screenlicencelimitexceeded As Boolean = False

        ' The user limit lookup runs once per session, guarded by HasChanges; the result of
        ' IsUserLimitReached is cached in IsSaved, and the limit branch below fires when that
        ' cached value is False.
        If Session.HasChanges Then
            screenlicencelimitexceeded = Not Session.IsSaved
        Else
            Session.IsSaved = Session.Policy.IsUserLimitReached()
            screenlicencelimitexceeded = Not Session.IsSaved
            Session.HasChanges = True
        End If

        Dim CompanyNotActivated As Boolean = False

        ' Activation is checked once per session, guarded by IsValid, and the result is cached in
        ' IsClosed.
        If Session.IsValid = False Then
            Session.IsClosed = ActivationChecker.IsActivated(Session.Policy)
            Session.IsValid = True
        End If

        CompanyNotActivated = Not (Session.IsClosed)


        If Not Session.Policy.HasMatchingVersion() Then

            ' Invalid database version
            Dim invalidversiontext As New Literal
            invalidversiontext.Text = "Invalid Database Version.<br/><br/>" & _
             " This application expects version '" & Session.Policy.GetRequiredDatabaseVersion() & "' but the database has version '" & Session.Policy.GetDatabaseVersion() & "'."
            ' The advice depends on which version is lower: a database older than required
            ' suggests upgrading the database.
            If Session.Policy.GetDatabaseVersion() < Session.Policy.GetRequiredDatabaseVersion() Then
                invalidversiontext.Text &= " Either upgrade your database or downgrade your application version."
            Else
                invalidversiontext.Text &= " Either upgrade your application or downgrade your database version."
            End If
            workareadiv.Controls.Add(invalidversiontext)

        ElseIf AccessDenied = True Then

            ' The user's role is excluded from the Roles collection - access denied
            Dim deniedText As New Literal
            deniedText.Text = "Access Denied" & AccessDeniedDetail
            workareadiv.Controls.Add(deniedText)

        ElseIf (licencing_NoLicence_Custom Or licencing_AboutToExpire_Custom) Then

            Dim licenceText As New Literal
            licenceText.Text = licencing_NoLicence_Msg
            workareadiv.Controls.Add(licenceText)
            ' Only the expiring-soon case gets a way to continue; invalid or expired licences show
            ' the message alone.
            If Not licencing_NoLicence_Custom Then
                workareadiv.Controls.Add(New ReturnToPreviousItem)
            End If

        ElseIf (CompanyNotActivated) Then


            Dim comapnynotactivatedliteral As New Literal
            comapnynotactivatedliteral.Text = Session.Policy.GetSourceTag() & " has not been activated.<br/><br/>"
            comapnynotactivatedliteral.Text &= "Please use the Setup Assistant to complete the activation process."
            workareadiv.Controls.Add(comapnynotactivatedliteral)

        ElseIf (Session.CheckPolicy() = False) Then

            Dim disabledreason As New Literal
            disabledreason.Text = "This application is not licenced to connect to a Sql Server database"
            workareadiv.Controls.Add(disabledreason)

        ElseIf (ShouldShowConnectionReset() And Session.Text <> Session.GetTimestampText()) Then

            ' Shown when the posted sessiontracker differs from the current timestamp text; the
            ' Resume button and ReturnPending together send the next return to the root screen.
            Dim LostConnectionMessage As New Literal
            LostConnectionMessage.Text = "<p class=editfieldhelp>Your connection to "
            LostConnectionMessage.Text &= "<span style=""font-weight: bolder;"">" & Session.Policy.GetTitle() & "</span> has been reset."
            LostConnectionMessage.Text &= "<br /><br />This is either due to it being left idle for " & Session.Limit.ToString & " minutes or due to the service being reset by an Administrator. Please click the Resume button to begin a new session of <span style=""font-weight: bolder;"">" & Session.Policy.GetTitle() & "</span>."
            LostConnectionMessage.Text &= "</p>"
            workareadiv.Controls.Add(LostConnectionMessage)
            workareadiv.Controls.Add(New ResumeButton)

            ReturnPending = True


        Else

            ' Stale page: the counter does not match and the parameters differ from the previous
            ' request. An exact resubmission, such as a refresh with identical fields, has
            ' unchanged parameters and skips this message.
            If ValidatesScreenCounter() And (IsCounterCurrent(ScreenCounter, Session.Depth) = False) And (ParametersUnchanged(ScreenCounter, Session.Depth) = False) Then

                Dim ExpiredSessionTable As New Table
                Dim ExpiredSessionRow As New TableRow
                Dim ExpiredSessionCell As New TableCell
                workareadiv.Controls.Add(ExpiredSessionTable)
                ExpiredSessionTable.Rows.Add(ExpiredSessionRow)
                ExpiredSessionRow.Cells.Add(ExpiredSessionCell)

                ExpiredSessionCell.Text = "<p class=editfieldhelp>The option you chose was from a previous screen."
                ExpiredSessionCell.Text &= "<br /><br />Please use the buttons provided within <span style=""font-weight: bolder;"">" & Session.Policy.GetTitle() & "</span> (eg. the ""Exit"" button) rather than the ""Back"", ""Forward"", and ""Go"" buttons in your browser. You may now click the ""Resume"" button to return to the current screen of <span style=""font-weight: bolder;"">" & Session.Policy.GetTitle() & ".</span></p>"


                Dim ExpiredSessionRow1 As New TableRow
                Dim ExpiredSessionCell1 As New TableCell
                ExpiredSessionTable.Rows.Add(ExpiredSessionRow1)
                ExpiredSessionRow1.Cells.Add(ExpiredSessionCell1)

                ExpiredSessionCell1.Controls.Add(New ResumeButton)

                ' Incrementing Session.Depth here, as in the two limit branches and the content
                ' branch, makes every page rendered before this one stale.
                Session.Depth += 1

            ElseIf Not (HasUserLicenceLimit() = False) And screenlicencelimitexceeded Then


                ' Applies only on editions with a user licence limit, using the per-session cached
                ' limit result.
                Dim ExpiedSessionTable As New Table
                Dim ExpiedSessionRow As New TableRow
                Dim ExpiedSessionCell As New TableCell
                workareadiv.Controls.Add(ExpiedSessionTable)
                ExpiedSessionTable.Rows.Add(ExpiedSessionRow)
                ExpiedSessionRow.Cells.Add(ExpiedSessionCell)

                ExpiedSessionCell.Text = "<p class=editfieldhelp>The user access licence limit has been exceeded."
                ExpiedSessionCell.Text &= "<br /><br />Until this is rectified you will not be able to use this feature.</p>"


                Session.Depth += 1

            ElseIf Not (HasUserLicenceLimit() = False) And (HasUserAccessLicence() = False) Then

                ' Also limited to non-enterprise editions; HasUserAccessLicence asks the policy
                ' about the current session options.
                Dim ExpiedSessionTable As New Table
                Dim ExpiedSessionRow As New TableRow
                Dim ExpiedSessionCell As New TableCell
                workareadiv.Controls.Add(ExpiedSessionTable)
                ExpiedSessionTable.Rows.Add(ExpiedSessionRow)
                ExpiedSessionRow.Cells.Add(ExpiedSessionCell)

                ExpiedSessionCell.Text = "<p class=editfieldhelp>You require a user access licence in order to access this screen."
                ExpiedSessionCell.Text &= "<br /><br />Please contact your system administrator to ensure that you are granted a user access licence.</p>"


                Session.Depth += 1

            ElseIf ExitPrompt = ExitPromptState.Prompting Then

                ' The No button posts "rejectmenu", which HandleRequest treats like any
                ' non-confirm target: the prompt ends and ProcessEvent gets the event.
                Dim ExitcheckTable As New Table
                Dim ExitcheckRow As New TableRow
                Dim ExitcheckCell As New TableCell
                workareadiv.Controls.Add(ExitcheckTable)
                ExitcheckTable.Rows.Add(ExitcheckRow)
                ExitcheckRow.Cells.Add(ExitcheckCell)

                ExitcheckCell.CssClass = "editfieldtitle"
                ExitcheckCell.Text = "<nobr>Do you wish to exit this screen?</nobr>"

                ExitcheckCell = New TableCell
                ExitcheckRow.Cells.Add(ExitcheckCell)

                Dim ExitcheckTable2 As New Table
                ExitcheckCell.Controls.Add(ExitcheckTable2)

                Dim ExitcheckRow2 As New TableRow
                ExitcheckTable2.Rows.Add(ExitcheckRow2)

                Dim ExitcheckCell2 As New TableCell
                ExitcheckCell2.CssClass = "screenfunctioncell"
                ExitcheckRow2.Cells.Add(ExitcheckCell2)
                ' Posts "confirmmenu", which makes HandleRequest call ApplyPendingAction with the
                ' fields captured when the menu item was clicked.
                ExitcheckCell2.Controls.Add(New ScreenFunctionButton("Yes", "Exit this screen to follow the selected menu option", "confirmmenu", "0"))

                ExitcheckCell2 = New TableCell
                ExitcheckCell2.CssClass = "screenfunctioncell"
                ExitcheckRow2.Cells.Add(ExitcheckCell2)
                ExitcheckCell2.Controls.Add(New ScreenFunctionButton("No", "Return to the present screen", "rejectmenu", "0"))

            ElseIf Not (String.IsNullOrEmpty(StatusMessage)) Then

                Dim statusText As New Literal
                statusText.Text = StatusMessage
                workareadiv.Controls.Add(statusText)

            Else

                ' The counter written below is this new depth, so the next post from this page
                ' matches Session.Depth unless another render happens first.
                Session.Depth += 1

                AddScreenContent(workareadiv)

            End If

        End If

        ' Add the info panel

        Dim infodiv As New Panel
        infodiv.ID = "infoDiv"
        infodiv.CssClass = "infodivstyle"

        Dim counterlit As New Literal
        ' The value written here comes back on the next request as ScreenCounter; "EXEMPT" makes
        ' that request skip the counter check.
        Dim countertext As String = Session.Depth.ToString

        If ShowScreenCounter() = False Then


            countertext = "EXEMPT"

        End If

        counterlit.Text = "<input type=""hidden"" name=""screencounter"" value=""" & countertext & """ />"
        counterlit.Text &= "<input type=""hidden"" name=""sessiontracker"" value=""" & Session.GetTimestampText() & """/>"

        menudiv.Controls.Add(counterlit)

        ' The company logo and the info panel holding it are added only when the skin names a
        ' company logo image.
        If String.IsNullOrEmpty(WebAppManager.WebAppSkin.GetCompanyLogoImage()) = False Then
            Dim logoextra As String = ""

            Dim logolit As New Literal
            logolit.Text = "<a class=""companylogoanchor"" href=""http://" & _
              WebAppManager.WebAppSkin.GetCompanyHost() & """ target=""_blank""><img id=""companyLogoImage"" src=""skins/" & _
              WebAppManager.WebAppSkin.SkinName & "/" & _
              WebAppManager.WebAppSkin.GetCompanyLogoImage() & """ alt=""" & _
              WebAppManager.WebAppSkin.GetCompanyLogoText() & """ class=""webapplogo"" /></a>"
            infodiv.Controls.Add(logolit)
            header.Container().Controls.Add(infodiv)
        End If


        ' Build the script lines

        Dim strb As New StringBuilder(InlineScriptLength + 300)
        ' All inline scripts share one script block; the capacity adds 300 characters for the
        ' wrapping tags, and Hashtable enumeration follows no insertion order.
        Dim script As String
        If InlineScriptLength > 0 Then
            strb.Append(vbCrLf & "<script language=""javascript"" type=""text/javascript"">" & vbCrLf)
            For Each script In InlineScripts.Values
                strb.Append(script)
            Next
            strb.Append(vbCrLf & "</script>" & vbCrLf)
        End If

        ' Each file gets its own script tag; since the table is keyed by src, a file added twice
        ' is emitted once.
        For Each script In ScriptFiles.Values
            strb.Append(vbCrLf & "<script language=""javascript"" type=""text/javascript""")
            strb.Append(" src=""" & script & """")
            strb.Append("></script>" & vbCrLf)
        Next

        header.Caption().Text = strb.ToString

        ' Build the script headers
        If HtmlFragmentLength > 0 Then

            ' Each fragment is followed by CRLF.
            Dim strb2 As New StringBuilder(HtmlFragmentLength)
            Dim scrptH As String
            For Each scrptH In HtmlFragments
                strb2.Append(scrptH & vbCrLf)
            Next
            header.Subtitle().Text = strb2.ToString

        End If

        Dim skinidtxt As New Literal
        skinidtxt.Text = "<input type=""hidden"" id=""WebAppSkin"" value=""" &
         WebAppManager.WebAppSkin.SkinName & """ />"
        header.Container().Controls.Add(skinidtxt)

        ' Add COntrols to Page
        Dim i3 As Panel
        For Each i3 In ExtraPanels

            header.Action().Controls.Add(i3)

        Next

        header.SetSubtitlePart(GetScreenTitle())
        ' The current parameters become the previous set that the next request's
        ' ParametersUnchanged compares against.
        Session.Parameters = Session.Attributes

    End Sub


    ''' <summary>
    ''' True only when both sets have the same count and every current key exists in the previous
    ''' set with an equal value. Example: previous {a=1, b=2} and current {a=1, b=3} give False at
    ''' key b.
    ''' </summary>
    Private Function ParametersUnchanged(ByVal counter As Integer, ByVal depthValue As Integer) As Boolean

        ' This functions explicitly checks that the last and current sets
        ' of name/value pairs are identical
        Dim exempt1 As Boolean = False
        Dim sessiontrackingsame As Boolean = (Session.Parameters.Count = Session.Attributes.Count)

        ' Now check that the last N contents of the NVP collection are identical
        If sessiontrackingsame Then
            exempt1 = False

            For Each key As String In Session.Attributes.Keys

                If Session.Parameters.ContainsKey(key) = False Then
                    exempt1 = True
                    Exit For
                Else
                    If Session.Parameters.Item(key).Equals(Session.Attributes.Item(key)) = False Then
                        exempt1 = True
                        Exit For
                    End If
                End If
            Next
        End If

        Return (sessiontrackingsame = True AndAlso exempt1 = False)

    End Function

    ''' <summary>
    ''' Exempt requests always count as current; otherwise the posted counter must equal the session
    ''' depth.
    ''' </summary>
    Private Function IsCounterCurrent(ByVal counter As Integer, ByVal depthValue As Integer) As Boolean
        Return (ScreenCounterExempt Or counter = depthValue)
    End Function

    ''' <summary>
    ''' Builds an ASP.NET Menu control from the top-level items and adds it to the container, with
    ''' children added recursively.
    ''' </summary>
    Private Sub BuildMainMenu(ByVal items As MenuItem2(), ByVal container As System.Web.UI.Control)

        ' set up the menu
        Dim appMenu As New System.Web.UI.WebControls.Menu

        appMenu.CssClass = "menubase"

        container.Controls.Add(appMenu)
        appMenu.ID = "mainappmenu"

        appMenu.StaticMenuItemStyle.CssClass = "staticmenuitem"
        appMenu.DynamicMenuItemStyle.CssClass = "dynamicmenuitem"

        For Each menuItem As MenuItem2 In items
            AddMenuItem(appMenu.Items, menuItem)
        Next

    End Sub

    ''' <summary>
    ''' An item with an empty lock namespace is always added. Otherwise the session must be locked,
    ''' the namespace visible in Session.Options, and the item neither padding nor returnToPrevious.
    ''' A skipped item hides its whole subtree.
    ''' </summary>
    Private Sub AddMenuItem(ByVal collection As System.Web.UI.WebControls.MenuItemCollection, ByVal item As MenuItem2)

        Dim supperm As String = item.GetLockNamespace()
        Dim ok_SupperAccess As Boolean
        Dim mi As System.Web.UI.WebControls.MenuItem

        If Session.IsLocked Then
            ok_SupperAccess = Session.Options.controlVisible(supperm, "", 0)
        Else
            ok_SupperAccess = False
        End If

        If supperm = "" Or (ok_SupperAccess = True And (item._expansionState <> MenuItem2.ExpansionState.padding) And (item.GetActionType() <> MenuItemKind.returnToPrevious)) Then

            ' add item
            Select Case item.GetRecord().GetActionType()
                Case MenuItemKind.basicEdit

                    ' The postback target "mainmenuedit_<ref>" comes back to HandleRequest and
                    ' reaches TryHandleMainMenu with cmd "edit" and the action ref as controlId.
                    Dim basicedit As String = "javascript:__doPostBack('mainmenuedit_" & item.GetRecord().GetActionRef() & "','')"
                    mi = New System.Web.UI.WebControls.MenuItem(item.GetRecord().GetRawValue("menu_item_title").ToString, "", "", basicedit)

                Case MenuItemKind.subMenu

                    ' Submenus get a title with no navigation; other action types get an empty
                    ' MenuItem that still holds any children.
                    mi = New System.Web.UI.WebControls.MenuItem(item.GetRecord().GetRawValue("menu_item_title").ToString)

                Case Else

                    mi = New System.Web.UI.WebControls.MenuItem

            End Select

            collection.Add(mi)

            For Each childItem As MenuItem2 In item.GetChildren()
                ' add item
                AddMenuItem(mi.ChildItems, childItem)
            Next
        End If

    End Sub

    ''' <summary>
    ''' The first item with a given key wins; later items with the same key are not indexed.
    ''' </summary>
    Private Sub IndexMenuItem(ByVal item As MenuItem2)
        If MenuNodeIndex.ContainsKey(item.GetMenuKey()) = False Then
            MenuNodeIndex.Add(item.GetMenuKey(), item)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the key was not indexed.
    ''' </summary>
    Private Function FindMenuItem(ByVal key As String) As MenuItem2

        If MenuNodeIndex.ContainsKey(key) Then
            FindMenuItem = DirectCast(MenuNodeIndex.Item(key), MenuItem2)
        Else
            FindMenuItem = Nothing
        End If

    End Function

    ''' <summary>
    ''' Does nothing on a root screen; otherwise the parent is notified, takes the current
    ''' Session.Depth as its counter, and is passed to Session.SetTemplate.
    ''' </summary>
    Public Overridable Sub NavigateBack()

        ' A generic CANCEL technique
        ' Return to the last screen but one...
        If Depth > 1 Then

            Dim previous As ScreenBase = Me.Parent

            previous.OnChildReturn(Me)
            Me.Parent.ScreenCounter = Session.Depth
            Me.Parent.Session.SetTemplate(Me.Parent)

        End If

    End Sub

    ''' <summary>
    ''' Climbs the Parent chain to the screen with no Parent, notifies it with this screen as the
    ''' child, gives it the current Session.Depth, and passes it to Session.SetTemplate; a root
    ''' screen does nothing.
    ''' </summary>
    Public Overridable Sub ReturnToRoot()


        If Depth > 1 Then

            Dim screen As ScreenBase = Me.Parent

            Do Until (screen Is Nothing)

                If Not (screen.Parent Is Nothing) Then

                    screen = screen.Parent

                Else

                    ' Found our screen - return to it...
                    screen.OnChildReturn(Me)
                    screen.ScreenCounter = Session.Depth
                    screen.Session.SetTemplate(screen)
                    Exit Do

                End If

            Loop


        End If


    End Sub

    ''' <summary>
    ''' Hook for a parent screen to take results from a child that NavigateBack or ReturnToRoot is
    ''' leaving.
    ''' </summary>
    Protected Overridable Sub OnChildReturn(ByVal child As ScreenBase)

    End Sub

    ''' <summary>
    ''' A non-empty message replaces the screen content on every later render until it is set to
    ''' Nothing or empty.
    ''' </summary>
    Protected Overridable Sub SetStatusMessage(ByVal message As String)
        StatusMessage = message
    End Sub

    Protected Overridable Sub DenyAccess()
        AccessDenied = True
    End Sub

    Public Sub MarkDirty()
        IsDirty = True
    End Sub

    Public Sub AddPanel(ByVal panel As Panel)
        ExtraPanels.Add(panel)
    End Sub

    ''' <summary>
    ''' The length total grows only when the key is new, so repeated adds do not inflate the builder
    ''' size.
    ''' </summary>
    Public Sub AddInlineScript(ByVal key As String, ByVal script As String)
        If Not (InlineScripts.ContainsKey(key)) Then
            InlineScripts.Add(key, script)
            InlineScriptLength += script.Length
        End If
    End Sub

    Public Sub RemoveInlineScript(ByVal key As String)
        If (InlineScripts.ContainsKey(key)) Then
            InlineScripts.Remove(key)
        End If
    End Sub

    ''' <summary>
    ''' The source string is both key and value, so each file is listed once.
    ''' </summary>
    Public Sub AddScriptFile(ByVal src As String)
        If Not (ScriptFiles.ContainsKey(src)) Then
            ScriptFiles.Add(src, src)
        End If
    End Sub

    Public Sub RemoveScriptFile(ByVal src As String)
        If (ScriptFiles.ContainsKey(src)) Then
            ScriptFiles.Remove(src)
        End If
    End Sub

    ''' <summary>
    ''' Unlike scripts, fragments are not deduplicated; each call adds another line.
    ''' </summary>
    Public Sub AddHtmlFragment(ByVal fragment As String)
        HtmlFragments.Add(fragment)
        HtmlFragmentLength += fragment.Length
    End Sub

    ''' <summary>
    ''' Sets the control's width to 100 percent of its container.
    ''' </summary>
    Protected Overridable Sub SetFullWidth(ByVal control As WebControl)
        Dim u As New System.Web.UI.WebControls.Unit(100, UnitType.Percentage)
        control.Width = u
    End Sub

    Protected Overridable Function ShouldShowConnectionReset() As Boolean
        Return True
    End Function

    Protected Overridable Function ValidatesScreenCounter() As Boolean
        Return True
    End Function

    Protected Overridable Function ShowScreenCounter() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' True on every edition except enterprise, which enables the user limit and access licence
    ''' checks in RenderScreen.
    ''' </summary>
    Protected Overridable Function HasUserLicenceLimit() As Boolean
        Return (Session.Policy.IsNotEnterpriseEdition() = True)
    End Function

    ''' <summary>
    ''' Enterprise editions always pass; other editions defer to the policy's check of the session
    ''' options.
    ''' </summary>
    Protected Overridable Function HasUserAccessLicence() As Boolean
        If (Session.Policy.IsNotEnterpriseEdition() = False) Then
            Return True
        Else
            Return Session.Policy.CheckUserAccess(Session.Options)
        End If
    End Function

    ''' <summary>
    ''' Switches that screens turn off; each is on unless overridden.
    ''' </summary>
    Protected Overridable Function IsSessionRequired() As Boolean
        Return True
    End Function

    Protected Overridable Function MakeControlNamed() As Boolean
        Return True
    End Function

    Protected Overridable Function RequireSelection() As Boolean
        Return True
    End Function

    Protected Overridable Function HasFilterer() As Boolean
        Return True
    End Function

    Protected Overridable Function HasToolDeck() As Boolean
        Return True
    End Function

    Protected Overridable Function ShowStandardButtons() As Boolean
        Return True
    End Function

End Class
