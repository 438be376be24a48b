''' <summary>
''' Shows the IIS task's message and offers either install or reinstall, depending on whether the
''' task is valid. After the install call, every check is re-run. The wizard's move-next hook treats
''' a visible install button as "IIS missing". In that case it asks the user whether to install
''' before moving on, and Cancel keeps the wizard on this step.
''' </summary>
Friend Class TaskIISCtl
    Inherits UserControl
    Implements IOnMoveNext

    Dim task As TaskIIS

    Friend Sub DisplayTask(task As TaskIIS)
        lblIISStatus.Text = task.message
        ' Kept so the button handlers and DoMoveNext can pass the task to InstallIISNow.
        Me.task = task

        If SetupTaskStatusHelper.IsValid(task.Status) Then
            cmdReinstallIIS.Visible = True
            cmdInstallNow.Visible = False
            lblMustBeInstalled.Text = "IIS is already installed. You may reinstall it using the button below."
        Else
            cmdReinstallIIS.Visible = False
            cmdInstallNow.Visible = True
            lblMustBeInstalled.Text = "Please click the button below to install IIS."
        End If
    End Sub

    Private Sub cmdInstallNow_Click(sender As Object, e As EventArgs) Handles cmdInstallNow.Click
        IISTools.InstallIISNow(task)
        ' The form re-runs every status check, so the displayed IIS state reflects the install
        ' attempt.
        frmSetupAssistant.GetForm.RecheckAll()
    End Sub

    Private Sub cmdReinstallIIS_Click(sender As Object, e As EventArgs) Handles cmdReinstallIIS.Click
        IISTools.InstallIISNow(task)
        frmSetupAssistant.GetForm.RecheckAll()
    End Sub

    Public Function DoMoveNext() As Boolean Implements IOnMoveNext.DoMoveNext
        ' A hidden install button means the task was already Valid when displayed, so no prompt is
        ' shown. On XP, moving on is always allowed.
        If Not cmdInstallNow.Visible Or OSInfo.Name = "Windows XP" Then
            Return True
        End If

        ' Yes installs and proceeds, No proceeds without installing, and Cancel blocks the move.
        Select Case NotificationTools.ConfirmYesNoCancel("Would you like the LanroRex Setup Assistant" & vbNewLine & "to install IIS for you?")
            Case DialogResult.Yes
                ' Unlike the button handlers, this path does not call RecheckAll before leaving
                ' the step.
                IISTools.InstallIISNow(task)
                Return True
            Case DialogResult.No
                Return True
            Case DialogResult.Cancel
                Return False

        End Select
    End Function

    Private Sub txtIIS_TextChanged(sender As Object, e As EventArgs)

    End Sub
End Class
