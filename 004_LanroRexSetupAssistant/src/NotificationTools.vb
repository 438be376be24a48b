''' <summary>
''' The message boxes the Setup Assistant shows: questions, warnings, information and errors.
''' A Module, so that the calls written without the NotificationTools prefix also find it.
''' </summary>
Public Module NotificationTools

    Private Const Caption As String = "LanroRex Setup Assistant"

    Public Function ConfirmYesNo(ByVal message As String) As Boolean
        Return MessageBox.Show(message, Caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
    End Function

    Public Function ConfirmOkCancel(ByVal message As String) As Boolean
        Return MessageBox.Show(message, Caption, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.OK
    End Function

    Public Function ConfirmYesNoCancel(ByVal message As String) As DialogResult
        Return MessageBox.Show(message, Caption, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
    End Function

    ''' <summary>
    ''' A Yes/No question about an error that has happened.
    ''' </summary>
    Public Function ConfirmYesNoError(ByVal message As String) As Boolean
        Return MessageBox.Show(message, Caption, MessageBoxButtons.YesNo, MessageBoxIcon.Error) = DialogResult.Yes
    End Function

    Public Sub WarningPrompt(ByVal message As String)
        MessageBox.Show(message, Caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Public Sub InformationPrompt(ByVal message As String)
        MessageBox.Show(message, Caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Sub ExceptionPrompt(ByVal message As String)
        MessageBox.Show(message, Caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Public Sub ExceptionPrompt(ByVal message As String, ByVal ex As Exception)
        ExceptionPrompt(message & vbCrLf & vbCrLf & ex.ToString)
    End Sub

End Module
