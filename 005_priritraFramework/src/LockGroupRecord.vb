''' <summary>
''' Database record for a security lock group.
''' </summary>
Friend NotInheritable Class LockGroupRecord
    Inherits DataFieldBase

    ''' <summary>
    ''' Populates this record with values loaded from the DB.
    ''' </summary>
    ''' <param name="aDR">A record retrieved from the DB.</param>
    Public Sub New(ByVal aConnection As DbConnectionSettings, ByVal aDR As IDataReader)
        ' Bound to the sec_lock_group table by its plain name.
        MyBase.New(aConnection, "sec_lock_group", aDR)
    End Sub

    ''' <summary>
    ''' Populates this record as a new record.
    ''' </summary>
    Public Sub New(ByVal aConnection As DbConnectionSettings)
        MyBase.New(aConnection, "sec_lock_group")
    End Sub

    ''' <summary>
    ''' New rows and loaded rows both produce LockGroupRecord2, so keep this override and
    ''' CreateRecord in step.
    ''' </summary>
    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New LockGroupRecord2(Me.Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal aDR As IDataReader) As DataNode
        Return New LockGroupRecord2(Connection, aDR)
    End Function

    ''' <summary>
    ''' Returns the primary key of the dataset.
    ''' </summary>
    ''' <returns>Primary key.</returns>
    Public Overrides Function GetKeyName() As String
        ' The key is qualified with a hash, unlike the plain table name passed to the base
        ' constructor.
        Return DataNode.QualifyWithHash("sec_lock_group", "sec_lock_group_id")
    End Function

End Class
