''' <summary>
''' Shows the request key for manual activation, to be sent to LanroRex by e-mail or through the
''' website; the activation key that comes back is entered in TaskActivation_EnterActivationKey.
''' </summary>
Public Class TaskActivation_RequestActivationKey

    Friend Property Key() As String
        Get
            Return txtRequestKey.Text
        End Get
        Set(ByVal value As String)
            txtRequestKey.Text = value
        End Set
    End Property

    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        ' An empty key would make SetText throw, so there is nothing to copy then.
        If Not String.IsNullOrEmpty(Key) Then Clipboard.SetText(Key)
    End Sub

    Private Sub lnkActivationWebsite_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkActivationWebsite.LinkClicked
        IISTools.StartWebsiteUrl("/support/activation")
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
