Friend NotInheritable Class ContractTypeRoleEntity2
	Inherits DataFieldBase

	Public Sub New(ByVal cb As DbConnectionSettings, ByVal dataReader As IDataReader)
		' Rows map to the cm_contract_type_role table.
		MyBase.New(cb, "cm_contract_type_role", dataReader)
	End Sub

	Public Sub New(ByVal cb As DbConnectionSettings)
		MyBase.New(cb, "cm_contract_type_role")
	End Sub

	'End of EntityBuilder generated code

	Protected Overrides Function CreateEmptyRecord() As DataNode
		' Records for this list are built as ContractTypeRoleEntity on the same connection.
		Return New ContractTypeRoleEntity(Me.Connection)
	End Function

	Protected Overrides Function CreateRecord(ByVal dataReader As IDataReader) As DataNode
		Return New ContractTypeRoleEntity(Me.Connection, dataReader)
	End Function

	''' <summary>
	''' Returns the qualified key name for contract type roles
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function GetKeyName() As String
		' The key is role_type_id, qualified with the table name.
		Return DataNode.QualifyWithHash("cm_contract_type_role", "role_type_id")
	End Function
End Class
