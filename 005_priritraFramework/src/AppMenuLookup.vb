' Loads app_menu rows keyed by menu_id as soon as the list is built, and the three-argument
' constructor narrows them to one app_id through an equality condition on the query builder. The
' factory overrides wrap each reader row, or a blank record, in an AppMenuEntity.
Imports System.Data.Sql
Imports System.Data.SqlClient

Imports System.ServiceModel
Imports System.ServiceModel.Description

Imports System.Security.Cryptography





Friend NotInheritable Class AppMenuLookup
	Inherits EntityList

	Public Sub New(ByVal a As DbConnectionSettings, ByVal b As String)
		MyBase.New(a, b, "app_menu", "menu_id", LoadMode.Immediate)
	End Sub

	Public Sub New(ByVal a As DbConnectionSettings, ByVal b As String, ByVal appId As Integer)
		MyBase.New(a, b, "app_menu", "menu_id", LoadMode.Immediate)
		Me._queryBuilder.AddCondition("app_id", CompareOperator.Equals, New XmlFieldValue("dummy", appId))
	End Sub

	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Return New AppMenuEntity(Me._database)
	End Function

	Protected Overrides Function CreateEntity(ByVal a As System.Data.IDataReader) As DataFieldBase
		Return New AppMenuEntity(Me._database, a)
	End Function

	Protected Overrides Function CreateInstance() As EntityList
		' Copies use the two-argument constructor, so they carry no app_id condition.
		Return New AppMenuLookup(Me._database, Me._xmlNamespace)
	End Function

	Public Overrides Function GetListKeyNamespace() As String
		Return DataNode.QualifyWithHash("app_menu", "menu_id")
	End Function

End Class
