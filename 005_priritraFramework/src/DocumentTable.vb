''' <summary>
''' Table object for doc_document: the base class receives the table name, and the two factory
''' overrides make each record a DocumentEntity, either empty or filled from the reader's current
''' row.
''' </summary>
Friend NotInheritable Class DocumentTable
    Inherits DataFieldBase

    Public Sub New(ByVal connection As DbConnectionSettings)
        MyBase.New(connection, "doc_document")
    End Sub

    Public Sub New(ByVal connection As DbConnectionSettings, ByVal reader As IDataReader)
        MyBase.New(connection, "doc_document", reader)
    End Sub

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New DocumentEntity(Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal reader As System.Data.IDataReader) As DataNode
        Return New DocumentEntity(Connection, reader)
    End Function

    ''' <summary>
    ''' The key is qualified under 'dummy' rather than under doc_document.
    ''' </summary>
    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("dummy", "listkey")
    End Function

End Class
