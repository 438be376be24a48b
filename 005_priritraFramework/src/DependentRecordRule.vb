''' <summary>
''' Blocks removal of a record while rows in another table still refer to it. ValidateRemoval counts
''' matching rows inside the caller's connection and transaction and adds a violation unless the
''' count is zero. GetRuleName supplies the message text.
''' </summary>
Friend NotInheritable Class DependentRecordRule
    Inherits ValidationRuleBase

    Protected _filterClauses As New List(Of String)

    Protected _keyField As String
    Protected _tableName As String
    Protected _foreignKeyField As String 'the key for the table 
    Protected _message As String 'error message

    Public Sub New(ByVal contract As DataNode, ByVal keyField As String, ByVal tableName As String, ByVal foreignKeyField As String, ByVal message As String)
        MyBase.New(contract)


        _keyField = keyField
        _tableName = tableName
        _foreignKeyField = foreignKeyField
        _message = message
    End Sub

    ''' <summary>
    ''' Each clause is appended as raw SQL, joined with AND, in the order it was added.
    ''' </summary>
    Public Sub AddFilterClause(ByVal clause As String)

        _filterClauses.Add(clause)

    End Sub
    Public Overrides Function ValidateRemoval(ByVal record As DataNode, ByVal violations As ItemCollection, ByVal connection As System.Data.OleDb.OleDbConnection, ByVal transaction As System.Data.OleDb.OleDbTransaction) As Boolean
        Dim isFree As Boolean = False
        Dim clause As String

        Dim sql As New Text.StringBuilder(500)
        sql.Append("SELECT COUNT(*) FROM ")
        sql.Append(_tableName)
        sql.Append(" WHERE ")
        sql.Append(_foreignKeyField)
        sql.Append(" = ")
        ' The key value is read from Contract, the node given to the constructor, and formatted by
        ' FormatValue. For ScheduleType this yields SELECT COUNT(*) FROM wf_schedule WHERE
        ' sched_type_id = followed by its key.
        sql.Append(FormatValue(Contract.GetQualifiedName(_keyField), Contract))
        For Each clause In _filterClauses
            sql.Append(" AND ")
            sql.Append(clause)
        Next
        Dim command As New System.Data.OleDb.OleDbCommand
        command.CommandText = sql.ToString
        command.Transaction = transaction
        command.Connection = connection
        Dim reader As System.Data.OleDb.OleDbDataReader
        reader = command.ExecuteReader
        ' No row, or a non-zero count, leaves isFree False, so removal is refused.
        If reader.Read = True Then
            If CInt(reader.GetValue(0)) = 0 Then
                isFree = True
            End If
        End If
        reader.Close()

        If isFree = False Then
            AddViolation(violations)
        End If

        Return isFree
    End Function


    ''' <summary>
    ''' _message is used as a format string, with the source tag of Contract substituted for {0}.
    ''' </summary>
    Public Overrides Function GetRuleName() As String
        Return String.Format(_message, Contract.GetSourceTag)
    End Function


End Class
