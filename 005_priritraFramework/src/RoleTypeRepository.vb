' Provides a list over cm_role_type whose rows are created as RoleTypeEntity objects and keyed in
' the cm_role_type role_type_id namespace. It is constructed with LoadMode.None, so a caller adds
' conditions first and then calls Load, as the reminder text lookup does with a single role type
' id. ApplyContractFilter narrows the list to role types that appear in cm_contract_role for the
' contracts found by a contract search for the given user.
#Region " RoleTypeRepository "

Friend NotInheritable Class RoleTypeRepository
	Inherits EntityList

	Public Sub New( _
	  ByVal pomData As DbConnectionSettings, _
	  ByVal pstrTempTableName As String)

		MyBase.New(pomData, pstrTempTableName, "cm_role_type", "escalation_order", LoadMode.None)

	End Sub

	Public Sub AddRoleTypeCondition(ByVal AllowedServices As Integer)

		With MyBase._queryBuilder
			.AddCondition("role_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", AllowedServices))
		End With

	End Sub

	Public Sub AddBusinessUnitCondition(ByVal pBusUnit As EntityList)

		MyBase._queryBuilder.AppendInClause("bus_unit_id", pBusUnit)

	End Sub

	Public Sub ApplyContractFilter(ByVal pContract As EntityList, ByVal pUser As UserRecord2)

		Dim nUserId As Integer

		' Convert.ToInt32 throws if user_id is DBNull or not numeric, so the user record must
		' already hold a value.
		nUserId = Convert.ToInt32(pUser.GetRawValue("user_id"))

		Dim selContract As New ContractSearch(nUserId, _database, EntityList.QualifyListName("ContractFilter"))
		selContract.FilterBusinessUnit(pContract)

		Dim sel As New ContractRoleCollection(_database, EntityList.QualifyListName("ConRole"))
		sel.FilterByRecord(selContract)
		_queryBuilder.AddSubQueryJoin(sel, "role_type_id", _
		   CompareOperator.Equals, "cm_contract_role", "role_type_id")

	End Sub


	Protected Overrides Function CreateNewEntity() As DataFieldBase

		Return New RoleTypeEntity(_database)

	End Function

	Protected Overrides Function CreateEntity(ByVal dr As IDataReader) As DataFieldBase

		Return New RoleTypeEntity(_database, dr)

	End Function

	Protected Overrides Function CreateInstance() As EntityList

		Return New RoleTypeRepository(_database, _xmlNamespace)

	End Function


	Public Overrides Function GetListKeyNamespace() As String
		Return DataNode.QualifyWithHash("cm_role_type", "role_type_id")
	End Function
End Class

#End Region
