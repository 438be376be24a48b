''' <summary>
''' Shows a task's summary when setup can't finish: the terminal check picks the can't-install or
''' incomplete panel and the label's text and colour, and two handlers open a support page or move
''' the assistant form on.
''' </summary>
Friend Class TaskInstallationSummaryCtl_Invalid

#Region " Overview"
    Friend Sub DisplayTask(ByVal task As TaskInstallationSummary)
        Me.pnlCantInstall.Visible = SetupTaskStatusHelper.IsTerminal(task.Status)
        ' Always the opposite of the can't-install panel, so exactly one of the two is shown.
        Me.pnlIncomplete.Visible = (Me.pnlCantInstall.Visible = False)

        If SetupTaskStatusHelper.IsTerminal(task.Status) Then
            Me.lblOverallStatus.Text = "LanroRex can not be installed"
            Me.lblOverallStatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(177, Byte), Integer))
        Else
            Me.lblOverallStatus.Text = "LanroRex requires further setup"
            Me.lblOverallStatus.BackColor = Color.Beige
        End If
    End Sub
#End Region

#Region " Next button clicks"
    Private Sub linkLanroRexSupport_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkLanroRexSupport.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation")
    End Sub

    Private Sub cmdProceedSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProceedSetup.Click
        ' Goes through GetForm instead of holding a form reference.
        frmSetupAssistant.GetForm.MoveForwardToNextError()
    End Sub
#End Region


End Class
