''' <summary>
''' XP variant of the IIS step, which does not install IIS itself. It shows the status and links to
''' help. When IIS is valid, it offers to register ASP.NET. Otherwise it restarts the assistant
''' after a manual IIS install so the check runs again.
''' </summary>
Public Class TaskIISCtl_XP
    Dim task As TaskIIS

    Friend Sub DisplayTask(task As TaskIIS)
        lblIISStatus.Text = task.message

        ' Exactly one of the two buttons is visible, since both are driven by the same validity
        ' test.
        cmdLoadDotNetFramework.Visible = SetupTaskStatusHelper.IsValid(task.Status)
        cmdAfterInstallIIS.Visible = Not SetupTaskStatusHelper.IsValid(task.Status)

        Me.task = task
    End Sub

    Private Sub linkIIS51Help_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkIIS51Help.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation/installing-iis-on-windows-xp.aspx")
    End Sub

    Private Sub cmdLoadDotNetFramework_Click(sender As Object, e As EventArgs) Handles cmdLoadDotNetFramework.Click
        If NotificationTools.ConfirmOkCancel("ASP.NET will now be configured within IIS") Then
            DoRegisterAspDotNet()
        End If
    End Sub

    Private Sub DoRegisterAspDotNet()
        IISTools.RegisterAspNet2(True)
    End Sub

    Private Sub cmdAfterInstallIIS_Click(sender As Object, e As EventArgs) Handles cmdAfterInstallIIS.Click
        If NotificationTools.ConfirmOkCancel("The LanroRex Setup Assistant will restart now to refresh the IIS status") Then
            ' Saved before Application.Restart so the restarted process can return to this task's
            ' step, because the restart discards all in-memory state.
            ConfigTools.StartupIndex = task.Index
            Application.Restart()
        End If
    End Sub

End Class
