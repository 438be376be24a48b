' Wraps one sec_group row as a field whose record is a SecurityGroupTable on the same connection,
' created either empty or from a data reader, and keyed by the qualified sec_group_id.
Imports System
Imports System.Data
Imports System.Data.OleDb


Friend Class SecurityGroupRecord2
    Inherits DataFieldBase
    Public Sub New(ByVal pMeta As DbConnectionSettings, ByVal co As IDataReader)
        MyBase.New(pMeta, "sec_group", co)
    End Sub
    Public Sub New(ByVal pMeta As DbConnectionSettings)
        MyBase.New(pMeta, "sec_group")
    End Sub

    Protected Overrides Function CreateRecord(ByVal ds As IDataReader) As DataNode
        Return New SecurityGroupTable(Connection, ds)
    End Function

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New SecurityGroupTable(Connection)
    End Function

    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("sec_group", "sec_group_id")
    End Function

End Class
