''' <summary>
''' Defines row wrappers for the wf_sched_event and sec_lock tables, plus a list of sec_lock rows.
''' Each wrapper has one constructor for a new row and one that reads from a data reader. Each also
''' overrides the record factories to build the matching record node on the same Connection, and
''' names its key column. LockCollection turns each loaded or new row into a LockRecord and can
''' narrow its query by lock type, and by namespace and reference.
''' </summary>
Friend NotInheritable Class WorkflowScheduleEvent2
    Inherits DataFieldBase

#Region "constructor"
    Public Sub New(ByVal database As DbConnectionSettings, ByVal dataReader As IDataReader)
        MyBase.New(database, "wf_sched_event", dataReader)
    End Sub

    Public Sub New(ByVal database As DbConnectionSettings)
        MyBase.New(database, "wf_sched_event")
    End Sub
#End Region

    ''' <summary>
    ''' Used for a new, unloaded row, whereas CreateRecord below builds the node from the reader's
    ''' current row.
    ''' </summary>
    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New WorkflowScheduleEvent(Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal dataReader As System.Data.IDataReader) As DataNode
        Return New WorkflowScheduleEvent(Connection, dataReader)
    End Function

    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("wf_sched_event", "event_id")
    End Function
End Class

#Region " sec_lock "
''' <summary>
''' Has the same shape as the class above, for sec_lock rows keyed by lock_id.
''' </summary>
Friend NotInheritable Class LockRecord
    Inherits DataFieldBase

    Public Sub New(ByVal database As DbConnectionSettings, ByVal dataReader As IDataReader)
        MyBase.New(database, "sec_lock", dataReader)
    End Sub

    Public Sub New(ByVal database As DbConnectionSettings)
        MyBase.New(database, "sec_lock")
    End Sub

    Protected Overrides Function CreateEmptyRecord() As DataNode
        Return New SecurityLock(Connection)
    End Function

    Protected Overrides Function CreateRecord(ByVal dataReader As System.Data.IDataReader) As DataNode
        Return New SecurityLock(Connection, dataReader)
    End Function

    Public Overrides Function GetKeyName() As String
        Return DataNode.QualifyWithHash("sec_lock", "lock_id")
    End Function
End Class

Friend NotInheritable Class LockCollection
    Inherits EntityList

    ''' <summary>
    ''' This constructor adds no query conditions of its own.
    ''' </summary>
    Sub New(ByVal database As DbConnectionSettings, ByVal xmlNamespace As String)
        MyBase.New(database, xmlNamespace, "sec_lock", "sec_lock_group_id", LoadMode.Normal, "lock_descr", LoadMode.Normal)
    End Sub

    Sub New(ByVal database As DbConnectionSettings, ByVal xmlNamespace As String, ByVal lockType As LockMode)
        MyBase.New(database, xmlNamespace, "sec_lock", "sec_lock_group_id", LoadMode.Normal, "lock_descr", LoadMode.Normal)
        ' FieldLock filters lock_type to "F" and DateLock filters it to "D"; any other LockMode
        ' adds no type condition.
        Select Case lockType
            Case LockMode.FieldLock
                _queryBuilder.AddCondition("lock_type", CompareOperator.Equals, New TextProperty("dummy", "F"))
            Case LockMode.DateLock
                _queryBuilder.AddCondition("lock_type", CompareOperator.Equals, New TextProperty("dummy", "D"))
        End Select
    End Sub

    ''' <summary>
    ''' Adds equality conditions on lock_ns and lock_ref on top of the optional type filter.
    ''' </summary>
    Sub New(ByVal database As DbConnectionSettings, ByVal xmlNamespace As String, ByVal lockType As LockMode, ByVal lockNamespace As String, ByVal lockRef As String)
        MyBase.New(database, xmlNamespace, "sec_lock", "sec_lock_group_id", LoadMode.Normal, "lock_descr", LoadMode.Normal)
        Select Case lockType
            Case LockMode.FieldLock
                _queryBuilder.AddCondition("lock_type", CompareOperator.Equals, New TextProperty("dummy", "F"))
            Case LockMode.DateLock
                _queryBuilder.AddCondition("lock_type", CompareOperator.Equals, New TextProperty("dummy", "D"))
        End Select
        _queryBuilder.AddCondition("lock_ns", CompareOperator.Equals, New TextProperty("dummy", lockNamespace))
        _queryBuilder.AddCondition("lock_ref", CompareOperator.Equals, New TextProperty("dummy", lockRef))
    End Sub

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New LockRecord(_database)
    End Function

    Protected Overrides Function CreateEntity(ByVal dataReader As System.Data.IDataReader) As DataFieldBase
        Return New LockRecord(_database, dataReader)
    End Function

    ''' <summary>
    ''' New instances come from the two-argument constructor, so they carry none of the type,
    ''' namespace or reference conditions.
    ''' </summary>
    Protected Overrides Function CreateInstance() As EntityList
        Return New LockCollection(_database, _xmlNamespace)
    End Function

    ''' <summary>
    ''' Entries are keyed by lock_id, the same key that LockRecord reports.
    ''' </summary>
    Public Overrides Function GetListKeyNamespace() As String
        Return DataNode.QualifyWithHash("sec_lock", "lock_id")
    End Function
End Class
#End Region
