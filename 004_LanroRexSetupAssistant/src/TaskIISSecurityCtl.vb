''' <summary>
''' Presents the IIS security step of the setup assistant and lets the user correct the
''' application's authentication settings. DisplayTask stores the task and picks which panels are
''' visible from its status and from the current IIS settings. The buttons and FixAll write those
''' settings through IISTools and then call RecheckAll on the assistant form. DoMoveNext treats the
''' panel visibility as its list of pending changes, so DisplayTask must have run before the user
''' moves on.
''' </summary>
Public Class TaskIISSecurityCtl
    Implements IOnMoveNext

    Private task As SetupTask

    Friend Sub DisplayTask(ByVal task As SetupTask)
        Me.task = task

        ' A valid task shows only the success panel, whatever the IIS settings are.
        If task.Status = SetupTaskStatus.Valid Then
            grpOk.Visible = True
            grpNoApp.Visible = False
            groupDisableAnonymousAccess.Visible = False
            grpPlainTextAuthentication.Visible = False
            grpWindowsAuthentication.Visible = False

        ElseIf String.IsNullOrEmpty(IISTools.ApplicationVirtualDirectoryName()) Then
            grpOk.Visible = False
            grpNoApp.Visible = True
            groupDisableAnonymousAccess.Visible = False
            grpPlainTextAuthentication.Visible = False
            grpWindowsAuthentication.Visible = False

        Else
            ' The anonymous-access panel appears only while anonymous access is still enabled.
            groupDisableAnonymousAccess.Visible = IISTools.ApplicationAccessAnonymous
            ' Vista Home Premium editions are offered Basic authentication instead of Windows
            ' authentication, and every other system gets the reverse, so at most one of the two
            ' panels is shown.
            Dim windowsVistaHome As Boolean = OSInfo.Name = "Windows Vista" And (OSInfo.Edition = "Home Premium" Or OSInfo.Edition = "Home Premium N")
            grpPlainTextAuthentication.Visible = windowsVistaHome And Not (IISTools.ApplicationAccessBasic)
            grpWindowsAuthentication.Visible = Not (windowsVistaHome) And Not (IISTools.ApplicationAccessNTLM)
            grpOk.Visible = False
            grpNoApp.Visible = False
        End If

    End Sub

    Private Sub cmdDisableAnonymousAccess_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDisableAnonymousAccess.Click
        IISTools.ApplicationAccessAnonymous = False
        ' Each button changes one setting and then calls RecheckAll on the assistant form.
        frmSetupAssistant.GetForm().RecheckAll()
    End Sub

    Private Sub cmdEnableWindowsAuthentication_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEnableWindowsAuthentication.Click
        IISTools.ApplicationAccessNTLM = True
        frmSetupAssistant.GetForm().RecheckAll()
    End Sub

    Private Sub cmdEnableBasicAuthentication_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEnableBasicAuthentication.Click
        IISTools.ApplicationAccessBasic = True
        frmSetupAssistant.GetForm().RecheckAll()
    End Sub

    Public Function DoMoveNext() As Boolean Implements IOnMoveNext.DoMoveNext
        If task.Status = SetupTaskStatus.Valid Then
            Return True
        End If
        If String.IsNullOrEmpty(IISTools.ApplicationVirtualDirectoryName()) Then
            Return True
        End If

        ' Pending actions are joined with " and "; for example, visible anonymous and Windows
        ' panels give "Disable Anonymous Access and Enable Windows Authentication".
        Dim tasks As String = ""
        If groupDisableAnonymousAccess.Visible Then
            tasks = "Disable Anonymous Access"
        End If
        If grpWindowsAuthentication.Visible Then
            If Not (String.IsNullOrEmpty(tasks)) Then
                tasks &= " and "
            End If
            tasks &= "Enable Windows Authentication"
        End If

        If grpPlainTextAuthentication.Visible Then
            If Not (String.IsNullOrEmpty(tasks)) Then
                tasks &= " and "
            End If
            tasks &= "Enable Basic Authentication"
        End If

        If Not (String.IsNullOrEmpty(tasks)) Then

            ' Yes applies every pending change and proceeds, No proceeds without changes, and
            ' Cancel keeps the user on this step; any other result reaches the end of the
            ' function, which returns the Boolean default, False.
            Select Case NotificationTools.ConfirmYesNoCancel("Would you like to " & tasks & "?")
                Case DialogResult.Yes
                    FixAll()
                    frmSetupAssistant.GetForm().RecheckAll()
                    Return True
                Case DialogResult.No
                    Return True
                Case DialogResult.Cancel
                    Return False
                Case DialogResult.Abort
                Case DialogResult.Retry
                Case DialogResult.Ignore
                Case Else
            End Select
        Else
            Return True
        End If

    End Function

    Private Sub FixAll()
        ' Applies exactly the changes whose panels are visible, which matches the list offered in
        ' the prompt.
        If groupDisableAnonymousAccess.Visible Then
            IISTools.ApplicationAccessAnonymous = False
        End If
        If grpPlainTextAuthentication.Visible Then
            IISTools.ApplicationAccessBasic = True
        End If
        If grpWindowsAuthentication.Visible Then
            IISTools.ApplicationAccessNTLM = True
        End If

    End Sub

End Class
