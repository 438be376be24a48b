''' <summary>
''' Judges whether the running Windows name and edition are acceptable, recording a display name and
''' two support flags. CheckStatus compares OSInfo values against fixed cases and sets _status to
''' Valid or InvalidTerminal; GetNewControl hands this task to one reused TaskOSVersionCtl for
''' display.
''' </summary>
Friend Class TaskOsVersion

    Inherits SetupTask

    Friend systemName As String = "Unsupported System"
    Friend isSupportedVersionOfWindows As Boolean = True
    Friend isSupportedEditionOfWindows As Boolean = True

    Public Overrides Sub CheckStatus()
        ' Check the version of windows.  For more details see:
        '   http://en.wikipedia.org/wiki/Windows_Vista_editions
        Dim name As String = OSInfo.Name
        Dim edition As String = OSInfo.Edition
        systemName = name + " " + edition
        ' Trim drops the trailing space when the edition is empty, so "Windows 7" + " " + ""
        ' yields "Windows 7".
        systemName = systemName.Trim()

        ' A name that matches no case changes neither flag, so both keep their earlier values,
        ' which are True on a first call.
        Select Case name
            Case "Windows XP"
                isSupportedVersionOfWindows = True
                isSupportedEditionOfWindows = edition = "Professional"
            Case "Windows Server 2003"
                isSupportedVersionOfWindows = True
                isSupportedEditionOfWindows = True
            Case "Windows Server 2008"
                isSupportedVersionOfWindows = True
                isSupportedEditionOfWindows = True
            Case "Windows Vista"
                isSupportedVersionOfWindows = True
                ' Only these exact editions fail, so "Home Premium" differs from "Home" and
                ' passes.
                isSupportedEditionOfWindows = edition <> "Starter" And edition <> "Home" And edition <> "Home Basic"
            Case "Windows 7"
                isSupportedVersionOfWindows = True
                isSupportedEditionOfWindows = edition <> "Starter" And edition <> "Home" And edition <> "Home Basic"
        End Select

        ' Setup the status
        If (isSupportedEditionOfWindows And isSupportedVersionOfWindows) Then
            _status = SetupTaskStatus.Valid
        Else
            _status = SetupTaskStatus.InvalidTerminal
        End If
    End Sub

    Dim taskCtl As TaskOSVersionCtl
    Public Overrides Function GetNewControl(ByVal form As frmSetupAssistant) As UserControl
        ' The control is built once and reused, and DisplayTask refreshes it on every call.
        If (taskCtl Is Nothing) Then
            taskCtl = New TaskOSVersionCtl
        End If
        taskCtl.DisplayTask(Me)

        Return taskCtl
    End Function

    Public Overrides ReadOnly Property TaskName() As String
        Get
            Return "Windows Version"
        End Get
    End Property

    Public Overrides ReadOnly Property TaskTooltip() As String
        Get
            Return "Ensure the version of windows is suitable for LanroRex"
        End Get
    End Property
End Class
