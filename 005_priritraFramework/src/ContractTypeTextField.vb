''' <summary>
''' For a text record, finds the sort order configured for its text type on the owning contract's
''' contract type, and returns it as an XmlFieldValue.
''' </summary>
Friend NotInheritable Class ContractTypeTextField
    Inherits CachedFieldBase

    Public Sub New(ByVal name As String)
        MyBase.New(name, False)
    End Sub

    ''' <summary>
    ''' Walks owner record, ContractTypes entry keyed by the owner's contract_type_id, its
    ''' selectedTextFields entry keyed by the record's text_type_id, then sortingOrder.
    ''' </summary>
    Protected Overloads Overrides Function CreateField(ByVal record As DataNode) As EntityField
        Dim contractTypes As EntityList = GetContractTypes(record)
        Dim contractType As DataNode = contractTypes.GetByKey(GetOwnerRecord(record).GetRawValue("contract_type_id").ToString).GetRecord
        Dim textFields As EntityList = contractType.GetItemValue(EntityList.QualifyListName("selectedTextFields"))
        Dim sortingOrder As Integer = CInt(textFields.GetByKey(record.GetRawValue("text_type_id").ToString).GetRecord.GetItemValue(DataNode.QualifyWithHash("cm_contract_type_text", "sortingOrder")))
        Return New XmlFieldValue(FieldName, sortingOrder)

    End Function

    Protected Overloads Overrides Function GetCacheKey(ByVal record As DataNode) As String
        ' Returns the same key for every record.
        Return "X"
    End Function


    ''' <summary>
    ''' The owner is reached through the record's context group schema.
    ''' </summary>
    Private Function GetOwnerRecord(ByVal record As DataNode) As DataNode
        Return record.Context.Group._schema._owner
    End Function
    Private Function GetContractTypes(ByVal record As DataNode) As EntityList
        Return GetOwnerRecord(record).GetItemValue(EntityList.QualifyListName("ContractTypes"))
    End Function
End Class
