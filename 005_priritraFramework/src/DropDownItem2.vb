Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

''' -----------------------------------------------------------------------------
''' <summary>
''' A record of the drop down items table.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Friend NotInheritable Class DropDownItem2
	Inherits DataNode

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Constructor.  Points the object at the Drop down items table
	''' </summary>
	''' <param name="objOM"></param>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Sub New(ByVal objOM As DbConnectionSettings)
		MyBase.New(objOM)

		' Records built this way start as new, not loaded.
		State = RecordState.NewRecord
	End Sub 'New

	Public Sub New(ByVal objOM As DbConnectionSettings, ByVal objReader As IDataReader)
		MyBase.New(objOM)

		' Marked as loaded before its fields are read from the current reader row.
		State = RecordState.Loaded
		LoadFromReader(objReader)
	End Sub 'New

	Public Overrides Function GetKind() As String
		Return "Dropdown Item"
	End Function 'GetKind

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Table name of the drop down items
	''' </summary>
	''' -----------------------------------------------------------------------------
	Protected Overrides Function GetItemName() As String
		GetItemName = "cm_drop_down_item"
	End Function

	Public Overrides Function GetSourceTag() As String
		Dim strOut As String
		strOut = GetText("displayName")
		GetSourceTag = strOut
	End Function

	Public Overrides Function GetPathParts() As String()
		Dim objKeys(0) As String
		' drop_down_item_id is the only key column.
		objKeys(0) = "drop_down_item_id"

		Return objKeys
	End Function

	Public Overrides Function GetPathSegments() As String()
		' An empty array: this record has no path segments.
		Dim objKeys(-1) As String
		Return objKeys
	End Function

	Public Overrides Sub OnFlagProcessed(ByVal strInput As String)
	End Sub

	Public Overrides Sub OnInitialized()
		Dim pRelationship As DependentRecordRule
		Dim relSelfReference As UniqueKeyAllocator
		Dim pDDRelationship As RequiredFieldRule
		Dim pString As MaxLengthValidator

		' The key refers to its own table, and ForceAllocate is set on it.
		relSelfReference = New UniqueKeyAllocator(CType(Me, DataNode), DataNode.QualifyWithHash("cm_drop_down_item", "drop_down_item_id"), DataNode.QualifyWithHash("cm_drop_down_item", _
		 "drop_down_item_id"))
		relSelfReference.ForceAllocate = True

		AddListEntry(relSelfReference)

		' Automatic relationship because textTypeId is always a key for a cm_text_type.
		Dim relDDTextType As UniqueKeyAllocator
		' Links text_type_id to the key of cm_text_type.
		relDDTextType = New UniqueKeyAllocator(CType(Me, DataNode), DataNode.QualifyWithHash("cm_text_type", "text_type_id"), DataNode.QualifyWithHash("cm_drop_down_item", "text_type_id"))
		AddListEntry(relDDTextType)

		' The display name is required.
		pDDRelationship = New RequiredFieldRule(Me, DataNode.QualifyWithHash("cm_drop_down_item", "displayName"))

		AddListEntry(pDDRelationship)

		' displayName holds at most 50 characters.
		pString = New MaxLengthValidator(Me, DataNode.QualifyWithHash("cm_drop_down_item", "displayName"), 50)
		AddListEntry(pString)

		' Deleting is refused while any cm_contract_text row still refers to this item.
		pRelationship = New DependentRecordRule(Me, "drop_down_item_id", "cm_contract_text", "drop_down_item_id", "Drop down item '{0}' may not be deleted because it is in use")
		AddSourceEntry(pRelationship)
	End Sub

	Public Overrides Sub OnItemAdded()
	End Sub

	Public Overrides Function MapFieldType(ByVal strPropertyType As String) As String
		' Only displayName and drop_down_item_id have a type name; any other field gives an empty
		' string.
		If strPropertyType = GetQualifiedName("displayName") Then
			Return "DMPropertyString"
		ElseIf strPropertyType = GetQualifiedName("drop_down_item_id") Then
			Return "DMPropertyInt"
		Else
			Return ""
		End If
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Marks the item for deletion (BeginEdit) when the new state is not read-only and the item is marked deleted.
	''' </summary>
	''' <param name="objSetting"></param>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Overrides Sub OnStateChanged(ByVal objSetting As RecordState)
		Dim isActive As Boolean
		' Any state other than ReadonlyDefinition: an item whose active is "D" is deleted.
		isActive = (objSetting <> RecordState.ReadonlyDefinition)

		' And does not short-circuit, so GetText("active") is read for every state.
		If (isActive And GetText("active") = "D") Then
			BeginEdit()
		End If

	End Sub
End Class
