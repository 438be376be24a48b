''' <summary>
''' A dialog screen that collects a contact's name, email address and note, then files the new
''' contact on the contract it was opened from. The constructor keeps the contract and role id
''' before binding the record. InitializeScreen builds the three input fields. When the dialog
''' returns, OnReturned copies the entered values into a new entry in the contract's list of new
''' counterparty contacts. It then points the chosen role at that entry, so the contract and role id
''' must stay valid until the dialog closes.
''' </summary>
Friend NotInheritable Class AddContactRecord
    Inherits NamedFormBase

    Private _contract As DataNode
    Private _roleId As Integer

    Public Sub New(ByVal pContract As DataNode, ByVal pRoleId As Integer, ByRef pRecord As DataNode, ByVal pSession As SessionContext, ByVal pParentScreen As ScreenBase)
        MyBase.New("Add New Contact", "ADDCONTACT", pRecord, pSession, pParentScreen, ScreenMode.CreateNew)

        Me._contract = pContract
        Me._roleId = pRoleId
        ' The contract and role id are stored first, so they are already set by the time the bound
        ' record is used.
        BindRecord(pRecord)
    End Sub


    Public Overrides Sub InitializeScreen()
        Dim auxName = "Role/Name"
        Dim auxNameVal = Record.GetQualifiedName("contact_name")
        AddField(New TextFieldControl(auxName, auxNameVal, Record, True, 100, Session, Me))
        AddField(New TextFieldControl("Email Address", Record.GetQualifiedName("contact_email"), Record, True, 1000, Session, Me))
        AddField(New EditableField("Note", Record.GetQualifiedName("contact_note"), Record, True, 0, Session, Me))
    End Sub

    Public Overrides Sub OnReturned()
        ' The state is reset to Page before the contact is built, so the screen leaves dialog mode
        ' even if a later step finds no matching role.
        Definition.State = RecordState.Page
        Dim newContacts As EntityList
        ' The list is created only once and stored back on the contract. Each later return from
        ' this dialog then appends to the same list rather than replacing it.
        If _contract.HasValue(DataNode.QualifyVirtual("cm_contract", "new_counterparty_contacts")) Then
            newContacts = CType(_contract.GetItemValue(DataNode.QualifyVirtual("cm_contract", "new_counterparty_contacts")), EntityList)
        Else
            newContacts = New ContactTable(_contract.Owner, EntityList.QualifyListName("new_counterparty_contacts"))
            _contract.SetItemValue(DataNode.QualifyVirtual("cm_contract", "new_counterparty_contacts"), newContacts)
        End If

        ' Keys count downward from -1: an empty list gives -1, and a list that already holds two
        ' new contacts gives -3.
        Dim newcode As Integer = 0 - (newContacts.Count + 1)
        ' The entry is fetched straight after by the same string form of the key, so both calls
        ' must format the number identically.
        newContacts.RestoreKey(newcode.ToString)
        Dim contactDetails = newContacts.GetByKey(newcode.ToString).GetRecord()

        contactDetails.SetValue("contact_name", Record.GetRawValue("contact_name"))
        contactDetails.SetValue("contact_email", Record.GetRawValue("contact_email"))

        contactDetails.SetValue("active", "Y")

        ' Adding CourtesyNoteFlag - always default to Y
        contactDetails.SetValue("CourtesyNoteFlag", "Y")

        ' The note is copied only when the record holds a value for it. Otherwise the new contact
        ' is left without a note.
        If Record.HasNamedValue("contact_note") Then
            contactDetails.SetValue("contact_note", Record.GetRawValue("contact_note"))
        End If

        Dim aRoleCol As EntityList = _contract.GetItemValue(EntityList.QualifyListName("ContractRoles"))

        ' If the role id is not among the contract's roles, the contact is still added, but no
        ' role refers to it.
        If aRoleCol.ContainsKey(_roleId.ToString) Then
            Dim aRole As DataNode = aRoleCol.GetByKey(_roleId.ToString).GetRecord()
            aRole.SetValue("role_ns", DataNode.QualifyWithHash("co_contact", "contact_id"))
            aRole.SetValue("role_ref", newcode)
        End If

    End Sub

    Public Overrides Sub OnCancelled()
        ' Closes the dialog when it is cancelled.
        Me.Definition.State = RecordState.Close
    End Sub

End Class
