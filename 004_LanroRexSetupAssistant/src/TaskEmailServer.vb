' Setup task that checks whether outgoing email settings are usable. It depends on the database
' upgrade task: while that task's status is not valid, this status is Unknown. Once it is valid,
' the settings are read through LicenceService and the status is marked Valid or Invalid.
Imports priritra.Framework
Class TaskEmailServer : Inherits SetupTask

    Private databaseUpgrade As TaskDatabaseUpgrade
    Private ctl As TaskEmailServerCtl

    Public Sub New(ByVal databaseUpgrade As TaskDatabaseUpgrade)
        Me.databaseUpgrade = databaseUpgrade
    End Sub

    Public Overrides Sub CheckStatus()
        If SetupTaskStatusHelper.IsValid(databaseUpgrade.Status) Then
            Dim smtpServer As String = Nothing
            Dim fromEmailAddress As String = Nothing
            Dim requireSsl As String = ""
            Dim fromEmailPassword As String = ""
            Dim securityLogin As String = ""
            Dim securityPassword As String = ""

            ' The arguments go in this order: server, from address, SSL flag, security login,
            ' security password, from password.
            LicenceService.ReadConfigSettings(smtpServer, fromEmailAddress, requireSsl, securityLogin, securityPassword, fromEmailPassword)

            If String.IsNullOrEmpty(smtpServer) Or String.IsNullOrEmpty(fromEmailAddress) Then
                _status = SetupTaskStatus.Invalid
            ElseIf fromEmailAddress = "youruser@yourdomain" Then
                _status = SetupTaskStatus.Invalid
            ElseIf requireSsl = "Y" And (String.IsNullOrEmpty(securityLogin) Or String.IsNullOrEmpty(securityPassword)) Then
                _status = SetupTaskStatus.Invalid
            Else
                _status = SetupTaskStatus.Valid
            End If

        Else
            _status = SetupTaskStatus.Unknown
        End If
    End Sub

    Public Overrides Function GetNewControl(ByVal form As frmSetupAssistant) As UserControl
        ' The control is created once and then reused. ShowTask runs on every call, so it reflects
        ' the current task state.
        If ctl Is Nothing Then
            ctl = New TaskEmailServerCtl()
        End If

        ctl.ShowTask(Me)

        Return ctl
    End Function

    Public Overrides ReadOnly Property TaskName As String
        Get
            Return "Email Server"
        End Get
    End Property

    Public Overrides ReadOnly Property TaskTooltip As String
        Get
            Return "Setup preferences for sending email"
        End Get
    End Property

End Class
