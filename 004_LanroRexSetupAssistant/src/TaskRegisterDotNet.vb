' Judges whether ASP.NET runs on the installed site by calling that site's InstallCheck web
' service and checking that multiplying 2 by 3 returns 6. CheckStatus skips the call and reports
' Unknown when no application virtual path is configured. Otherwise it sets Valid, Invalid or
' Unknown from the call's outcome, with unknownMessage giving the reason. GetNewControl hands back
' a single reused control refreshed with this task.
Imports System.ServiceModel
Imports LanroRex.SetupAssistant.CEInstallCheck

Class TaskRegisterDotNet : Inherits SetupTask

    Private ctl As TaskRegisterDotNetCtl

    ''' <summary>
    ''' This holds the reason text, set with Unknown status and with unexpected errors.
    ''' </summary>
    Friend unknownMessage As String = ""

    Public Overrides Sub CheckStatus()
        If (String.IsNullOrEmpty(IISTools.ApplicationVirtualPath())) Then
            _status = SetupTaskStatus.Unknown
            unknownMessage = "DOT NET could not be verified because the website has not been set up."
        Else
            VerifyAspDotNet()
        End If
    End Sub

    Private Sub VerifyAspDotNet()
        Dim checkClient As New InstallCheckSoapClient
        ' Points the client at the service of the installed site instead of its default endpoint,
        ' so the test hits that site.
        checkClient.Endpoint.Address = New EndpointAddress(IISTools.ApplicationUrl & "/InstallCheck.asmx")
        Try
            ' A known answer proves the page actually ran server code rather than merely
            ' responding.
            If (checkClient.IntMultiply(2, 3) = 6) Then
                _status = SetupTaskStatus.Valid
            Else
                _status = SetupTaskStatus.Invalid
            End If
        Catch ex As EndpointNotFoundException
            _status = SetupTaskStatus.Unknown
            unknownMessage = "DOT NET could not be verified because the Application URL may be incorrect. Please contact LanroRex Support for help."
        Catch ex As Exception
            ' Any other failure counts as Invalid and keeps the full exception text.
            unknownMessage = ex.ToString
            _status = SetupTaskStatus.Invalid
        Finally
            ' Calling Close on a faulted channel throws, so that case is aborted directly, and a
            ' Close that still fails falls back to Abort to release the channel.
            If checkClient.State = CommunicationState.Faulted Then
                checkClient.Abort()
            Else
                Try
                    checkClient.Close()
                Catch
                    checkClient.Abort()
                End Try
            End If
        End Try
    End Sub

    Public Overrides Function GetNewControl(ByVal form As frmSetupAssistant) As System.Windows.Forms.UserControl
        ' The control is created once and reused on later calls.
        If ctl Is Nothing Then
            ctl = New TaskRegisterDotNetCtl
        End If
        ctl.ShowTask(Me)
        Return ctl
    End Function

    Public Overrides ReadOnly Property TaskName() As String
        Get
            Return "Dot Net Check"
        End Get
    End Property

    Public Overrides ReadOnly Property TaskTooltip() As String
        Get
            Return "Check the DOT NET framework is installed correctly"
        End Get
    End Property

End Class
