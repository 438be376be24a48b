''' <summary>
''' Lets the user pick a master contract for the bound record. InitializeScreen builds the
''' _allowableMasters search and seeds master_contract_id from any existing MasterContracts entry.
''' It then adds a selection field over that search, bound to master_contract_id. OnInitialize2
''' rebuilds the MasterContracts list from the chosen id, copying details from the matching entry in
''' _allowableMasters, so it relies on InitializeScreen having created that search first.
''' </summary>
Friend NotInheritable Class MasterContractEditScreen
	Inherits NamedFormBase

	Private _allowableMasters As ContractSearch
	Private _masterContracts As ContractSearch
	Private _isInitialised As Boolean
	Private _selectedMasterId As Integer

	Public Sub New(ByVal pRecord As DataNode, ByVal pSession As SessionContext, ByVal pParent As EditScreen)
		MyBase.New("Edit Master Contract", "SELMASTER", pRecord, pSession, pParent)
		_isInitialised = True
		BindRecord(pRecord)
		ValidateOnUpdate = True
		ShowToolbar = False
	End Sub

	Public Overrides Sub InitializeScreen()
		' A SubRequirement of "N" means no master is needed, so no search or picker is built.
		If GetSubRequirement() = "N" Then
			Exit Sub
		End If

		Dim masterField As SelectionField
		Dim masterContract As DataFieldBase

		_allowableMasters = New ContractSearch(Session.Options.FindIntValue().Value, Session.GetCurrentConnection(), EntityList.QualifyListName("AllowableMasters"))
		' Leaves the record's own contract out of the search so it can never be chosen as its own
		' master.
		If Record.FindIntValue().HasValue Then
			_allowableMasters.FilterContractIdNotEqual(Record.FindIntValue().Value)
		End If
		If Record.HasNamedValue("other_party_id") Then
			_allowableMasters.FilterContractTypeMaster(CInt(Record.GetRawValue("other_party_id")))
			_allowableMasters.Load()
		End If

		' Each existing master entry writes its id into master_contract_id, so if there are
		' several, the last one enumerated is the one the picker starts with.
		For Each masterContract In CType(Record.GetItemValue(EntityList.QualifyListName("MasterContracts")), EntityList)
			Record.SetValue("master_contract_id", masterContract.GetRecord().FindIntValue().Value)
		Next

		masterField = New SelectionField("Master Contract", Record.GetQualifiedName("master_contract_id"), Record, True, _allowableMasters, Session, Me)
		' Only SubRequirement "A" shows the field's prompt.
		masterField.ShowPrompt = (GetSubRequirement() = "A")
		AddField(masterField)
	End Sub

	Public Shared Function GetMasterChildFlagField() As String
		Return DataNode.QualifyVirtual("cm_contract", "master_child_flag")
	End Function

	Private Function GetSubRequirement() As String
		Return Record.GetItemValue(DataNode.QualifyVirtual("cm_contract", "SubRequirement")).ToString()
	End Function

	Public Overrides Sub OnInitialize2()
		Dim masterContracts As EntityList
		masterContracts = CType(Record.GetItemValue(EntityList.QualifyListName("MasterContracts")), EntityList)
		' Clears the list so that after this step it holds at most the one selected master.
		masterContracts.RemoveAllKeys()
		Dim masterKey As String = ""
		If Record.HasNamedValue("master_contract_id") Then
			masterKey = Record.GetRawValue("master_contract_id").ToString()
			masterContracts.RestoreKey(masterKey)
			' The selected key must exist in _allowableMasters. Its title, start date, status and
			' type are copied onto the new list entry so that it shows the master's current
			' details.
			Dim master As Contract2 = CType(_allowableMasters.GetByKey(masterKey).GetRecord(), Contract2)
			Dim entry As DataNode = masterContracts.GetByKey(masterKey).GetRecord()
			entry.SetValue("title", master.GetRawValue("title"))
			entry.SetItemValue(DataNode.QualifyVirtual("cm_contract", "start_date"), master.GetItemValue(DataNode.QualifyVirtual("cm_contract", "start_date")))
			entry.SetValue("status_type_id", master.GetRawValue("status_type_id"))
			entry.SetValue("contract_type_id", master.GetRawValue("contract_type_id"))
		End If
	End Sub

	Public Overrides Sub OnReturned()
	End Sub

End Class
