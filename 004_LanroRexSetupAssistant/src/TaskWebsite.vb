' Website setup task: CheckStatus reports Valid only when IISTools has an application virtual
' path. GetNewControl checks IIS state in a fixed priority order and returns the matching user
' control. The order is: no IIS, an existing application server, a site the user chose, exactly
' one site, no sites, and otherwise a site picker. Each control is created on first need and kept
' in a field, so later calls reuse the same instance. ChosenServerNumber is filled in by
' TaskWebsiteCtl, which then triggers a recheck so that the chosen-site branch is taken on the
' next call.
Imports System.DirectoryServices
Imports System.ServiceModel

Class TaskWebsite
    Inherits SetupTask

    ''' <summary>
    ''' Cached controls; each stays Nothing until its branch in GetNewControl first runs.
    ''' </summary>
    Private ctl As TaskWebsiteCtl
    Private ctl_CreateDefault As TaskWebsiteCtl_CreateDefault
    Private ctl_WebsiteSelected As TaskWebsiteCtl_WebsiteSelected
    Private ctl_NoIIS As TaskWebsiteCtl_NoIIS
    ''' <summary>
    ''' Records which branch of GetNewControl produced the returned control.
    ''' </summary>
    Private currentStatus As WebsiteStatusOptions

    Private Enum WebsiteStatusOptions
        NoWebsite
        NoWebsiteSelected
        NoApplicationCreated
        ApplicationOk
    End Enum

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub CheckStatus()
        ' A null or empty virtual path counts as not set up.
        If String.IsNullOrEmpty(IISTools.ApplicationVirtualPath) Then
            _status = SetupTaskStatus.Invalid
        Else
            _status = SetupTaskStatus.Valid
        End If
    End Sub

    Public Overrides Function GetNewControl(ByVal form As frmSetupAssistant) As System.Windows.Forms.UserControl
        ' Branch order matters, because the earlier IIS and server checks win over any user
        ' choice.
        If Not IISTools.IsInstalled Then
            If Me.ctl_NoIIS Is Nothing Then Me.ctl_NoIIS = New TaskWebsiteCtl_NoIIS
            currentStatus = WebsiteStatusOptions.NoWebsite
            Return ctl_NoIIS
        End If
        ' An application already on a server takes precedence over ChosenServerNumber.
        If (IISTools.ApplicationServerNumber.HasValue) Then
            If Me.ctl_WebsiteSelected Is Nothing Then Me.ctl_WebsiteSelected = New TaskWebsiteCtl_WebsiteSelected
            ctl_WebsiteSelected.DisplaySelectedSite(IISTools.ApplicationServerNumber.Value)
            currentStatus = WebsiteStatusOptions.ApplicationOk
            Return ctl_WebsiteSelected
        End If
        If (Me.ChosenServerNumber.HasValue) Then
            If Me.ctl_WebsiteSelected Is Nothing Then Me.ctl_WebsiteSelected = New TaskWebsiteCtl_WebsiteSelected
            ctl_WebsiteSelected.DisplayChosenSite(Me.ChosenServerNumber.Value)
            currentStatus = WebsiteStatusOptions.NoApplicationCreated
            Return ctl_WebsiteSelected
        End If
        ' With one site, its id from GetWebsiteIds index 0 is shown without the user picking, and
        ' ChosenServerNumber stays unset.
        If (IISTools.GetWebsiteNames.Count = 1) Then
            If Me.ctl_WebsiteSelected Is Nothing Then Me.ctl_WebsiteSelected = New TaskWebsiteCtl_WebsiteSelected
            ctl_WebsiteSelected.DisplayChosenSite(IISTools.GetWebsiteIds()(0))
            currentStatus = WebsiteStatusOptions.NoApplicationCreated
            Return ctl_WebsiteSelected
        End If
        ' Reached only after the one-site case, so this handles a count of zero.
        If (IISTools.GetWebsiteNames.Count = 0) Then
            If Me.ctl_CreateDefault Is Nothing Then Me.ctl_CreateDefault = New TaskWebsiteCtl_CreateDefault
            ctl_CreateDefault.ShowTask(Me)
            currentStatus = WebsiteStatusOptions.NoWebsite
            Return ctl_CreateDefault
        End If
        ' Two or more sites with no choice yet fall through to the picker.
        If (ctl Is Nothing) Then ctl = New TaskWebsiteCtl
        ctl.DisplayTask(Me)
        currentStatus = WebsiteStatusOptions.NoWebsiteSelected
        Return ctl
    End Function

    ''' <summary>
    ''' Nothing until a site is selected in TaskWebsiteCtl.
    ''' </summary>
    Friend Property ChosenServerNumber As Integer? = Nothing

    Public Overrides ReadOnly Property TaskName As String
        Get
            Return "Web Site"
        End Get

    End Property

    Public Overrides ReadOnly Property TaskTooltip As String
        Get
            Return "Ensure a website and virtual directory are available"
        End Get
    End Property

End Class
