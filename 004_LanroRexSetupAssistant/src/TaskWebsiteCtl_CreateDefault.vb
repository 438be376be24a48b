''' <summary>
''' Web Site page shown when IIS has no web site: offers to create the Default Web Site, which is
''' then the chosen site.
''' </summary>
Public Class TaskWebsiteCtl_CreateDefault

    Private _task As TaskWebsite

    Friend Sub ShowTask(ByVal task As TaskWebsite)
        _task = task
    End Sub

    Private Sub cmdCreateDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreateDefault.Click
        Me.Cursor = Cursors.WaitCursor
        Try
            _task.ChosenServerNumber = IISTools.CreateDefaultWebsite()
        Catch ex As Exception
            NotificationTools.ExceptionPrompt("The Default Web Site could not be created", ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
        frmSetupAssistant.GetForm.RecheckAll()
    End Sub

End Class
