<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the site's screens (005) the way Default.aspx joins them, behind the licence check.
''' How to use:
'''   Dim h As New ScreenHarness()          ' fresh test database (the seed data), then the site's
'''                                         ' session start for REMOTE_USER=admin: Today panel current
'''   h.Menu("http://www.priritra.com/ns/contractmanager/cm_contract")  ' a main-menu choice (EditHandlerFactory)
'''   Dim html As String = h.Post("search_0", "", "fieldname", "value", ...)  ' __EVENTTARGET, __EVENTARGUMENT,
'''                                         ' then form name/value pairs; returns the screen's rendered HTML
'''   h.Command("acknowledge", "12")        ' a ?cmd=..&ref=.. request (Session.Layout.ExecuteCommand)
'''   h.Screen (current template), h.Session (SessionContext), h.Html (last render), h.Scalar(sql), h.Execute(sql, values)
''' Every request builds a new HttpContext over the same session state, calls
''' ScreenBase.HandleRequest and then the current screen's AddScreenContent (what RenderScreen
''' shows once the licence check has passed; that check stays in force on the real pages).
''' Tests run one at a time: they share the database LanroRex.db that AppConfig.xml names.
''' </summary>
Friend Class ScreenHarness

    Public ReadOnly Connection As String
    Public ReadOnly Session As SessionContext
    Public Html As String
    Public ResponseText As String
    Private ReadOnly _state As Web.SessionState.HttpSessionStateContainer

    Public Sub New(Optional ByVal login As String = "admin")
        Connection = TestDatabase.Create("LanroRex")
        Dim appPath As String = IO.Path.Combine(TestDatabase.DataFolder, "site")
        IO.Directory.CreateDirectory(appPath)
        _state = New Web.SessionState.HttpSessionStateContainer(Guid.NewGuid().ToString("N"), New Web.SessionState.SessionStateItemCollection(), New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, Web.SessionState.SessionStateMode.InProc, False)
        Dim context As HttpContext = NewContext(login, "", "")
        SessionBootstrap.InitializeWebSession(context.Session, context.Request, Nothing)
        If context.Session("sessionloadexception") IsNot Nothing Then Throw New InvalidOperationException("session start failed", CType(context.Session("sessionloadexception"), Exception))
        Session = CType(context.Session("webappsession"), SessionContext)
        _login = login
    End Sub

    Private ReadOnly _login As String
    ''' <summary>The last request's context and what its response sent (ResponseText): screens that write through Page.Response, such as DocumentHandler, get it on the render page.</summary>
    Private _context As HttpContext
    Private _output As IO.StringWriter

    Public ReadOnly Property Screen() As ScreenBase
        Get
            Return Session.GetTemplate()
        End Get
    End Property

    ''' <summary>A main-menu item: posts mainmenuedit_&lt;action_ref&gt;.</summary>
    Public Function Menu(ByVal actionRef As String) As String
        Return Post("mainmenuedit_" & actionRef, "")
    End Function

    ''' <summary>Posts __EVENTTARGET/__EVENTARGUMENT plus form name/value pairs to the current screen, then renders it.</summary>
    Public Function Post(ByVal target As String, ByVal argument As String, ByVal ParamArray fields() As String) As String
        Dim form As New List(Of String)(New String() {"__EVENTTARGET", target, "__EVENTARGUMENT", argument})
        form.AddRange(fields)
        Return Run("", form.ToArray())
    End Function

    ''' <summary>A request with the query string cmd=&lt;cmd&gt;&amp;ref=&lt;ref&gt; (e-mail links), plus optional form pairs.</summary>
    Public Function Command(ByVal cmd As String, ByVal ref As String, ByVal ParamArray fields() As String) As String
        Return Run("cmd=" & HttpUtility.UrlEncode(cmd) & "&ref=" & HttpUtility.UrlEncode(ref), fields)
    End Function

    Public Function Run(ByVal query As String, ByVal fields() As String) As String
        Dim body As New Text.StringBuilder
        For i As Integer = 0 To fields.Length - 2 Step 2
            If body.Length > 0 Then body.Append("&")
            body.Append(HttpUtility.UrlEncode(fields(i)) & "=" & HttpUtility.UrlEncode(fields(i + 1)))
        Next
        Return Send(query, body.ToString(), "application/x-www-form-urlencoded")
    End Function

    ''' <summary>Posts __EVENTTARGET and one file as multipart/form-data (Default.aspx's form enctype), as an &lt;input type=file&gt; sends it.</summary>
    Public Function Upload(ByVal target As String, ByVal fileField As String, ByVal fileName As String, ByVal content As String) As String
        Dim b As String = "harnessboundary"
        Dim body As String = "--" & b & vbCrLf & "Content-Disposition: form-data; name=""__EVENTTARGET""" & vbCrLf & vbCrLf & target & vbCrLf & _
            "--" & b & vbCrLf & "Content-Disposition: form-data; name=""" & fileField & """; filename=""" & fileName & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf & content & vbCrLf & "--" & b & "--" & vbCrLf
        Return Send("", body, "multipart/form-data; boundary=" & b)
    End Function

    Private Function Send(ByVal query As String, ByVal body As String, ByVal contentType As String) As String
        Dim context As HttpContext = NewContext(_login, query, body, contentType)
        Screen.HandleRequest(context.Request, context.Response)
        Html = Render()
        context.Response.Flush()
        ResponseText = _output.ToString()
        Return Html
    End Function

    ''' <summary>The current screen's content, as RenderScreen adds it after the licence check.</summary>
    Public Function Render() As String
        Dim page As New HarnessPage
        page.EnableEventValidation = False
        GetType(Web.UI.Page).GetField("_response", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(page, _context.Response)
        Dim work As New Web.UI.WebControls.Panel
        work.ID = "workareaDiv"
        page.Controls.Add(work)
        Session.Depth += 1
        GetType(ScreenBase).GetMethod("AddScreenContent", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Screen, New Object() {work})
        Dim text As New IO.StringWriter
        work.RenderControl(New Web.UI.HtmlTextWriter(text))
        Return text.ToString()
    End Function

    ''' <summary>The current EditScreen's messages (save results and rule violations) as "Context Label Key" lines.</summary>
    Public Function Messages() As String
        Dim text As New Text.StringBuilder
        Dim items As ItemCollection = TryCast(GetType(EditScreen).GetField("Messages", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(Screen), ItemCollection)
        If items IsNot Nothing Then
            For Each item As QueryParameters In items
                text.AppendLine(item.Context.ToString() & " " & item.Filter.ToString() & " " & item.Label & " " & item.Key)
            Next
        End If
        Return text.ToString()
    End Function

    Private Function NewContext(ByVal login As String, ByVal query As String, ByVal body As String, Optional ByVal contentType As String = "application/x-www-form-urlencoded") As HttpContext
        Dim output As New IO.StringWriter
        Dim context As New HttpContext(New WorkerRequest(query, output, login, body, contentType))
        Web.SessionState.SessionStateUtility.AddHttpSessionStateToContext(context, _state)
        _context = context : _output = output
        ' HttpContext.Current stays Nothing: with it set, Mono reads appSettings through the web configuration and needs a hosted application path.
        Return context
    End Function

    Public Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Return TestDatabase.Scalar(Connection, sql, values)
    End Function

    Public Function Execute(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Return TestDatabase.Execute(Connection, sql, values)
    End Function

    ''' <summary>Default.aspx's form stands around the work area.</summary>
    Private Class HarnessPage
        Inherits Web.UI.Page
        Public Overrides Sub VerifyRenderingInServerForm(ByVal control As Web.UI.Control)
        End Sub
    End Class

    ''' <summary>A request to /Default.aspx as nginx hands it on: REMOTE_USER, query string, posted form.</summary>
    Private Class WorkerRequest
        Inherits Web.Hosting.SimpleWorkerRequest

        Private ReadOnly _login As String
        Private ReadOnly _body As Byte()
        Private ReadOnly _contentType As String

        Public Sub New(ByVal query As String, ByVal output As IO.TextWriter, ByVal login As String, ByVal body As String, ByVal contentType As String)
            MyBase.New("/", IO.Path.Combine(TestDatabase.DataFolder, "site"), "Default.aspx", query, output)
            _login = login
            _body = Text.Encoding.UTF8.GetBytes(body)
            _contentType = contentType
        End Sub

        Public Overrides Function GetHttpVerbName() As String
            Return If(_body.Length > 0, "POST", "GET")
        End Function

        Public Overrides Function GetServerVariable(ByVal name As String) As String
            If name = "REMOTE_USER" OrElse name = "AUTH_USER" Then Return _login
            Return MyBase.GetServerVariable(name)
        End Function

        Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
            If index = HeaderContentType AndAlso _body.Length > 0 Then Return _contentType
            If index = HeaderContentLength Then Return _body.Length.ToString()
            Return MyBase.GetKnownRequestHeader(index)
        End Function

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

End Class
