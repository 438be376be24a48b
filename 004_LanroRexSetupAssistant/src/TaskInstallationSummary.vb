''' <summary>
''' Acts as a summary step whose status comes from a set of other setup tasks. CheckStatus re-checks
''' every child and folds their states into one, and GetNewControl chooses a success or failure
''' control from that result. OverrideStatus lets callers force a status, which lasts only until the
''' next CheckStatus.
''' </summary>
Class TaskInstallationSummary
    Inherits SetupTask
    Private otherTasks As SetupTask()
    Sub New(ByVal otherTasks() As SetupTask)
        Me.otherTasks = otherTasks
    End Sub

    Public Sub OverrideStatus(ByVal status As SetupTaskStatus)
        _status = status
    End Sub

    Public Overrides Sub CheckStatus()
        Dim anyChildTasksInvalid As Boolean = False
        Dim anyChildTasksInvalidTerminal As Boolean = False
        Dim anyChildTasksUnknown As Boolean = False
        ' Precedence is terminal, then invalid, then unknown, then valid: children that are Valid,
        ' Unknown and Invalid give Invalid, and an empty array gives Valid.
        For Each task As SetupTask In otherTasks
            task.CheckStatus()
            If SetupTaskStatusHelper.IsTerminal(task.Status) Then
                anyChildTasksInvalidTerminal = True
            ElseIf Not SetupTaskStatusHelper.IsUnknown(task.Status) And Not SetupTaskStatusHelper.IsValid(task.Status) Then
                anyChildTasksInvalid = True
            ElseIf SetupTaskStatusHelper.IsUnknown(task.Status) Then
                anyChildTasksUnknown = True
            End If
        Next

        If anyChildTasksInvalidTerminal Then
            _status = SetupTaskStatus.InvalidTerminal
        ElseIf anyChildTasksInvalid Then
            _status = SetupTaskStatus.Invalid
        ElseIf anyChildTasksUnknown Then
            _status = SetupTaskStatus.Unknown
        Else
            _status = SetupTaskStatus.Valid
        End If
    End Sub

    ''' <summary>
    ''' Each control is created once on first use and reused on later calls.
    ''' </summary>
    Dim summaryCtl_Valid As TaskInstallationSummaryCtl_Valid
    Dim summaryCtl_Invalid As TaskInstallationSummaryCtl_Invalid
    Public Overrides Function GetNewControl(ByVal form As frmSetupAssistant) As System.Windows.Forms.UserControl
        Dim mOK As Windows.Forms.UserControl
        ' Only Valid selects the success control, and every other status shares the failure
        ' control.
        Select Case Status
            Case SetupTaskStatus.Valid
                If summaryCtl_Valid Is Nothing Then
                    summaryCtl_Valid = New TaskInstallationSummaryCtl_Valid()
                End If
                mOK = summaryCtl_Valid
                ' DisplayTask runs on every request, so a reused control shows the current state.
                summaryCtl_Valid.DisplayTask(Me)
            Case Else
                If summaryCtl_Invalid Is Nothing Then
                    summaryCtl_Invalid = New TaskInstallationSummaryCtl_Invalid()
                End If
                mOK = summaryCtl_Invalid
                summaryCtl_Invalid.DisplayTask(Me)
        End Select

        Return mOK
    End Function

    Public Overrides ReadOnly Property TaskName() As String
        Get
            Return "Installation Summary"
        End Get
    End Property

    Public Overrides ReadOnly Property TaskTooltip() As String
        Get
            Return "An overview of this LanroRex Installation"
        End Get
    End Property

End Class
