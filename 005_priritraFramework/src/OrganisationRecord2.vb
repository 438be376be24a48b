''' <summary>
''' Record over co_organisation, keyed by organisation_id.
''' </summary>
Friend NotInheritable Class OrganisationRecord2
    Inherits DataFieldBase

    Public Sub New(ByVal pBD As DbConnectionSettings)
        MyBase.New(pBD, "co_organisation")
    End Sub

    ''' <summary>
    ''' Creates a new instance of the class, from the supplied data reader
    ''' </summary>
    ''' <param name="pBD">The database settings that this record belongs to</param>
    Public Sub New(ByVal pBD As DbConnectionSettings, ByVal dataReader As IDataReader)
        MyBase.New(pBD, "co_organisation", dataReader)
    End Sub

    ''' <summary>
    ''' Child records, whether empty or read from a reader, are built as CounterpartyEntity.
    ''' </summary>
    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New CounterpartyEntity(Me.Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal dataReader As IDataReader) As DataNode
        Return New CounterpartyEntity(Me.Connection, dataReader)
    End Function

    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("co_organisation", "organisation_id")
    End Function
End Class
