''' <summary>
''' Asks the setup assistant form to go back so the user can choose.
''' </summary>
Public Class TaskDatabaseConnectionCtl_NoChoice

    Private Sub cmdGoBackAndChoose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGoBackAndChoose.Click
        frmSetupAssistant.GetForm.GoBack()
    End Sub

End Class
