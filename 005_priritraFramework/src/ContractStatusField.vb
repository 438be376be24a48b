''' <summary>
''' A cached text field that reports whether the contract referenced by a record has system status
''' "O". CreateField looks the contract up by its contract_id through a ContractSearch and turns the
''' result into a "Y" or "N" TextProperty.
''' </summary>
Friend NotInheritable Class ContractStatusField
  Inherits CachedFieldBase

  Public Sub New(ByVal aspectRootNamespace As String)
    MyBase.New(aspectRootNamespace, False)
  End Sub

  ''' <summary>
  ''' The key ignores referencedTable and is always the field name.
  ''' </summary>
  Protected Overrides Function GetCacheKey(ByVal referencedTable As DataNode) As String
    Return Me.FieldName
  End Function

  ''' <summary>
  ''' Yields "Y" only when the referenced table has contract_id and that contract has system status
  ''' "O". A contract not found or a missing contract_id yields "N".
  ''' </summary>
  Protected Overrides Function CreateField(ByVal referencedTable As DataNode) As EntityField

    Dim bFound As Boolean = False

    If referencedTable.HasNamedValue("contract_id") Then
      Dim oneContractId As Integer = CInt(referencedTable.GetRawValue("contract_id"))
      Dim oneContractStatus As ContractRecord
      Dim oneContract As New ContractSearch(-1, referencedTable.Owner, EntityList.QualifyListName("OneContract"))
      oneContract.FilterContractId(oneContractId)
      oneContract.Load()
      ' bFound is overwritten on each row returned. If the search returns several contracts, the
      ' last one decides.
      For Each oneContractStatus In oneContract
        Dim x As String = oneContractStatus.GetRecord().GetItemValue(DataNode.QualifyVirtual("cm_contract", "system_status_code")).ToString
        bFound = (x = "O")
      Next
    End If

    If bFound = True Then
      Return New TextProperty(Me.FieldName, "Y")
    Else
      Return New TextProperty(Me.FieldName, "N")
    End If

  End Function

  Public Overrides Function GetValueText() As String
    Return DateTimeValue.FormatShortDate(CDate(Me.GetValue()))
  End Function

End Class
