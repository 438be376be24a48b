''' <summary>
''' Base for one setup check. Subclasses set _status, which starts as Unknown, inside CheckStatus,
''' and callers read it through Status. GetNewControl supplies the panel that shows the task.
''' </summary>
MustInherit Class SetupTask

    Protected _status As SetupTaskStatus = SetupTaskStatus.Unknown
    Public Index As Integer = 0

    Public MustOverride ReadOnly Property TaskName() As String

    Public MustOverride ReadOnly Property TaskTooltip() As String

    Public MustOverride Sub CheckStatus()

    Public MustOverride Function GetNewControl(ByVal form As frmSetupAssistant) As System.Windows.Forms.UserControl

    Public ReadOnly Property Status() As SetupTaskStatus
        Get
            Return _status
        End Get
    End Property

End Class
