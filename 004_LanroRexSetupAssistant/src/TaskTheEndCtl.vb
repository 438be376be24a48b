' Shows one of three panels for the final setup step, based on the task's status. A valid status
' shows a link to the application. An invalid status with urlRequired shows an acknowledgement URL
' box; any other status shows the invalid panel. Saving the URL trims it, checks it and makes sure
' it ends in a query separator. It then passes the URL to LicenceService.ReadAckUrl, and only when
' no message comes back does it ask the setup form to recheck every task.
Imports priritra.Framework.SoapExceptions
Imports System.ServiceModel

Class TaskTheEndCtl
    Dim _task As TaskTheEnd

    Public Sub ShowTask(ByVal task As TaskTheEnd)
        _task = task
        ' The valid check comes before urlRequired, and each branch leaves exactly one of the
        ' three panels visible.
        If SetupTaskStatusHelper.IsValid(task.Status) Then
            pnlInvalid.Visible = False
            pnlValid.Visible = True
            pnlSetAcknowledgementUrl.Visible = False
            linkLabel.Text = IISTools.ApplicationUrl
        ElseIf task.urlRequired Then
            pnlInvalid.Visible = False
            pnlValid.Visible = False
            pnlSetAcknowledgementUrl.Visible = True
            ' The prefill ends in "?", so saving it unchanged does not append a second separator.
            txtAcknowledgementUrl.Text = IISTools.ApplicationUrl & "?"
        Else
            pnlSetAcknowledgementUrl.Visible = False
            pnlInvalid.Visible = True
            pnlValid.Visible = False
        End If

    End Sub

    Private Sub TaskTheEndCtl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Fixed height applied each time the control loads.
        Me.Height = 230
    End Sub

    Private Sub linkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkLabel.LinkClicked
        Dim f As frmOpenApp = My.Forms.frmOpenApp
        ' ShowDialog is modal, so the handler blocks until frmOpenApp closes.
        f.ShowDialog()
    End Sub

#Region "url setup"

    Private Sub txtAcknowledgementUrl_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAcknowledgementUrl.TextChanged
        UpdateSaveButtonEnabled()
    End Sub

    Private Sub UpdateSaveButtonEnabled()
        ' Whitespace-only input disables saving; for example "   " trims to length 0.
        Me.cmdSaveAcknowledgementUrl.Enabled = (txtAcknowledgementUrl.Text.Trim.Length > 0)
    End Sub

    Private Sub cmdSaveAcknowledgementUrl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveAcknowledgementUrl.Click
        Dim newUrl As String = txtAcknowledgementUrl.Text.Trim
        ' The click path repeats the empty check rather than relying only on the button state.
        If newUrl.Length = 0 Then
            NotificationTools.WarningPrompt("A URL is required")
            txtAcknowledgementUrl.Focus()
            Exit Sub
        End If
        If Not newUrl.ToUpper.StartsWith("HTTP") Then
            NotificationTools.WarningPrompt("The URL must being with 'http'")
            txtAcknowledgementUrl.Focus()
            Exit Sub
        End If
        If Not newUrl.EndsWith("?") And Not newUrl.EndsWith("&") Then newUrl += "?"
        Dim msg As String = Nothing
        ' Success is judged only by msg after this call, where null or empty means accepted.
        priritra.Framework.LicenceService.ReadAckUrl(newUrl, msg)
        If String.IsNullOrEmpty(msg) Then
            frmSetupAssistant.GetForm.RecheckAll()
        Else
            NotificationTools.WarningPrompt(msg)
        End If
        ' validate and set ack url
    End Sub
#End Region
#Region "behavior"

    Private Sub cmdContinueInstallation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinueInstallation.Click
        ' Hands navigation back to the setup form, which moves to the first task in error.
        frmSetupAssistant.GetForm.MoveForwardToFirstError()
    End Sub

#End Region

End Class
