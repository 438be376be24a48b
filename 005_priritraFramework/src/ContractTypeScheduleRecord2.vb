''' <summary>
''' Binds the cm_contract_type_sched table to ContractTypeSchedule nodes: both constructors pass
''' that table name to DataFieldBase, the two factory overrides build an empty node or one filled
''' from a data reader on the same connection, and the key is the hash-qualified sched_type_id.
''' </summary>
Friend NotInheritable Class ContractTypeScheduleRecord2
    Inherits DataFieldBase

    Public Sub New(ByVal p_connection As DbConnectionSettings)
        MyBase.New(p_connection, "cm_contract_type_sched")
    End Sub

    Public Sub New(ByVal p_connection As DbConnectionSettings, ByVal p_reader As IDataReader)
        MyBase.New(p_connection, "cm_contract_type_sched", p_reader)
    End Sub

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New ContractTypeSchedule(Me.Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal p_reader As System.Data.IDataReader) As DataNode
        Return New ContractTypeSchedule(Me.Connection, p_reader)
    End Function

    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("cm_contract_type_sched", "sched_type_id")
    End Function
End Class
