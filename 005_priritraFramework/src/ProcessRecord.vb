''' <summary>
''' Loads workflow process rows from wf_process, keyed by process_id, and wraps each row as a
''' ProcessRecord2. Depending on the constructor, the rows are unfiltered, narrowed to one process
''' id, or narrowed to a range of start times. Any loaded row without a status gets "P", so every
''' entry leaves loading with a process_status value.
''' </summary>
Friend NotInheritable Class ProcessRecord
    Inherits EntityList
    Public Description As String

    Public Sub New(ByVal pMeta As DbConnectionSettings, ByVal pNamespace As String)
        MyBase.New(pMeta, pNamespace, "wf_process", "process_id", LoadMode.Views)
    End Sub

    Public Sub New(ByVal pMeta As DbConnectionSettings, ByVal pNamespace As String, ByVal pProcessId As Integer)
        MyBase.New(pMeta, pNamespace, "wf_process", "process_id", LoadMode.Views)
        ' The XmlFieldValue only carries pProcessId into an equality condition on process_id.
        _queryBuilder.AddCondition("process_id", CompareOperator.Equals, New XmlFieldValue("dummy", pProcessId))
    End Sub

    Public Sub New(ByVal pMeta As DbConnectionSettings, ByVal pNamespace As String, ByVal pStartDate As Date, ByVal pEndDate As Date)
        MyBase.New(pMeta, pNamespace, "wf_process", "process_id", LoadMode.Views)
        Dim ddg As New DateTimeValue("dummy", pStartDate)
        Dim ddl As New DateTimeValue("dummy", pEndDate)

        ' Both bounds are inclusive, so a process that started exactly at pStartDate or at
        ' pEndDate is included.
        _queryBuilder.AddCondition("process_start_time", CompareOperator.GreaterThanOrEqualTo, ddg)
        _queryBuilder.AddCondition("process_start_time", CompareOperator.LessThanOrEqualTo, ddl)

        ' Combines the two range conditions with AND and orders the results by ascending
        ' process_id.
        _queryBuilder.AddJoinAnd()
        _queryBuilder.AddOrderBy("process_id", LoadMode.Ascending)
    End Sub

    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Return New ProcessRecord2(_database)
    End Function

    Protected Overrides Function CreateEntity(ByVal ds As IDataReader) As DataFieldBase
        Return New ProcessRecord2(_database, ds)
    End Function

    ''' <summary>
    ''' Returns an empty list with the same connection and namespace, but without any condition the
    ''' calling constructor added.
    ''' </summary>
    Protected Overrides Function CreateInstance() As EntityList
        Return New ProcessRecord(_database, _xmlNamespace)
    End Function

    Public Overrides Function GetListKeyNamespace() As String
        Return DataNode.QualifyWithHash("wf_process", "process_id")
    End Function

    Protected Overrides Sub OnEntityLoaded(ByVal pObj As DataFieldBase)
        If Not pObj.GetRecord().HasNamedValue("process_status") Then
            pObj.GetRecord().SetValue("process_status", "P")
        End If
    End Sub

End Class
