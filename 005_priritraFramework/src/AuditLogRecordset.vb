''' <summary>
''' Presents audit-log entries from an EntityList as a recordset that a C1Report report can walk.
''' ApplyFilter reloads the list and copies each entry's time, type and user name, in audit_id
''' order, into a private snapshot. The move methods only shift an integer cursor over that
''' snapshot, and GetFieldValue reads the record under the cursor through the field-name table.
''' ApplyFilter must run before EOF, MoveLast or GetFieldValue, because the snapshot list is first
''' created there.
''' </summary>
Friend NotInheritable Class AuditLogRecordset
    Implements C1.C1Report.IC1ReportRecordset

    Private NotInheritable Class AuditRecord
        Public AuditTime As Date
        Public AuditType As String
        Public UserName As String
        Public Sub New(ByVal time As Date, ByVal kind As String, ByVal user As String)
            Me.AuditTime = time
            Me.AuditType = kind
            Me.UserName = user
        End Sub
    End Class

    ''' <summary>
    ''' Parallel to _fieldTypes: index i names column i for GetFieldValue and GetFieldTypes.
    ''' str_audit_time exposes the same timestamp as text.
    ''' </summary>
    Private _fieldNames() As String = {"audit_time", "str_audit_time", "audit_type", "user_name"}
    Private _fieldTypes() As Type = {GetType(Date), GetType(String), GetType(String), GetType(String)}
    ''' <summary>
    ''' Starts at -1, before the first row, until MoveFirst sets it to 0.
    ''' </summary>
    Private _position As Integer = -1
    Private _list As EntityList
    Private _record As DataNode
    Private _records As System.Collections.Generic.List(Of AuditLogRecordset.AuditRecord)
    Public Sub New(ByVal list As EntityList)
        Me._list = list
    End Sub

    Public Sub ApplyFilter(ByVal filter As String) Implements C1.C1Report.IC1ReportRecordset.ApplyFilter
        ' Each call builds a fresh snapshot, so repeated calls do not duplicate rows.
        Me._records = New System.Collections.Generic.List(Of AuditLogRecordset.AuditRecord)
        Me._list.Clear()
        'hent historik-elementer

        Me._list.Load()
        For Each item As DataFieldBase In _list.GetSortedBy(DataNode.QualifyWithHash("vw_APP_audit", "audit_id"), False)
            Dim record As DataNode = item.GetRecord
            _records.Add(New AuditRecord(System.Convert.ToDateTime(record.GetRawValue("audit_time")), record.GetText("audit_type"), record.GetText("user_name")))
        Next
    End Sub

    Public Sub ApplySort(ByVal sort As String) Implements C1.C1Report.IC1ReportRecordset.ApplySort
    End Sub

    Public Function BOF() As Boolean Implements C1.C1Report.IC1ReportRecordset.BOF
        Return Me._position = 0
    End Function

    Public Function EOF() As Boolean Implements C1.C1Report.IC1ReportRecordset.EOF
        ' With 3 records the valid positions are 0 to 2. MoveNext from 2 sets 3, which equals
        ' Count, so EOF turns true.
        Return Me._position = Me._records.Count
    End Function

    Public Function GetBookmark() As Integer Implements C1.C1Report.IC1ReportRecordset.GetBookmark
        Return Me._position
    End Function

    Public Function GetFieldNames() As String() Implements C1.C1Report.IC1ReportRecordset.GetFieldNames
        Return Me._fieldNames
    End Function

    Public Function GetFieldTypes() As System.Type() Implements C1.C1Report.IC1ReportRecordset.GetFieldTypes
        Return Me._fieldTypes
    End Function

    ''' <summary>
    ''' The index is resolved through _fieldNames, for example 1 to "str_audit_time". The value then
    ''' comes from the record at the current cursor.
    ''' </summary>
    Public Function GetFieldValue(ByVal index As Integer) As Object Implements C1.C1Report.IC1ReportRecordset.GetFieldValue
        Dim fieldName As String = Me._fieldNames(index)
        Dim result As Object
        Select Case fieldName
            Case "audit_time"
                result = _records(_position).AuditTime
            Case "str_audit_time"
                ' Formats with the current culture's default date and time pattern.
                result = _records(_position).AuditTime.ToString
            Case "audit_type"
                result = _records(_position).AuditType
            Case "user_name"
                result = _records(_position).UserName
            Case Else
                result = ""
        End Select

        Return result
    End Function

    Public Sub MoveFirst() Implements C1.C1Report.IC1ReportRecordset.MoveFirst
        Me.SetBookmark(0)
    End Sub

    Public Sub MoveLast() Implements C1.C1Report.IC1ReportRecordset.MoveLast
        ' On an empty snapshot this sets the cursor to -1.
        Me.SetBookmark(Me._records.Count - 1)
    End Sub

    Public Sub MoveNext() Implements C1.C1Report.IC1ReportRecordset.MoveNext
        Me.SetBookmark(Me._position + 1)
    End Sub

    Public Sub MovePrevious() Implements C1.C1Report.IC1ReportRecordset.MovePrevious
        Me.SetBookmark(Me._position - 1)
    End Sub

    ''' <summary>
    ''' Stores any value without a range check; every Move method passes through here.
    ''' </summary>
    Public Sub SetBookmark(ByVal bookmark As Integer) Implements C1.C1Report.IC1ReportRecordset.SetBookmark
        Me._position = bookmark
    End Sub

End Class
