Imports System.Web


''' <summary>
''' Edits one sec_group row. The row is shown as a business unit or a security group depending on
''' is_bus_unit.
''' </summary>
Friend NotInheritable Class GroupMaintenanceScreen
    Inherits EditScreen

    Friend Enum GroupType
        SG = 0
        BusUnit = 1
        Security = SG
        SecurityGroup = SG
        BusinessUnit = BusUnit
    End Enum

    '//- for now manage sec_functions via setting appropriate FunctionLocks 
    Protected _functionLocks As LockCollection

    Sub New(ByVal cr As SecurityGroupTable, ByVal cmdef As SessionContext, ByVal raise_form As ScreenBase, ByVal bu_action As ScreenMode)
        MyBase.New(cr, cmdef, raise_form, bu_action)
        ShowToolbar = False
    End Sub

    Public Overrides Function GetScreenTitle() As String
        Dim strName As String

        Select Case CurrentGroupType()
            Case GroupType.BusUnit
                strName = "Business Unit Maintenance Screen"
            Case Else
                strName = "Security Group Maintenance Screen"
        End Select

        Return strName
    End Function

    Public Overrides Sub InitializeScreen()
        Dim qfdDescr As String
        ' Business units get a name (30 characters) and a reminder sender address (50 characters).
        ' Security groups get only a name.
        If CurrentGroupType() = GroupType.BusUnit Then
            AddField(New TextFieldControl("Business Unit Name", DataNode.QualifyWithHash("sec_group", "sec_group_descr"), Record, True, 30, Session, Me))
            AddField(New TextFieldControl("Reminder From Email Address", DataNode.QualifyWithHash("sec_group", "group_email"), Record, True, 50, Session, Me))
        Else
            qfdDescr = DataNode.QualifyWithHash("sec_group", "sec_group_descr")
            AddField(New TextFieldControl("Group Name", qfdDescr, Record, True, 30, Session, Me))
        End If


        If Session.Policy.IsEnterpriseEdition() Then
            '//- populate the business unit combobox
            Dim cd As BusUnitList = Nothing
            Dim cid As String = ""
            ' The lock set that filters the business unit choices depends on the screen mode.
            If DefaultMode = ScreenMode.CreateNew Then
                cid = Definition.GetNamespacedName() + "/locks/Add"
            ElseIf DefaultMode = ScreenMode.DisplayOnly Then
                cid = Definition.GetNamespacedName() + "/locks/View"
            ElseIf DefaultMode = ScreenMode.Edit Then
                cid = Definition.GetNamespacedName() + "/locks/Edit"
            End If

            cd = New BusUnitList(Session.GetCurrentConnection(), EntityList.QualifyListName("BusUnitList"), Session.Options.GetValidLists(cid, ""), SecurityGroup.GroupScope.ViewFilter)
            ' The default group is left out of the business unit choices.
            cd.ExcludeDefaultGroup()
            cd.Load()

            AddField(New SelectionField("Business Unit", DataNode.QualifyWithHash("sec_group", "bus_unit_id"), Record, True, cd, Session, Me))
        End If

        ' Access privileges apply only to security groups; business units get no privilege panel.
        If CurrentGroupType() = GroupType.SG Then
            '//- manage security here  
            _functionLocks = New LockCollection(Session.GetCurrentConnection(), EntityList.QualifyListName("FunctionLocks"), LockMode.ListReportFilter)
            _functionLocks.Load()

            Dim sfc As New SecurityPagePanel("Access Privileges for " & Record.GetSourceTag(), "GROUPSEC", Record, Session, Me, _functionLocks, EntityList.QualifyListName("GroupFunctionKeys"))
            AddField(New DetailsLink("Access Privileges", "secsubscreen", Record, True, sfc, Session, Me))
        End If
    End Sub


    Private Function CurrentGroupType() As GroupType
        ' Any value other than "N" counts as a business unit.
        If Record.GetRawValue("is_bus_unit").ToString = "N" Then
            Return GroupType.SG
        Else
            Return GroupType.BusUnit
        End If
    End Function

    Protected Overrides Sub ExecuteLoad(ByVal dae As DataPersister, ByVal bCreate As Boolean)
        ' Writes is_bus_unit back as exactly "N" or "Y" before saving. The stored flag then
        ' matches how the screen treated the row.
        If CurrentGroupType() = GroupType.SG Then
            Record.SetValue("is_bus_unit", "N")
        Else
            Record.SetValue("is_bus_unit", "Y")
        End If

        ' Function-key changes go through the same persister as the group itself.
        dae.SaveAll(Record.FindItem(EntityList.QualifyListName("GroupFunctionKeys"), False).GetValue(), bCreate)

        'massive hack to fix a scoping problem.
        'the groups function are stored in the presence of an entry in the link table, but not the link table bit with the value of 1
        'so that asp.net user management won't try to use group names to completely side-long the priritra sec apparatus

        If Record.State = RecordState.Inserted And Record.GetText("is_bus_unit") = "Y" Then
            ' Links the current user to the new unit. The allocators fill the sec_group_id and
            ' bus_unit_id columns of sec_user_group from the new group's sec_group_id.
            Dim pr As New UserGroup(Record.Owner)
            pr.SetValue("user_id", Session.Options.GetRawValue("user_id"))
            pr.AddListEntry(New UniqueKeyAllocator(pr, DataNode.QualifyWithHash("sec_group", "sec_group_id"), DataNode.QualifyWithHash("sec_user_group", "sec_group_id")))
            pr.SetValue("is_bus_unit", Record.GetRawValue("is_bus_unit"))
            '//- set up the automatic bu creation, to the bu side of the sec_user_group table.
            pr.AddListEntry(New UniqueKeyAllocator(pr, DataNode.QualifyWithHash("sec_group", "sec_group_id"), DataNode.QualifyWithHash("sec_user_group", "bus_unit_id")))
            dae.AddEntry(pr)

            'and add the default sec group to the current user
            pr = New UserGroup(Record.Owner)
            pr.SetValue("user_id", Session.Options.GetRawValue("user_id"))
            pr.SetValue("sec_group_id", 1) '#authenticate value of "sec_group_id" for default logon 
            pr.SetValue("is_bus_unit", "Y")
            pr.AddListEntry(New UniqueKeyAllocator(pr, DataNode.QualifyWithHash("sec_group", "sec_group_id"), DataNode.QualifyWithHash("sec_user_group", "bus_unit_id")))
            dae.AddEntry(pr)

        End If

    End Sub

    Protected Overrides Sub ProcessDetailAction(ByVal request As HttpRequest, ByVal id As String, ByVal action As String, ByVal strFilter As String)
    End Sub

    ''' <summary>
    ''' Saving and deleting both return to the previous screen.
    ''' </summary>
    Protected Overrides Sub OnSaveCompleted()
        NavigateBack()
    End Sub

    Protected Overrides Sub OnDeleteCompleted()
        NavigateBack()
    End Sub

    Protected Overrides Function HasUserLicenceLimit() As Boolean
        Return False
    End Function

End Class
