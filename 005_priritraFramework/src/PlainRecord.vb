''' <summary>
''' Security group holder that passes False to each UserGroup3 base constructor and produces
''' SecurityGroupRecord nodes on its connection, empty or filled from a data reader.
''' </summary>
Friend NotInheritable Class PlainRecord
    Inherits UserGroup3

    Public Sub New(ByVal BD As DbConnectionSettings, ByVal drData As IDataReader)
        MyBase.New(BD, drData, False)
    End Sub

    Public Sub New(ByVal bd As DbConnectionSettings)
        MyBase.New(bd, False)
    End Sub

    Protected Overrides Function CreateRecord(ByVal drData As IDataReader) As DataNode
        Return New SecurityGroupRecord(Me.Connection, drData)

    End Function

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New SecurityGroupRecord(Me.Connection)

    End Function
End Class
