''' <summary>
''' Record list over cm_contract_type. Rows are built as ContractTypeRecord2 and are keyed by
''' contract_type_id.
''' </summary>
Friend NotInheritable Class ContractTypeRecord
    Inherits DataFieldBase

    Public Sub New(ByVal p_connection As DbConnectionSettings)
        ' Passes the table name with the connection so the base class knows which table this list
        ' covers.
        MyBase.New(p_connection, "cm_contract_type")
    End Sub

    Public Sub New(ByVal p_connection As DbConnectionSettings, ByVal p_reader As IDataReader)
        MyBase.New(p_connection, "cm_contract_type", p_reader)
    End Sub

    ''' <summary>
    ''' Each blank row is a ContractTypeRecord2 on the same connection as this list.
    ''' </summary>
    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New ContractTypeRecord2(Me.Connection)
    End Function

    ''' <summary>
    ''' Each row read from the reader is built as a ContractTypeRecord2 on this list's connection.
    ''' </summary>
    Protected Overrides Function CreateRecord(ByVal p_reader As System.Data.IDataReader) As DataNode
        Return New ContractTypeRecord2(Me.Connection, p_reader)
    End Function

    Public Overrides Function GetKeyName() As String
        ' The key column is qualified with its table name by DataNode.QualifyWithHash.
        Return DataNode.QualifyWithHash("cm_contract_type", "contract_type_id")
    End Function
End Class
