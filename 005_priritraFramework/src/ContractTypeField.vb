''' <summary>
''' Builds a cached field that wraps a contract-type status list. If the record has a
''' contract_type_id, the list is built for that id and set to require a selection before it loads.
''' Otherwise the list is built without an id and loaded. Either way, the loaded list is returned
''' inside an XmlBackedProperty under the field name.
''' </summary>
Friend NotInheritable Class ContractTypeField
    Inherits CachedFieldBase
    Public Sub New(ByVal pFieldName As String)
        MyBase.New(pFieldName, False)
    End Sub

    Protected Overrides Function GetCacheKey(ByVal co As DataNode) As String
        Return FieldName
    End Function

    Protected Overrides Function CreateField(ByVal contentRecord As DataNode) As EntityField
        Dim statusList As ContractTypeStatus2
        If contentRecord.HasNamedValue("contract_type_id") Then
            statusList = New ContractTypeStatus2(contentRecord.Owner, FieldName, CInt(contentRecord.GetRawValue("contract_type_id")))
            statusList.RequireSelectionOption()
            statusList.Load()
        Else
            statusList = New ContractTypeStatus2(contentRecord.Owner, FieldName)
            statusList.Load()
        End If
        Return New XmlBackedProperty(FieldName, statusList)
    End Function
End Class
