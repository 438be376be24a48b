''' <summary>
''' Shows a contract's roles as a list grid, built on ListViewBase with the qualified
''' "ContractRoles" list name, with edit mode switched on in the constructor and "More &gt;&gt;&gt;"
''' as the new-button caption. For each role record, BuildGroup makes one row: a value cell for
''' role_type_id, then every child edit field of a ContractRoleField built on the same record.
''' GetItems takes the rows from the source record, sorted by the virtual sort_order column.
''' GetFirstContent returns Nothing, and the data-bound and refresh hooks are empty. A query matches
''' only when its Filter is ColumnType.None and its Label is either the role_ref column or the
''' ContractRoles list name.
''' </summary>
Friend NotInheritable Class RoleGrid
	Inherits ListViewBase


  Public Sub New(ByVal sEnclosureType As String, ByVal objSource As DataNode, ByVal objContext As SessionContext, ByVal objScreen As ScreenBase)
    MyBase.New(sEnclosureType, EntityList.QualifyListName("ContractRoles"), objSource, True, True, objContext, objScreen)
    Me._isEditMode = True
    Me.NewButtonText = "More >>>"
  End Sub

  Protected Overrides Function BuildGroup(ByVal objPrimaryDBO As DataNode, ByVal sSortOrder As String) As Collection
    Dim col As New Collection

    Dim roleCol As New ContractValueCell("Role", DataNode.QualifyWithHash("cm_contract_role", "role_type_id"), objPrimaryDBO, True, 0, Me.Context, Scripts)
    col.Add(roleCol)

    Dim partyTypeLink As IFieldContainer = New ContractRoleField("", objPrimaryDBO, False, True, Context, Scripts, Entity)
    For Each tAssignedLink As EditField In partyTypeLink.GetChildren()

      col.Add(tAssignedLink)

    Next


    Return col
  End Function

  Protected Overrides Function GetFirstContent() As DataNode
    Return Nothing
  End Function

  Protected Overrides Sub OnDataBound()
  End Sub

  Protected Overrides Sub OnRefresh()

  End Sub

  Public Overrides Function GetItems() As System.Collections.IEnumerable
    Return Me.GetSourceRecord.GetSortedBy(DataNode.QualifyVirtual("cm_contract_role", "sort_order"), True)
  End Function

  Protected Overrides Function OnMatchesDefinition(ByVal objQuery As QueryParameters) As Boolean
    Dim roleIsUnassigned As Boolean = objQuery.Filter = ColumnType.None
    Dim ownedByThisContract As Boolean = objQuery.Label = DataNode.QualifyWithHash("cm_contract_role", "role_ref")
    Dim UnassignedRoleRegister As Boolean = objQuery.Label = EntityList.QualifyListName("ContractRoles")

    Return roleIsUnassigned And (ownedByThisContract Or UnassignedRoleRegister)
  End Function

End Class
