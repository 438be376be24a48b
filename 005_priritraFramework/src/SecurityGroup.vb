' Builds a list of security groups over the sec_group table, whose entries are
' SecurityGroupRecord2 records keyed by sec_group_id. Each constructor and filter method appends
' conditions to the inherited _queryBuilder, so the filters shape whatever query the list later
' runs. The GroupScope passed to the second constructor decides which column the supplied
' dictionary restricts. AddLimitingExpression narrows the bus_unit_id values by a sec_user_group
' lookup.
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Data

''' -----------------------------------------------------------------------------
''' <summary>
''' List of security groups with filters for business units.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Friend Class SecurityGroup
	Inherits EntityList

	Public Sub New(ByVal objOM As DbConnectionSettings, ByVal strName As String)
		MyBase.New(objOM, strName, "sec_group", "sec_group_descr", LoadMode.Normal)
	End Sub 'New

	''' <summary>
	''' The keys of objFilteredDictionary feed an IN clause on bus_unit_id or sec_group_id,
	''' depending on eFilterType. Scopes equal to User add no filter.
	''' </summary>
	Public Sub New(objOM As DbConnectionSettings, strName As String, objFilteredDictionary As EntityList, eFilterType As GroupScope)
		MyBase.New(objOM, strName, "sec_group", "sec_group_descr", LoadMode.Normal)

		Select Case eFilterType
			Case GroupScope.BusinessUnit
				_queryBuilder.AppendInClause("bus_unit_id", objFilteredDictionary)
			Case GroupScope.BusinessUnitSecurityGroup
				' BeginGroup and EndGroup wrap the bus_unit_id equality and the IN clause so the
				' two conditions form one unit within the query.
				_queryBuilder.BeginGroup()
				_queryBuilder.AddCondition("bus_unit_id", CompareOperator.Equals, New XmlFieldValue("dummy", 3))
				_queryBuilder.AppendInClause("bus_unit_id", objFilteredDictionary)
				_queryBuilder.EndGroup()
			Case GroupScope.SecurityGroup
				_queryBuilder.AppendInClause("sec_group_id", objFilteredDictionary)
		End Select

	End Sub
	''' <summary>
	''' When boolIsBusinessUnitGroup is True, the same grouped equality-plus-IN shape as the
	''' BusinessUnitSecurityGroup scope is produced. Otherwise only the IN clause is added.
	''' </summary>
	Public Sub AddLimitingExpression(ByVal pDMExpression As UserRecord2, ByVal boolIsBusinessUnitGroup As Boolean)
		If boolIsBusinessUnitGroup = True Then
			_queryBuilder.BeginGroup()
			_queryBuilder.AddCondition("bus_unit_id", CompareOperator.Equals, New XmlFieldValue("dummy", 3))
		End If

		' Keeps rows whose bus_unit_id appears in a sec_user_group lookup keyed by the value from
		' pDMExpression.GetBusinessUnits().
		_queryBuilder.AppendInClauseFor("bus_unit_id", DataNode.QualifyWithHash("sec_user_group", "sec_group_id"), pDMExpression.GetBusinessUnits())

		If boolIsBusinessUnitGroup = True Then
			_queryBuilder.EndGroup()
		End If
	End Sub

	Public Sub FilterBySecGroupId(ByVal intSecGroupId As Integer)
		_queryBuilder.AddCondition("sec_group_id", CompareOperator.Equals, New XmlFieldValue("dummy", intSecGroupId))
	End Sub

	Public Sub ExcludeDefaultGroup()
		_queryBuilder.AddCondition("sec_group_id", CompareOperator.NotEqualTo, New XmlFieldValue("dummy", 3))
	End Sub

	Public Sub FilterNotBusUnit()
		_queryBuilder.AddCondition("is_bus_unit", CompareOperator.Equals, New TextProperty("dummy", "N"))
	End Sub

	Public Sub FilterBusUnit()
		_queryBuilder.AddCondition("is_bus_unit", CompareOperator.Equals, New TextProperty("dummy", "Y"))
	End Sub

	''' <summary>
	''' Adds exactly the same is_bus_unit = "N" condition as FilterNotBusUnit.
	''' </summary>
	Public Sub FilterNonBusUnitOnly()
		_queryBuilder.AddCondition("is_bus_unit", CompareOperator.Equals, New TextProperty("dummy", "N"))
	End Sub

	''' <summary>
	''' Returns the group description based on the group ID
	''' </summary>
	''' <param name="objGroupID"></param>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>
	Public Function GetDisplayNameByKey(ByVal objGroupID As String) As String
		' The record's GetSourceTag supplies the display text for the given key.
		Return GetByKey(objGroupID).GetRecord().GetSourceTag()
	End Function

	''' <summary>
	''' Only the first four names are distinct, with values 0 to 3. Each later name aliases one of
	''' them, so it selects the same branch as its target in the constructor.
	''' </summary>
	Public Enum GroupScope
		SecurityGroup
		BusinessUnit
		BusinessUnitSecurityGroup
		User
		All = SecurityGroup
		accessible = SecurityGroup
		ViewFilter = SecurityGroup
		ByViewerSecurity = SecurityGroup
		Units = SecurityGroup
		Groups = BusinessUnit
		Lookup = BusinessUnitSecurityGroup
		None = User
	End Enum

	Protected Overrides Function CreateNewEntity() As DataFieldBase
		Return New SecurityGroupRecord2(_database)
	End Function

	Protected Overrides Function CreateEntity(ByVal objReader As IDataReader) As DataFieldBase
		Return New SecurityGroupRecord2(_database, objReader)
	End Function

	''' <summary>
	''' New instances share this list's connection but are named "Groups" and start without any of
	''' this list's filters.
	''' </summary>
	Protected Overrides Function CreateInstance() As EntityList
		Return New SecurityGroup(_database, EntityList.QualifyListName("Groups"))
	End Function

	Public Overrides Function GetListKeyNamespace() As String
		Return DataNode.QualifyWithHash("sec_group", "sec_group_id")
	End Function
End Class
