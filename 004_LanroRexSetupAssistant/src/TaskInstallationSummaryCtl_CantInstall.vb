''' <summary>
''' Picks which of three panels to show from the task's status (valid, terminal or neither), and
''' sets the overall status label's text and colour from the valid check alone.
''' </summary>
Friend Class TaskInstallationSummaryCtl_CantInstall

#Region " Overview"
    Friend Sub DisplayTask(ByVal task As TaskInstallationSummary)
        Me.pnlValid.Visible = SetupTaskStatusHelper.IsValid(task.Status)
        Me.pnlCantInstall.Visible = SetupTaskStatusHelper.IsTerminal(task.Status)
        ' Fallback panel, visible only when the status is neither valid nor terminal.
        Me.pnlIncomplete.Visible = (Me.pnlValid.Visible = False And Me.pnlCantInstall.Visible = False)

        If SetupTaskStatusHelper.IsValid(task.Status) Then
            Me.lblOverallStatus.Text = "LanroRex is FULLY installed"
            Me.lblOverallStatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(177, Byte), Integer))
        Else
            Me.lblOverallStatus.Text = "LanroRex requires further setup"
            Me.lblOverallStatus.BackColor = Color.Beige
        End If
    End Sub
#End Region

End Class
