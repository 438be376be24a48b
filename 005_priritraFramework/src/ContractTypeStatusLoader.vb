''' <summary>
''' Turns a contract_type_id value into display text by reading the matching cm_contract_type row
''' and returning that record's source tag, or an empty string when no row matches.
''' </summary>
Friend NotInheritable Class ContractTypeStatusLoader
	Inherits CachedLookup

	Public Sub New(ByVal a As String)
		MyBase.New(DataNode.QualifyWithHash(a, "contract_type_id"))
	End Sub

	Protected Overrides Function ResolveValue(ByVal a As Object, ByVal b As DataNode) As String
		Dim query As QueryBuilder = New QueryBuilder(b.Owner)

		Dim dr As System.Data.IDataReader = query.ReadByNumber("cm_contract_type", "contract_type_id", CInt(a))

		Dim contract_type As String = ""

		If dr.Read Then
			Dim c_contract_type As New ContractTypeRecord2(b.Owner, dr)
			contract_type = c_contract_type.GetSourceTag()
		End If

		dr.Close()

		Return contract_type
	End Function
End Class
