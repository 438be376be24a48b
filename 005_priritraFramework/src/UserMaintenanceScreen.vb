' Maintains a sec_user record and, around it, the user's business units, group memberships and
' application licence. The constructor builds one group list per business unit from the definition
' and sets the licence checkbox value to Y or N. It also defaults the login when needed and then
' processes the record's flags. InitializeScreen adds the edit fields. In the enterprise edition
' these include an administering-unit selector, an accessible-units checklist and a group
' privileges link. Otherwise they include a single checklist of groups for bus unit 3. ExecuteLoad
' hands everything to the persister in order: function keys, editing units, each unit's group
' list, the lists of removed units, then licence rows. After a save or delete the session options
' are reloaded. GroupPrivilegesScreen and AppLogTable are small helpers: the first is the
' privileges link, the second a log list that can filter on one process.
Imports System.Web
Imports System.Data.OleDb

Friend NotInheritable Class UserMaintenanceScreen
    Inherits EditScreen

    Protected ScreenLayout As LockCollection
    Protected _restrictedUnits As BusUnitList
    Protected _groupSubscreen As SecurityGroupSelectionPage
    Protected _editingUnits As BusinessUnitCollection
    Protected _userLicence As UserAccessTable

    Public Sub New(ByVal pobjDefinition As UserRecord2, ByVal pobjSession As SessionContext, ByVal pobjParent As ScreenBase, ByVal pintMode As ScreenMode)
        MyBase.New(pobjDefinition, pobjSession, pobjParent, pintMode)

        Dim lobjExistingUsers As SecUserList
        Dim lobjGroup As SecurityGroupRecord
        Dim lobjGroupEntry As PlainRecord
        Dim lstrListName As String
        Dim lobjUserGroup As UserGroup
        Dim lobjUserGroupEntry As UserGroup3
        Dim lobjGroupList As UserGroup2
        Dim lstrAppId As String
        Dim lobjAccessList As AppUserAccessCollection

        ' Prepare the user business unit group lists.
        For Each lobjGroupEntry In pobjDefinition.GetBusinessUnits()
            lobjGroup = CType(lobjGroupEntry.GetRecord(), SecurityGroupRecord)
            ' One list per security group, named by its bus unit id; an id of 12 gives
            ' UserBusinessUnitGroups12. ExecuteLoad looks these lists up by the same bus unit id.
            lstrListName = EntityList.QualifyListName("UserBusinessUnitGroups" & CStr(lobjGroup.GetBusUnitId()))
            lobjGroupList = New UserGroup2(pobjDefinition.Owner, lstrListName)
            lobjGroupList.SetBusUnitId(lobjGroup.GetBusUnitId())
            Record.AddChild(New XmlBackedProperty(lstrListName, CType(lobjGroupList, EntityList)))

            ' Each group goes into the list whose bus unit id matches its own. A group whose unit
            ' is not among the definition's business units lands in no list.
            For Each lobjUserGroupEntry In pobjDefinition.GetGroups()
                lobjUserGroup = CType(lobjUserGroupEntry.GetRecord(), UserGroup)
                If lobjUserGroup.GetBusUnitId() = lobjGroup.GetBusUnitId() Then
                    lobjGroupList.AddEntity(CType(lobjUserGroupEntry, DataFieldBase))
                End If
            Next
        Next

        ' If user access licences are in use, find out whether the user holds one for this application.
        If Session.Policy.IsNotEnterpriseEdition() Then
            ' A new user has no stored licence, so the checkbox starts at N and ExecuteLoad will
            ' create a licence only if it is ticked.
            If Mode = ScreenMode.CreateNew Then
                _userLicence = Nothing
                Record.SetItemValue(DataNode.QualifyWithHash("dummy", "ual"), "N")
            Else
                lobjAccessList = New AppUserAccessCollection(Session.GetCurrentConnection(), EntityList.QualifyListName("UALS"), CType(Definition, UserRecord2))
                lobjAccessList.Load()
                lstrAppId = Session.Policy.GetRawValue("app_id").ToString()
                ' Access rows are keyed by application id. Keeping the matching row in
                ' _userLicence lets ExecuteLoad act on it if the box is later cleared.
                If lobjAccessList.ContainsKey(lstrAppId) Then
                    _userLicence = CType(lobjAccessList.GetByKey(lstrAppId).GetRecord(), UserAccessTable)
                    Record.SetItemValue(DataNode.QualifyWithHash("dummy", "ual"), "Y")
                Else
                    _userLicence = Nothing
                    Record.SetItemValue(DataNode.QualifyWithHash("dummy", "ual"), "N")
                End If
            End If
        End If

        ' Built with the session caption and the LoginId key type.
        lobjExistingUsers = New SecUserList(pobjDefinition.Owner, EntityList.QualifyListName("ExistingUserList"), SecUserList.SecUserKeyType.LoginId, Session.Caption)
        lobjExistingUsers.Load()
        ' Only when the list loads empty and the record has no login value does the login default
        ' to the session caption.
        If lobjExistingUsers.Count = 0 And Not Record.HasNamedValue("login") Then
            Record.SetValue("login", Session.Caption)
        End If
        ' Runs after the group lists, licence flag and login default are in place.
        Record.ProcessFlags()
        ' Stored in the record so the EditFieldHelpControl bound to help#user_email_help can show
        ' it under the email field.
        Record.SetItemValue(DataNode.QualifyWithHash("help", "user_email_help"), "Multiple email addresses may be specified by putting a comma in between each email address")
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Return "User Maintenance Screen"
    End Function

    Public Overrides Sub InitializeScreen()
        Dim lobjEmail As TextFieldControl
        Dim lobjAccessibleUnits As BusUnitList
        Dim lstrLockPath As String
        Dim lobjUnit As SecurityGroupRecord
        Dim lobjUnitEntry As PlainRecord
        Dim lobjAllUnits As BusinessUnitCollection
        Dim lobjGroupList As EntityList
        Dim lstrGroupListName As String
        Dim lobjSecurityGroups As SecurityGroup
        Dim lobjPrivileges As CheckListField
        Dim lobjUserGroups As UserGroup2

        Me.AddField(New TextFieldControl("User Login", DataNode.QualifyWithHash("sec_user", "login"), Me.Record, True, 50, Me.Session, Me))
        Me.AddField(New TextFieldControl("Surname", DataNode.QualifyWithHash("sec_user", "surname"), Me.Record, True, 30, Me.Session, Me))
        Me.AddField(New TextFieldControl("First Names", DataNode.QualifyWithHash("sec_user", "firstnames"), Me.Record, True, 30, Session, Me))

        lobjEmail = New TextFieldControl("Email Address", DataNode.QualifyWithHash("sec_user", "user_email"), Record, True, 1000, Session, Me)
        lobjEmail.SplitValues = True
        AddField(lobjEmail)
        AddField(New EditFieldHelpControl("", DataNode.QualifyWithHash("help", "user_email_help"), Record, Session, Me))

        ' Codes and labels pair by position: H shows as Html and T as Text.
        Me.AddField(New SelectionField("Email Format", DataNode.QualifyWithHash("sec_user", "email_format"), CType(Record, DataNode), True, New String() {"H", "T"}, New String() {"Html", "Text"}, Session, CType(Me, ScreenBase)))
        AddField(New SafetyCheckField("Active", "", DataNode.QualifyWithHash("sec_user", "active"), Record, True, Session, Me))
        If Session.Policy.IsNotEnterpriseEdition() Then
            ' Bound to dummy#ual, the Y/N value set in the constructor and read back by
            ' ExecuteLoad.
            AddField(New SafetyCheckField("User Access Licence", Session.Policy.GetSourceTag(), DataNode.QualifyWithHash("dummy", "ual"), Record, True, Session, Me))
        End If

        ' If DefaultMode is none of the three cases, the path stays "" and GetValidLists receives
        ' an empty lock path.
        lstrLockPath = ""
        Select Case DefaultMode
            Case ScreenMode.CreateNew
                lstrLockPath = Definition.GetNamespacedName() & "/locks/Add"
            Case ScreenMode.DisplayOnly
                lstrLockPath = Definition.GetNamespacedName() & "/locks/View"
            Case ScreenMode.Edit
                lstrLockPath = Definition.GetNamespacedName() & "/locks/Edit"
        End Select

        lobjAccessibleUnits = New BusUnitList(Session.GetCurrentConnection(), EntityList.QualifyListName("RestrictedBusUnitList"), Session.Options.GetValidLists(lstrLockPath, ""), SecurityGroup.GroupScope.All)
        lobjAccessibleUnits.AddLimitingExpression(Session.Options, True)
        lobjAccessibleUnits.Load()

        ' Prepare the business units the administering user may assign.
        If _editingUnits Is Nothing Then
            lobjAllUnits = New BusinessUnitCollection(Record.Owner, EntityList.QualifyListName("EditingUserBusinessUnits"), CType(Definition, UserRecord2))
            lobjAllUnits.SetSecurityOptions(Session.Options)
            lobjAllUnits.RestrictTo(lobjAccessibleUnits)
            lobjAllUnits.Load()

            _editingUnits = New BusinessUnitCollection(Session.GetCurrentConnection(), EntityList.QualifyListName("EditingUserBusinessUnits"))
            For Each lobjUnitEntry In lobjAllUnits
                lobjUnit = CType(lobjUnitEntry.GetRecord(), SecurityGroupRecord)
                ' A unit is kept only when the options show the sec_user edit lock for that unit's
                ' bus unit id.
                If Session.Options.controlVisible(DataNode.QualifyName("sec_user") & "/locks/Edit", "", lobjUnit.GetBusUnitId()) Then
                    CType(_editingUnits, UserGroup2).AddEntity(CType(lobjUnitEntry, DataFieldBase))
                End If
            Next

            ' Replaces the record's EditingUserBusinessUnits item with the filtered collection,
            ' which ExecuteLoad later reads and saves.
            Record.SetItemValue(EntityList.QualifyListName("EditingUserBusinessUnits"), _editingUnits)
        End If

        If Session.Policy.IsEnterpriseEdition() Then
            ' Built like the accessible-units list but without the default group; it supplies the
            ' choices for Administered Within.
            _restrictedUnits = New BusUnitList(Session.GetCurrentConnection(), EntityList.QualifyListName("RestrictedBusUnitList"), Session.Options.GetValidLists(lstrLockPath, ""), SecurityGroup.GroupScope.All)
            _restrictedUnits.AddLimitingExpression(Session.Options, True)
            _restrictedUnits.ExcludeDefaultGroup()
            _restrictedUnits.Load()

            AddField(New SelectionField("Administered Within", DataNode.QualifyWithHash("sec_user", "bus_unit_id"), CType(Record, DataNode), True, CType(_restrictedUnits, EntityList), Session, CType(Me, ScreenBase)))
            ' The ticks edit EditingUserBusinessUnits, and the offered choices are the accessible
            ' units loaded above.
            AddField(New CheckListField("Accessible Business Units", EntityList.QualifyListName("EditingUserBusinessUnits"), Record, True, lobjAccessibleUnits, Session, Me))

            _groupSubscreen = New SecurityGroupSelectionPage("Select Group Membership For User", "grpsubscreen", Record, Session, Me)
            AddField(New GroupPrivilegesScreen(Record, _groupSubscreen, Session, Me))
        Else
            ' Outside the enterprise edition only bus unit 3 is used, so the list is
            ' UserBusinessUnitGroups3. It reuses the list the constructor built and creates an
            ' empty one if none exists.
            lstrGroupListName = EntityList.QualifyListName("UserBusinessUnitGroups" & CStr(3))
            If Record.Contains(lstrGroupListName) Then
                lobjGroupList = CType(Record.FindItem(lstrGroupListName, False).GetValue(), EntityList)
            Else
                lobjUserGroups = New UserGroup2(Record.Owner, lstrGroupListName)
                lobjUserGroups.SetBusUnitId(3)
                lobjGroupList = lobjUserGroups
                Record.AddChild(New XmlBackedProperty(lstrGroupListName, lobjGroupList))
            End If

            lobjSecurityGroups = New SecurityGroup(Session.GetCurrentConnection(), EntityList.QualifyListName("SecurityGroups"))
            lobjSecurityGroups.FilterNotBusUnit()
            lobjSecurityGroups.Load()

            ' The ticked groups are written into the bus-unit-3 list, so ExecuteLoad saves them
            ' through the per-unit loop.
            lobjPrivileges = New CheckListField("Access Privileges", lstrGroupListName, Record, True, lobjSecurityGroups, Session, Me)
            lobjPrivileges.EmptyText = "No access privileges have been granted."
            AddField(lobjPrivileges)
        End If
    End Sub

    Protected Overrides Sub ProcessDetailAction(ByVal pobjRequest As HttpRequest, ByVal pstrCommand As String, ByVal pstrArgument As String, ByVal pstrTarget As String)
    End Sub

    Protected Overrides Sub ExecuteLoad(ByVal pobjPersister As DataPersister, ByVal pblnDelete As Boolean)
        Dim lobjEntry As DataFieldBase
        Dim lobjEditingUnits As EntityList
        Dim lstrGroupPrefix As String
        Dim lobjAllUnits As EntityList
        Dim lobjFunctionKeys As EntityList
        Dim lobjNode As DataNode
        Dim lstrGroupListName As String
        Dim lobjGroupList As EntityList
        Dim lstrDeletedListName As String
        Dim lobjDeletedList As EntityList
        Dim lobjLicences As AppUserAccess
        Dim lobjLicence As UserAccessTable
        Dim lintDefaultUnit As Integer = 3
        Dim lstrLicensed As String

        ' Expects the record to hold a UserFunctionKeys list item. It is saved first, with the
        ' same delete flag as the rest.
        lobjFunctionKeys = CType(Me.Record.FindItem(EntityList.QualifyListName("UserFunctionKeys"), False).GetValue(), EntityList)
        pobjPersister.SaveAll(lobjFunctionKeys, pblnDelete)

        lobjEditingUnits = CType(Me.Record.FindItem(EntityList.QualifyListName("EditingUserBusinessUnits"), False).GetValue(), EntityList)
        If Me.Session.Policy.IsEnterpriseEdition() Then
            Me.Record.SetItemValue(DataNode.QualifyVirtual("sec_user_group", "allow_business_units"), "Y")
        Else
            Me.Record.SetItemValue(DataNode.QualifyVirtual("sec_user_group", "allow_business_units"), "N")
            ' If unit 3 is missing, for example because every unit was unticked, it is restored.
            ' It is filled with the current user id from the options, is_bus_unit Y and
            ' bus_unit_id 3, so the user always keeps the default unit.
            If Not lobjEditingUnits.ContainsKey(lintDefaultUnit.ToString()) Then
                lobjEditingUnits.RestoreKey(lintDefaultUnit.ToString())
                lobjNode = lobjEditingUnits.GetByKey(lintDefaultUnit.ToString()).GetRecord()
                lobjNode.SetValue("user_id", Session.Options.FindIntValue().Value)
                lobjNode.SetValue("is_bus_unit", "Y")
                lobjNode.SetValue("bus_unit_id", 3)
            End If
        End If

        pobjPersister.SaveAll(lobjEditingUnits, pblnDelete)

        ' Reads the same EditingUserBusinessUnits item again, after it has been saved.
        lobjAllUnits = CType(Record.FindItem(EntityList.QualifyListName("EditingUserBusinessUnits"), False).GetValue(), EntityList)
        lstrGroupPrefix = EntityList.QualifyListName("UserBusinessUnitGroups")

        For Each lobjEntry In lobjAllUnits
            ' A unit with bus unit id 7 gives UserBusinessUnitGroups7. Only units that have such a
            ' list in the record get their groups saved.
            lstrGroupListName = lstrGroupPrefix & lobjEntry.GetRecord().GetBusUnitId().ToString()
            If Record.HasValue(lstrGroupListName) Then
                lobjGroupList = CType(Record.FindItem(lstrGroupPrefix & CStr(lobjEntry.GetRecord().GetBusUnitId()), False).GetValue(), EntityList)
                pobjPersister.SaveAll(lobjGroupList, pblnDelete)
            End If
        Next

        ' For units removed from the list, their group lists are always saved with delete set to
        ' True, even when the user itself is not being deleted.
        For Each lobjEntry In lobjAllUnits.GetDeletedItems()
            lstrDeletedListName = lstrGroupPrefix & lobjEntry.GetRecord().GetBusUnitId().ToString()
            If Record.HasValue(lstrDeletedListName) Then
                lobjDeletedList = CType(Record.FindItem(lstrDeletedListName, False).GetValue(), EntityList)
                pobjPersister.SaveAll(lobjDeletedList, True)
            End If
        Next

        ' Deleting the user loads every licence row for the user's id and saves them all with
        ' delete set.
        If pblnDelete Then
            lobjLicences = New AppUserAccess(Session.GetCurrentConnection(), EntityList.QualifyListName("UserLicences"))
            lobjLicences.FilterByUserId(Record.FindIntValue().Value)
            lobjLicences.Load()
            pobjPersister.SaveAll(lobjLicences, True)
        ElseIf Session.Policy.IsNotEnterpriseEdition() Then
            lstrLicensed = Record.GetItemValue(DataNode.QualifyWithHash("dummy", "ual")).ToString()
            If lstrLicensed = "Y" Then
                ' A licence row is created only when the box is ticked and none exists. Its
                ' user_id is allocated from sec_user#user_id, and a licence validator is attached.
                ' A ticked box with an existing licence queues nothing.
                If _userLicence Is Nothing Then
                    lobjLicence = New UserAccessTable(Session.GetCurrentConnection())
                    lobjLicence.SetValue("app_id", Session.Policy.GetRawValue("app_id"))
                    lobjLicence.AddListEntry(New UniqueKeyAllocator(CType(lobjLicence, DataNode), DataNode.QualifyWithHash("sec_user", "user_id"), lobjLicence.GetQualifiedName("user_id")))
                    lobjLicence.AddListEntry(New AppUserLicenceValidator(lobjLicence))
                    pobjPersister.AddEntry(lobjLicence)
                End If
            ElseIf lstrLicensed = "N" AndAlso _userLicence IsNot Nothing Then
                _userLicence.BeginEdit()
                pobjPersister.AddEntry(_userLicence)
            End If
        End If
    End Sub

    Protected Overrides Sub OnSaveCompleted()
        ' Reloads the session options so later screens see the saved memberships; outside the
        ' enterprise edition user access is then removed through the policy.
        Me.Session.Options.ForceReload()
        If Me.Session.Policy.IsNotEnterpriseEdition() Then
            Me.Session.Policy.RemoveUserAccess(Session.Options)
        End If
    End Sub

    Protected Overrides Sub OnDeleteCompleted()
        Me.Session.Options.ForceReload()
    End Sub

    Protected Overrides Function HasUserLicenceLimit() As Boolean
        Return False
    End Function

End Class

''' <summary>
''' A link to the group selection page. OnMatchesDefinition accepts only parameters whose Label is
''' exactly GroupPrivileges.
''' </summary>
Friend NotInheritable Class GroupPrivilegesScreen
    Inherits DetailsLink

    Public Sub New(ByVal pobjRecord As DataNode, ByVal pobjGroupScreen As SecurityGroupSelectionPage, ByVal pobjSession As SessionContext, ByVal pobjHostScreen As EditScreen)
        MyBase.New("Group Privileges", "groupsubscreen", pobjRecord, True, CType(pobjGroupScreen, NamedFormBase), pobjSession, CType(pobjHostScreen, ScreenBase))
        LinkText = "Click here to assign privileges"
    End Sub

    Protected Overrides Function OnMatchesDefinition(ByVal pobjParameters As QueryParameters) As Boolean
        Dim lblnShow As Boolean = False

        If pobjParameters.Label = "GroupPrivileges" Then lblnShow = True

        Return lblnShow
    End Function

End Class

Friend NotInheritable Class AppLogTable
    Inherits EntityList

    Public Sub New(ByVal pobjConnection As DbConnectionSettings, ByVal pstrListName As String)
        MyBase.New(pobjConnection, pstrListName, "APP_log")
    End Sub

    ''' <summary>
    ''' Adds a LIKE condition on exception_source rather than writing anything; process 5 gives the
    ''' pattern "PROCESS 5;%", which matches entries whose source starts with that text.
    ''' </summary>
    Public Sub WriteProcessLog(ByVal pintProcess As Integer)
        Dim lstrPattern As String = "PROCESS " & pintProcess.ToString() & ";%"
        _queryBuilder.AddCondition("exception_source", CompareOperator.[Like], New TextProperty("dummy", lstrPattern))
    End Sub

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New ApplicationLogList(_database)
    End Function

    Protected Overrides Function CreateEntity(ByVal pobjReader As IDataReader) As DataFieldBase
        ' The reader is cast to OleDbDataReader, so rows must come from an OleDb reader.
        Return New ApplicationLogList(_database, CType(pobjReader, OleDbDataReader))
    End Function

    Public Overrides Function GetListKeyNamespace() As String
        Return DataNode.QualifyWithHash("APP_log", "log_id")
    End Function

    Protected Overrides Function CreateInstance() As EntityList
        ' The new list shares this list's connection and namespace.
        Return New AppLogTable(_database, _xmlNamespace)
    End Function

End Class
