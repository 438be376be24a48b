''' <summary>
''' Holds an abstract wrapper and an editor screen. The wrapper pairs a data record with a key name
''' and can write itself as an XML list item. Each wrapper constructor has the subclass build the
''' record, from a reader or empty, and then points the record's Context back at the wrapper. The
''' editor lets users include or exclude a contract's optional text fields through one radio list.
''' That list's rows and current values come from two lists that fields_setup builds together on
''' first use, driven by the contract type's selected text fields and their selectionOption codes.
''' </summary>
<Serializable()> _
Friend MustInherit Class DataFieldBase

	Protected Record As DataNode
	Protected FieldName As String
	Protected Caption As String = ""
	Protected Connection As DbConnectionSettings
	''' <summary>
	''' Set only by the two constructors that take extras, which cast them to an object array;
	''' otherwise it stays Nothing.
	''' </summary>
	Protected Arguments As Object()
	Public Group As EntityList

	Public Sub New(ByVal dbSettings As DbConnectionSettings, ByVal fieldKey As String, ByVal reader As IDataReader)
		Connection = dbSettings
		FieldName = fieldKey
		Record = CreateRecord(reader)
		Record.Context = Me
	End Sub

	Public Sub New(ByVal dbSettings As DbConnectionSettings, ByVal fieldKey As String)
		Connection = dbSettings
		FieldName = fieldKey
		Record = CreateEmptyRecord()
		Record.Context = Me
	End Sub

	Public Sub New(ByVal extras As Object, ByVal dbSettings As DbConnectionSettings, ByVal fieldKey As String, ByVal reader As IDataReader)
		' An extras value that is not an object array fails this cast before any other field is
		' set.
		Arguments = CType(extras, Object())
		Connection = dbSettings
		FieldName = fieldKey
		Record = CreateRecord(reader)
		Record.Context = Me
	End Sub

	Public Sub New(ByVal extras As Object, ByVal dbSettings As DbConnectionSettings, ByVal fieldKey As String)
		Arguments = CType(extras, Object())
		Connection = dbSettings
		FieldName = fieldKey
		Record = CreateEmptyRecord()
		Record.Context = Me
	End Sub

	Protected MustOverride Function CreateRecord(ByVal reader As IDataReader) As DataNode
	Protected MustOverride Function CreateEmptyRecord() As DataNode
	Public MustOverride Function GetKeyName() As String

	Public Function GetRecord() As DataNode
		Return Record
	End Function

	Public Overridable Function GetKeyValue() As String
		Return Record.GetItemValue(GetKeyName()).ToString
	End Function

	Public Sub SetCaption(ByVal text As String)
		Caption = text
	End Sub

	Public Function WriteXmlItem(ByVal parent As System.Xml.XmlNode) As System.Xml.XmlNode
		Dim nodeList As System.Xml.XmlNode
		' Produces a listitem element whose first child is a listkey element carrying the key
		' value, followed by whatever the record writes.
		nodeList = parent.AppendChild(parent.OwnerDocument.CreateNode(System.Xml.XmlNodeType.Element, "listitem", EntityList.QualifyListName("listitem")))
		Dim theTitle As System.Xml.XmlNode = parent.OwnerDocument.CreateNode(System.Xml.XmlNodeType.Element, "listkey", GetKeyName())

		theTitle.InnerText = GetKeyValue()
		nodeList.AppendChild(theTitle)
		nodeList.AppendChild(Record.WriteXml(nodeList))
		Return nodeList
	End Function

	Public Overrides Function ToString() As String
		Return GetRecord().GetSourceTag()
	End Function

End Class


<Serializable()> _
Friend NotInheritable Class TextFieldEditor
	Inherits NamedFormBase

	Protected AllowableFields As SelectableList
	Protected ContractFields As ContractText2
	Protected SelectedFields As EntityList

	Public Sub New(ByVal node As DataNode, ByVal sessionContext As SessionContext, ByVal parent As EditScreen)
		MyBase.New("Exclude or include optional user-defined fields", "SELTEXT", node, sessionContext, parent)
		BindRecord(node)
		ValidateOnUpdate = False
	End Sub


	Public Overrides Sub InitializeScreen()
		Dim lable As String = ""
		Dim fieldName As String = EntityList.QualifyListName("ContractTextFields")
		Dim field As MultiValueRadioList
		' Stored codes and captions pair by position: N shows Excluded and Y shows Included, and N
		' is also the default passed below.
		Dim values As String() = New String() {"N", "Y"}
		Dim labels As String() = New String() {"Excluded", "Included"}

		field = New MultiValueRadioList(lable, fieldName, Record, True, GetContractFields(), GetAllowableFields(), "N", DataNode.QualifyWithHash("dummy", "selected"), values, labels, Session, Me)
		field.SetActive(False)
		AddField(field)
	End Sub

	Protected Function GetAllowableFields() As EntityList
		' Both getters share one lazy setup, so whichever is called first fills both lists.
		If AllowableFields Is Nothing Then
			fields_setup()
		End If

		Return AllowableFields
	End Function

	Protected Function GetContractFields() As EntityList
		If ContractFields Is Nothing Then
			fields_setup()
		End If

		Return ContractFields
	End Function

	Private Sub fields_setup()
		' The full set of text types, used only to look up each included field's title.
		Dim allowedTextTypes As New SelectableList(Record.Owner, EntityList.QualifyListName("AllTextTypes"))

		allowedTextTypes.Load()

		AllowableFields = New SelectableList(Record.Owner, EntityList.QualifyListName("AllowableTextFields"))
		' The contract's current fields are read from the record itself rather than loaded, and
		' the cast fails if that item is of another type.
		ContractFields = CType(Record.GetItemValue(EntityList.QualifyListName("ContractTextFields")), ContractText2)

		Dim ctt As ContractTypeRecord2
		Dim ctt_rs As New ContractTypeCollection(Record.Owner, EntityList.QualifyListName("ContractType"), CInt(Record.GetRawValue("contract_type_id")))
		ctt_rs.Load()
		ctt = CType(ctt_rs.GetByKey(Record.GetRawValue("contract_type_id").ToString).GetRecord(), ContractTypeRecord2)
		SelectedFields = CType(ctt.GetItemValue(EntityList.QualifyListName("selectedTextFields")), EntityList)

		'Loop through all available text for this ContractType...
		For Each ctf As DataFieldBase In SelectedFields.GetSortedBy(DataNode.QualifyWithHash("cm_contract_type_text", "sortingOrder"), True)
			' Both default to N, so a field without a selectionOption is neither allowable nor
			' marked selected.
			Dim available As String = "N"
			Dim app As String = "N"

			If ctf.GetRecord().HasValue(DataNode.QualifyWithHash("cm_contract_type_text", "selectionOption")) Then
				app = ctf.GetRecord().GetItemValue(DataNode.QualifyWithHash("cm_contract_type_text", "selectionOption")).ToString

				If app = "R" Then
					available = "Y"
				End If
			End If

			'...only set text as selected (or selectable by users) if explicitly included for this contract type
			If app = "Y" Or app = "S" Then
				' For example, a field with selectionOption S is restored into AllowableFields and
				' given its title, while one with R or N is skipped.
				AllowableFields.RestoreKey(ctf.GetKeyValue())

				' The title shown to users is copied from the AllTextTypes entry with the same
				' key.
				AllowableFields.GetByKey(ctf.GetKeyValue()).GetRecord().SetItemValue(DataNode.QualifyWithHash("cm_text_type", "text_type_title"), allowedTextTypes.GetByKey(ctf.GetKeyValue()).GetRecord().GetSourceTag())

				If ContractFields.ContainsKey(ctf.GetKeyValue()) Then
					' A field is marked Y only if the contract already holds it; the others keep
					' the radio list's N default.
					ContractFields.GetByKey(ctf.GetKeyValue()).GetRecord().SetItemValue(DataNode.QualifyWithHash("dummy", "selected"), "Y")
				End If
			End If

		Next
	End Sub

	Public Overrides Sub OnReturned()
	End Sub
End Class
