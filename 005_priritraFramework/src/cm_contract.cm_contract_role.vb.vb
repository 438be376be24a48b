''' <summary>
''' Corresponds to the cm_contract_role table
''' </summary>
Friend NotInheritable Class ContractRoleEntity
    Inherits DataNode

    ''' <summary>
    ''' Cached by GetContractTypeRole on first use and never cleared, so later changes to the keys
    ''' are not picked up.
    ''' </summary>
    Private _contractTypeRole As ContractTypeRoleEntity = Nothing
    Public Sub New(ByVal p_mgr As DbConnectionSettings)
        MyBase.New(p_mgr)
        InitialiseAttributes()
        State = RecordState.Bof
    End Sub
    Public Sub New(ByVal p_mgr As DbConnectionSettings, ByVal p_reader As IDataReader)
        MyBase.New(p_mgr)
        InitialiseAttributes()
        State = RecordState.Reader
        LoadFromReader(p_reader)
    End Sub

    ''' <summary>
    ''' Flags three virtual names; OnFlagProcessed supplies values for mandatory and sort_order, and
    ''' has no case for max_length.
    ''' </summary>
    Private Sub InitialiseAttributes()
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_role", "max_length"))
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_role", "sort_order"))
        Me.FlagName(DataNode.QualifyVirtual("cm_contract_role", "mandatory"))
    End Sub

    Public Overrides Function GetKind() As String
        Return "Contract Role"
    End Function
    Protected Overrides Function GetItemName() As String
        Return "cm_contract_role"
    End Function

    Public Overrides Function GetSourceTag() As String
        Return MyBase.GetDecodedString("role_type_id")
    End Function
    Public Overrides Function GetPathParts() As String()
        Dim k(1) As String
        k(0) = "contract_id"
        k(1) = "role_type_id"
        Return k
    End Function
    Public Overrides Function GetPathSegments() As String()
        Dim k(-1) As String
        Return k
    End Function
    ''' <summary>
    ''' Lookup order: the virtual contract_type_id if present, else contract_id, else a blank
    ''' ContractTypeRoleEntity so callers never get Nothing.
    ''' </summary>
    Private Function GetContractTypeRole() As ContractTypeRoleEntity
        If _contractTypeRole Is Nothing Then
            Dim qc As New ContractTypeRole(Me.Owner, EntityList.QualifyListName("ContractTypeRole"))

            If Me.HasValue(DataNode.QualifyVirtual("cm_contract_role", "contract_type_id")) Then
                qc.FilterByContractType(CInt(GetItemValue(DataNode.QualifyVirtual("cm_contract_role", "contract_type_id"))))
                qc.FilterByRoleType(CInt(GetRawValue("role_type_id")))
                qc.Load()
                ' GetByKey uses the role type id as a string key; GetRecord is called on its
                ' result without a check.
                _contractTypeRole = CType(qc.GetByKey(GetRawValue("role_type_id").ToString()).GetRecord(), ContractTypeRoleEntity)
            ElseIf HasNamedValue("contract_id") Then
                qc.FilterByContract(CInt(GetRawValue("contract_id")))
                qc.FilterByRoleType(CInt(GetRawValue("role_type_id")))
                qc.Load()
                _contractTypeRole = CType(qc.GetByKey(GetRawValue("role_type_id").ToString()).GetRecord(), ContractTypeRoleEntity)
            Else
                _contractTypeRole = New ContractTypeRoleEntity(Owner)

            End If
        End If
        Return _contractTypeRole
    End Function
    Public Overrides Sub OnFlagProcessed(ByVal p_sql As String)
        Select Case p_sql
            Case DataNode.QualifyVirtual("cm_contract_role", "mandatory")
                ' Selection option "R" gives mandatory "Y", and any other value, including none on
                ' a blank record, gives "N".
                If Me.GetContractTypeRole().GetText("selectionOption") = "R" Then
                    AddChild(New TextProperty(DataNode.QualifyVirtual("cm_contract_role", "mandatory"), "Y"))
                Else
                    AddChild(New TextProperty(DataNode.QualifyVirtual("cm_contract_role", "mandatory"), "N"))
                End If

            Case DataNode.QualifyVirtual("cm_contract_role", "sort_order")
                ' sort_order is only added when the contract type role has a sortingOrder value.
                If GetContractTypeRole().HasNamedValue("sortingOrder") Then
                    AddChild(New XmlFieldValue(DataNode.QualifyVirtual("cm_contract_role", "sort_order"), CInt(GetContractTypeRole().GetRawValue("sortingOrder"))))
                End If
        End Select
    End Sub
    Public Overrides Sub OnInitialized()
        Me.AddListEntry(New UniqueKeyAllocator(Me, DataNode.QualifyWithHash("cm_contract", "contract_id"), DataNode.QualifyWithHash("cm_contract_role", "contract_id")))

        Dim filter As ColumnFilter
        Dim myRule As MandatoryRoleRule
        Dim vr As RequiredFieldRule

        ' First chain: role_ref is required only for records whose virtual mandatory value equals
        ' "Y".
        vr = New RequiredFieldRule(Me, DataNode.QualifyWithHash("cm_contract_role", "role_ref"))
        vr.MessageTemplate = "A value is required for the '{0}' role because it is mandatory."
        filter = New ColumnFilter(DataNode.QualifyVirtual("cm_contract_role", "mandatory"), FieldKind.Equal, "Y")
        Dim mandatoryChain As New RecordFilterChain(Me, vr, filter)
        AddListEntry(mandatoryChain)

        Dim scheduleRule As New RequiredFieldRule(Me, DataNode.QualifyWithHash("cm_contract_role", "role_ref"))
        scheduleRule.MessageTemplate = "A value is required for the '{0}' role because it has been used on a schedule."

        ' Second chain: role_ref is required where MandatoryRoleRule applies, with a message
        ' naming schedule use.
        myRule = New MandatoryRoleRule()
        Dim scheduleChain As New RecordFilterChain(Me, scheduleRule, myRule)
        AddListEntry(scheduleChain)
    End Sub
    Public Overrides Sub OnItemAdded()
        Me.RegisterDefinition(New RoleTypeNameResolver(Me.GetItemName(), "role_type_id"))
        Me.RegisterDefinition(New RoleTypeLookup(GetItemName(), "role_type_id"))
        RegisterDefinition(New RoleOwnerResolver())
        RegisterDefinition(New ContractRoleColumn())
    End Sub
    Public Overrides Sub OnSaved()
        ' After each save a ContractStatusField child is added under the virtual ContractActive
        ' name.
        Me.AddChild(New ContractStatusField(DataNode.QualifyVirtual("cm_contract_role", "ContractActive")))
    End Sub
    Public Overrides Function GetSourceName() As String
        Return Me.GetStringValue("role_type_id")
    End Function

    ''' <summary>
    ''' Walks qm.Context, its Group, that group's _schema and the schema's _owner to the owner's
    ''' ContractSchedules list; any missing link returns an empty list.
    ''' </summary>
    Public Shared Function FindContractSchedules(ByVal qm As DataNode) As List(Of DataNode)
        Dim contractRoles As New List(Of DataNode)
        Dim field As DataFieldBase = qm.Context
        If field IsNot Nothing Then
            Dim group As EntityList = field.Group
            Dim schema As EntityField = If(group IsNot Nothing, group._schema, Nothing)
            If schema IsNot Nothing Then
                Dim owner As DataNode = schema._owner
                If owner IsNot Nothing Then
                    Dim schedules As EntityList = CType(owner.GetItemValue(EntityList.QualifyListName("ContractSchedules")), EntityList)
                    If schedules IsNot Nothing Then
                        ' Schedules whose record IsMatchingReminder accepts for this role type id
                        ' are collected, in list order.
                        Dim roleTypeId As Integer = CInt(qm.GetRawValue("role_type_id"))
                        For Each sr As DataFieldBase In schedules
                            If ScheduleEntity.IsMatchingReminder(sr.GetRecord(), roleTypeId) Then
                                contractRoles.Add(sr.GetRecord())
                            End If
                        Next
                    End If
                End If
            End If
        End If
        Return contractRoles
    End Function

End Class
