''' <summary>
''' Builds lists of security groups limited to business units. Each constructor first lets the
''' SecurityGroup base set up the connection and list name, then adds an is_bus_unit equals "Y"
''' condition to the inherited query builder. Two constructors also limit sec_group_id to groups
''' taken from a user record. SetSecurityGroup can add a further condition later, and the factory
''' overrides build each row as a TargetFactory on the same database.
''' </summary>
Friend NotInheritable Class BusUnitList
    Inherits SecurityGroup

    Public Sub New(ByVal aConnection As DbConnectionSettings, ByVal aListName As String)
        MyBase.New(aConnection, aListName)

        Me._queryBuilder.AddCondition( _
            "is_bus_unit", CompareOperator.Equals, New TextProperty("dummy", "Y"))

    End Sub

    Public Sub New(ByVal aConnection As DbConnectionSettings, ByVal aListName As String, ByVal aParentList As EntityList, ByVal aScope As SecurityGroup.GroupScope)
        MyBase.New(aConnection, aListName, aParentList, aScope)

        Me._queryBuilder.AddCondition( _
            "is_bus_unit", CompareOperator.Equals, New TextProperty("dummy", "Y"))

    End Sub

    Public Sub New(ByVal aConnection As DbConnectionSettings, ByVal aListName As String, ByVal aUser As UserRecord2)
        MyBase.New(aConnection, aListName)

        Me._queryBuilder.AddCondition( _
            "is_bus_unit", CompareOperator.Equals, New TextProperty("dummy", "Y"))
        Me._queryBuilder.AppendInClause("sec_group_id", aUser.GetBusinessUnits())

    End Sub

    Public Sub New(ByVal aConnection As DbConnectionSettings, ByVal aListName As String, ByVal aUser As UserRecord2, ByVal aFormId As String, ByVal aFilterKey As String)

        MyBase.New(aConnection, aListName)

        ' The valid lists are looked up by form id and filter key, and they feed the same
        ' sec_group_id IN clause that the business-unit constructor uses.
        Dim lGroups As EntityList = aUser.GetValidLists(aFormId, aFilterKey)
        Me._queryBuilder.AddCondition( _
            "is_bus_unit", CompareOperator.Equals, New TextProperty("dummy", "Y"))
        Me._queryBuilder.AppendInClause("sec_group_id", lGroups)

    End Sub

    Public Sub SetSecurityGroup(ByVal aGroups As EntityList, ByVal aRecLvl As Integer?)
        ' When a record level is given, its equality test and the IN clause below are wrapped
        ' between BeginGroup and EndGroup, so both calls must keep the same HasValue test; with no
        ' level, only the IN clause is added.
        If aRecLvl.HasValue Then
            Me._queryBuilder.BeginGroup()
            Me._queryBuilder.AddCondition("sec_group_id", CompareOperator.Equals, New XmlFieldValue("dummy", aRecLvl.Value))
        End If

        Me._queryBuilder.AppendInClauseFor("sec_group_id", DataNode.QualifyWithHash("cm_contract_type_bu", "bus_unit_id"), aGroups)
        If aRecLvl.HasValue Then _queryBuilder.EndGroup()

    End Sub

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New TargetFactory(Me._database)
    End Function

    Protected Overrides Function CreateEntity(ByVal aDR As IDataReader) As DataFieldBase
        Return New TargetFactory(Me._database, aDR)
    End Function

    Protected Overrides Function CreateInstance() As EntityList
        ' The new list comes from the two-argument constructor, so it keeps only the business-unit
        ' flag filter and none of the user or group limits.
        Return New BusUnitList(Me._database, EntityList.QualifyListName("BusUnits"))
    End Function
End Class
