' Edits the workflow preferences record in three sections: reminder emails, SMTP server and system
' email. The SMTP login ID, password and domain fields can be edited only while the "requires
' login" checkbox value is "Y". This is worked out when the screen is built and again on every
' auto postback. A "testemail" extra action sends a message from the reminder from-address to
' itself with the configured SMTP settings and reports the result in Messages. The page has no
' toolbar and no delete.
Imports System.Web
Imports System.Net.Mail

Friend NotInheritable Class PreferencesPage
    Inherits EditScreen


    Public Sub New(ByVal objRecord As DataNode, ByVal objParentPB As ScreenBase, ByVal objContext As SessionContext)
        MyBase.New(objRecord, objContext, objParentPB, ScreenMode.Edit)
        ShowToolbar = False
        ' Stores the help text in the record so the EditFieldHelpControl in the system section can
        ' show it.
        Record.SetItemValue(DataNode.QualifyWithHash("help", "user_email_help"), "Multiple email addresses may be specified, for the system email address, by putting a comma in between each email address")
    End Sub

    ''' <summary>
    ''' These controls are kept as fields so SetSMTPLoginVisibility can reach them after
    ''' InitializeScreen. They must be assigned before that method first runs.
    ''' </summary>
    Private mobjSmtpLoginRequired As SafetyCheckField
    Private mobjSMTPLoginUser As TextFieldControl
    Private mobjSMTPLoginPW As TextFieldControl
    Private mobjSMTPLoginDomain As TextFieldControl
    Private mobjFieldCollection As FieldCollection

    Public Overrides Sub InitializeScreen()
        Dim objReminderSection As FieldCollection = AddSection("Reminder Emails", "Configure the reminder acknowledgement URL and reminder email-from address")
        Dim objSmtpSection As FieldCollection = AddSection("SMTP Server", "Configure the SMTP Server and authentication details, if required")
        Dim objSystemSection As FieldCollection = AddSection("System Email", "Specify the system administrator's email address and which emails they should receive")

        objReminderSection.AddItem(New TextFieldControl("Reminder Acknowledgement URL", DataNode.QualifyWithHash("wf_prefs", "ack_url"), Record, True, 100, Session, Me))
        objReminderSection.AddItem(New TextFieldControl("Reminder Email From Address", DataNode.QualifyWithHash("wf_prefs", "email_from_addr"), Record, True, 100, Session, Me))

        objSmtpSection.AddItem(New TextFieldControl("Email (SMTP) Server Name", DataNode.QualifyWithHash("wf_prefs", "smtp_server"), Record, True, 100, Session, Me))
        mobjSmtpLoginRequired = New SafetyCheckField("", "SMTP Server Requires Login", DataNode.QualifyWithHash("wf_prefs", "smtp_login_required"), Record, True, Session, Me)
        ' A change to this checkbox posts back, and OnAutoPostBack then recomputes which login
        ' fields can be edited.
        mobjSmtpLoginRequired.AutoPostBack = True
        objSmtpSection.AddItem(mobjSmtpLoginRequired)
        mobjSMTPLoginUser = New TextFieldControl("Login ID", DataNode.QualifyWithHash("wf_prefs", "smtp_login_userid"), Record, True, 100, Session, Me)
        objSmtpSection.AddItem(mobjSMTPLoginUser)
        ' The password field allows 200 characters and is shown as a password input.
        mobjSMTPLoginPW = New TextFieldControl("Password", DataNode.QualifyWithHash("wf_prefs", "smtp_login_password"), Record, True, 200, Session, Me)
        mobjSMTPLoginPW.IsPassword = True
        objSmtpSection.AddItem(mobjSMTPLoginPW)
        mobjSMTPLoginDomain = New TextFieldControl("Domain (optional)", DataNode.QualifyWithHash("wf_prefs", "smtp_login_domain"), Record, True, 100, Session, Me)
        objSmtpSection.AddItem(mobjSMTPLoginDomain)


        ' Called only after all three login controls exist; an earlier call would find the fields
        ' still unset.
        SetSMTPLoginVisibility()

        ' The length of 500 leaves room for several comma-separated addresses, as the help text
        ' describes.
        objSystemSection.AddItem(New TextFieldControl("System Email Address", DataNode.QualifyWithHash("wf_prefs", "system_email"), Record, True, 500, Session, Me))
        objSystemSection.AddItem(New EditFieldHelpControl("", DataNode.QualifyWithHash("help", "user_email_help"), Record, Session, Me))
        objSystemSection.AddItem(New SafetyCheckField("", "Send email after processing with no errors", DataNode.QualifyWithHash("wf_prefs", "email_onsuccess"), Record, True, Session, Me))
        objSystemSection.AddItem(New SafetyCheckField("", "Send email after processing with errors", DataNode.QualifyWithHash("wf_prefs", "email_onerror"), Record, True, Session, Me))

    End Sub

    Protected Overrides Sub ProcessDetailAction(ByVal objRequest As HttpRequest, ByVal strFuncParam As String, ByVal strFieldName As String, ByVal strTextInput As String)
        Select Case strFuncParam

            Case "testemail"
                ' Loads the request's field values before the SMTP settings and from-address are
                ' read from Record.
                LoadFieldValues(objRequest)

                Dim strFromEmail As String = Record.GetText("email_from_addr")

                ' The client takes its host from smtp_server. The rest of the configuration is
                ' done by WorkflowPreferences.ConfigureSmtpClient with this record.
                Using objMailClient As New SmtpClient(Record.GetText("smtp_server"))
                    WorkflowPreferences.ConfigureSmtpClient(Record, objMailClient)

                    ' Starts a fresh message collection, so only this test's outcome is shown.
                    Messages = New ItemCollection()
                    ResetMessages = True
                    Try
                        ' Sender and recipient are both email_from_addr. A missing or malformed
                        ' address makes the MailMessage constructor throw inside the Try, so it is
                        ' reported like a send failure.
                        Using objMailMessage As New MailMessage(strFromEmail, strFromEmail, Session.Policy.GetSourceTag() & " Test Email", "This is a test email sent from " & Session.Policy.GetSourceTag())
                            objMailClient.Send(objMailMessage)
                        End Using
                        Messages.AddCreateAction("Email sent successfully to " & strFromEmail)
                    Catch objEx As Exception
                        ' The report includes the full exception text, stack trace included.
                        Messages.AddCreateAction("Test email failed." & vbCrLf & "ERROR MESSAGE: " & objEx.ToString())
                    End Try
                End Using


        End Select
    End Sub
    Public Overrides Function GetScreenTitle() As String
        Return "Edit Workflow Preferences"
    End Function

    Public Overrides Function IsDeleteAllowed() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Any auto postback on this screen recomputes the login field state.
    ''' </summary>
    Protected Overrides Sub OnAutoPostBack(ByVal objRequest As HttpRequest, ByVal strFieldName As String, ByVal strFuncParam As String, ByVal strTextInput As String)
        SetSMTPLoginVisibility()
    End Sub
    Private Sub SetSMTPLoginVisibility()
        ' Turn u/id and pw fields on or off depending on whether smtp login is required
        Dim strSMTPLoginRequired As String = Record.GetText("smtp_login_required")
        ' Only the exact value "Y" enables the fields; values such as "y" or "N" leave them
        ' read-only.
        Dim blnShowLogin As Boolean = (strSMTPLoginRequired = "Y")

        mobjSMTPLoginUser.IsEditable = blnShowLogin
        mobjSMTPLoginPW.IsEditable = blnShowLogin
        mobjSMTPLoginDomain.IsEditable = blnShowLogin

    End Sub
    Protected Overrides Function GetExtraActions() As WebAppActionList
        Dim objMenu As New WebAppActionList
        ' The action name "testemail" must match the Case in ProcessDetailAction, or the menu item
        ' does nothing.
        objMenu.Add("Send Test Email", "Send a test email to the EMAIL FROM address using the specified SMTP settings", "testemail", "")
        Return objMenu
    End Function

End Class
