''' <summary>
''' Record for a row of sec_group that also carries a collection of the group's function keys,
''' stored under a qualified list name. A record built from a reader flags that name, and when the
''' flag is processed OnFlagProcessed reloads the keys for the row's sec_group_id; a new record gets
''' an empty collection at once. OnInitialized sets the key allocator, field rules and delete
''' guards, and OnItemAdded sets how the business unit and yes/no columns are shown.
''' </summary>
Friend Class SecurityGroupTable
    Inherits DataNode

    Private Const GROUPFUNCTIONKEYS As String = "GroupFunctionKeys"

    Public Sub New(ByVal connection As DbConnectionSettings, ByVal reader As IDataReader)
        MyBase.New(connection)
        Me.LoadFromReader(reader)
        ' The keys are not loaded here: the flag defers that to OnFlagProcessed, once sec_group_id
        ' has been read.
        FlagName(EntityList.QualifyListName(GROUPFUNCTIONKEYS))
        State = RecordState.Existing
    End Sub

    Public Sub New(ByVal connection As DbConnectionSettings)
        MyBase.New(connection)
        State = RecordState.NewRecord
        SetValue("bus_unit_id", 7)
        SetFunctionKeys(New FunctionKeyCollection(Owner, EntityList.QualifyListName(GROUPFUNCTIONKEYS), FunctionKeyCollection.FunctionKeyKind.Group))
    End Sub

    ''' <summary>
    ''' The collection is filtered by this row's sec_group_id, fully locked, then loaded, replacing
    ''' any collection held before.
    ''' </summary>
    Protected Sub ResetFunctionKeys()
        Me.SetFunctionKeys(New FunctionKeyCollection(Me.Owner, EntityList.QualifyListName(GROUPFUNCTIONKEYS), FunctionKeyCollection.FunctionKeyKind.Group, QualifyWithHash("sec_group", "sec_group_id"), Me.GetRawValue("sec_group_id").ToString()))
        GetFunctionKeys().SetFullLock()
        GetFunctionKeys().Load()
    End Sub

    Public Overrides Function GetKind() As String
        Return "Security Group"
    End Function

    ' Name of the table used.
    Protected Overrides Function GetItemName() As String
        Return "sec_group"
    End Function

    ' Set a descriptor for the row of the data. 
    Public Overrides Function GetSourceTag() As String

        If Me.HasNamedValue("sec_group_descr") Then
            Return Me.GetRawValue("sec_group_descr").ToString
        Else
            Return "New Group"
        End If

    End Function

    ' Set the primary keys to be used in the table
    Public Overrides Function GetPathParts() As String()
        Return New String() {"sec_group_id"}
    End Function

    Public Overrides Sub OnInitialized()

        ' Registers an allocator for sec_group_id, then requires a description that is unique
        ' among groups, and a bus_unit_id.
        Me.AddListEntry(New UniqueKeyAllocator(Me, QualifyWithHash("sec_group", "sec_group_id")))
        'Add data items for SecurityGroup table

        Me.AddListEntry(New RequiredFieldRule(Me, QualifyWithHash("sec_group", "sec_group_descr")))
        Me.AddListEntry(New UniqueValueValidator(Me, New String() {QualifyWithHash("sec_group", "sec_group_descr")}))
        AddListEntry(New RequiredValueRule(Me, QualifyWithHash("sec_group", "bus_unit_id")))

        ' This relation applies only when is_bus_unit equals 'Y', and then pairs bus_unit_id with
        ' sec_group_id as a unique field.
        Dim relation As New ConditionalRelation(Me, "sec_group")
        relation.AddUniqueField(QualifyWithHash("sec_group", "bus_unit_id"), QualifyWithHash("sec_group", "sec_group_id"))
        relation.AddOperatorRule(QualifyWithHash("sec_group", "is_bus_unit"), CompareOperator.Equals, "Y")
        AddListEntry(relation)

        AddListEntry(New YesNoValidator(Me, QualifyWithHash("sec_group", "is_bus_unit")))

        Dim emailField As New EmailListValidator(Me, QualifyWithHash("sec_group", "group_email"))
        emailField._splitAddresses = False
        AddListEntry(emailField)

        ' Eight dependent-record rules guard deletion: users linked through sec_user_group by
        ' sec_group_id, and seven tables whose bus_unit_id holds this group's id; each carries its
        ' own refusal message.
        AddSourceEntry(New DependentRecordRule(Me, "sec_group_id", "sec_user_group", "sec_group_id", "This group may not be deleted because it has users linked to it"))
        AddSourceEntry(New DependentRecordRule(Me, "sec_group_id", "cm_contract", "bus_unit_id", "This group may not be deleted because it has contracts linked to it"))
        AddSourceEntry(New DependentRecordRule(Me, "sec_group_id", "cm_contract_type", "bus_unit_id", "This group may not be deleted because it has contract types linked to it"))
        AddSourceEntry(New DependentRecordRule(Me, "sec_group_id", "sec_user", "bus_unit_id", "This group may not be deleted because it has users belonging to it"))
        AddSourceEntry(New DependentRecordRule(Me, "sec_group_id", "cm_text_type", "bus_unit_id", "This group may not be deleted because it has user defined fields belonging to it"))
        AddSourceEntry(New DependentRecordRule(Me, "sec_group_id", "cm_role_type", "bus_unit_id", "This group may not be deleted because it has role types belonging to it"))
        AddSourceEntry(New DependentRecordRule(Me, "sec_group_id", "cm_status_type", "bus_unit_id", "This group may not be deleted because it has status types belonging to it"))
        AddSourceEntry(New DependentRecordRule(Me, "sec_group_id", "wf_sched_type", "bus_unit_id", "This group may not be deleted because it has schedule types belonging to it"))
    End Sub

    ''' <summary>
    ''' Returns no segments, while GetPathParts names sec_group_id.
    ''' </summary>
    Public Overrides Function GetPathSegments() As String()
        Return New String() {}
    End Function

    Public Function GetFunctionKeys() As FunctionKeyCollection
        Return CType(Me.GetItemValue(EntityList.QualifyListName(GROUPFUNCTIONKEYS)), FunctionKeyCollection)
    End Function

    Public Sub SetFunctionKeys(ByVal value As FunctionKeyCollection)
        Me.SetItemValue(EntityList.QualifyListName(GROUPFUNCTIONKEYS), value)
    End Sub

    ''' <summary>
    ''' Only the function-key list name triggers a reload; other processed columns are ignored.
    ''' </summary>
    Public Overrides Sub OnFlagProcessed(ByVal columnName As String)

        ' Update the group functions
        If columnName = EntityList.QualifyListName(GROUPFUNCTIONKEYS) Then
            Me.ResetFunctionKeys()
        End If

    End Sub

    ''' <summary>
    ''' Display definitions for bus_unit_id, through SecGroupNameField, and for is_bus_unit as
    ''' yes/no.
    ''' </summary>
    Public Overrides Sub OnItemAdded()
        Me.RegisterDefinition(New SecGroupNameField(Me.GetQualifiedName("bus_unit_id")))
        Me.RegisterDefinition(New YesNoFormatter(GetQualifiedName("is_bus_unit")))
    End Sub

End Class
