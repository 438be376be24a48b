' Detects whether IIS is installed and reachable, then records a Valid or Invalid status plus a
' user-facing message. It hands out a configuration control chosen by operating system.
' CheckStatus should run before GetNewControl, because each control's DisplayTask reads message
' and Status. The XP control and the standard control are each created once and reused on later
' calls.
Imports System.DirectoryServices.ActiveDirectory

Class TaskIIS
    Inherits SetupTask

    Dim taskCtl As TaskIISCtl
    Dim taskCtl_XP As TaskIISCtl_XP
    Dim iisVersion As Nullable(Of Integer)
    ''' <summary>
    ''' Set by CheckStatus and read by both controls' DisplayTask. It stays empty until the first
    ''' status check.
    ''' </summary>
    Friend message As String = ""

    Overridable Property Enabled As Boolean = True

    Public Overrides Sub CheckStatus()
        ' No value means IIS was not detected. A detected version can still fail the health check,
        ' so both must pass for Valid.
        Dim iisInstalledVersion As Decimal? = IISTools.GetIISVersion()
        If iisInstalledVersion.HasValue Then
            If IISTools.IISHealthCheck() Then
                message = "IIS version " & iisInstalledVersion.Value.ToString & " is installed"
                _status = SetupTaskStatus.Valid
            Else
                message = "IIS version " & iisInstalledVersion.Value.ToString & " is installed, but can't be accessed by the LanroRex Setup Assistant. It is recommended that you uninstall then reinstall IIS."
                _status = SetupTaskStatus.Invalid
            End If
        Else
            message = "IIS Web Service is not installed"
            _status = SetupTaskStatus.Invalid
        End If
    End Sub

    Public Overrides Function GetNewControl(form As frmSetupAssistant) As UserControl
        ' Exact name match: any other OS name, including later Windows versions, falls through to
        ' the standard control.
        If OSInfo.Name = "Windows XP" Then
            If taskCtl_XP Is Nothing Then
                taskCtl_XP = New TaskIISCtl_XP
            End If
            ' DisplayTask runs on every request, even for a cached control, so the control always
            ' shows the latest message and status.
            taskCtl_XP.DisplayTask(Me)
            Return taskCtl_XP
        End If


        If taskCtl Is Nothing Then
            taskCtl = New TaskIISCtl
        End If
        taskCtl.DisplayTask(Me)
        Return taskCtl
    End Function


    Overrides Public ReadOnly Property TaskName() As String
        Get
            Return "IIS Web Server"
        End Get
    End Property

    Overrides Public ReadOnly Property TaskTooltip() As String
        Get
            Return "Ensure the Internet Information Services (IIS) web server is installed"
        End Get
    End Property
End Class
