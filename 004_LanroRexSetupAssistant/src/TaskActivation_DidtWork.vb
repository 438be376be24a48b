' Dialog code for a failed activation. Each button closes the dialog by setting DialogResult:
' Cancel for close, Retry for try again, OK for manual activation. The caller then branches on
' that value. The caller sets ErrorMessage beforehand, and the view-error link displays it.
Partial Public Class TaskActivation_DidtWork

    Private _message As String

    Friend Property ErrorMessage() As String
        Get
            Return _message
        End Get
        Set(ByVal Value As String)
            _message = Value
        End Set
    End Property

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdTryAgain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTryAgain.Click
        Me.DialogResult = Windows.Forms.DialogResult.Retry
    End Sub

    Private Sub cmdActivateManually_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActivateManually.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub lnkViewError_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkViewError.LinkClicked
        ' Shows whatever the caller stored, which is Nothing if it was never set.
        NotificationTools.ExceptionPrompt(ErrorMessage)
    End Sub

End Class
