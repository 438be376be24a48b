' List of the text types, with filters for selection

Friend NotInheritable Class SelectableList
    Inherits EntityList

    Public Sub New(ByVal connectionSettings As DbConnectionSettings, ByVal listName As String)
        ' Every filter below appends to the shared query builder, so filters accumulate and must
        ' be added before Load.
        MyBase.New(connectionSettings, listName, "cm_text_type", "text_type_title", LoadMode.Normal)
    End Sub

    Public Sub New(ByVal connectionSettings As DbConnectionSettings, ByVal listName As String, ByVal textTypes As EntityList)
        MyBase.New(connectionSettings, listName, "cm_text_type", "text_type_title", LoadMode.Normal)
        ' Restricts rows to text type ids contained in the given list.
        _queryBuilder.AppendInClause("text_type_id", textTypes)
    End Sub

    ' Only text types of the given business units
    Public Sub FilterByBusinessUnit(ByVal businessUnits As EntityList)
        _queryBuilder.AppendInClause("bus_unit_id", businessUnits)
    End Sub

    Public Sub FilterByEntryModeEqual()
        ' Keeps text types whose entry_mode is "N"; FilterByEntryModeNotEqual selects the
        ' complement.
        _queryBuilder.AddCondition("entry_mode", CompareOperator.Equals, New TextProperty("dummy", "N"))
    End Sub

    Public Sub FilterByEntryModeNotEqual()
        _queryBuilder.AddCondition("entry_mode", CompareOperator.NotEqualTo, New TextProperty("dummy", "N"))
    End Sub

    ' Only text types used by the contracts the user may see
    Public Sub AddContractTextFilter(ByVal businessUnits As EntityList, ByVal user As UserRecord2)

        ' Scopes contracts to the user's id and the given business units. The contract texts are
        ' then joined to those contracts.
        Dim contracts As New ContractSearch(Convert.ToInt32(user.GetRawValue("user_id")), _database, QualifyListName("ContractFilter"))
        contracts.FilterBusinessUnit(businessUnits)

        Dim contractTexts As New ContractText2(_database, QualifyListName("ConText"))
        contractTexts.JoinContractOn(contracts)

        ' The subquery join keeps only text types whose id appears among those contract texts, so
        ' unused types drop out.
        _queryBuilder.AddSubQueryJoin(contractTexts, "text_type_id", CompareOperator.Equals, "cm_contract_text", "text_type_id")

    End Sub

    Public Sub FilterByTextType(ByVal textTypeId As Integer)
        _queryBuilder.AddCondition("text_type_id", CompareOperator.Equals, New XmlFieldValue("dummy", textTypeId))
    End Sub

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New TextTypeRecord(_database)
    End Function

    Protected Overrides Function CreateEntity(ByVal reader As System.Data.IDataReader) As DataFieldBase
        Return New TextTypeRecord(_database, reader)
    End Function

    Protected Overrides Function CreateInstance() As EntityList
        ' The copy reuses the same connection and list name but none of the filters added to this
        ' instance.
        Return New SelectableList(_database, _xmlNamespace)
    End Function

    Public Overrides Function GetListKeyNamespace() As String
        ' Rows are keyed by the qualified text_type_id.
        Return DataNode.QualifyWithHash("cm_text_type", "text_type_id")
    End Function

End Class
