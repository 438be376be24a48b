''' <summary>
''' Ties the cm_contract_type_status table to ContractTypeStatus records. It builds an empty record
''' for new rows or reads one from a data reader. The key is the hash-qualified status_type_id.
''' </summary>
Friend NotInheritable Class ContractTypeStatusEntity
	Inherits DataFieldBase

#Region "Initialisation"

	Public Sub New(ByVal paramsIn As DbConnectionSettings)
		MyBase.New(paramsIn, "cm_contract_type_status")
	End Sub

	Public Sub New(ByVal paramsIn As DbConnectionSettings, ByVal dr As System.Data.IDataReader)
		MyBase.New(paramsIn, "cm_contract_type_status", dr)
	End Sub

	''' <summary>
	''' The factories pass this entity's Connection to each record they create.
	''' </summary>
	Protected Overrides Function CreateEmptyRecord() As DataNode
		Return New ContractTypeStatus(Connection)
	End Function

	Protected Overrides Function CreateRecord(ByVal dr As System.Data.IDataReader) As DataNode
		Return New ContractTypeStatus(Connection, dr)
	End Function

	Public Overrides Function GetKeyName() As String
		Return DataNode.QualifyWithHash("cm_contract_type_status", "status_type_id")
	End Function

#End Region

End Class
