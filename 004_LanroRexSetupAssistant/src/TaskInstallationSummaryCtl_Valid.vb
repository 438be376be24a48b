''' <summary>
''' Shows the application URL as a link and, when it is clicked, opens the default frmOpenApp form
''' modally.
''' </summary>
Friend Class TaskInstallationSummaryCtl_Valid

    Friend Sub DisplayTask(ByVal task As TaskInstallationSummary)
        linkRunLanroRex.Text = IISTools.ApplicationUrl
        linkRunLanroRex.Tag = IISTools.ApplicationUrl
    End Sub

    Private Sub linkRunLanroRex_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkRunLanroRex.LinkClicked
        ' The default instance carries the -USER name set at startup.
        Dim frm As frmOpenApp = My.Forms.frmOpenApp
        ' ShowDialog blocks until that form is closed.
        frm.ShowDialog()
    End Sub
End Class
