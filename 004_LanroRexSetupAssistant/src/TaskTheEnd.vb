Friend Class TaskTheEnd
    Inherits SetupTask
    Private ctl As TaskTheEndCtl
    Friend SummaryTask As TaskInstallationSummary
    Friend urlRequired As Boolean = False

    Public Overrides Sub CheckStatus()

        ' Reset on every check so the flag reflects only the latest status.
        urlRequired = False

        If SummaryTask Is Nothing Then
            _status = SetupTaskStatus.Unknown
        ElseIf SummaryTask.Status = SetupTaskStatus.Valid Then

            'HACK: make sure that we didn't just do a fresh installation. Setup will always return this invalid URL in that case, and we don't
            'want to mark the task as complete when this happens.
            Dim testUrl As String = priritra.Framework.LicenceService.GetDefaultDatabaseName()
            ' A fresh installation always reports this placeholder address, so it counts as
            ' unconfigured and the summary task is marked Invalid too, keeping both steps
            ' incomplete.
            If testUrl = "http://yourhost/contractmanager/?" Then
                _status = SetupTaskStatus.Invalid
                urlRequired = True
                SummaryTask.OverrideStatus(SetupTaskStatus.Invalid)
            Else
                _status = SetupTaskStatus.Valid
            End If
        Else
            _status = SummaryTask.Status
        End If
    End Sub

    Public Overrides Function GetNewControl(ByVal form As frmSetupAssistant) As System.Windows.Forms.UserControl
        ' One control is reused across calls, and ShowTask refreshes it each time.
        If ctl Is Nothing Then
            ctl = New TaskTheEndCtl
        End If
        ctl.ShowTask(Me)

        Return ctl
    End Function

    Public Overrides ReadOnly Property TaskName() As String
        Get
            Return "Finish Installation"
        End Get
    End Property

    Public Overrides ReadOnly Property TaskTooltip() As String
        Get
            Return "Confirmation that installation has finished"
        End Get
    End Property
End Class
