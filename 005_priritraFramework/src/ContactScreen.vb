''' <summary>
''' Builds the edit screen for one contact person record. The constructor hands the record, session,
''' parent screen and mode to EditScreen, and InitializeScreen adds the field controls in display
''' order, each bound to a qualified column of that record. A help note about courtesy emails is
''' added only when the contact's counterparty disallows them, and detail actions and load are left
''' as no-ops.
''' </summary>
Friend NotInheritable Class ContactScreen
    Inherits EditScreen

    Public Sub New(ByVal p_contact As ContactPerson, ByVal p_sessionContext As SessionContext, ByVal p_parentScreen As ScreenBase, ByVal p_screenMode As ScreenMode)
        MyBase.New(p_contact, p_sessionContext, p_parentScreen, p_screenMode)
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "Contact Maintenance Screen"
    End Function

    Public Overrides Sub InitializeScreen()
        Dim l_control As EditField

        ' The counterparty name is the only field created read-only, with a size of 50.
        l_control = New ContractValueCell("Counterparty Name", Record.GetQualifiedName("organisation_id"), Record, False, 50, Session, Me)
        AddField(l_control)

        AddField(New TextFieldControl("Role/Name", Record.GetQualifiedName("contact_name"), Record, True, 100, Session, Me))
        AddField(New TextFieldControl("Email Address", Record.GetQualifiedName("contact_email"), Record, True, 1000, Session, Me))
        AddField(New SafetyCheckField("Active", "", Record.GetQualifiedName("active"), Record, True, Session, Me))
        AddField(New SafetyCheckField("Allow Courtesy Emails", "", Record.GetQualifiedName("CourtesyNoteFlag"), Record, True, Session, Me))
        ' The help text is written into a hash-qualified help item of the record first, so the
        ' help control added next has a value to show. Contacts whose counterparty value is
        ' anything other than "N" get no help row.
        If Record.GetItemValue(DataNode.QualifyVirtual("co_contact", "OrgCourtesyNoteAllowed")).ToString = "N" Then
            Record.SetItemValue(DataNode.QualifyWithHash("help", "courtesynoteflag_help"), "The counterparty this contact belongs to does not allow courtesy notes. This means that this contact will not be sent courtesy emails, even if this box is checked.")
            AddField(New EditFieldHelpControl("", DataNode.QualifyWithHash("help", "courtesynoteflag_help"), Record, Session, Me))
        End If
        AddField(New EditableField("Note", Record.GetQualifiedName("contact_note"), Record, True, 0, Session, Me))
    End Sub

    Protected Overrides Sub ProcessDetailAction(ByVal request As System.Web.HttpRequest, ByVal parameterName As String, ByVal parameterValue As String, ByVal controlId As String)
    End Sub

    Protected Overrides Sub ExecuteLoad(ByVal persister As DataPersister, ByVal isFormValid As Boolean)
    End Sub
End Class
