''' <summary>
''' Takes the activation key received for the request key; the caller activates with it after OK.
''' </summary>
Public Class TaskActivation_EnterActivationKey

    Friend ReadOnly Property ActivationKey() As String
        Get
            Return txtActivationKey.Text.Trim
        End Get
    End Property

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub txtActivationKey_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtActivationKey.TextChanged
        cmdOk.Enabled = (ActivationKey.Length > 0)
    End Sub

End Class
