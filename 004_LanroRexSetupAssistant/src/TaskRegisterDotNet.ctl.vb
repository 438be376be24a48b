''' <summary>
''' WinForms User Control to display status of the ASP.NET Registration
''' </summary>
''' <remarks></remarks>
Public Class TaskRegisterDotNetCtl
    ''' <summary>
    ''' Each of the three statuses shows exactly one panel, and any other status hides all three;
    ''' the unknown message is set whatever the status.
    ''' </summary>
    Friend Sub ShowTask(ByVal task As TaskRegisterDotNet)
        lblCantCheck.Text = task.unknownMessage

        pnlFailed.Visible = (task.Status = SetupTaskStatus.Invalid)
        pnlSuccessful.Visible = (task.Status = SetupTaskStatus.Valid)
        pnlUnknown.Visible = (task.Status = SetupTaskStatus.Unknown)
    End Sub

    Private Sub cmdGotoWebsiteSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGotoWebsiteSetup.Click
        ' Calls GoBack twice, so the assistant steps back two tasks; the task it lands on depends
        ' on the task order held by the form.
        frmSetupAssistant.GetForm.GoBack()
        frmSetupAssistant.GetForm.GoBack()
    End Sub


    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        DoRegisterAspDotNet()
    End Sub

    ''' <summary>
    ''' Builds the tool path from the SystemRoot variable, so "C:\Windows" gives
    ''' "C:\Windows\Microsoft.NET\Framework\v2.0.50727\aspnet_regiis.exe", runs it directly with
    ''' "-i" and returns without waiting, so the task status is not checked again here.
    ''' </summary>
    Private Sub DoRegisterAspDotNet()
        Dim frameworkFolder As String = System.Environment.GetEnvironmentVariable("SystemRoot")
        frameworkFolder &= "\Microsoft.NET\Framework\v2.0.50727\"
        Dim startInfo As New ProcessStartInfo
        startInfo.UseShellExecute = False
        startInfo.WorkingDirectory = frameworkFolder
        startInfo.FileName = frameworkFolder & "aspnet_regiis.exe"
        startInfo.Arguments = "-i"
        Process.Start(startInfo)
    End Sub

    Private Sub lblWebsiteSetup_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblWebsiteSetup.LinkClicked
        IISTools.StartWebsiteUrl("/support")
    End Sub
End Class
