''' <summary>
''' Represents one row of cm_role_type, either as a new record seeded with defaults or as a record
''' loaded from a data reader. Once the node is initialized, it attaches the key, validation and
''' relation rules that apply to it. The shared helpers load a single role type by id through a
''' RoleTypeRepository and classify it by comparing its role_ns value with the qualified identifier
''' of sec_user or co_contact.
''' </summary>
Friend Class RoleType
    Inherits DataNode
    Sub New(ByVal p As DbConnectionSettings)
        MyBase.New(p)

        ' A new record starts with fixed defaults for bus_unit_id and escalation_order and the
        ' EMPTY_TABLE state. The reader constructor instead marks the record DATA_UPDATE and takes
        ' its values from the row.
        SetValue("bus_unit_id", 7)
        State = RecordState.EMPTY_TABLE
        ' Both constructors register the node under the qualified role_type_id name before any row
        ' values are loaded.
        RegisterChild(QualifyWithHash("cm_role_type", "role_type_id"), Me)

        SetValue("escalation_order", 0)
    End Sub
    Sub New(ByVal p As DbConnectionSettings, ByVal dr As IDataReader)
        MyBase.New(p)
        State = RecordState.DATA_UPDATE
        RegisterChild(QualifyWithHash("cm_role_type", "role_type_id"), Me)
        LoadFromReader(dr)
    End Sub
    Public Overrides Function GetKind() As String
        Return "Role Type"
    End Function
    Protected Overrides Function GetItemName() As String
        GetItemName = "cm_role_type"
    End Function
    Public Overrides Function GetSourceTag() As String
        GetSourceTag = GetText("role_type_title")
    End Function
    Public Overrides Function GetPathParts() As String()
        GetPathParts = New String() {"role_type_id"}
    End Function
    Public Overrides Function GetPathSegments() As String()
        GetPathSegments = New String() {}
    End Function
    Public Overrides Sub OnFlagProcessed(ByVal er As String)
    End Sub
    Public Overrides Sub OnInitialized()
        ' These rules cover key allocation for role_type_id, a required and unique title, a
        ' required role_ns and a required bus_unit_id.
        AddListEntry(New UniqueKeyAllocator(Me, QualifyWithHash("cm_role_type", "role_type_id")))
        AddListEntry(New RequiredFieldRule(Me, QualifyWithHash("cm_role_type", "role_type_title")))
        AddListEntry(New UniqueValueValidator(Me, New String() {QualifyWithHash("cm_role_type", "role_type_title")}))
        AddListEntry(New RequiredFieldRule(Me, QualifyWithHash("cm_role_type", "role_ns")))
        AddListEntry(New RequiredValueRule(Me, GetQualifiedName("bus_unit_id")))

        ' bus_unit_id is tied to sec_group.sec_group_id, restricted to groups whose is_bus_unit
        ' equals "Y".
        Dim org As New ConditionalRelation(Me, "sec_group")
        org.AddUniqueField(GetQualifiedName("bus_unit_id"), QualifyWithHash("sec_group", "sec_group_id"))
        org.AddOperatorRule(QualifyWithHash("sec_group", "is_bus_unit"), CompareOperator.Equals, "Y")
        AddListEntry(org)
        AddListEntry(New RoleSourceValidator(Me))
        ' This rule is added through AddSourceEntry rather than AddListEntry. It receives the
        ' cm_contract_role link on role_type_id and the message shown when such rows exist.
        AddSourceEntry(New DependentRecordRule(Me, "role_type_id", "cm_contract_role", "role_type_id", "This role type may not be deleted as there are contracts which require it"))
    End Sub
    Public Overrides Sub OnItemAdded()
        RegisterDefinition(New SecGroupNameField(QualifyWithHash("cm_role_type", "bus_unit_id")))
        RegisterDefinition(New ContractRoleColumn(QualifyWithHash("cm_role_type", "role_ns")))
    End Sub
    Public Overrides Function GetSourceName() As String
        GetSourceName = GetText("role_type_descr")
    End Function
    Public Shared Function IsUserRole(ByVal ra As DataNode) As Boolean
        ' role_ns holds a qualified column name, so a user role is one whose value equals the
        ' qualified sec_user.user_id name.
        Return ra.GetRawValue("role_ns").ToString = QualifyWithHash("sec_user", "user_id")
    End Function
    Public Shared Function IsUserRoleFor(ByVal roleTypeId As Integer, ByVal p As DbConnectionSettings) As Boolean
        Return IsUserRole(GetRoleType(roleTypeId, p))
    End Function
    Public Shared Function IsContactRole(ByVal ra As DataNode) As Boolean
        Return ra.GetRawValue("role_ns").ToString = QualifyWithHash("co_contact", "contact_id")
    End Function
    Public Shared Function IsContactRoleFor(ByVal roleTypeId As Integer, ByVal p As DbConnectionSettings) As Boolean
        Return IsContactRole(GetRoleType(roleTypeId, p))
    End Function
    Private Shared Function GetRoleType(ByVal roleTypeId As Integer, ByVal p As DbConnectionSettings) As RoleType

        Dim qry As New RoleTypeRepository(p, EntityList.QualifyListName("OneRoleType"))
        qry.AddRoleTypeCondition(roleTypeId)
        qry.Load()
        ' Any count other than one leaves the result at its default, Nothing.
        If qry.Count = 1 Then
            GetRoleType = qry.GetByKey(roleTypeId.ToString).GetRecord()
        End If
    End Function
End Class
