' Manages the local IIS web server through its ADSI metabase provider and the registry: it detects
' IIS and its version, lists sites, creates, checks, moves and removes the web application's
' virtual directory, and switches that directory's authentication flags. Sites are the numbered
' children of the W3SVC root. The application is found by a marker file inside a virtual
' directory's physical folder, not by its name, and the lookup functions, the URL builder and the
' authentication properties each repeat that scan on every call. Creating the application sets
' metabase properties, grants read and execute on its folder, then starts aspnet_regiis.
' InstallIISNow picks a feature list by OS name and edition, runs it through a script dialog and
' restarts the assistant when IIS still is not found.
Imports System.DirectoryServices
Imports priritra.Framework
Imports Microsoft.Win32
Imports System.IO
Imports System.Reflection
Imports System.Security.AccessControl

Friend Module IISTools

#Region "Constants"
    ''' <summary>
    ''' ADSI path of the metabase's web service node; its children include the sites, whose names
    ''' are their numeric IDs.
    ''' </summary>
    Private Const W3ROOT As String = "IIS://localhost/W3SVC"
    ''' <summary>
    ''' Schema class names used to tell sites and virtual directories apart from other children of
    ''' the same node.
    ''' </summary>
    Private Const CLASS_Website As String = "IIsWebServer"
    Private Const CLASS_VirtualDirectory As String = "IIsWebVirtualDir"

    ''' <summary>
    ''' Metabase property that holds a site's display name, as shown in the IIS console.
    ''' </summary>
    Private Const PROPERTY_ServerComment As String = "ServerComment"

    'To determine which server is running LanroRex 2 App
    Private Const IDENTIFYING_FILE As String = "\bin\LanroRexWebApp.dll"

    ''' <summary>
    ''' Each feature list is "/iu:" followed by semicolon-separated feature names and is queued as
    ''' package manager arguments. The Home Premium lists leave out features the Enterprise and IIS
    ''' 7 lists carry, such as Windows, Digest and certificate mapping authentication and ODBC
    ''' logging. The IIS 7 list also adds the FTP features.
    ''' </summary>
    Private Const SCRIPT_IIS75SevenEnterprise = "/iu:IIS-WebServerRole;IIS-WebServer;IIS-CommonHttpFeatures;IIS-StaticContent;IIS-DefaultDocument;IIS-DirectoryBrowsing;IIS-HttpErrors;IIS-HttpRedirect;IIS-ApplicationDevelopment;IIS-ASPNET;IIS-NetFxExtensibility;IIS-ASP;IIS-CGI;IIS-ISAPIExtensions;IIS-ISAPIFilter;IIS-ServerSideIncludes;IIS-HealthAndDiagnostics;IIS-HttpLogging;IIS-LoggingLibraries;IIS-RequestMonitor;IIS-HttpTracing;IIS-CustomLogging;IIS-ODBCLogging;IIS-Security;IIS-BasicAuthentication;IIS-WindowsAuthentication;IIS-DigestAuthentication;IIS-ClientCertificateMappingAuthentication;IIS-IISCertificateMappingAuthentication;IIS-URLAuthorization;IIS-RequestFiltering;IIS-IPSecurity;IIS-Performance;IIS-HttpCompressionStatic;IIS-HttpCompressionDynamic;IIS-WebServerManagementTools;IIS-ManagementConsole;IIS-ManagementScriptingTools;IIS-ManagementService;IIS-IIS6ManagementCompatibility;IIS-Metabase;IIS-WMICompatibility;IIS-LegacyScripts;IIS-LegacySnapIn;WAS-WindowsActivationService;WAS-ProcessModel;WAS-NetFxEnvironment;WAS-ConfigurationAPI;"
    Private Const SCRIPT_IIS75SevenHomePremium = "/iu:IIS-WebServerRole;IIS-WebServer;IIS-CommonHttpFeatures;IIS-StaticContent;IIS-DefaultDocument;IIS-DirectoryBrowsing;IIS-HttpErrors;IIS-HttpRedirect;IIS-ApplicationDevelopment;IIS-ASPNET;IIS-NetFxExtensibility;IIS-ASP;IIS-CGI;IIS-ISAPIExtensions;IIS-ISAPIFilter;IIS-ServerSideIncludes;IIS-HealthAndDiagnostics;IIS-HttpLogging;IIS-LoggingLibraries;IIS-RequestMonitor;IIS-HttpTracing;IIS-CustomLogging;IIS-Security;IIS-BasicAuthentication;IIS-URLAuthorization;IIS-RequestFiltering;IIS-IPSecurity;IIS-Performance;IIS-HttpCompressionStatic;IIS-HttpCompressionDynamic;IIS-WebServerManagementTools;IIS-ManagementConsole;IIS-ManagementScriptingTools;IIS-ManagementService;IIS-IIS6ManagementCompatibility;IIS-Metabase;IIS-WMICompatibility;IIS-LegacyScripts;IIS-LegacySnapIn;WAS-WindowsActivationService;WAS-ProcessModel;WAS-NetFxEnvironment;WAS-ConfigurationAPI"
    Private Const SCRIPT_IIS7 = "/iu:IIS-WebServerRole;IIS-WebServer;IIS-CommonHttpFeatures;IIS-StaticContent;IIS-DefaultDocument;IIS-DirectoryBrowsing;IIS-HttpErrors;IIS-HttpRedirect;IIS-ApplicationDevelopment;IIS-ASPNET;IIS-NetFxExtensibility;IIS-ASP;IIS-CGI;IIS-ISAPIExtensions;IIS-ISAPIFilter;IIS-ServerSideIncludes;IIS-HealthAndDiagnostics;IIS-HttpLogging;IIS-LoggingLibraries;IIS-RequestMonitor;IIS-HttpTracing;IIS-CustomLogging;IIS-ODBCLogging;IIS-Security;IIS-BasicAuthentication;IIS-WindowsAuthentication;IIS-DigestAuthentication;IIS-ClientCertificateMappingAuthentication;IIS-IISCertificateMappingAuthentication;IIS-URLAuthorization;IIS-RequestFiltering;IIS-IPSecurity;IIS-Performance;IIS-HttpCompressionStatic;IIS-HttpCompressionDynamic;IIS-WebServerManagementTools;IIS-ManagementConsole;IIS-ManagementScriptingTools;IIS-ManagementService;IIS-IIS6ManagementCompatibility;IIS-Metabase;IIS-WMICompatibility;IIS-LegacyScripts;IIS-LegacySnapIn;IIS-FTPPublishingService;IIS-FTPServer;IIS-FTPManagement;WAS-WindowsActivationService;WAS-ProcessModel;WAS-NetFxEnvironment;WAS-ConfigurationAPI"
    Private Const SCRIPT_IIS7VistaHomePremium = "/iu:IIS-WebServerRole;IIS-WebServer;IIS-CommonHttpFeatures;IIS-StaticContent;IIS-DefaultDocument;IIS-DirectoryBrowsing;IIS-HttpErrors;IIS-HttpRedirect;IIS-ApplicationDevelopment;IIS-ASPNET;IIS-NetFxExtensibility;IIS-ASP;IIS-CGI;IIS-ISAPIExtensions;IIS-ISAPIFilter;IIS-ServerSideIncludes;IIS-HealthAndDiagnostics;IIS-HttpLogging;IIS-LoggingLibraries;IIS-RequestMonitor;IIS-HttpTracing;IIS-CustomLogging;IIS-Security;IIS-BasicAuthentication;IIS-URLAuthorization;IIS-RequestFiltering;IIS-IPSecurity;IIS-Performance;IIS-HttpCompressionStatic;IIS-HttpCompressionDynamic;IIS-WebServerManagementTools;IIS-ManagementConsole;IIS-ManagementScriptingTools;IIS-ManagementService;IIS-IIS6ManagementCompatibility;IIS-Metabase;IIS-WMICompatibility;IIS-LegacyScripts;IIS-LegacySnapIn;WAS-WindowsActivationService;WAS-ProcessModel;WAS-NetFxEnvironment;WAS-ConfigurationAPI"
    ''' <summary>
    ''' Unlike the lists above, this is the name of a batch file, run as the installer's own script
    ''' type.
    ''' </summary>
    Private Const SCRIPT_IIS6 = "InstallIIS6.bat"

    ''' <summary>
    ''' Bit values inside the metabase AuthFlags property; several can be set at once, so 5 means
    ''' anonymous plus NTLM.
    ''' </summary>
    Private Const MD_AUTH_ANONYMOUS As Integer = &H1 'anonymous access
    Private Const MD_AUTH_BASIC As Integer = &H2 'basic (clear text)
    Private Const MD_AUTH_NTLM As Integer = &H4 'NTLM/Windows authentication

#End Region

    ''' <summary>
    ''' Looks for a "web" folder next to the executing assembly, then one level above it, and
    ''' returns the path with any ".." removed so it can be stored as the virtual directory's
    ''' physical path.
    ''' </summary>
    Public Function GetAppPhysicalPath() As String
        ' CodeBase is a file URI. Path.GetDirectoryName turns its slashes into backslashes and
        ' leaves a "file:\" prefix (under Mono "file:" before the rooted path), which the next line strips.
        Dim appPath As String = Path.GetDirectoryName([Assembly].GetExecutingAssembly.GetName().CodeBase) & "\web"
        appPath = appPath.Replace("file:\", "").Replace("file:", "")

        If appPath.EndsWith("\") Then
            appPath = appPath.Substring(0, appPath.Length - 1)
        End If

        If Not Directory.Exists(appPath) Then
            ' Fallback for the layout where the assembly sits in a subfolder beside the web
            ' folder.
            appPath = Path.GetDirectoryName([Assembly].GetExecutingAssembly.GetName().CodeBase) & "\..\web"
            appPath = appPath.Replace("file:\", "").Replace("file:", "")
            If appPath.EndsWith("\") Then
                appPath = appPath.Substring(0, appPath.Length - 1)
            End If

        End If

        ' Collapses ".." segments as text: each ".." is dropped together with the segment before
        ' it, repeating until none remain. Example: "C:\Setup\bin\..\web" becomes "C:\Setup\web".
        ' A ".." in the first position has no segment before it and is dropped alone. Mono's "/"
        ' separators split too, and the path is joined again with "\".
        Dim folders() As String = appPath.Split("\/".ToCharArray())
        ' Each pass removes one pair of segments, so a path with two ".." segments takes two
        ' passes.
        While Array.IndexOf(folders, "..") >= 0
            Dim parentDirIndex As Integer = Array.IndexOf(folders, "..")
            Dim newfolders As New List(Of String)
            For i As Integer = 0 To folders.Length - 1
                If i > parentDirIndex Or i < parentDirIndex - 1 Then
                    newfolders.Add(folders(i))
                End If
            Next
            folders = newfolders.ToArray
        End While
        appPath = String.Join("\", folders)

        Return appPath

    End Function

    ''' <summary>
    ''' Returns an empty array when the registry shows no IIS version, so callers need no null
    ''' check. Each site's ID comes from its entry name and its name from ServerComment.
    ''' </summary>
    Public Function GetWebsites() As Website()
        If IsInstalled() Then
            Dim myreturn As New List(Of Website)
            For Each entry As DirectoryEntry In GetW3Root().Children
                ' Skips every child that is not a site, so those entries never reach
                ' Convert.ToInt32.
                If entry.SchemaClassName = CLASS_Website Then
                    myreturn.Add(New Website(Convert.ToInt32(entry.Name), entry.Properties(PROPERTY_ServerComment).Value.ToString))
                End If
            Next
            Return myreturn.ToArray
        Else
            Return (New Website() {})
        End If
    End Function


    Public Sub M(ByVal message As String)

    End Sub

    ''' <summary>
    ''' Unlike IsInstalled, which reads the registry, this asks the metabase itself; any exception,
    ''' such as a missing ADSI provider, counts as unhealthy.
    ''' </summary>
    Public Function IISHealthCheck() As Boolean


        Try

            If DirectoryEntry.Exists(W3ROOT) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Gated on IISHealthCheck rather than IsInstalled, so it returns an empty array whenever the
    ''' metabase root can't be reached.
    ''' </summary>
    Public Function GetWebsiteNames() As String()
        If IISHealthCheck() Then
            Dim myreturn As New List(Of String)
            For Each entry As DirectoryEntry In GetW3Root().Children
                If entry.SchemaClassName = CLASS_Website Then
                    myreturn.Add(entry.Properties(PROPERTY_ServerComment).Value)
                End If
            Next
            Return myreturn.ToArray
        Else
            Return (New String() {})
        End If
    End Function

    ''' <summary>
    ''' Same scan as GetWebsites, keeping only the IDs.
    ''' </summary>
    Public Function GetWebsiteIds() As Integer()
        If IsInstalled() Then
            Dim myreturn As New List(Of Integer)
            For Each entry As DirectoryEntry In GetW3Root().Children
                If entry.SchemaClassName = CLASS_Website Then
                    myreturn.Add(Convert.ToInt32(entry.Name))
                End If
            Next
            Return myreturn.ToArray
        Else
            Return (New Integer() {})
        End If
    End Function

    ''' <summary>
    ''' Asks the W3SVC node to create a site bound to port 80 on all addresses, rooted at the
    ''' standard wwwroot folder, and returns the new site ID.
    ''' </summary>
    Public Function CreateDefaultWebsite() As Integer
        'Initialize The Webs DirectoryEntry

        Dim path As String = "c:\inetpub\wwwroot"
        Dim sitename As String = "Default Web Site"
        Dim bindings As String = ":80:"
        Dim iisParent As New DirectoryEntry("IIS://localhost/w3svc")
        ' CreateNewSite takes the comment, an array of binding strings and the root path, and
        ' returns the ID it assigned.
        Dim newSiteId As Integer = CInt(iisParent.Invoke("CreateNewSite", New Object() {sitename, New Object() {bindings}, path}))

        iisParent.CommitChanges()

        Dim failureCount As Integer = 0
        Dim success As Boolean = False
        ' Each attempt waits one second before calling Start, so the loop ends after at most 30
        ' attempts, about 30 seconds. The counter rises in Finally, so a start that works on the
        ' first try still counts 1.
        While Not success And failureCount < 30
            Threading.Thread.Sleep(1000)
            Try

                Dim newSiteDirectoryEntry As New DirectoryEntry("IIS://localhost/W3SVC/" & newSiteId.ToString)
                newSiteDirectoryEntry.Invoke("Start")
                success = True
            Catch ex As Exception
                ' The new site may not be ready yet: the next pass tries again.
            Finally
                failureCount += 1
            End Try
        End While

        MessageBox.Show("Retry count = " + failureCount.ToString)

        ' The ID is returned whether or not Start ever succeeded.
        Return newSiteId
    End Function

    ''' <summary>
    ''' Looks for a direct child of the site's ROOT with this name. With removeIfInvalid, a match
    ''' whose physical folder no longer exists is deleted and reported as absent, so a caller can
    ''' create it again.
    ''' </summary>
    Public Function WebApplicationExists(ByVal virtualDirectoryName As String, ByVal servernumber As Integer, ByVal removeIfInvalid As Boolean) As Boolean
        'Initialize The Webs DirectoryEntry
        Dim iisParent As New DirectoryEntry("IIS://localhost/W3SVC/" & servernumber.ToString & "/ROOT")

        'Check for already existing virtualDirectoryName
        For Each entry As DirectoryEntry In iisParent.Children
            If entry.Name = virtualDirectoryName Then
                If removeIfInvalid Then
                    ' Reads the first value of the Path property, the folder the virtual directory
                    ' points to.
                    Dim vPath As String = CStr(entry.Properties("Path")(0))
                    If Not Directory.Exists(vPath) Then
                        RemoveWebApplication(virtualDirectoryName, servernumber)
                        Return False
                    End If
                End If
                Return True
            End If
        Next
        Return False
    End Function

    Public Function WebApplicationExists(ByVal virtualDirectoryName As String, ByVal servernumber As Integer) As Boolean
        Return WebApplicationExists(virtualDirectoryName, servernumber, False)
    End Function

    ''' <summary>
    ''' Adds the virtual directory under the site's ROOT, points it at GetAppPhysicalPath, turns
    ''' anonymous access off and picks Basic or NTLM by OS edition, makes it an application with
    ''' Default.aspx as its default page, then registers ASP.NET.
    ''' </summary>
    Public Sub CreateWebApplication(ByVal virtualDirectoryName As String, ByVal servernumber As Integer)

        'Initialize The Webs DirectoryEntry
        Dim iisParent As New DirectoryEntry("IIS://localhost/W3SVC/" & servernumber.ToString & "/ROOT")
        iisParent.RefreshCache()
        'Add The New Virtual Directory
        Dim iisNewDir As DirectoryEntry = iisParent.Children.Add(virtualDirectoryName, CLASS_VirtualDirectory)


        'Set New VirtualDirectory Properties
        Dim path As String = GetAppPhysicalPath()
        iisNewDir.Properties("Path")(0) = path
        ' Permissions are granted before the metabase change is committed; a failure there only
        ' warns and creation carries on.
        SetWebAppNtfsPermissions(path)
        iisNewDir.Properties("EnableDirBrowsing")(0) = False
        iisNewDir.Properties("AccessExecute")(0) = True
        iisNewDir.Properties("AccessRead")(0) = True
        iisNewDir.Properties("AccessWrite")(0) = False
        iisNewDir.Properties("AuthAnonymous")(0) = False
        'Authentication mode windows
        If OSInfo.Edition = "Home Premium" Or OSInfo.Edition = "Home Premium N" Then
            iisNewDir.Properties("AuthBasic")(0) = True
        Else
            iisNewDir.Properties("AuthNTLM")(0) = True
        End If

        'Application Name 
        iisNewDir.Properties("AppFriendlyName")(0) = virtualDirectoryName
        'Default Page
        iisNewDir.Properties("DefaultDoc")(0) = "Default.aspx"

        'Create Application
        iisNewDir.Invoke("AppCreate", True)

        ' The new entry is committed before its parent, and both are closed before aspnet_regiis
        ' touches the same metabase.
        iisNewDir.CommitChanges()
        iisParent.CommitChanges()

        'Virtual Directory Created

        'Close Object
        iisNewDir.Close()
        iisParent.Close()

        ' Metabase path in the form aspnet_regiis -s expects, for example "W3SVC/1/ROOT/name" for
        ' site 1.
        Dim metabasepath As String = "W3SVC/" & servernumber.ToString & "/ROOT/" & virtualDirectoryName
        ' Each of these three calls only starts aspnet_regiis and returns, so this code does not
        ' wait for one run to end before starting the next.
        RegisterAspNet2(False)
        RegisterScriptMappings(metabasepath)
        RegisterAspNet2(True)

    End Sub

    ''' <summary>
    ''' Adds the rules from GetAccessRules to the folder's existing ACL instead of replacing it. A
    ''' folder that doesn't exist is skipped without a message.
    ''' </summary>
    Private Sub SetWebAppNtfsPermissions(ByVal dirpath As String)
        If Directory.Exists(dirpath) Then
            ' A file system without NTFS permissions (Mono has none) is reported, and the
            ' application is created all the same.
            Try
                Dim dirinfo As New DirectoryInfo(dirpath)
                Dim dirsecurity As DirectorySecurity = dirinfo.GetAccessControl
                For Each accesRule As FileSystemAccessRule In GetAccessRules()
                    dirsecurity.AddAccessRule(accesRule)
                Next
                Directory.SetAccessControl(dirinfo.FullName, dirsecurity)
            Catch ex As Exception
                WarningPrompt("The permissions of " & dirpath & " could not be set: Everyone must be able to read and execute its files." & vbCrLf & vbCrLf & ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Declared without a return type, so it returns Object; the caller's For Each walks the array
    ''' it holds.
    ''' </summary>
    Private Function GetAccessRules()
        Dim accessRuleList As New List(Of FileSystemAccessRule)

        'Everyone read & execute access 
        accessRuleList.Add(New FileSystemAccessRule("EVERYONE", FileSystemRights.ReadAndExecute, _
            InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.InheritOnly, AccessControlType.Allow))

        Return accessRuleList.ToArray
    End Function

    ''' <summary>
    ''' Deletes only the first child of the site's ROOT with this name; when none matches, nothing
    ''' is removed and the commit changes nothing.
    ''' </summary>
    Public Sub RemoveWebApplication(ByVal virtualDirectoryName As String, ByVal servernumber As Integer)

        Dim iisParent As New DirectoryEntry("IIS://localhost/W3SVC/" & servernumber.ToString & "/ROOT")
        'Remove The Virtual Direcotry with the same name if it already exists
        For Each entry As DirectoryEntry In iisParent.Children
            If entry.Name = virtualDirectoryName Then
                iisParent.Children.Remove(entry)
                Exit For
            End If
        Next
        iisParent.CommitChanges()
    End Sub

    ''' <summary>
    ''' Does nothing when both numbers are equal. Otherwise the directory is deleted and rebuilt
    ''' from scratch, so it gets CreateWebApplication's settings, not the ones it had before.
    ''' </summary>
    Public Sub MoveWebApplication(ByVal virtualDirectoryName As String, ByVal currentWebsiteNumber As Integer, ByVal newWebsiteNumber As Integer)
        If currentWebsiteNumber <> newWebsiteNumber Then
            RemoveWebApplication(virtualDirectoryName, currentWebsiteNumber)
            CreateWebApplication(virtualDirectoryName, newWebsiteNumber)
        End If
    End Sub

    ''' <summary>
    ''' A new entry on each call, so every enumeration reads the metabase as it is now.
    ''' </summary>
    Private Function GetW3Root() As DirectoryServices.DirectoryEntry

        Return New DirectoryEntry(W3ROOT)

    End Function

    ''' <summary>
    ''' True when the registry holds both IIS version values; see GetIISVersion.
    ''' </summary>
    Public Function IsInstalled() As Boolean
        Return GetIISVersion.HasValue
    End Function

    ''' <summary>
    ''' Reads MajorVersion and MinorVersion from the W3SVC service parameters and joins them into a
    ''' decimal, so major 7 and minor 5 give 7.5. Returns Nothing when the key or either value is
    ''' missing; any error is rethrown wrapped.
    ''' </summary>
    Public Function GetIISVersion() As Nullable(Of Decimal)
        Try
            Dim majorversion As Nullable(Of Integer) = Nothing
            Dim minorversion As Nullable(Of Integer) = Nothing

            Dim iiskey As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\W3SVC\Parameters", False)
            If iiskey IsNot Nothing Then
                Dim major As Object = iiskey.GetValue("MajorVersion")
                If major IsNot Nothing Then
                    ' The registry values are converted to Nullable(Of Integer) by late-bound
                    ' conversion.
                    majorversion = major
                    minorversion = iiskey.GetValue("MinorVersion")
                End If
            End If

            If majorversion.HasValue And minorversion.HasValue Then
                ' InvariantCulture makes "7.5" parse with a dot as separator whatever the
                ' machine's locale.
                Dim myreturn As Decimal = Convert.ToDecimal(majorversion.ToString & "." & minorversion.ToString, Globalization.CultureInfo.InvariantCulture)
                Return myreturn
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw New Exception("Error Getting IIS Version", ex)
        End Try

    End Function

    ''' <summary>
    ''' Runs aspnet_regiis -s from the .NET 2.0 folder matching the OS bitness, to install script
    ''' maps for the given metabase path.
    ''' </summary>
    Public Sub RegisterScriptMappings(ByVal path As String)
        Dim dotNet20Dir As String = Environment.GetEnvironmentVariable("SystemRoot")

        If ProcessorInfo.Is64BitOperatingSystem Then
            dotNet20Dir += "\Microsoft.NET\Framework64\v2.0.50727\"
        Else
            dotNet20Dir += "\Microsoft.NET\Framework\v2.0.50727\"
        End If


        'Re-register IIS so that the .NET 2.0 DLLs run for ASP.NET v1.1 too
        Dim regiisNet20Process As ProcessStartInfo = New ProcessStartInfo()
        With regiisNet20Process
            .UseShellExecute = False
            .WorkingDirectory = dotNet20Dir
            .FileName = dotNet20Dir + "aspnet_regiis.exe"
            ' Any quotes are stripped from the path so the whole path stays one quoted argument,
            ' for example -s "W3SVC/1/ROOT/name".
            .Arguments = "-s """ & path.Replace("""", "") & """"
            .CreateNoWindow = True
        End With
        ' Returns as soon as the process starts. The exit code is not checked. A program that
        ' can't be started is reported.
        Try
            Process.Start(regiisNet20Process)
        Catch ex As Exception
            WarningPrompt("ASP.NET script maps could not be registered: " & regiisNet20Process.FileName & " " & regiisNet20Process.Arguments & vbCrLf & vbCrLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Starts aspnet_regiis from the .NET 2.0 folder: -i when the registry shows no ASP.NET root
    ''' version, otherwise -iru. showWindows decides whether its console is shown.
    ''' </summary>
    Public Sub RegisterAspNet2(ByVal showWindows As Boolean)
        Dim dotNet20Dir As String = Environment.GetEnvironmentVariable("SystemRoot")

        If ProcessorInfo.Is64BitOperatingSystem Then
            dotNet20Dir += "\Microsoft.NET\Framework64\v2.0.50727\"
        Else
            dotNet20Dir += "\Microsoft.NET\Framework\v2.0.50727\"
        End If


        'Re-register IIS so that the .NET 2.0 DLLs run for ASP.NET v1.1 too
        Dim regiisNet20Process As ProcessStartInfo = New ProcessStartInfo()
        With regiisNet20Process
            .UseShellExecute = False
            .WorkingDirectory = dotNet20Dir
            .FileName = dotNet20Dir + "aspnet_regiis.exe"
            ' GetAspDotNetVersion returns Nothing when the version is missing or unreadable, which
            ' selects -i.
            If String.IsNullOrEmpty(GetAspDotNetVersion) Then
                .Arguments = "-i"
            Else
                .Arguments = "-iru"
            End If

            .CreateNoWindow = Not showWindows
        End With
        Try
            Process.Start(regiisNet20Process)
        Catch ex As Exception
            WarningPrompt("ASP.NET could not be registered with IIS: " & regiisNet20Process.FileName & " " & regiisNet20Process.Arguments & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the RootVer value of the ASP.NET registry key as text, or Nothing when the key or
    ''' value is absent; every error is swallowed and also yields Nothing.
    ''' </summary>
    Public Function GetAspDotNetVersion() As String
        Dim myreturn As String = Nothing
        Try

            Dim aspKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\ASP.NET", False)
            If aspKey IsNot Nothing Then
                Dim version As Object = aspKey.GetValue("RootVer")
                If version IsNot Nothing Then
                    myreturn = version.ToString
                End If
            End If

        Catch ex As Exception

        End Try
        Return myreturn
    End Function

    ''' <summary>
    ''' Returns the ServerComment of the site whose ID matches, or an empty string when none does.
    ''' There is no error handling here, so an unreachable metabase throws to the caller.
    ''' </summary>
    Public Function GetWebsiteName(ByVal number As Integer) As String
        Dim myreturn As String = ""
        For Each entry As DirectoryEntry In New DirectoryEntry(W3ROOT).Children
            If entry.SchemaClassName = CLASS_Website Then
                Dim intvalue As Integer = Convert.ToInt32(entry.Name)
                If intvalue = number Then
                    myreturn = entry.Properties(PROPERTY_ServerComment).Value
                    Exit For
                End If

            End If
        Next
        Return myreturn

    End Function

    ''' <summary>
    ''' Matches the ServerComment exactly and returns the first site's ID, or Nothing when no site
    ''' has that name.
    ''' </summary>
    Public Function GetWebsiteId(ByVal name As String) As Nullable(Of Integer)
        Dim myreturn As Nullable(Of Integer) = Nothing

        For Each entry As DirectoryEntry In New DirectoryEntry(W3ROOT).Children
            If entry.SchemaClassName = CLASS_Website Then
                Dim myname As String = entry.Properties(PROPERTY_ServerComment).Value.ToString
                Dim myid As Integer = Convert.ToInt32(entry.Name)
                If entry.Properties(PROPERTY_ServerComment).Value.ToString = name Then
                    myreturn = Convert.ToInt32(entry.Name)
                    Exit For
                End If
            End If
        Next
        Return myreturn
    End Function

    ''' <summary>
    ''' Returns the ID of the first site, in enumeration order, whose ROOT holds a virtual directory
    ''' containing the marker file. Any error ends the search and yields Nothing.
    ''' </summary>
    Public Function ApplicationServerNumber() As Nullable(Of Integer)
        Dim myreturn As Nullable(Of Integer) = Nothing
        Try
            For Each entry As DirectoryEntry In New DirectoryEntry(W3ROOT).Children

                If entry.SchemaClassName = CLASS_Website Then
                    Dim id As Integer = Convert.ToInt32(entry.Name)
                    ' The application is recognised by bin\LanroRexWebApp.dll inside a
                    ' virtual directory's physical folder, not by its name. Only direct children
                    ' of each site's ROOT are searched.
                    For Each childEntry As DirectoryEntry In New DirectoryEntry(String.Concat("IIS://localhost/W3SVC/", entry.Name, "/ROOT")).Children
                        If childEntry.SchemaClassName = CLASS_VirtualDirectory Then
                            Dim physicalPath As String = childEntry.Properties("Path")(0)
                            If File.Exists(String.Concat(physicalPath, IDENTIFYING_FILE)) Then
                                myreturn = id
                                ' Exit Try leaves both loops at once and skips the rest of the
                                ' search.
                                Exit Try
                            End If
                        End If
                    Next
                End If


            Next
        Catch ex As Exception

        End Try
        Return myreturn

    End Function

    ''' <summary>
    ''' Same scan as ApplicationServerNumber, but returns the ADSI path of the matching virtual
    ''' directory, or Nothing.
    ''' </summary>
    Public Function ApplicationVirtualPath() As String
        Dim myreturn As String = Nothing
        Try
            For Each websiteEntry As DirectoryEntry In New DirectoryEntry(W3ROOT).Children
                If websiteEntry.SchemaClassName = CLASS_Website Then
                    Dim id As Integer = Convert.ToInt32(websiteEntry.Name)
                    For Each childEntry As DirectoryEntry In New DirectoryEntry("IIS://localhost/W3SVC/" & websiteEntry.Name & "/ROOT").Children
                        If childEntry.SchemaClassName = CLASS_VirtualDirectory Then
                            Dim physicalPath As String = childEntry.Properties("Path")(0)
                            ' The marker path starts with a backslash, so it is appended directly
                            ' to the physical folder.
                            If File.Exists(physicalPath & IDENTIFYING_FILE) Then
                                myreturn = childEntry.Path
                                Exit Try
                            End If


                        End If
                    Next
                End If


            Next
        Catch ex As Exception

        End Try
        Return myreturn
    End Function

    ''' <summary>
    ''' Same scan, returning the virtual directory's name; an empty string, not Nothing, means not
    ''' found or an error.
    ''' </summary>
    Public Function ApplicationVirtualDirectoryName() As String
        Dim myreturn As String = ""
        Try
            For Each websiteEntry As DirectoryEntry In New DirectoryEntry(W3ROOT).Children
                If websiteEntry.SchemaClassName = CLASS_Website Then
                    Dim id As Integer = Convert.ToInt32(websiteEntry.Name)
                    For Each childEntry As DirectoryEntry In New DirectoryEntry("IIS://localhost/W3SVC/" & websiteEntry.Name & "/ROOT").Children
                        If childEntry.SchemaClassName = CLASS_VirtualDirectory Then
                            Dim physicalPath As String = childEntry.Properties("Path")(0)
                            If File.Exists(physicalPath & IDENTIFYING_FILE) Then
                                myreturn = childEntry.Name
                                Exit Try
                            End If

                        End If
                    Next
                End If


            Next
        Catch ex As Exception

        End Try
        Return myreturn

    End Function

    ''' <summary>
    ''' Same scan, returning the live DirectoryEntry so that the authentication helpers can read and
    ''' commit AuthFlags on it.
    ''' </summary>
    Public Function ApplicationVirtualDirectory() As DirectoryEntry
        Dim myreturn As DirectoryEntry = Nothing
        Try
            For Each websiteEntry As DirectoryEntry In New DirectoryEntry(W3ROOT).Children
                If websiteEntry.SchemaClassName = CLASS_Website Then
                    Dim id As Integer = Convert.ToInt32(websiteEntry.Name)
                    For Each childEntry As DirectoryEntry In New DirectoryEntry("IIS://localhost/W3SVC/" & websiteEntry.Name & "/ROOT").Children
                        If childEntry.SchemaClassName = CLASS_VirtualDirectory Then
                            Dim physicalPath As String = childEntry.Properties("Path")(0)
                            If File.Exists(physicalPath & IDENTIFYING_FILE) Then
                                myreturn = childEntry
                                Exit Try
                            End If

                        End If
                    Next
                End If


            Next
        Catch ex As Exception

        End Try
        Return myreturn

    End Function

    'Application Security
    Public Property ApplicationAccessAnonymous() As Boolean
        Get
            Return GetApplicationAccess(MD_AUTH_ANONYMOUS)
        End Get
        Set(ByVal value As Boolean)
            SetApplicatonAccess(MD_AUTH_ANONYMOUS, value)
        End Set
    End Property

    Public Property ApplicationAccessNTLM() As Boolean
        Get
            Return GetApplicationAccess(MD_AUTH_NTLM)
        End Get
        Set(ByVal value As Boolean)
            SetApplicatonAccess(MD_AUTH_NTLM, value)
        End Set
    End Property

    Public Property ApplicationAccessBasic() As Boolean
        Get
            Return GetApplicationAccess(MD_AUTH_BASIC)
        End Get
        Set(ByVal value As Boolean)
            SetApplicatonAccess(MD_AUTH_BASIC, value)
        End Set
    End Property

    ''' <summary>
    ''' Tests one bit of AuthFlags: with AuthFlags 5 and the NTLM flag 4, 5 And 4 equals 4, so it
    ''' returns True.
    ''' </summary>
    Private Function GetApplicationAccess(ByVal flag As Integer) As Boolean
        Dim myreturn As Boolean
        Dim dirEntry As DirectoryEntry = ApplicationVirtualDirectory()
        If dirEntry Is Nothing Then
            Return False
        End If
        ''get the flags
        Dim authVal As Integer = CInt(dirEntry.Properties("AuthFlags")(0))


        myreturn = (authVal And flag) = flag


        Return myreturn
    End Function


    ''' <summary>
    ''' Changes and commits AuthFlags only when the bit must change, which makes adding or
    ''' subtracting the flag the same as setting or clearing that bit. Example: AuthFlags 5 with
    ''' NTLM turned off becomes 5 - 4 = 1. Does nothing when the application isn't found.
    ''' </summary>
    Private Sub SetApplicatonAccess(ByVal flag As Integer, ByVal value As Boolean)
        Dim dirEntry As DirectoryEntry = ApplicationVirtualDirectory()
        If dirEntry IsNot Nothing Then

            ' Retrieve the current setting
            Dim authVal As Integer = CInt(dirEntry.Properties("AuthFlags")(0))

            ' Isloate the AuthFlag
            Dim hasAccess As Boolean = ((authVal And flag) = flag)

            ' Set the new approriate value if required
            If hasAccess And value = False Then
                'Remove the flag
                dirEntry.Properties("AuthFlags")(0) = authVal - flag

                dirEntry.CommitChanges()
            ElseIf hasAccess = False And value = True Then
                'Add the flag
                dirEntry.Properties("AuthFlags")(0) = authVal + flag
                dirEntry.CommitChanges()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Builds the application's address from the machine name, the matching site's bindings and the
    ''' virtual directory name, using a fixed default name when the application isn't found.
    ''' </summary>
    Public ReadOnly Property ApplicationUrl() As String
        Get

            Dim myreturn As String
            Dim virtualDirectoryName As String = ApplicationVirtualDirectoryName()
            If String.IsNullOrEmpty(virtualDirectoryName) Then
                virtualDirectoryName = "lanrorex"
            End If

            Dim serverNumber As Nullable(Of Integer) = ApplicationServerNumber()
            Dim protocol As String = Nothing
            Dim port As String = Nothing
            Dim bindingAddress As String = Nothing
            Dim host As String = Environment.MachineName

            If serverNumber.HasValue Then
                Dim bindings As PropertyValueCollection
                Dim website As New DirectoryEntry("IIS://localhost/W3SVC/" & serverNumber.Value.ToString)
                bindings = website.Properties("ServerBindings")


                For Each value As Object In bindings
                    Dim binding() As String = value.ToString.Split(":".ToCharArray)

                    protocol = binding(0)
                    port = binding(1)
                    ' Port 80 is left out because it is the http default, and an empty port part
                    ' is left out too.
                    If port.Length > 0 And port <> "80" Then
                        port = ":" & port
                    Else
                        port = ""
                    End If
                    bindingAddress = binding(2)
                    If bindingAddress.Length > 0 Then
                        host = bindingAddress
                    End If
                Next

            End If

            myreturn = "http://" & host & port & "/" & virtualDirectoryName

            Return myreturn

        End Get
    End Property

    Public Sub StartUrl(ByVal url As String)
        Dim myStartInfo As New ProcessStartInfo(url)
        ' UseShellExecute defaults to True here, so a URL opens in the default browser.
        ' Where there is no Windows shell (Mono on Unix), xdg-open hands it to the browser ($BROWSER).
        If Environment.OSVersion.Platform = PlatformID.Unix Then myStartInfo = New ProcessStartInfo("xdg-open", url) With {.UseShellExecute = False}
        Process.Start(myStartInfo)
    End Sub

    ''' <summary>
    ''' The argument is appended directly to a fixed site address, so it should begin with a slash.
    ''' </summary>
    Public Sub StartWebsiteUrl(ByVal url As String)


        Dim mywebsite As String = "http://www.product-site.example" & url
        StartUrl(mywebsite)
    End Sub

    ''' <summary>
    ''' Chooses the feature list by OS name and edition, with Home Premium and Home Premium N taking
    ''' the smaller lists. After confirmation it runs the chosen script in the script dialog, then
    ''' checks the task again. An OS not listed gets only a warning.
    ''' </summary>
    Public Sub InstallIISNow(ByVal task As TaskIIS)

        Dim osname As String = OSInfo.Name
        Dim osedition As String = OSInfo.Edition

        Dim script As String = Nothing
        Dim force As Boolean = False
        Dim scripttype As frmExecuteScript.ScriptTypeEnum = frmExecuteScript.ScriptTypeEnum.PackageManagerArguments

        Select Case osname
            Case "Windows Vista"
                If osedition = "Home Premium" Or osedition = "Home Premium N" Then
                    script = SCRIPT_IIS7VistaHomePremium
                Else
                    script = SCRIPT_IIS7
                End If


            Case "Windows 7"
                If osedition = "Home Premium" Or osedition = "Home Premium N" Then
                    script = SCRIPT_IIS75SevenHomePremium
                Else
                    script = SCRIPT_IIS75SevenEnterprise
                End If

            Case "Windows Server 2008"
                script = SCRIPT_IIS7

            ' Server 2003 uses the IIS 6 batch file instead of a feature list, and force makes the
            ' assistant restart even when the check passes.
            Case "Windows Server 2003"
                script = SCRIPT_IIS6
                scripttype = frmExecuteScript.ScriptTypeEnum.LanroRexInstallerScript
                force = True

        End Select
        If String.IsNullOrEmpty(script) Then
            WarningPrompt("No scripts are available for installing IIS automatically under " & osname & " " & osedition)

        Else
            If ConfirmYesNo("All IIS features will be installed. This process could take as long as 15 minutes, depending upon the speed of your computer and what you have installed already. Do you wish to continue?") Then

                Dim fes As New frmExecuteScript

                If osname = "Windows Server 2003" Then
                    fes.AddScript("-i", frmExecuteScript.ScriptTypeEnum.AspNet)
                    fes.AddScript("-ga ""NT AUTHORITY\NETWORK SERVICE""", frmExecuteScript.ScriptTypeEnum.AspNet)
                    fes.AddScript(script, scripttype)
                    fes.AddScript("-i", frmExecuteScript.ScriptTypeEnum.AspNet)
                    fes.AddScript("-ga ""NT AUTHORITY\NETWORK SERVICE""", frmExecuteScript.ScriptTypeEnum.AspNet)
                End If

                fes.AddScript(script, scripttype)

                fes.ShowDialog()

                task.CheckStatus()
                ' The step's index is saved before the restart so the restarted assistant can open
                ' at this step.
                If force = True Or Not SetupTaskStatusHelper.IsValid(task.Status) Then
                    InformationPrompt("The LanroRex Setup Assistant will now restart itself")
                    ConfigTools.StartupIndex = task.Index
                    Windows.Forms.Application.Restart()
                End If
                ' All tasks are checked again before the result message is chosen.
                frmSetupAssistant.GetForm.RecheckAll()
                If SetupTaskStatusHelper.IsValid(task.Status) Then
                    InformationPrompt("IIS has been installed.")
                Else
                    WarningPrompt("The IIS install screen has completed but IIS does not appear to be installed. You should install IIS manually.")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Holds one site's numeric ID and display name as read from the metabase by GetWebsites.
    ''' </summary>
    Friend Class Website
        Public id As Integer
        Public name As String

        Public Sub New(ByVal siteid As Integer, ByVal sitename As String)
            id = siteid
            name = sitename
        End Sub
    End Class


End Module
