' Business unit options of a contract type, one row for each business unit
Friend NotInheritable Class ContractTypeBusUnit
	Inherits EntityList

	Private _contractTypeId As Integer? = Nothing

	Public Sub New(ByVal pobjParentContext As DbConnectionSettings, ByVal pstrKey As String)
		MyBase.New(pobjParentContext, pstrKey, "cm_contract_type_bu", "sortingOrder", LoadMode.None)
	End Sub

	''' <summary>
	''' Lists the rows of one contract type; the rows OnAfterLoad adds get that contract type.
	''' </summary>
	Public Sub New(ByVal pobjParentContext As DbConnectionSettings, ByVal pstrKey As String, ByVal contractTypeId As Integer)
		Me.New(pobjParentContext, pstrKey)
		_contractTypeId = contractTypeId
		_queryBuilder.AddCondition("contract_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", contractTypeId))
	End Sub

	''' <summary>
	''' Hides stored rows whose selectionOption is "N". The rows OnAfterLoad adds are not affected,
	''' because they are added after the query.
	''' </summary>
	Public Sub ApplyOptionFilter()
		MyBase._queryBuilder.AddCondition("selectionOption", CompareOperator.NotEqualTo, New TextProperty("dummy", "N"))
	End Sub

#Region "Overridden Subclass Factory Method"

	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Return New ContractTypeBusinessUnit(_database)
	End Function

	Protected Overrides Function CreateEntity(ByVal drx As System.Data.IDataReader) As DataFieldBase
		Return New ContractTypeBusinessUnit(_database, drx)
	End Function

	Protected Overrides Function CreateInstance() As EntityList
		Return New ContractTypeBusUnit(_database, _xmlNamespace)
	End Function

	Public Overrides Function GetListKeyNamespace() As String
		Return DataNode.QualifyWithHash("cm_contract_type_bu", "bus_unit_id")
	End Function

#End Region

	Protected Overrides Sub OnEntityLoaded(ByVal objSource As DataFieldBase)
		'every record must be flagged unless an explicit value has been set
		If objSource.GetRecord.HasNamedValue("selectionOption") = False Then
			objSource.GetRecord.SetValue("selectionOption", "U")
		End If
	End Sub

	Protected Overrides Sub OnAfterLoad()
		'add a row for each business unit that has none yet
		Dim rstBusinessUnits As New BusUnitList(_database, EntityList.QualifyListName("AllBusinessUnits"))
		' The default group is skipped, so it never receives a row here.
		rstBusinessUnits.ExcludeDefaultGroup()
		rstBusinessUnits.Load()

		For Each objBusUnit As TargetFactory In rstBusinessUnits
			' Rows are matched on bus_unit_id, the list key. Existing rows keep their stored
			' values.
			Dim blnExists As Boolean = ContainsKey(objBusUnit.GetKeyValue)
			If blnExists = False Then
				' New relationship
				Dim objNewRow As ContractTypeBusinessUnit = CreateNewEntity()

				Dim objVarValues As ContractTypeBusinessUnit2 = objNewRow.GetRecord

				' Without a contract type ID, new rows are added with no contract_type_id.
				If _contractTypeId.HasValue Then
					objVarValues.SetValue("contract_type_id", _contractTypeId.Value)
				End If
				' The business unit ID is taken from the unit's sec_group_id.
				objVarValues.SetValue("bus_unit_id", objBusUnit.GetRecord.GetRawValue("sec_group_id"))
				' 9999 places added rows after stored rows that have a lower sorting order.
				objVarValues.SetValue("sortingOrder", 9999)
				objVarValues.SetValue("selectionOption", "N")

				AddEntity(objNewRow)
			End If
		Next

	End Sub

End Class
