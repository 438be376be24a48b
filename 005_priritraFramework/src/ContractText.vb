''' <summary>
''' Represents rows of cm_contract_text, built either empty or from a data reader row, and keyed by
''' the hash-qualified text_type_id column. The two factory overrides create ContractTextField2
''' records from this object's Connection, one empty and one filled from the given result set.
''' </summary>
Friend Class ContractText
    Inherits DataFieldBase

    Public TextTypeColumn As String

    Public Sub New(ByVal p_db As DbConnectionSettings)
        MyBase.New(p_db, "cm_contract_text")
        TextTypeColumn = DataNode.QualifyWithHash("cm_contract_text", "text_type_id")
    End Sub

    Public Sub New(ByVal p_db As DbConnectionSettings, ByVal p_datareader As IDataReader)
        MyBase.New(p_db, "cm_contract_text", p_datareader)
        TextTypeColumn = DataNode.QualifyWithHash("cm_contract_text", "text_type_id")
    End Sub

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New ContractTextField2(Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal p_resultset As System.Data.IDataReader) As DataNode
        Return New ContractTextField2(Connection, p_resultset)
    End Function

    Public Overrides Function GetKeyName() As String
        Return TextTypeColumn
    End Function

End Class
