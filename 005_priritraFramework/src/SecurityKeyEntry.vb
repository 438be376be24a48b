''' <summary>
''' The sec_key table specifies the code locks belonging to specific rows of the sec_obj table.
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class SecurityKeyEntry
    Inherits DataFieldBase

#Region "Constructors"
    ''' <summary>
    ''' Create a new business object for retrieval from the database
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal connection As DbConnectionSettings, ByVal r As System.Data.IDataReader)
        ' Builds the object from the current reader row of an existing sec_key record.
        MyBase.New(connection, "sec_key", r)
    End Sub

    ''' <summary>
    ''' Create a new business object for insertion.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal connection As DbConnectionSettings)
        MyBase.New(connection, "sec_key")
    End Sub
#End Region

#Region "Read methods"

    Protected Overrides Function CreateEmptyRecord() As DataNode
        ' Empty records for insertion share this object's connection.
        Return New SecurityKey(Me.Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal R As System.Data.IDataReader) As DataNode
        Return New SecurityKey(Me.Connection, R)
    End Function

    Public Overrides Function GetKeyName() As String
        ' Rows are keyed by the lock_id column of sec_key.
        Return DataNode.QualifyWithHash("sec_key", "lock_id")
    End Function
#End Region

End Class
