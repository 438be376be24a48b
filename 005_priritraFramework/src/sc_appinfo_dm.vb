' TargetFilter is an abstract test of whether a record applies. TargetFactory is a
' SecurityGroupRecord2 whose created records, whether loaded from a reader or created empty, are
' BusinessUnitEntity objects on the same connection.
#Region " TargetFilter "

Friend MustInherit Class TargetFilter

	Public MustOverride Function IsApplicable(ByVal r As DataNode) As Boolean

End Class

#End Region


#Region " TargetFactory "

Friend NotInheritable Class TargetFactory
	Inherits SecurityGroupRecord2

	Public Sub New(ByVal oData As DbConnectionSettings)
		MyBase.New(oData)
	End Sub

	Public Sub New(ByVal oData As DbConnectionSettings, ByVal r As System.Data.IDataReader)
		MyBase.New(oData, r)
	End Sub

	Protected Overrides Function CreateRecord(ByVal dr As System.Data.IDataReader) As DataNode
		Return New BusinessUnitEntity(Connection, dr)
	End Function

	Protected Overrides Function CreateEmptyRecord() As DataNode
		Return New BusinessUnitEntity(Connection)
	End Function
End Class


#End Region
