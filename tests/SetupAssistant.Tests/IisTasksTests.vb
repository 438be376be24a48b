''' <summary>
''' The IIS jobs of the Setup Assistant, through IISTools and the task classes on
''' a fresh metabase of the IIS stand-in (a temporary copy of stubs/IIS/MetaBase.xml). The Windows
''' programs and NTLM permissions the code uses are not here: their failures are reported in message
''' boxes, which the tests answer and read.
''' </summary>
Public Class IisTasksTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own metabase copy, named with a fresh GUID, so the copy made in
    ''' the constructor never collides with an existing file and Dispose deletes exactly this one.
    ''' </summary>
    Private ReadOnly _metabase As String = IO.Path.Combine(IO.Path.GetTempPath(), "LanroRexTests-MetaBase-" & Guid.NewGuid().ToString("N") & ".xml")
    ''' <summary>
    ''' Kept so Dispose can put the variable back; if it was unset this is Nothing, and setting
    ''' Nothing removes the variable again.
    ''' </summary>
    Private ReadOnly _previous As String = Environment.GetEnvironmentVariable("IIS_METABASE")

    Public Sub New()
        ' Before any form is made: WinForms needs the display from its first use.
        TestDisplay.Ensure()
        ' Climbs one directory per pass from the test output folder until it reaches the folder
        ' holding LanroRex.sln, so the stub metabase is taken from the source tree.
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(root, "LanroRex.sln"))
            root = IO.Path.GetDirectoryName(root.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        IO.File.Copy(IO.Path.Combine(root, "stubs", "IIS", "MetaBase.xml"), _metabase)
        Environment.SetEnvironmentVariable("IIS_METABASE", _metabase)
        ' The web application beside the Setup Assistant, as the installer lays it out.
        Dim bin As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "web", "bin")
        IO.Directory.CreateDirectory(bin)
        ' The file is empty; the tests give only its place under web/bin.
        IO.File.WriteAllBytes(IO.Path.Combine(bin, "LanroRexWebApp.dll"), New Byte() {})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restores the variable before deleting the copy. File.Delete does not throw when a test
        ' has already removed the metabase.
        Environment.SetEnvironmentVariable("IIS_METABASE", _previous)
        IO.File.Delete(_metabase)
    End Sub

    ''' <summary>Runs action, closing each message box it shows; returns their texts.</summary>
    Friend Shared Function Prompts(ByVal action As Action) As List(Of String)
        TestDisplay.Ensure()
        Dim texts As New List(Of String)
        Dim seen As New List(Of Form)
        ' A WinForms timer ticks on the UI thread, and a modal message box keeps pumping messages,
        ' so Tick runs while action is still blocked inside the box.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       ' ToArray takes a snapshot, because closing a form changes
                                       ' Application.OpenForms during the loop.
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                           ' seen keeps a box that is still closing from being
                                           ' read twice on the next tick, so texts holds one entry
                                           ' per box, in the order they appeared.
                                           If f.GetType().Name = "MessageBoxForm" AndAlso Not seen.Contains(f) Then
                                               seen.Add(f)
                                               ' The text is read by reflection from the message
                                               ' box form's non-public msgbox_text field.
                                               texts.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                               f.Close()
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function

    Private Shared Sub CreateApplication(ByVal site As Integer)
        Dim texts As List(Of String) = Prompts(Sub() IISTools.CreateWebApplication("LanroRex", site))
        Assert.Contains(texts, Function(t) t.StartsWith("The permissions of "))
        ' For site 1 this expects the command text aspnet_regiis.exe -s "W3SVC/1/ROOT/LanroRex".
        Assert.Contains(texts, Function(t) t.Contains("aspnet_regiis.exe -s ""W3SVC/" & site & "/ROOT/LanroRex"""))
    End Sub

    <Fact>
    Public Sub IisStatusNeedsTheVersionAndTheMetabase()
        Dim task As New TaskIIS()
        task.CheckStatus()
        Dim version As Decimal? = IISTools.GetIISVersion()
        Assert.True(IISTools.IISHealthCheck())
        If version.HasValue Then
            Assert.Equal("IIS version " & version.Value.ToString & " is installed", task.message)
            Assert.Equal(SetupTaskStatus.Valid, task.Status)
        Else
            Assert.Equal("IIS Web Service is not installed", task.message)
        End If
        ' Without the metabase, the health check fails and the task turns Invalid whatever the
        ' version.
        IO.File.Delete(_metabase)
        Assert.False(IISTools.IISHealthCheck())
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Invalid, task.Status)
    End Sub

    <Fact>
    Public Sub DefaultWebSiteIsCreatedAndChosen()
        Dim id As Integer
        ' Creating the site shows exactly one box, "Retry count = 1", and returns id 1.
        Assert.Equal(New String() {"Retry count = 1"}, Prompts(Sub() id = IISTools.CreateDefaultWebsite()))
        Assert.Equal(1, id)
        Assert.Equal(New String() {"Default Web Site"}, IISTools.GetWebsiteNames())
        Assert.Equal(1, IISTools.GetWebsiteId("Default Web Site"))
        Using f As New Form()
            Dim ctl As New TaskWebsiteCtl_WebsiteSelected()
            f.Controls.Add(ctl)
            ' The form must be shown, otherwise Visible reads False for every child control
            ' whatever its own setting.
            f.Show()
            ctl.DisplayChosenSite(id)
            Assert.Equal("Default Web Site", ctl.txtWebsiteName.Text)
            Assert.True(ctl.pnlCreateApplication.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ApplicationIsCreatedMovedAndRemoved()
        Prompts(Sub() IISTools.CreateDefaultWebsite())
        ' Adds a second site through ADSI, bound to port 8080 on all addresses; the returned id is
        ' used as the move target.
        Dim second As Integer = CInt(New DirectoryServices.DirectoryEntry("IIS://localhost/W3SVC").Invoke("CreateNewSite", "Second", New Object() {":8080:"}, IO.Path.GetTempPath()))
        Dim task As New TaskWebsite()
        CreateApplication(1)
        Assert.Equal(1, IISTools.ApplicationServerNumber())
        Assert.Equal("http://" & Environment.MachineName & "/LanroRex", IISTools.ApplicationUrl)
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Valid, task.Status)

        Prompts(Sub() IISTools.MoveWebApplication("LanroRex", 1, second))
        Assert.Equal(second, IISTools.ApplicationServerNumber())
        Assert.False(IISTools.WebApplicationExists("LanroRex", 1))
        ' After the move the URL carries ":8080", taken from the second site's binding.
        Assert.Equal("http://" & Environment.MachineName & ":8080/LanroRex", IISTools.ApplicationUrl)

        IISTools.RemoveWebApplication("LanroRex", second)
        Assert.False(IISTools.ApplicationServerNumber().HasValue)
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Invalid, task.Status)
    End Sub

    <Fact>
    Public Sub SecurityNeedsAnonymousOffAndWindowsAuthenticationOn()
        Prompts(Sub() IISTools.CreateDefaultWebsite())
        CreateApplication(1)
        Dim task As New TaskIISSecurity()
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Valid, task.Status)
        Assert.False(IISTools.ApplicationAccessAnonymous)
        Assert.True(IISTools.ApplicationAccessNTLM)

        IISTools.ApplicationAccessAnonymous = True
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Invalid, task.Status)
        ' AuthFlags 5 is anonymous (1) plus NTLM (4), so switching anonymous on keeps NTLM set and
        ' the task still turns Invalid.
        Assert.Equal(5, CInt(IISTools.ApplicationVirtualDirectory().Properties("AuthFlags")(0)))
        IISTools.ApplicationAccessAnonymous = False
        IISTools.ApplicationAccessNTLM = False
        task.CheckStatus()
        Assert.Equal(SetupTaskStatus.Invalid, task.Status)
    End Sub

    <Fact>
    Public Sub DotNetCheckCallsTheInstallCheckServiceOfTheApplication()
        ' Binding to port 0 lets the system pick a free port; the probe is stopped at once so
        ' HttpListener can take that port.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Prompts(Sub() IISTools.CreateDefaultWebsite())
        Dim site As New DirectoryServices.DirectoryEntry("IIS://localhost/W3SVC/1")
        site.Properties("ServerBindings")(0) = ":" & port & ":127.0.0.1"
        site.CommitChanges()
        CreateApplication(1)

        ' The site's InstallCheck.asmx (001) as it answers IntMultiply.
        Dim requested As String = Nothing
        Using listener As New Net.HttpListener()
            listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            listener.Start()
            ' The thread serves one request only: it multiplies the x and y from the SOAP body and
            ' returns the product as IntMultiplyResult.
            Dim server As New Threading.Thread(Sub()
                                                   Dim context As Net.HttpListenerContext = listener.GetContext()
                                                   requested = context.Request.Url.AbsolutePath
                                                   Dim body As String = New IO.StreamReader(context.Request.InputStream).ReadToEnd()
                                                   Dim x As Integer = CInt(Text.RegularExpressions.Regex.Match(body, "<x>(\d+)</x>").Groups(1).Value)
                                                   Dim y As Integer = CInt(Text.RegularExpressions.Regex.Match(body, "<y>(\d+)</y>").Groups(1).Value)
                                                   Dim answer As Byte() = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><IntMultiplyResponse xmlns=""http://lanrorex.com/""><IntMultiplyResult>" & (x * y) & "</IntMultiplyResult></IntMultiplyResponse></soap:Body></soap:Envelope>")
                                                   context.Response.ContentType = "text/xml; charset=utf-8"
                                                   context.Response.OutputStream.Write(answer, 0, answer.Length)
                                                   context.Response.Close()
                                               End Sub)
            server.Start()
            Dim task As New TaskRegisterDotNet()
            task.CheckStatus()
            ' Waits at most 5 seconds for the single request; requested is written on the server
            ' thread and is read only after this join.
            server.Join(5000)
            Assert.Equal(SetupTaskStatus.Valid, task.Status)
        End Using
        Assert.Equal("/LanroRex/InstallCheck.asmx", requested)
    End Sub

End Class
