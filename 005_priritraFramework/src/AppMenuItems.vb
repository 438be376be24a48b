''' <summary>
''' Wraps the generic EntityList around the app_menu_item table, keyed by menu_id and menu_item_no.
''' The overrides give the base list AppMenuItem rows: an empty one, one filled from a data reader,
''' or a fresh list on the same database and namespace.
''' </summary>
Friend NotInheritable Class AppMenuItems

	Inherits EntityList

	Public Sub New(ByVal database As DbConnectionSettings, ByVal xmlNamespace As String)
		MyBase.New(database, xmlNamespace, "app_menu_item", "menu_id", LoadMode.Standard, "menu_item_no", LoadMode.Standard)
	End Sub

	Public Sub New(ByVal database As DbConnectionSettings, ByVal xmlNamespace As String, ByVal index As Integer)
		MyBase.New(database, xmlNamespace, "app_menu_item", "menu_id", LoadMode.Standard, "menu_item_no", LoadMode.Standard)
		' Only items whose menu_id equals index are loaded into this list.
		_queryBuilder.AddCondition("menu_id", CompareOperator.Equals, New XmlFieldValue("dummy", index))
	End Sub

	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Return New AppMenuItem(Me._database)
	End Function

	Protected Overrides Function CreateEntity(ByVal reader As IDataReader) As DataFieldBase
		Return New AppMenuItem(Me._database, reader)
	End Function

	Protected Overrides Function CreateInstance() As EntityList
		Return New AppMenuItems(Me._database, Me._xmlNamespace)
	End Function

	Public Overrides Function GetListKeyNamespace() As String
		' The list key is menu_item_no qualified by the app_menu_item table through
		' DataNode.QualifyWithHash.
		Return DataNode.QualifyWithHash("app_menu_item", "menu_item_no")
	End Function

End Class
