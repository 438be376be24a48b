''' <summary>
''' For each business unit in the edited user's EditingUserBusinessUnits, adds a checklist of
''' security groups bound to a list named after the unit's key. That list is reused if the record
''' already holds it; otherwise it is created for the unit's sec_group_id and attached to the
''' record. The groups offered are the cached administrators groups when a security lock control is
''' visible for the unit, and otherwise the session's groups for that unit. With no business units,
''' one inactive message field is added instead. HasUserLicenceLimit returns False.
''' </summary>
Friend NotInheritable Class SecurityGroupSelectionPage
    Inherits NamedFormBase

    Protected AdministratorsGroup As SecurityGroup

    Public Sub New(ByVal title As String, ByVal key As String, ByVal dataRecord As DataNode, ByVal context As SessionContext, ByVal owner As EditScreen)
        MyBase.New(title, key, dataRecord, context, owner)
    End Sub

    Public Overrides Sub InitializeScreen()
        Dim businessUnits As EntityList = CType(Record.FindItem(EntityList.QualifyListName("EditingUserBusinessUnits"), False).GetValue(), EntityList)

        For Each businessUnit As DataFieldBase In businessUnits
            Dim unitGroups As EntityList
            Dim listName As String = EntityList.QualifyListName("UserBusinessUnitGroups" & businessUnit.GetKeyValue())
            Dim availableGroups As SecurityGroup
            Dim groupField As CheckListField

            If Record.Contains(listName) Then
                unitGroups = CType(Record.FindItem(listName, False).GetValue(), EntityList)
            Else
                Dim userGroups As UserGroup2 = New UserGroup2(Record.Owner, listName)
                userGroups.SetBusUnitId(CInt(businessUnit.GetRecord().GetRawValue("sec_group_id")))
                unitGroups = userGroups
                Record.AddChild(New XmlBackedProperty(listName, unitGroups))
            End If

            If Session.Options.controlVisible("http://www.priritra.com/ns/locks/security/grantany", "", businessUnit.GetRecord().GetBusUnitId()) Then
                availableGroups = GetAdministratorsGroup()
            Else
                availableGroups = Session.Options.GetUserGroups(businessUnit.GetRecord().GetBusUnitId())
            End If

            groupField = New CheckListField(businessUnit.GetRecord().GetDecodedString("sec_group_id"), listName, Record, True, availableGroups, Session, Me)
            groupField.EmptyText = "No available groups in this business unit"
            AddField(groupField)
        Next

        If businessUnits.Count = 0 Then
            Dim definition As ObjectDefinition = New ObjectDefinition(Session.GetCurrentConnection(), "dummy")
            definition.SetValue("message", "No security groups are available because no business units are selected for this user")
            Dim messageField As TextFieldControl = New TextFieldControl("", definition.GetQualifiedName("message"), definition, False, 0, Session, Me)
            messageField.SetActive(False)
            AddField(messageField)
        End If
    End Sub

    Private Function GetAdministratorsGroup() As SecurityGroup
        If AdministratorsGroup Is Nothing Then
            AdministratorsGroup = New SecurityGroup(Session.GetCurrentConnection(), EntityList.QualifyListName("AdministratorsGroups"), CType(Session.Options.GetBusinessUnits(), EntityList), CType(2, SecurityGroup.GroupScope))
            AdministratorsGroup.FilterNonBusUnitOnly()
            AdministratorsGroup.Load()
        End If
        Dim result As SecurityGroup = AdministratorsGroup
        Return result
    End Function

    Protected Overrides Function HasUserLicenceLimit() As Boolean
        Dim result As Boolean = False
        Return result
    End Function
End Class
