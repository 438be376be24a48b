''' <summary>
''' Wizard step where the user picks a contract type for a contract held in the Session node.
''' Choosing a type, whether by auto-postback, by commit or by there being only one type, runs
''' UpdateDependentItems. That method reads the chosen type's record and enables or disables the
''' master contract field, text field list and details panel it was given. PostCommit also copies
''' the type's business unit and first status onto the contract, and GetMessages saves the
''' contract_type_id field through a DataPersister.
''' </summary>
Friend NotInheritable Class ContractTypeSelector
  Inherits PersistentItem

  Protected ContractTypes As EntityList
  ''' <summary>
  ''' Node for the contract being edited; every value this step reads or writes lives here.
  ''' </summary>
  Protected Session As DataNode
  Protected Context As SessionContext
  Protected Rights As ScreenBase
  Private mDetailsPanel As DetailsPanel
  Private mTextFieldList As ContractTextFieldList
  Private mMasterContractField As MasterContractField

  Public Sub New(ByVal pSession As DataNode, ByVal pContractTypes As ContractTypeCollection, ByVal pContext As SessionContext, ByVal pRights As ScreenBase, ByVal pDetailsPanel As DetailsPanel, ByVal pTextFieldList As ContractTextFieldList, ByVal pMasterContractField As MasterContractField)
    Context = pContext
    Rights = pRights
    Session = pSession
    mMasterContractField = pMasterContractField
    mDetailsPanel = pDetailsPanel
    mTextFieldList = pTextFieldList
    ContractTypes = pContractTypes
    ' With one type there is nothing to choose, so it is written straight into the session and the
    ' dependent controls are set at once.
    If ContractTypes.Count = 1 Then
      Dim lContractTypeId As Integer = CInt(CType(ContractTypes(0), DataFieldBase).GetRecord().GetRawValue("contract_type_id"))
      Session.SetValue("contract_type_id", lContractTypeId)
      UpdateDependentItems()
    End If
  End Sub

  Public Overrides Function LoadItems() As IEnumerable
    Dim lField As SelectionField
    Dim lHelpNode As ObjectDefinition
    Dim lItems As New Collection
    Dim lCaption As String = "Contract Type"
    Dim lFieldName As String = DataNode.QualifyWithHash("cm_contract", "contract_type_id")

    ' AutoPostBack makes a change of type call HandleAutoPostBack, which refreshes the dependent
    ' controls before the step is committed.
    lField = New SelectionField(lCaption, lFieldName, Session, True, ContractTypes, Context, Rights)
    lField.AutoPostBack = True
    lItems.Add(lField)

    ' The help text sits on a throwaway node so the help control has a field to read it from.
    lHelpNode = New ObjectDefinition(Context.GetCurrentConnection(), "dummy")
    lHelpNode.SetValue("contract_type_help", "If the required type of contract is unavailable please consult with the administrator of the Contract Manager system")
    lItems.Add(New EditFieldHelpControl("Note", DataNode.QualifyWithHash("dummy", "contract_type_help"), lHelpNode, Context, Rights))

    Return lItems
  End Function

  Public Overrides Function GetTitle() As String
    Return "Contract Type Selection"
  End Function

  Public Overrides Sub PostCommit()
    Dim lStatuses As ContractTypeStatus2
    ' The chosen type is found by turning the session's contract_type_id into the list key.
    Dim lRecord As ContractTypeRecord2 = CType(ContractTypes.GetByKey(Session.GetRawValue("contract_type_id").ToString()).GetRecord(), ContractTypeRecord2)

    Session.SetValue("bus_unit_id", lRecord.GetRawValue("bus_unit_id"))
    lStatuses = CType(Session.GetItemValue(EntityList.QualifyListName("ContractTypeStatuses")), ContractTypeStatus2)
    ' The loop exits after its first pass, so only the first status becomes the contract's status;
    ' an empty list leaves status_type_id as it was.
    For Each lStatus As ContractTypeStatusEntity In lStatuses
      Session.SetValue("status_type_id", lStatus.GetRecord().GetRawValue("status_type_id"))
      Exit For
    Next
    UpdateDependentItems()
  End Sub

  Public Overrides Sub HandleAutoPostBack()
    UpdateDependentItems()
  End Sub

  Private Sub UpdateDependentItems()
    Dim lRecord As ContractTypeRecord2 = CType(ContractTypes.GetByKey(Session.GetRawValue("contract_type_id").ToString()).GetRecord(), ContractTypeRecord2)

    If mMasterContractField IsNot Nothing Then
      ' Any sub_contract value other than "N" enables the field, e.g. "Y" enables it and "N"
      ' disables it.
      mMasterContractField.Enabled = lRecord.GetRawValue("sub_contract").ToString() <> "N"
    End If

    If mTextFieldList IsNot Nothing Then
      Dim lHasTextFields As Boolean
      Dim lTextFields As EntityList = CType(lRecord.GetItemValue(EntityList.QualifyListName("selectedTextFields")), EntityList)
      lHasTextFields = False
      ' The list is enabled when at least one text field has selectionOption other than "N"; an
      ' empty list leaves it disabled.
      For Each lTextField As DataFieldBase In lTextFields
        If lTextField.GetRecord().GetText("selectionOption") <> "N" Then
          lHasTextFields = True
          Exit For
        End If
      Next
      mTextFieldList.Enabled = lHasTextFields
    End If

    If mDetailsPanel IsNot Nothing Then
      Dim lHasRoleTypes As Boolean
      Dim lRoleTypes As EntityList = CType(lRecord.GetItemValue(EntityList.QualifyListName("selectedRoleTypes")), EntityList)
      lHasRoleTypes = False
      ' Same rule as for text fields: one role type not marked "N" enables the panel.
      For Each lRoleType As DataFieldBase In lRoleTypes
        If lRoleType.GetRecord().GetText("selectionOption") <> "N" Then
          lHasRoleTypes = True
          Exit For
        End If
      Next
      mDetailsPanel.Enabled = lHasRoleTypes
    End If
  End Sub

  Public Overrides Function GetMessages() As ItemCollection
    ' Only the qualified contract_type_id is marked as populated, and the messages from
    ' ApplyChanges become this step's messages.
    Dim lPersister As New DataPersister(Context.GetCurrentConnection(), False)
    lPersister.AddEntry(Session)
    Dim lPopulatedFields As String() = New String() {DataNode.QualifyWithHash("cm_contract", "contract_type_id")}
    lPersister.SetPopulatedFields(lPopulatedFields)
    Return lPersister.ApplyChanges()
  End Function

End Class
