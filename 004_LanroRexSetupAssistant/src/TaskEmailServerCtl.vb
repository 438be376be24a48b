' Lets a user enter the email server, reply-to address and optional SMTP login for a setup task,
' send a test message, and store the settings. ShowTask must run first: it keeps the task, picks
' which panel to show and fills the fields from LicenceService.ReadConfigSettings. Field and
' checkbox change events all route through UpdateVisibleButtons to keep the save button and
' credentials panel in step with the input. Saving is reached from the save button or from
' DoMoveNext, and both go through SaveSettings, which validates the input and then asks the setup
' form to recheck all tasks.
Option Explicit On
Option Strict Off
Imports System.Net.Mail
Imports System.Net

Friend Class TaskEmailServerCtl
    Implements IOnMoveNext

    ''' <summary>
    ''' Set by ShowTask; nothing else in this class reads it.
    ''' </summary>
    Private task As TaskEmailServer

    ''' <summary>
    ''' Sends a test message to the reply-to address through the email server.
    ''' </summary>
    Private Sub cmdTestMessage_Click(sender As Object, e As EventArgs) Handles cmdTestMessage.Click
        ' Checks are trimmed values, so an entry of only spaces counts as missing and the user is
        ' returned to that field.
        If String.IsNullOrEmpty(EmailServerAddress) Then
            NotificationTools.WarningPrompt("An email server address is required to send a test message")
            txtEmailServer.Focus()
            Exit Sub
        End If

        If String.IsNullOrEmpty(EmailReplyAddress) Then
            NotificationTools.WarningPrompt("An email reply address is required to send a test message")
            txtEmailReplyAddress.Focus()
            Exit Sub
        End If

        If NotificationTools.ConfirmOkCancel("A test message will now be sent to the specified reply address") = False Then Exit Sub

        Dim mailMsg As New MailMessage()
        ' The reply address is both sender and recipient, so a successful test proves the server
        ' accepts and relays mail for that address.
        mailMsg.From = New MailAddress(EmailReplyAddress)
        mailMsg.To.Add(EmailReplyAddress)
        mailMsg.Body = "This is a test message from the LanroRex Setup Assistant"
        mailMsg.Subject = "LanroRex Test Message"
        '
        Dim client As New SmtpClient(EmailServerAddress)
        If chkSmtpRequireLogin.Checked Then
            client.UseDefaultCredentials = False
            client.DeliveryMethod = SmtpDeliveryMethod.Network
            ' A blank domain selects the two-argument credential; otherwise the domain is passed
            ' as the third value.
            If String.IsNullOrEmpty(SmtpDomain) Then
                client.Credentials = New NetworkCredential(SmtpLoginId, SmtpPassword)
            Else
                client.Credentials = New NetworkCredential(SmtpLoginId, SmtpPassword, SmtpDomain)
            End If
        Else
            ' Without login the client sends no credentials (Mono has no Windows default credentials
            ' and its SmtpClient refuses UseDefaultCredentials = True).
            client.Credentials = Nothing
        End If
        '
        Try
            client.Send(mailMsg)
            NotificationTools.InformationPrompt("Message Sent")
        Catch ex As SmtpException
            If NotificationTools.ConfirmYesNoError("The Test Message Failed" & Chr(13) & Chr(10) & "Would you like to view the error message?") Then
                NotificationTools.ExceptionPrompt("Test Message Error", ex)
            End If
        Catch ex As System.Exception
            NotificationTools.ExceptionPrompt("An error occurred", ex)
        Finally
            ' Runs on success and on failure alike, so the message and the client are disposed
            ' whichever path the send takes.
            mailMsg.Dispose()
            client.Dispose()
        End Try
    End Sub

    Public Sub ShowTask(ByVal task As TaskEmailServer)
        Me.task = task
        Dim smtpRequireLogin As String

        ' An Unknown status shows the "can't set up" panel and leaves the email fields unread.
        If task.Status = SetupTaskStatus.Unknown Then
            pnlCantSetup.Visible = True
            pnlEmailSetup.Visible = False
            chkSmtpRequireLogin.Checked = False
        Else
            pnlCantSetup.Visible = False
            pnlEmailSetup.Visible = True
            ' Starts empty so the checkbox stays unchecked unless the read yields exactly "Y"; any
            ' other value, such as "N" or "", leaves login off.
            smtpRequireLogin = ""
            priritra.Framework.LicenceService.ReadConfigSettings(txtEmailServer.Text, txtEmailReplyAddress.Text, smtpRequireLogin, _
                                       txtLogin.Text, txtPassword.Text, txtDomain.Text)
            chkSmtpRequireLogin.Checked = (smtpRequireLogin = "Y")
        End If
        UpdateVisibleButtons()
        ' Runs after UpdateVisibleButtons so that, on display, the task status decides the save
        ' button rather than the reply field; any later text change calls UpdateVisibleButtons and
        ' applies the reply-field rule again.
        cmdSaveSettingsWithGraphic.Visible = Not (SetupTaskStatusHelper.IsValid(task.Status))
    End Sub

    ''' <summary>
    ''' Responds to entry/change in the email server field by updating SAVE button visibility.
    ''' </summary>
    Private Sub txtEmailServer_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEmailServer.TextChanged
        UpdateVisibleButtons()
    End Sub

    ''' <summary>
    ''' Responds to entry/change in the reply-to field by updating SAVE button visibility.
    ''' </summary>
    Private Sub txtEmailReplyAddress_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEmailReplyAddress.TextChanged
        UpdateVisibleButtons()
    End Sub

    Private Sub UpdateVisibleButtons()
        ' Uses the trimmed reply address, so "  " gives length 0 and hides the save button. The
        ' credentials panel is shown only while login is required.
        cmdSaveSettingsWithGraphic.Visible = (Me.EmailReplyAddress.Length > 0)
        pnlSmtpCredentials.Visible = chkSmtpRequireLogin.Checked
    End Sub

    Private ReadOnly Property EmailReplyAddress() As String
        Get
            Return txtEmailReplyAddress.Text.Trim
        End Get
    End Property


    Private ReadOnly Property EmailServerAddress() As String
        Get
            Return txtEmailServer.Text.Trim
        End Get
    End Property


    Private ReadOnly Property SmtpLoginId() As String
        Get
            Return txtLogin.Text.Trim
        End Get
    End Property

    Private ReadOnly Property SmtpPassword() As String
        Get
            Return txtPassword.Text.Trim
        End Get
    End Property

    Private ReadOnly Property SmtpDomain() As String
        Get
            Return txtDomain.Text.Trim
        End Get
    End Property

    ''' <summary>
    ''' Respond to SAVE button click by saving settings, then updating the task list.
    ''' </summary>
    Private Sub cmdSaveSettingsWithGraphic_Click(sender As Object, e As EventArgs) Handles cmdSaveSettingsWithGraphic.Click
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Attempts to save settings. If succeeds then returns true; otherwise, returns false. If 
    ''' unsuccesful then this method will display a warning message or error message before 
    ''' returning.
    ''' </summary>
    Private Function SaveSettings() As Boolean
        If String.IsNullOrEmpty(EmailServerAddress) Then
            NotificationTools.WarningPrompt("An email server address is required")
            txtEmailServer.Focus()
            Return False
        End If
        '
        If String.IsNullOrEmpty(EmailReplyAddress) Then
            NotificationTools.WarningPrompt("An email reply address is required")
            txtEmailReplyAddress.Focus()
            Return False
        End If
        If chkSmtpRequireLogin.Checked = True And String.IsNullOrEmpty(SmtpLoginId) Then
            NotificationTools.WarningPrompt("A login is required for the SMTP server")
            txtLogin.Focus()
            Return False
        End If
        If chkSmtpRequireLogin.Checked = True And String.IsNullOrEmpty(SmtpPassword) Then
            NotificationTools.WarningPrompt("A password is required for the SMTP server")
            txtPassword.Focus()
            Return False
        End If
        '
        Dim smtpRequireLogin As String
        Dim errtext As String = Nothing

        ' Stored as "Y" or "N", matching the "Y" test that ShowTask applies when reading settings
        ' back.
        smtpRequireLogin = "N"
        If chkSmtpRequireLogin.Checked Then smtpRequireLogin = "Y"

        ' errtext starts as Nothing, and an empty or null value afterward is taken as success.
        priritra.Framework.LicenceService.ReadSmtpSettings(txtEmailServer.Text, txtEmailReplyAddress.Text, smtpRequireLogin, _
                                   SmtpLoginId, SmtpPassword, SmtpDomain, errtext)
        If String.IsNullOrEmpty(errtext) Then
            ' On success, every task is rechecked so the task list reflects the new settings
            ' before True is returned.
            frmSetupAssistant.GetForm().RecheckAll()
        Else
            NotificationTools.WarningPrompt(errtext)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Display information about why an email server address is important.
    ''' </summary>
    Private Sub linkWhatIsTheEmailServerAddress_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkWhatIsTheEmailServerAddress.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation/what-is-an-email-server-address.aspx")
    End Sub

    ''' <summary>
    ''' Display information about why an reply address is important.
    ''' </summary>
    Private Sub lblWhatIsTheEmailReplyAddress_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblWhatIsTheEmailReplyAddress.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation/what-is-the-email-reply-address.aspx")
    End Sub

    Private Sub TaskEmailServerCtl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Sets a fixed control height each time the control loads.
        Me.Height = 230
    End Sub

    ''' <summary>
    ''' Toggling login shows or hides the credentials panel at once through UpdateVisibleButtons.
    ''' </summary>
    Private Sub chkSmtpRequireLogin_CheckedChanged(sender As Object, e As EventArgs) Handles chkSmtpRequireLogin.CheckedChanged
        UpdateVisibleButtons()
    End Sub

    Private Sub txtLogin_TextChanged(sender As Object, e As EventArgs) Handles txtLogin.TextChanged
        UpdateVisibleButtons()
    End Sub

    Private Sub txtPassword_TextChanged(sender As Object, e As EventArgs) Handles txtPassword.TextChanged
        UpdateVisibleButtons()
    End Sub

    Private Sub txtDomain_TextChanged(sender As Object, e As EventArgs) Handles txtDomain.TextChanged
        UpdateVisibleButtons()
    End Sub

    Private Sub lblWhatIsSmtpCredentials_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblWhatIsSmtpCredentials.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation/what-is-the-smtp-server-login-requirement.aspx")
    End Sub

    ''' <summary>
    ''' Returns SaveSettings' result, so any validation failure or errtext from the save is returned
    ''' to the caller as False, after its warning has been shown.
    ''' </summary>
    Public Function DoMoveNext() As Boolean Implements IOnMoveNext.DoMoveNext
        Return SaveSettings()
    End Function
End Class
