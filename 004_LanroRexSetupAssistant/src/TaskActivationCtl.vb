' A setup-wizard page that shows the activation task's state and offers online activation, a
' manual key request, and entry of an activation key. ShowTask must run first, because it stores
' the task that DoMoveNext later reads. Online activation repeats only while the user picks Retry
' in the failure dialog. Picking OK there falls through to the manual key request. Every
' successful activation asks the setup assistant form to recheck all tasks.
Imports priritra.Framework

Friend Class TaskActivationCtl
    Implements IOnMoveNext

#Region "Public Functions"
    Public Sub ShowTask(ByVal task As TaskActivation)
        Me.task = task

        ' Exactly one panel is shown for each of these three statuses; any other status hides all
        ' three.
        pnlAlreadyActivated.Visible = (task.Status = SetupTaskStatus.Valid)
        pnlCantActivate.Visible = (task.Status = SetupTaskStatus.Unknown)
        pnlNotActivated.Visible = (task.Status = SetupTaskStatus.Invalid)
        Me.Height = 230
    End Sub
#End Region

#Region "Events"

    Private Sub cmdActivateNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdActivateNow.Click
        TryActivation()
    End Sub

    Private Sub TryActivation()
        Dim activated As Boolean
        Dim errorMessage As String
        Dim loops As Boolean

        ' Small loop that can be used to redo the activate action if the activation service does not respond
        loops = True
        ' The loop body runs once unless the user chooses Retry, which sets loops back to True
        ' before Continue While re-tests the condition.
        While loops

            ' This is cleared at the start of each pass, so only the Retry branch can cause
            ' another attempt.
            loops = False
            ' The message is reset on every attempt so a message left over from an earlier pass is
            ' never shown or matched.
            errorMessage = ""
            activated = clsActivation.DoActivate(errorMessage)
            If activated Then
                NotificationTools.InformationPrompt("Activation Successful")
                frmSetupAssistant.GetForm().RecheckAll()
            Else
                If String.IsNullOrEmpty(errorMessage) Then
                    NotificationTools.InformationPrompt("Activation Unsuccessful - Please Try Again Later")
                Else

                    ' This is a case-insensitive substring test, so only errors that mention the
                    ' activation service get the retry dialog; other errors are shown as they are.
                    If errorMessage.ToUpper.IndexOf("THE ACTIVATION SERVICE") > -1 Then
                        Dim retryform As New TaskActivation_DidtWork()
                        retryform.ErrorMessage = errorMessage
                        Dim retryresult As Windows.Forms.DialogResult = retryform.ShowDialog()
                        retryform.Dispose()

                        ' Any dialog result other than Retry ends the loop after this pass, and OK
                        ' first starts the manual key request.
                        Select Case retryresult
                            Case System.Windows.Forms.DialogResult.Retry
                                loops = True
                                Continue While
                            Case System.Windows.Forms.DialogResult.Cancel
                                ' Do nothing
                            Case System.Windows.Forms.DialogResult.OK
                                RequestManualActivation()
                        End Select

                    Else
                        NotificationTools.InformationPrompt("Activation Unsuccessful" & vbCrLf & vbCrLf & errorMessage)
                    End If
                End If
            End If
        End While
    End Sub

    Public Function DoMoveNext() As Boolean Implements IOnMoveNext.DoMoveNext
        ' The user is asked only while the task is not valid. Yes proceeds whatever the activation
        ' outcome, Cancel blocks the move, and any other result falls through to Return True.
        If Not SetupTaskStatusHelper.IsValid(task.Status) Then
            Select Case NotificationTools.ConfirmYesNoCancel("Would you like to activate LanroRex now?")
                Case Windows.Forms.DialogResult.Yes
                    TryActivation()
                    Return True
                Case System.Windows.Forms.DialogResult.No
                    Return True
                Case System.Windows.Forms.DialogResult.Cancel
                    Return False
            End Select
        End If
        Return True
    End Function

#End Region

#Region "Routines"
    Friend Sub RequestManualActivation()
        Dim strError As String = ""
        Dim requestKey As String = ""
        Dim created As Boolean
        ' Success is judged only by strError being empty, and only then is requestKey shown in the
        ' key dialog.
        created = clsActivation.RequestKey(strError, requestKey)
        If String.IsNullOrEmpty(strError) Then
            Dim frm As New TaskActivation_RequestActivationKey()
            frm.Key = requestKey
            frm.ShowDialog()
            frm.Dispose()
        Else
            NotificationTools.InformationPrompt("Activation Request Unsuccessful" & vbCrLf & vbCrLf & strError)
        End If
    End Sub

    Private Sub lnkRequestActivation_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkRequestActivation.LinkClicked
        RequestManualActivation()
    End Sub

    ''' <summary>
    ''' Activation is attempted only when the key-entry dialog returns OK. The dialog is disposed on
    ''' every path, and its ActivationKey is read before that happens.
    ''' </summary>
    Private Sub lnkConfirmActivation_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkConfirmActivation.LinkClicked
        Dim frm As New TaskActivation_EnterActivationKey()
        Dim strError As String = ""
        Dim dlgResult As Windows.Forms.DialogResult = frm.ShowDialog()
        Dim activated As Boolean
        If dlgResult = Windows.Forms.DialogResult.OK Then
            activated = clsActivation.DoActivate(strError, frm.ActivationKey)
            If activated Then
                NotificationTools.InformationPrompt("Activation Successful")
                frmSetupAssistant.GetForm().RecheckAll()
            Else
                If String.IsNullOrEmpty(strError) Then
                    NotificationTools.InformationPrompt("Activation Unsuccessful - Please Try Again Later")
                Else
                    NotificationTools.InformationPrompt("Activation Unsuccessful" & vbCrLf & vbCrLf & strError)
                End If
            End If
        End If
        frm.Dispose()
    End Sub


#End Region

#Region "Properties"

    ''' <summary>
    ''' ShowTask sets this field and DoMoveNext reads it.
    ''' </summary>
    Private task As TaskActivation

#End Region


End Class
