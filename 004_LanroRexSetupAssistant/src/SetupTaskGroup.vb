''' <summary>
''' Folds a group's status from its children. CheckStatus rechecks every child in order, then
''' applies precedence: InvalidTerminal, then Invalid (any status other than Unknown or Valid), then
''' Unknown, else Valid. A group with no children is Valid. For example, children Valid, Unknown and
''' Invalid give Invalid.
''' </summary>
MustInherit Class SetupTaskGroup
    Inherits SetupTask

    Public MustOverride ReadOnly Property Tasks() As SetupTask()

    Public Overrides Sub CheckStatus()
        Dim bInvalid As Boolean = False
        Dim bTerminal As Boolean
        Dim bUnknown As Boolean = False
        bTerminal = False

        For Each task As SetupTask In Tasks
            task.CheckStatus()
            If (IsTerminal(task.Status)) Then
                bTerminal = True
            ElseIf (Not IsUnknown(task.Status) And Not IsValid(task.Status)) Then
                bInvalid = True
            ElseIf (IsUnknown(task.Status)) Then
                bUnknown = True
            End If
        Next

        If (bTerminal) Then
            _status = SetupTaskStatus.InvalidTerminal
        ElseIf (bInvalid) Then
            _status = SetupTaskStatus.Invalid
        ElseIf (bUnknown) Then
            _status = SetupTaskStatus.Unknown
        Else
            _status = SetupTaskStatus.Valid
        End If
    End Sub

End Class
