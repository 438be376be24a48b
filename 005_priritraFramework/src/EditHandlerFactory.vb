Option Strict Off

Imports System.Web

#Region "Edit handler factory for custom screens"

''' <summary>
''' Chooses and builds the screen for an edit request by matching the requested object-type
''' identifier against a fixed set of namespace strings. ProcessRequest constructs the matching
''' screen, usually from the parent screen and the session, optionally attaches it to the root, then
''' hands it to the session through SetTemplate. The wizard branch differs: it builds its page and
''' may attach it, but it leaves the template unchanged. The constructor passes "edit" to the
''' RequestHandler base constructor.
''' </summary>
Friend NotInheritable Class EditHandlerFactory
    Inherits RequestHandler

    Public Sub New()
        MyBase.New("edit")
    End Sub

    ''' <summary>
    ''' Strings are compared with the = operator, so under the default binary comparison the match
    ''' is case-sensitive and whole-string. An identifier that differs only in case or by a trailing
    ''' character matches no branch, and the method returns without changing anything.
    ''' </summary>
    Public Overrides Sub ProcessRequest(ByVal r As HttpRequest, ByVal pAction As String, ByVal pObjectType As String, ByVal pKey As String, ByVal pSession As SessionContext, ByVal pParent As ScreenBase, ByVal pAttach As Boolean)
        ' Stays Nothing for unknown types and for the wizard branch. In that case no template is
        ' set.
        Dim screen As ScreenBase = Nothing
        Dim definition As ObjectDefinition
        Dim wizard As ScreenBase
        Dim objectType As String = pObjectType

        ' Exact string matches are tested in order, and the first match wins.
        If objectType = "http://www.priritra.com/ns/contractmanager/today" Then
            ' TodayContractsPanel is the only screen built without pParent. It takes the session's
            ' Options instead.
            screen = New TodayContractsPanel(pSession, pSession.Options)
        ElseIf objectType = "http://www.priritra.com/ns/security/sec_group" Then
            screen = New SecurityGroupScreen(pParent, pSession, GroupMaintenanceScreen.GroupType.SecurityGroup)
        ElseIf objectType = "http://www.priritra.com/ns/security/sec_bus_unit" Then
            screen = New SecurityGroupScreen(pParent, pSession, GroupMaintenanceScreen.GroupType.BusinessUnit)
        ElseIf objectType = "http://www.priritra.com/ns/security/sec_user" Then
            screen = New UserSelectionScreen(pParent, pSession)
        ElseIf objectType = "http://www.priritra.com/ns/contractmanager/cm_contract" Then
            screen = New ContractSearchPage(pParent, pSession)
        ElseIf objectType = "http://www.priritra.com/ns/contractmanager/cm_contract_type" Then
            screen = New ContractTypeScreen2(pParent, pSession)
        ElseIf objectType = "http://www.priritra.com/ns/contractmanager/cm_role_type" Then
            screen = New RoleTypeListScreen(pParent, pSession)
        ElseIf objectType = "http://www.priritra.com/ns/contractmanager/cm_role_type#order" Then
            ' The "#order" form is its own branch, separate from the plain cm_role_type
            ' identifier. It builds a definition for cm_role_type on the session's current
            ' connection and marks it Existing before RoleListPage receives it in Edit mode.
            definition = New ObjectDefinition(pSession.GetCurrentConnection(), "cm_role_type")
            definition.State = RecordState.Existing
            screen = New RoleListPage(definition, pSession, pParent, ScreenMode.Edit)
        ElseIf objectType = "http://www.priritra.com/ns/contractmanager/cm_text_type" Then
            screen = New UserDefinedFieldScreen(pParent, pSession)
        ElseIf objectType = "http://www.priritra.com/ns/workflowmanager/wf_sched_type" Then
            screen = New ScheduleTypeSelectionScreen(pParent, pSession)
        ElseIf objectType = "http://www.priritra.com/ns/contractmanager/cm_status_type" Then
            screen = New ContractStatusTypeScreen(pParent, pSession)
        ElseIf objectType = "http://www.priritra.com/ns/contractmanager/wizards/ContractEntry/Run" Then
            ' The wizard is kept in its own variable, so when pAttach is True it is attached to
            ' the root, but it never reaches SetTemplate.
            wizard = New ContractEditPage(pSession, pParent)
            If pAttach Then
                wizard.AttachToRoot()
            End If
        ElseIf objectType = "http://www.priritra.com/ns/workflowmanager/wf_process" Then
            screen = New WorkflowProcessingScreen(pParent, pSession)
        ElseIf objectType = "http://www.priritra.com/ns/workflowmanager/wf_prefs" Then
            ' WorkflowPreferences is built on the current connection with True as its second
            ' argument. The screen receives that preferences object ahead of pParent and pSession,
            ' unlike the other constructors.
            screen = New PreferencesPage(New WorkflowPreferences(pSession.GetCurrentConnection(), True), pParent, pSession)
        ElseIf objectType = "http://www.priritra.com/ns/applicationmanager/uals" Then
            screen = New UserLicenceScreen(pParent, pSession)
        ElseIf objectType = "http://www.priritra.com/ns/contacts/co_organisation" Then
            screen = New OrganisationListPage(pParent, pSession)
        ElseIf objectType = "http://www.priritra.com/ns/contacts/co_contact" Then
            screen = New ContactsPage(pParent, pSession)
        ElseIf objectType = "http://www.priritra.com/ns/contractmanager/about" Then
            screen = New AboutPanel(pParent, pSession)
        ElseIf objectType = "http://www.priritra.com/ns/contractmanager/userguide" Then
            screen = New HelpOptionsPanel(pParent, pSession)
        End If

        If screen IsNot Nothing Then
            ' Attachment happens before SetTemplate, and only when requested.
            If pAttach Then
                screen.AttachToRoot()
            End If
            pSession.SetTemplate(screen)
        End If
    End Sub

End Class

#End Region
