''' <summary>
''' A dialog that passes a chosen folder and the stored database connection string to
''' LicenceService, reports how many contract records were saved, and closes with OK after an export
''' or Cancel otherwise.
''' </summary>
Public Class frmDataExport

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub cmdExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExport.Click
        DoExport()
        ' Set only after DoExport returns, so the modal dialog closes with OK once the record
        ' count has been shown.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub DoExport()
        Me.Cursor = Cursors.WaitCursor

        ' The folder path comes from TextBox1, filled by the browse button or typed in directly.
        Dim count As Integer = priritra.Framework.LicenceService.ValidateDefaultDatabase(TextBox1.Text, ConfigTools.DatabaseConnectionString)

        NotificationTools.InformationPrompt(count.ToString & " contract record(s) were saved")

        Me.Cursor = Cursors.Default

    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        If Me.FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            TextBox1.Text = Me.FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub cmdSendToSupport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Cursor = Cursors.WaitCursor

        Dim xml As System.Xml.XmlDocument = priritra.Framework.LicenceService.GetAppLogConfig(TextBox1.Text, ConfigTools.DatabaseConnectionString)
        ' Shows the whole returned XML document as its markup text.
        NotificationTools.InformationPrompt(xml.OuterXml)

        Me.Cursor = Cursors.Default
    End Sub

End Class
