Option Strict Off

#Region "co_contact"
''' <summary>
''' Row collection for co_contact keyed by contact_id; both empty and reader-loaded rows are
''' ContactPerson.
''' </summary>
Friend NotInheritable Class ContactRecord
    Inherits DataFieldBase

    Public Sub New(ByVal settings As DbConnectionSettings, ByVal dr As IDataReader)
        MyBase.New(settings, "co_contact", dr)
    End Sub

    Public Sub New(ByVal settings As DbConnectionSettings)
        MyBase.New(settings, "co_contact")
    End Sub

#Region "Key Column"
    ''' <summary>
    ''' Empty rows are ContactPerson nodes on the inherited Connection, the same type CreateRecord
    ''' makes for rows read from a reader.
    ''' </summary>
    Protected Overrides Function CreateEmptyRecord() As DataNode
        Dim kc As DataNode
        kc = New ContactPerson(Connection)
        Return kc
    End Function

#End Region

#Region "Columns"
    ''' <summary>
    ''' Wraps the reader's current row in a ContactPerson on the same Connection.
    ''' </summary>
    Protected Overrides Function CreateRecord(ByVal dr As IDataReader) As DataNode
        Dim c As DataNode
        c = New ContactPerson(Connection, dr)
        Return c
    End Function
#End Region

    ''' <summary>
    ''' The key is contact_id qualified by the co_contact table through DataNode.QualifyWithHash,
    ''' which decides the resulting string's format.
    ''' </summary>
    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("co_contact", "contact_id")
    End Function
End Class
#End Region
