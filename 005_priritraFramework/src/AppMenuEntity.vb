''' <summary>
''' Ties the app_menu table to MenuContract records. A new menu gets an empty MenuContract, and a
''' loaded menu gets one filled from a data reader. The key is the hash-qualified menu_id column.
''' </summary>
Friend NotInheritable Class AppMenuEntity
	Inherits DataFieldBase

#Region "Initialisation"

	Public Sub New(ByVal paramsIn As DbConnectionSettings)
		MyBase.New(paramsIn, "app_menu")
	End Sub

	Public Sub New(ByVal paramsIn As DbConnectionSettings, ByVal dr As System.Data.IDataReader)
		MyBase.New(paramsIn, "app_menu", dr)
	End Sub

	''' <summary>
	''' Both factory methods pass on this entity's Connection, so each record they build uses the
	''' same connection settings.
	''' </summary>
	Protected Overrides Function CreateEmptyRecord() As DataNode
		Return New MenuContract(Connection)
	End Function

	Protected Overrides Function CreateRecord(ByVal dr As System.Data.IDataReader) As DataNode
		Return New MenuContract(Connection, dr)
	End Function

	Public Overrides Function GetKeyName() As String
		Return DataNode.QualifyWithHash("app_menu", "menu_id")
	End Function

#End Region

End Class
