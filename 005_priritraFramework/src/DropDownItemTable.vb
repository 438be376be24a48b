''' <summary>
''' Lists rows of cm_drop_down_item ordered by sortingOrder. The filter methods add conditions to
''' the shared query builder before loading, and the factory overrides turn each row into a
''' DropDownItem.
''' </summary>
Friend NotInheritable Class DropDownItemTable
	Inherits EntityList

	Public Sub New(ByVal pobjParentContext As DbConnectionSettings, ByVal pstrKey As String)
		MyBase.New(pobjParentContext, pstrKey, "cm_drop_down_item ", "sortingOrder", LoadMode.None)
	End Sub

	''' <summary>
	''' Conditions accumulate on the one query builder, so calling both filter methods adds the
	''' text_type_id test twice.
	''' </summary>
	Public Sub FilterByTextTypeId(ByVal pintTextTypeId As Integer)
		MyBase._queryBuilder.AddCondition("text_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", pintTextTypeId))
	End Sub

	''' <summary>
	''' Active must equal "Y". When an item id is given, the Active test and the id test are
	''' enclosed together between BeginGroup and EndGroup. Without an id, only the Active test is
	''' added after the type test.
	''' </summary>
	Public Sub FilterActiveDropDownItems(ByVal pintTextTypeId As Integer, ByVal pintDropDownItemId As Integer?)
		MyBase._queryBuilder.AddCondition("text_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", pintTextTypeId))
		If pintDropDownItemId.HasValue Then
			MyBase._queryBuilder.BeginGroup()
		End If
		_queryBuilder.AddCondition("Active", CompareOperator.Equals, New TextProperty("dummy", "Y"))
		If pintDropDownItemId.HasValue Then
			_queryBuilder.AddCondition("drop_down_item_id", CompareOperator.Equals, New XmlFieldValue("dummy", pintDropDownItemId.Value))
			_queryBuilder.EndGroup()
		End If
	End Sub

#Region "Overridden Subclass Factory Method"

	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Return New DropDownItem(_database)
	End Function

	Protected Overrides Function CreateEntity(ByVal drx As System.Data.IDataReader) As DataFieldBase
		Return New DropDownItem(_database, drx)
	End Function

	Protected Overrides Function CreateInstance() As EntityList
		Return New DropDownItemTable(_database, _xmlNamespace)
	End Function

	''' <summary>
	''' List keys are drop_down_item_id values qualified by the table name.
	''' </summary>
	Public Overrides Function GetListKeyNamespace() As String
		Return DataNode.QualifyWithHash("cm_drop_down_item", "drop_down_item_id")
	End Function

#End Region

End Class
