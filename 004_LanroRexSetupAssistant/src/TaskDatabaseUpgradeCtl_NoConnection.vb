''' <summary>
''' A single button whose click sends the setup assistant back one step through GoBack.
''' </summary>
Public Class TaskDatabaseUpgradeCtl_NoConnection

    Private Sub cmdSetupConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetupConnection.Click
        frmSetupAssistant.GetForm.GoBack()
    End Sub
End Class
