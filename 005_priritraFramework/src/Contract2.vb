''' <summary>
''' A contract record whose related collections are built on demand. AddChildCollections flags nine
''' list names, and OnFlagProcessed builds the collection for a flagged name, loads it when the
''' contract has an id and attaches it as an XmlBackedProperty child. RelatedContracts must be
''' handled before ChildContracts and MasterContracts, because both split that child using the M/C/N
''' flag written while loading it. ContractEvents likewise reads the ContractSchedules child.
''' OnInitialized registers key, validation, relation and delete rules, and OnItemAdded registers
''' lookup definitions. OnStateChanged writes today's date into schedule end references when the
''' status system code is "C".
''' </summary>
Friend NotInheritable Class Contract2
  Inherits DataNode

  ' Determine whether the contract is a master or child contract
  Public Shared MasterChildBaseColumn As String = QualifyVirtual("cm_contract", "MasterChildBase")

  ' Determine whether the contract has any related contract
  Public Shared HasRelatedContractsColumn As String = QualifyVirtual("cm_contract", "HasRelatedContracts")

  ''' <summary>
  ''' Builds a new contract for a user record; everything after base construction is done by
  ''' InitializeFromUser.
  ''' </summary>
  Public Sub New(ByVal roCurrentInstance As UserRecord2, ByVal poApp As DbConnectionSettings)
    MyBase.New(poApp)

    InitializeFromUser(roCurrentInstance, poApp)

  End Sub

  ''' <summary>
  ''' Builds a new contract from a bare user id. It takes the same steps as InitializeFromUser but
  ''' does not link the user object and does not fill bus_unit_id.
  ''' </summary>
  Public Sub New(ByVal plUserId As Integer, ByVal poApp As DbConnectionSettings)
    MyBase.New(poApp)

    SetItemValue(QualifyVirtual("CM_contract", "user_id"), plUserId)
    ' There_Is_No_Default_View is the state set for new contracts; OnItemAdded checks it to decide
    ' whether the counterparty lookup uses its cache.
    State = RecordState.There_Is_No_Default_View

    AddChildCollections()
    ' New contracts start with status_type_id 1. A status is required by OnInitialized, so a new
    ' contract passes that rule without the caller setting one.
    SetValue("status_type_id", 1)
    AddChild(New ContractScheduleStatus(QualifyVirtual("cm_contract", "my_next_event_date"), plUserId))

  End Sub

  ''' <summary>
  ''' Builds a contract from a data reader with state One_Common_View. No status default is set
  ''' here, so status_type_id comes only from the reader.
  ''' </summary>
  Public Sub New(ByVal plUserId As Integer, ByVal poApp As DbConnectionSettings, ByVal drVersion As IDataReader)
    MyBase.New(poApp)

    SetItemValue(QualifyVirtual("CM_contract", "user_id"), plUserId)
    State = RecordState.One_Common_View

    ' Fields are loaded before the child lists are flagged, so values such as contract_id are
    ' already on the record when the later steps run.
    LoadFromReader(drVersion)

    AddChildCollections()
    AddChild(New ContractScheduleStatus(QualifyVirtual("cm_contract", "my_next_event_date"), plUserId))

  End Sub

  ''' <summary>
  ''' Sets up a new contract for the given user: flags the child lists, sets the default status,
  ''' adds the next-event column for that user's id, stores the user object and takes the business
  ''' unit from the user's edit locks.
  ''' </summary>
  Private Sub InitializeFromUser(ByVal roCurrentInstance As UserRecord2, ByVal poApp As DbConnectionSettings)
    State = RecordState.There_Is_No_Default_View

    AddChildCollections()

    ' Set the attributes
    SetValue("status_type_id", 1)
    ' CInt throws if the user's user_id raw value cannot be converted to Integer.
    AddChild(New ContractScheduleStatus(QualifyVirtual("cm_contract", "my_next_event_date"), CInt(roCurrentInstance.GetRawValue("user_id"))))

    ' Link the user to the contract
    SetItemValue(QualifyVirtual("CM_contract", "user"), roCurrentInstance)

    Dim rcLockRow As DataFieldBase
    ' Only the first entry of the user's cm_contract edit-lock list is used; its sec_group_id
    ' becomes bus_unit_id. If the list is empty, bus_unit_id stays unset and the RequiredValueRule
    ' added in OnInitialized applies.
    Dim rouContractEdit As EntityList = roCurrentInstance.GetValidLists(QualifyName("cm_contract") & "/locks/Edit", "")
    For Each rcLockRow In rouContractEdit
      SetValue("bus_unit_id", rcLockRow.GetRecord().FindItem(rcLockRow.GetRecord().GetQualifiedName("sec_group_id"), False).GetValue())
      Exit For
    Next
  End Sub

  ''' <summary>
  ''' Returns the contract's user. If the user object is stored on the node, that object is
  ''' returned. Otherwise the user is loaded by user_id through a SecUserList, the first row is
  ''' taken, and its record is stored under "user" so later calls use the first branch. Returns
  ''' Nothing when the node has neither value.
  ''' </summary>
  Public Shared Function FindContractUser(ByVal roNode As DataNode) As UserRecord2

    If roNode.HasValue(QualifyVirtual("CM_contract", "user")) Then
      FindContractUser = DirectCast(roNode.GetItemValue(QualifyVirtual("CM_contract", "user")), UserRecord2)
    Else
      If roNode.HasValue(QualifyVirtual("CM_contract", "user_id")) = True Then
        Dim rlUserId As Integer
        Dim rsUser As SecUserList
        Dim rcUserRow As UserRecord
        rlUserId = CInt(roNode.GetItemValue(QualifyVirtual("CM_contract", "user_id")))
        rsUser = New SecUserList(roNode.Owner, EntityList.QualifyListName("ContractUser"), rlUserId)
        rsUser.Load()
        rcUserRow = DirectCast(rsUser(0), UserRecord)
        roNode.SetItemValue(QualifyVirtual("CM_contract", "user"), rcUserRow.GetRecord())
        Return DirectCast(rcUserRow.GetRecord(), UserRecord2)
      Else
        Return Nothing
      End If
    End If

  End Function

  ''' <summary>
  ''' The nine lists are only flagged here and are built later in OnFlagProcessed.
  ''' ContractTypeStatuses is the exception: it is added straight away as a child.
  ''' </summary>
  Protected Sub AddChildCollections()

    FlagName(EntityList.QualifyListName("ContractTypes"))
    FlagName(EntityList.QualifyListName("ContractSchedules"))
    FlagName(EntityList.QualifyListName("ContractRoles"))
    FlagName(EntityList.QualifyListName("ContractTextFields"))
    FlagName(EntityList.QualifyListName("ContractEvents"))
    FlagName(EntityList.QualifyListName("ContractDocuments"))
    FlagName(EntityList.QualifyListName("RelatedContracts"))
    FlagName(EntityList.QualifyListName("ChildContracts"))
    FlagName(EntityList.QualifyListName("MasterContracts"))
    AddChild(New ContractTypeField(EntityList.QualifyListName("ContractTypeStatuses")))

  End Sub
  Public Overrides Function GetKind() As String
    Return "Contract"
  End Function

  Protected Overrides Function GetItemName() As String
    GetItemName = "cm_contract"
  End Function

  ''' <summary>
  ''' The title is the display tag; a contract with no title gives an empty string.
  ''' </summary>
  Public Overrides Function GetSourceTag() As String
    If HasNamedValue("title") Then
      GetSourceTag = GetRawValue("title").ToString
    Else
      GetSourceTag = ""
    End If
  End Function

  ''' <summary>
  ''' contract_id is the only key column.
  ''' </summary>
  Public Overrides Function GetPathParts() As String()

    Dim rosKeyColumns(0) As String

    rosKeyColumns(0) = "contract_id"
    GetPathParts = rosKeyColumns

  End Function

  Public Overrides Function GetPathSegments() As String()

    ' ReDim to upper bound -1 gives an empty array.
    ReDim GetPathSegments(-1)

  End Function

  ''' <summary>
  ''' Builds the child collection for one flagged list name and attaches it under that name. Most
  ''' lists are loaded only when contract_id is present, so a new contract gets empty collections
  ''' that are still attached.
  ''' </summary>
  Public Overrides Sub OnFlagProcessed(ByVal psTableName As String)

    Dim reContractTypes As ContractTypeCollection
    Dim roContractSchedules As Contract3
    Dim roContractRoles As ContractRoleCollection
    Dim roContractTextFields As ContractText2
    Dim roContractEvents As ScheduleEventQuery
    Dim roContractDocuments As ContractSearch

    Select Case psTableName
      Case EntityList.QualifyListName("ContractTypes")
        ' Contract types are loaded whatever the record state, because they don't depend on this
        ' contract's id.
        reContractTypes = New ContractTypeCollection(Owner, psTableName)
        reContractTypes.Load()
        AddChild(New XmlBackedProperty(psTableName, reContractTypes))

      Case EntityList.QualifyListName("ContractSchedules")
        roContractSchedules = New Contract3(Owner, EntityList.QualifyListName("ContractSchedules"), Me)
        If HasNamedValue("contract_id") Then
          roContractSchedules.Load()
        End If
        ' The contract type is passed on even when nothing was loaded, so a new contract's empty
        ' schedule list still knows its type.
        If HasNamedValue("contract_type_id") Then
          roContractSchedules.SetContractType(CInt(GetRawValue("contract_type_id")))
        End If
        AddChild(New XmlBackedProperty(psTableName, roContractSchedules))

      Case EntityList.QualifyListName("ContractRoles")
        roContractRoles = New ContractRoleCollection(Owner, EntityList.QualifyListName("ContractRoles"), Me)
        If HasNamedValue("contract_id") Then
          roContractRoles.Load()
        End If
        If HasNamedValue("contract_type_id") Then
          roContractRoles.FilterByContractType(CInt(GetRawValue("contract_type_id")))
        End If
        AddChild(New XmlBackedProperty(psTableName, roContractRoles))

      Case EntityList.QualifyListName("ContractTextFields")
        roContractTextFields = Nothing
        roContractTextFields = New ContractText2(Owner, EntityList.QualifyListName("ContractTextFields"), Me)
        If HasNamedValue("contract_id") Then
          roContractTextFields.Load()
        End If
        If HasNamedValue("contract_type_id") Then
          roContractTextFields.SetContractTypeId(CInt(GetRawValue("contract_type_id")))
        End If
        AddChild(New XmlBackedProperty(psTableName, roContractTextFields))

      Case EntityList.QualifyListName("ContractEvents")
        roContractEvents = Nothing
        ' Events are built from the ContractSchedules child. If that child is not there yet, a
        ' property holding Nothing is attached under ContractEvents.
        If HasValue(EntityList.QualifyListName("ContractSchedules")) Then
          Dim sch As EntityList = DirectCast(GetItemValue(EntityList.QualifyListName("ContractSchedules")), EntityList)
          roContractEvents = New ScheduleEventQuery(Owner, EntityList.QualifyListName("ContractEvents"), sch)
          roContractEvents.Load()
        End If
        AddChild(New XmlBackedProperty(psTableName, roContractEvents))

      Case EntityList.QualifyListName("ContractDocuments")
        Dim roDocuments As DocumentListing

        roDocuments = Nothing
        If HasNamedValue("contract_id") Then
          ' With an id, documents are filtered on this contract's contract_id column and loaded;
          ' without one, an empty listing is attached.
          roDocuments = New DocumentListing(Owner, EntityList.QualifyListName("ContractDocuments"), GetQualifiedName("contract_id"), CInt(GetRawValue("contract_id")))
          roDocuments.Load()
        Else
          roDocuments = New DocumentListing(Owner, EntityList.QualifyListName("ContractDocuments"))
        End If
        AddChild(New XmlBackedProperty(psTableName, roDocuments))

      Case EntityList.QualifyListName("RelatedContracts")
        roContractDocuments = New ContractSearch(0, Owner, psTableName)
        If HasNamedValue("contract_id") Then
          roContractDocuments.ApplyContractFilters(CInt(GetRawValue("contract_id")), False, True, True)
          roContractDocuments.Load()

          Dim rbHasMaster As Boolean = HasNamedValue("master_contract_id")
          ' -1 is only a placeholder; the comparison below uses it only when rbHasMaster is True.
          Dim rlMasterContractId As Integer = -1
          If rbHasMaster Then
            rlMasterContractId = CInt(GetRawValue("master_contract_id"))
          End If

          For Each roRowInSet As DataFieldBase In roContractDocuments
            Dim rcncontract As DataNode
            rcncontract = roRowInSet.GetRecord()
            Dim lsMasterChild As String = "N"
            ' Each related row is tagged. It gets M if its value from FindIntValue equals this
            ' contract's master_contract_id, and C if its own master_contract_id equals this
            ' contract's contract_id; otherwise it gets N. Example: this contract is 7 with master
            ' 3. Row 3 gets M, row 12 with master 7 gets C, and row 9 with master 5 gets N.
            If rbHasMaster And rcncontract.FindIntValue().Value = rlMasterContractId Then
              lsMasterChild = "M"
            ElseIf rcncontract.HasNamedValue("master_contract_id") Then
              ' Object.Equals compares the boxed raw values, so the two values must be of the same
              ' runtime type as well as equal.
              If rcncontract.GetRawValue("master_contract_id").Equals(GetRawValue("contract_id")) Then
                lsMasterChild = "C"
              End If
            End If
            ' Every loaded row gets a flag, N included. ChildContracts and MasterContracts rely on
            ' this when they read the flag.
            rcncontract.SetItemValue(QualifyVirtual("cm_contract", "master_child_flag"), lsMasterChild)
          Next
        End If
        ' Without a contract_id, the search is attached empty and no row is flagged.
        AddChild(New XmlBackedProperty(psTableName, roContractDocuments))

      Case EntityList.QualifyListName("ChildContracts")
        Dim loChildView As ContractSearch
        Dim rcRelatedContract As ContractRecord
        ' The list is built from the RelatedContracts child, not from a query, so that child must
        ' already be attached with its flags set.
        loChildView = DirectCast(GetItemValue(EntityList.QualifyListName("RelatedContracts")), ContractSearch)
        roContractDocuments = New ContractSearch(0, Owner, EntityList.QualifyListName("ChildContracts"))

        For Each rcRelatedContract In loChildView
          If rcRelatedContract.GetRecord().GetItemValue(QualifyVirtual("cm_contract", "master_child_flag")).ToString = "C" Then
            roContractDocuments.AddEntity(rcRelatedContract)
          End If
        Next

        AddChild(New XmlBackedProperty(psTableName, roContractDocuments))

      Case EntityList.QualifyListName("MasterContracts")
        Dim loChildView As ContractSearch
        Dim rcRelatedContract As ContractRecord

        loChildView = DirectCast(GetItemValue(EntityList.QualifyListName("RelatedContracts")), ContractSearch)
        ' Same filtering as ChildContracts, keeping the rows flagged M instead of C.
        roContractDocuments = New ContractSearch(0, Owner, EntityList.QualifyListName("MasterContracts"))

        For Each rcRelatedContract In loChildView
          If rcRelatedContract.GetRecord().GetItemValue(QualifyVirtual("cm_contract", "master_child_flag")).ToString = "M" Then
            roContractDocuments.AddEntity(rcRelatedContract)
          End If
        Next

        AddChild(New XmlBackedProperty(psTableName, roContractDocuments))

    End Select

  End Sub

  ''' <summary>
  ''' Replaces the MasterContracts child with a new search built with -1. With an id,
  ''' master_contract_id is set and only that contract is loaded. Example: an id of 42 sets
  ''' master_contract_id to 42, and MasterContracts holds contract 42. Without an id,
  ''' master_contract_id is cleared and the list stays unloaded.
  ''' </summary>
  Public Shared Sub SetMasterContract(ByVal roCurrentContract As DataNode, ByVal psMasterContractId As Integer?)
    Dim reRelatedContracts As ContractSearch
    Dim lMasterContractId As Integer = -1

    reRelatedContracts = New ContractSearch(lMasterContractId, roCurrentContract.Owner, EntityList.QualifyListName("MasterContracts"))
    roCurrentContract.SetItemValue(EntityList.QualifyListName("MasterContracts"), reRelatedContracts)
    If psMasterContractId.HasValue = True Then
      roCurrentContract.SetValue("master_contract_id", psMasterContractId.Value)
      reRelatedContracts.FilterContractId(psMasterContractId.Value)
      reRelatedContracts.Load()
    Else
      roCurrentContract.SetValue("master_contract_id", Nothing)
    End If
  End Sub

  ''' <summary>
  ''' Returns True for every contract.
  ''' </summary>
  Public Overrides Function IsHidden() As Boolean

    Return True

  End Function

  ''' <summary>
  ''' Returns True for every contract.
  ''' </summary>
  Public Overrides Function IsRequired() As Boolean

    Return True

  End Function

  ''' <summary>
  ''' Registers the rules for each contract: a key allocator for contract_id, an 8000 length limit
  ''' on narrative, required and relation rules for contract type, status and business unit, and
  ''' rules for title and counterparty name. It also registers schedule, role, master and child
  ''' checks, and the two delete rules.
  ''' </summary>
  Public Overrides Sub OnInitialized()

    AddListEntry(New UniqueKeyAllocator(Me, QualifyWithHash("cm_contract", "contract_id")))
    AddListEntry(New MaxLengthValidator(Me, QualifyWithHash(GetItemName(), "narrative"), 8000))
    AddListEntry(New RequiredValueRule(Me, QualifyWithHash("cm_contract", "contract_type_id")))
    Dim cltLink10 As New ConditionalRelation(Me, "cm_contract_type")
    cltLink10.AddUniqueField(GetQualifiedName("contract_type_id"), QualifyWithHash("cm_contract_type", "contract_type_id"))
    AddListEntry(cltLink10)
    AddListEntry(New RequiredValueRule(Me, QualifyWithHash("cm_contract", "status_type_id")))
    Dim roLink1 As New ConditionalRelation(Me, "cm_status_type")
    roLink1.AddUniqueField(GetQualifiedName("status_type_id"), QualifyWithHash("cm_status_type", "status_type_id"))
    AddListEntry(roLink1)
    AddListEntry(New RequiredValueRule(Me, GetQualifiedName("bus_unit_id")))
    Dim roLink2 As New ConditionalRelation(Me, "sec_group")
    roLink2.AddUniqueField(GetQualifiedName("bus_unit_id"), QualifyWithHash("sec_group", "sec_group_id"))
    ' The business unit must match a sec_group row whose is_bus_unit is "Y", not just any security
    ' group.
    roLink2.AddOperatorRule(QualifyWithHash("sec_group", "is_bus_unit"), CompareOperator.Equals, "Y")
    AddListEntry(roLink2)
    AddListEntry(New RequiredFieldRule(Me, GetQualifiedName("title")))
    ' This required rule is bound to the dummy OtherPartyName field, which is the same field as
    ' the free-text box in CounterpartySelectionSection. It is chained with a foreign-key filter
    ' on other_party_id.
    Dim cltOtherPartyName As New RequiredFieldRule(Me, "http://www.priritra.com/ns/data/dummy#OtherPartyName")
    AddListEntry(New RecordFilterChain(Me, cltOtherPartyName, New ColumnFilter(GetQualifiedName("other_party_id"), FieldKind.Foreign_Key)))
    AddListEntry(New ScheduleValidator(Me, EntityList.QualifyListName("ContractSchedules")))
    AddListEntry(New ScheduleStatusUpdater(Me))
    AddSourceEntry(New ContractDeletionRule(Me))
    AddSourceEntry(New ContractDeleteRule(Me))
    AddListEntry(New ContractRoleRule(Me))
    AddListEntry(New MasterContractValidator(Me))
    AddListEntry(New ChildContractValidator(Me))

  End Sub

  Public Overrides Sub OnItemAdded()

    RegisterDefinition(New ContractTypeStatusLoader(GetItemName()))
    RegisterDefinition(New SecGroupNameField(QualifyWithHash("cm_contract", "bus_unit_id")))
    RegisterDefinition(New StatusTypeLookup(GetItemName(), "status_type_id"))
    Dim coOtherPartyName As New OrganisationNameLookup(GetItemName(), "other_party_id", "http://www.priritra.com/ns/data/dummy#OtherPartyName")
    ' The lookup cache is off only for contracts in the new state set by the two user
    ' constructors; contracts loaded from a reader use the cache.
    coOtherPartyName._useCache = Me.State <> RecordState.There_Is_No_Default_View
    RegisterDefinition(coOtherPartyName)
    Dim coMasterContract As ContractNameLookup
    coMasterContract = New ContractNameLookup("cm_contract", "master_contract_id")
    RegisterDefinition(coMasterContract)
    RegisterDefinition(New ContractRelationLabel)

  End Sub

  ''' <summary>
  ''' Expects a ContractSchedules child to exist, either from OnFlagProcessed or from SetSchedule,
  ''' and casts its value to ScheduleType2.
  ''' </summary>
  Public Function GetSchedule() As ScheduleType2
    Dim rcRelationship As XmlBackedProperty = DirectCast(FindItem(EntityList.QualifyListName("ContractSchedules"), False), XmlBackedProperty)
    GetSchedule = CType(rcRelationship.GetValue(), ScheduleType2)
  End Function

  ''' <summary>
  ''' Replaces the value of an existing schedules child in place, or adds a new child under that
  ''' name.
  ''' </summary>
  Public Sub SetSchedule(ByVal roRelatedCollection As ScheduleType2)

    If HasValue(EntityList.QualifyListName("ContractSchedules")) Then
      ' Get the existing subtable
      Dim rcRelationship As XmlBackedProperty = DirectCast(FindItem(EntityList.QualifyListName("ContractSchedules"), False), XmlBackedProperty)
      rcRelationship.SetValue(roRelatedCollection)
    Else
      Dim rcRelationship As XmlBackedProperty = New XmlBackedProperty(EntityList.QualifyListName("ContractSchedules"), CType(roRelatedCollection, EntityList))
      AddChild(rcRelationship)
    End If

  End Sub

  Public Function GetContractRole() As ContractRoleCollection

    Dim rcRelationship As XmlBackedProperty = DirectCast(FindItem(EntityList.QualifyListName("ContractRoles"), False), XmlBackedProperty)
    Dim reBusOpSet As ContractRoleCollection = CType(rcRelationship.GetValue(), ContractRoleCollection)

    GetContractRole = reBusOpSet

  End Function

  ''' <summary>
  ''' Replaces the value of an existing roles child in place. Otherwise a new property is stored
  ''' with SetItemValue, not AddChild as SetSchedule does.
  ''' </summary>
  Public Sub SetContractRole(ByVal roRelatedCollection As ContractRoleCollection)

    If HasValue(EntityList.QualifyListName("ContractRoles")) Then
      ' Get the existing subtable
      Dim rcRelationship As XmlBackedProperty = DirectCast(FindItem(EntityList.QualifyListName("ContractRoles"), False), XmlBackedProperty)
      rcRelationship.SetValue(roRelatedCollection)
    Else
      Dim rcRelationship As XmlBackedProperty = New XmlBackedProperty(EntityList.QualifyListName("ContractRoles"), roRelatedCollection)
      SetItemValue(EntityList.QualifyListName("ContractRoles"), rcRelationship)
    End If

  End Sub

  Public Function GetDocument() As DocumentListing

    Dim rcRelationship As XmlBackedProperty = DirectCast(FindItem(EntityList.QualifyListName("ContractDocuments"), False), XmlBackedProperty)
    Dim reBusOpSet As DocumentListing = CType(rcRelationship.GetValue(), DocumentListing)

    GetDocument = reBusOpSet

  End Function

  ''' <summary>
  ''' Same pattern as SetContractRole, for the documents child.
  ''' </summary>
  Public Sub SetDocument(ByVal roRelatedCollection As DocumentListing)

    If HasValue(EntityList.QualifyListName("ContractDocuments")) Then
      ' Get the existing subtable
      Dim rcRelationship As XmlBackedProperty = DirectCast(FindItem(EntityList.QualifyListName("ContractDocuments"), False), XmlBackedProperty)
      rcRelationship.SetValue(roRelatedCollection)
    Else
      Dim rcRelationship As XmlBackedProperty = New XmlBackedProperty(EntityList.QualifyListName("ContractDocuments"), roRelatedCollection)
      SetItemValue(EntityList.QualifyListName("ContractDocuments"), rcRelationship)
    End If

  End Sub

  Public Function GetTextField() As ContractText2

    Dim rcRelationship As XmlBackedProperty = DirectCast(FindItem(EntityList.QualifyListName("ContractTextFields"), False), XmlBackedProperty)
    Dim reBusOpSet As ContractText2 = CType(rcRelationship.GetValue(), ContractText2)

    GetTextField = reBusOpSet

  End Function

  ''' <summary>
  ''' Same pattern as SetContractRole, for the text fields child.
  ''' </summary>
  Public Sub SetTextField(ByVal roRelatedCollection As ContractText2)

    If HasValue(EntityList.QualifyListName("ContractTextFields")) Then
      ' Get the existing subtable
      Dim rcRelationship As XmlBackedProperty = DirectCast(FindItem(EntityList.QualifyListName("ContractTextFields"), False), XmlBackedProperty)
      rcRelationship.SetValue(roRelatedCollection)
    Else
      Dim rcRelationship As XmlBackedProperty = New XmlBackedProperty(EntityList.QualifyListName("ContractTextFields"), roRelatedCollection)
      SetItemValue(EntityList.QualifyListName("ContractTextFields"), rcRelationship)
    End If

  End Sub

  ''' <summary>
  ''' Adds columns for start, end and next event dates, status, master and sub-contract requirement,
  ''' and contacts once the contract is saved.
  ''' </summary>
  Public Overrides Sub OnSaved()

    AddChild(New ContractStartDateColumn(QualifyVirtual("cm_contract", "start_date")))
    AddChild(New ContractScheduleField(QualifyVirtual("cm_contract", "end_date")))
    AddChild(New ContractSchedule(QualifyVirtual("cm_contract", "next_event_date")))
    AddChild(New ContractStatusType)
    AddChild(New MasterRequirementField)
    AddChild(New SubContractRequirement)
    AddChild(New ContactsField(True))

  End Sub

  ''' <summary>
  ''' Only runs when status_type_id is set. It reads the system_code of the first row for that
  ''' status. For a code of "C", each schedule with end_on_type "C" gets today's compact date in
  ''' end_on_ref. For any other code, or no status row, those schedules get an empty end_on_ref.
  ''' </summary>
  Public Overrides Sub OnStateChanged(ByVal roSaveAction As RecordState)

    If HasNamedValue("status_type_id") Then
      Dim lsTodayToday As String
      Dim lsCurrentStatus As String = ""

      Dim roCurrentHistoryTraySet As StatusType

      roCurrentHistoryTraySet = New StatusType(Owner, EntityList.QualifyListName("CurrentStatus"), CInt(GetRawValue("status_type_id")), True)
      roCurrentHistoryTraySet.Load()
      Dim drStatusRow1 As DataFieldBase
      For Each drStatusRow1 In roCurrentHistoryTraySet
        lsCurrentStatus = drStatusRow1.GetRecord().GetText("system_code")
        Exit For
      Next

      Select Case lsCurrentStatus
        Case "C"
          lsTodayToday = DateTimeValue.FormatCompactDate(Today)
        Case Else
          lsTodayToday = ""
      End Select

      ' Expects the ContractSchedules child to be attached, since its value is enumerated
      ' directly.
      For Each rcContractSchedule As DataFieldBase In CType(GetItemValue(EntityList.QualifyListName("ContractSchedules")), EntityList)
        If rcContractSchedule.GetRecord().GetText("end_on_type") = "C" Then
          rcContractSchedule.GetRecord().SetValue("end_on_ref", lsTodayToday)
        End If
      Next

    End If

  End Sub
End Class
