''' <summary>
''' Judges the IIS application's authentication settings. The result is Invalid when no virtual
''' directory name is found, when anonymous access is on, or when the required login method is off.
''' Vista Home Premium, including the N edition, requires Basic, and every other OS requires NTLM.
''' The control is cached and refreshed through DisplayTask on each request.
''' </summary>
Class TaskIISSecurity
    Inherits SetupTask

    Dim taskCtl As TaskIISSecurityCtl

    Public Overrides Sub CheckStatus()
        ' A null or empty name counts as the application not existing. That is Invalid without
        ' reading any access flags.
        Dim appExists As Boolean = Not String.IsNullOrEmpty(IISTools.ApplicationVirtualDirectoryName)

        If appExists Then
            Dim anonymous As Boolean = IISTools.ApplicationAccessAnonymous
            Dim basic, ntlm As Boolean
            ntlm = IISTools.ApplicationAccessNTLM
            basic = IISTools.ApplicationAccessBasic

            ' Example: Vista with edition "Home Premium N" gives True, so Basic must be on. Vista
            ' Business gives False, so NTLM is required and Basic is ignored.
            Dim isHomePremium = OSInfo.Name = "Windows Vista" And (OSInfo.Edition = "Home Premium" Or OSInfo.Edition = "Home Premium N")

            ' Anonymous access alone makes the task Invalid, whatever the other flags say.
            If (anonymous) _
            Or (isHomePremium = True And Not basic) _
            Or (isHomePremium = False And Not ntlm) _
            Then
                _status = SetupTaskStatus.Invalid
            Else
                _status = SetupTaskStatus.Valid
            End If
        Else
            _status = SetupTaskStatus.Invalid
        End If
    End Sub

    Public Overrides Function GetNewControl(form As frmSetupAssistant) As UserControl
        If taskCtl Is Nothing Then
            taskCtl = New TaskIISSecurityCtl
        End If
        taskCtl.DisplayTask(Me)
        Return taskCtl
    End Function

    Overrides Public ReadOnly Property TaskName() As String
        Get
            Return "IIS Security"
        End Get
    End Property

    Overrides Public ReadOnly Property TaskTooltip() As String
        Get
            Return "Ensure the Security settings for the IIS web application are correct"
        End Get
    End Property
End Class
