' Holds two database-backed pieces: a filtered organisation list and a panel that attaches
' uploaded contract documents to the current contract. Each OrganisationRecord filter adds a
' condition to the shared query builder before the list loads. The panel keeps one pending
' document record. LoadItems binds the description and upload controls to that record. PostCommit
' moves the record into the session's ContractDocuments listing and starts a fresh one, so several
' files can be attached in turn. Initialize or Resize(1) discards everything gathered so far.
Imports System.Web.UI.WebControls

Friend NotInheritable Class OrganisationRecord
	Inherits EntityList

	Public Sub New(pnm As DbConnectionSettings, strwhere As String)
		MyBase.New(pnm, strwhere, "co_organisation", "name", LoadMode.Default)
	End Sub

	''' <summary>
	''' Limits the organisations to those whose bus_unit_id appears in the other list.
	''' </summary>
	Public Sub New(pnm As DbConnectionSettings, strwhere As String, oth As EntityList)
		MyBase.New(pnm, strwhere, "co_organisation", "name", LoadMode.Default)

		_queryBuilder.AppendInClause("bus_unit_id", oth)
	End Sub

	Public Sub FilterByOrganisationId(OrganisationId As Integer)
		_queryBuilder.AddCondition("organisation_id", CompareOperator.Equals, New XmlFieldValue("dummy", OrganisationId))
	End Sub

	Public Sub FilterByName(name As String)
		' Wraps the name in % wildcards so it matches anywhere in the column; "acme" becomes
		' "%acme%".
		_queryBuilder.AddCondition("name", CompareOperator.[Like], New TextProperty("dummy", "%" & name & "%"))
	End Sub

	''' <summary>
	''' The active column stores "Y" or "N", so the flag is mapped to those letters.
	''' </summary>
	Public Sub FilterByActive(active As Boolean)
		Dim activeFlag As String
		If active Then
			activeFlag = "Y"
		Else
			activeFlag = "N"
		End If

		_queryBuilder.AddCondition("active", CompareOperator.Equals, New TextProperty("dummy", activeFlag))
	End Sub

	Public Sub AddEqualsFilter(tbl As EntityList, field As String, fcriteria As String, fval As String)
		_queryBuilder.AddSubQueryJoin(tbl, field, CompareOperator.Equals, fcriteria, fval)
	End Sub

	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Return New OrganisationRecord2(_database)
	End Function

	Protected Overrides Function CreateEntity(r As IDataReader) As DataFieldBase
		Return New OrganisationRecord2(_database, r)
	End Function

	Protected Overrides Function CreateInstance() As EntityList
		Return New OrganisationRecord(_database, _xmlNamespace)
	End Function

	Public Overrides Function GetListKeyNamespace() As String
		Return DataNode.QualifyWithHash("co_organisation", "organisation_id")
	End Function

End Class

Friend NotInheritable Class ContractDocumentLoader
	Inherits PersistentItem

	Protected _session As ObjectDefinition
	Protected _fileUpload As DocumentTable
	Protected _contractRecord As DocumentEntity
	Protected _userContext As SessionContext
	Protected _appContext As ScreenBase
	Protected _configuration As ContractTypeCollection
	Protected _viewState As ContractRoleCollection
	Protected _pendingItems As ArrayList

	Protected _currentIndex As Integer = -1
	Protected _itemCount As Integer = -1
	Protected _isLoaded As Boolean = False

	Protected _loadedFileNames As List(Of String)

	Private _help As ObjectDefinition

	Public Sub New(cc As ObjectDefinition, nm As ContractTypeCollection, nx As SessionContext, ni As ScreenBase)
		_session = cc
		_userContext = nx
		_appContext = ni
		_configuration = nm
		_loadedFileNames = New List(Of String)()
		CreateDocumentRecord()
	End Sub

	''' <summary>
	''' Replaces both _fileUpload and _contractRecord, so any earlier record must already have been
	''' handed to the listing. The key allocator ties the record's source_ref to the session's
	''' contract_id. It also stamps the load time and the current user_id.
	''' </summary>
	Private Sub CreateDocumentRecord()
		_fileUpload = New DocumentTable(_session.Owner)
		_contractRecord = CType(_fileUpload.GetRecord(), DocumentEntity)
		_contractRecord.AddListEntry(New UniqueKeyAllocator(CType(_contractRecord, DataNode), _session.GetQualifiedName("contract_id"), _contractRecord.GetQualifiedName("source_ref")))
		_contractRecord.SetValue("source_ns", DataNode.QualifyWithHash("cm_contract", "contract_id"))
		_contractRecord.AddChild(New DateFieldValue(_contractRecord.GetQualifiedName("dtloaded"), Now))
		_contractRecord.SetValue("loadedby", _userContext.Options.GetRawValue("user_id"))
	End Sub

	Public Overrides Function LoadItems() As IEnumerable
		Dim bc As Collection
		bc = New Collection()
		Dim lbl As String

		lbl = "File Description"

		bc.Add(New TextFieldControl(lbl, _contractRecord.GetQualifiedName("description"), _contractRecord, True, 50, _userContext, _appContext), Nothing, Nothing, Nothing)

		Dim bu As FileUploadControl
		bu = New FileUploadControl("Load Contract Document", _contractRecord.GetQualifiedName("document"), DataNode.QualifyWithHash("Dummy", "filepath"), _contractRecord, _userContext, _appContext)
		bu.SetWidth(New Unit(300))
		bc.Add(bu, Nothing, Nothing, Nothing)

		' _help must exist before UpdateHelpText runs, and PostCommit depends on it as well, so
		' LoadItems has to be called before the first commit.
		_help = New ObjectDefinition(_userContext.GetCurrentConnection(), "help")
		UpdateHelpText()
		bc.Add(New EditFieldHelpControl("", _help.GetQualifiedName("help1"), _help, _userContext, _appContext), Nothing, Nothing, Nothing)

		Return bc
	End Function

	Public Overrides Function GetTitle() As String
		Return "Attach Contract Document"
	End Function

	Public Overrides Function IsVisible() As Boolean
		' With both counters at -1, as after construction or Initialize, the first call returns
		' True without advancing. The index is only incremented while it is below the count.
		If (_currentIndex >= _itemCount) Then
			Return True
		Else
			_currentIndex += 1
		End If
		Return False
	End Function

	Public Overrides Sub PostCommit()

		' Creates the listing if it is missing, so later code can cast it without a null check.
		If _session.HasValue(EntityList.QualifyListName("ContractDocuments")) = False Then

			_session.SetItemValue(EntityList.QualifyListName("ContractDocuments"), New DocumentListing(_session.Owner, EntityList.QualifyListName("ContractDocuments")))

		End If

		If _contractRecord.HasNamedValue("document") Then

			Dim dbls As DocumentListing
			dbls = CType(_session.GetItemValue(EntityList.QualifyListName("ContractDocuments")), DocumentListing)

			' Normalises backslashes to slashes and keeps the last path segment. For example,
			' "C:\docs\plan.pdf" splits into "C:", "docs" and "plan.pdf", giving "plan.pdf".
			Dim arr_filepath As String() = _contractRecord.GetStringOrEmpty(DataNode.QualifyWithHash("dummy", "filepath")).Replace("\", "/").Split("/".ToCharArray)
			Dim filename As String = ""
			If (arr_filepath.Length > 0) Then
				filename = arr_filepath(arr_filepath.GetUpperBound(0))
			End If

			_contractRecord.SetValue("filename", filename)
			' The filled record is added before CreateDocumentRecord swaps in a new one. Reversing
			' these steps would add an empty record and lose the upload.
			dbls.AddEntity(_fileUpload)

			CreateDocumentRecord()

			_loadedFileNames.Add(filename)

			UpdateHelpText()

		End If
	End Sub

	Private Sub UpdateHelpText()
		If _loadedFileNames.Count = 0 Then
			_help.SetValue("help1", "If you wish to upload a file please select the file using the browse button. You may upload more files from the Contract Entry Screen.")
		Else
			' Lists the names already attached in upload order, for example "plan.pdf, terms.doc".
			_help.SetValue("help1", "You may load another file if you wish. The following files have already been loaded: " & String.Join(", ", _loadedFileNames.ToArray))
		End If
	End Sub

	Public Overrides Function GetMessages() As ItemCollection
		' Applies pending changes through a new persister on the current connection and returns
		' whatever message collection ApplyChanges produces.
		Dim cc As New DataPersister(_userContext.GetCurrentConnection(), False)
		Return cc.ApplyChanges()
	End Function

	Public Overrides Sub Initialize()
		Dim docs As DocumentListing
		' Always replaces the listing with an empty one, dropping documents that were attached
		' earlier in the session.
		docs = New DocumentListing(_session.Owner, EntityList.QualifyListName("ContractDocuments"))
		_session.SetItemValue(EntityList.QualifyListName("ContractDocuments"), docs)

		_loadedFileNames.Clear()

		_isLoaded = False
		_currentIndex = -1
		_itemCount = -1
	End Sub

	Public Overrides Sub Resize(a As Integer)
		' Only the value 1 resets the panel; any other value leaves its state unchanged.
		Select Case a
			Case 1
				Initialize()
		End Select
	End Sub
End Class
