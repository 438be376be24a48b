' Validates a record with one SQL count query. Each field registered through AddUniqueField adds
' an equality test against its column, and each AddOperatorRule adds a comparison against a fixed
' value. CanDelete checks the node has every registered field filled, then runs the query on the
' caller's connection and transaction. A zero count makes it return False and report through
' AddEntry, and GetDeleteMessage then returns the error text. The rules must be registered before
' CanDelete runs.
Imports System.Data.OleDb
Imports System.Text

' Checks that a record is unique over a set of fields and
' satisfies the given operator rules

Friend NotInheritable Class ConditionalRelation
    Inherits SqlEntityBase

    ''' <summary>
    ''' The rule column order lives in ComparedColumns, while operator and value are keyed by column
    ''' name. Registering the same column twice makes Collection.Add throw on the duplicate key.
    ''' </summary>
    Protected ComparedColumns As New ArrayList(5)
    Protected Operators As New Collection()
    Protected OperandValues As New Collection()

    Private _errorMessage As String = "This is not a valid value for this field"

    Public Sub New(ByVal node As DataNode, ByVal tableName As String)
        MyBase.New(node)
        ' The table name is appended directly after FROM in the query.
        Caption = tableName
        ' Values holds field names and Entries holds column names at the same index, so the two
        ' lists must stay parallel.
        Values = New ArrayList(5)
        Entries = New ArrayList(5)
    End Sub

    Public Sub AddUniqueField(ByVal fieldName As String, ByVal columnName As String)
        Values.Add(fieldName)
        Entries.Add(columnName)
    End Sub

    Public Sub AddOperatorRule(ByVal columnName As String, ByVal operatorType As CompareOperator, ByVal value As Object)
        ComparedColumns.Add(columnName)
        Operators.Add(operatorType, columnName)
        OperandValues.Add(value, columnName)
    End Sub

    Public Overrides Function CanDelete(ByVal node As DataNode, ByVal items As ItemCollection, _
            ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction) As Boolean

        Dim allPresent As Boolean
        Dim fieldName As String
        Dim columnName As String
        Dim result As Boolean = True

        ' All the fields must have a value :
        allPresent = True
        ' A field counts as missing if the node has no value or its value is an empty string; a
        ' non-string value always counts as present. One missing field skips the check entirely
        ' and returns True.
        For Each fieldName In Values
            If node.HasValue(fieldName) Then
                If TypeOf node.GetItemValue(fieldName) Is String Then
                    If node.GetItemValue(fieldName).ToString().Length = 0 Then
                        allPresent = False
                    End If
                End If
            Else
                allPresent = False
            End If
        Next

        If allPresent Then

            Dim noCondition As Boolean = True
            Dim i As Integer
            Dim sql As New StringBuilder(500)
            Dim parameterValues As New ArrayList(5)
            Dim parameterValue As Object
            Dim ruleColumn As String
            Dim command As OleDbCommand
            Dim reader As OleDbDataReader

            ' Example: fields a and b on table T give "SELECT COUNT(*) FROM T WHERE a = ? AND b =
            ' ?", with the two values queued in that order.
            For i = 0 To Values.Count - 1
                fieldName = Values(i).ToString()
                columnName = Entries(i).ToString()
                If node.HasValue(fieldName) Then
                    If sql.Length = 0 Then
                        sql.Append("SELECT COUNT(*) FROM " & Caption & " WHERE")
                    Else
                        sql.Append(" AND")
                    End If
                    sql.Append(" " & DataNode.GetLastToken(columnName) & " = ?")
                    parameterValues.Add(node.GetItemValue(fieldName))
                    noCondition = False
                End If
            Next

            ' Each rule clause starts with " AND", so it depends on at least one field clause
            ' coming first. With no field clauses, noCondition stays True and the query never
            ' runs.
            For Each ruleColumn In ComparedColumns
                sql.Append(" AND " & DataNode.GetLastToken(ruleColumn))
                Select Case CType(Operators(ruleColumn), CompareOperator)
                    Case CompareOperator.Equals
                        sql.Append(" =")
                    Case CompareOperator.GreaterThan
                        sql.Append(" >")
                    Case CompareOperator.GreaterThanOrEqualTo
                        sql.Append(" >=")
                    Case CompareOperator.LessThan
                        sql.Append(" <")
                    Case CompareOperator.LessThanOrEqualTo
                        sql.Append(" <=")
                    Case CompareOperator.NotEqualTo
                        sql.Append(" <>")
                    Case Else
                        ' An unknown operator throws before any database work is done.
                        Throw New DataManagerException("Unsupported operator type in validation rule :" & Operators(ruleColumn).ToString(), Me.ToString())
                End Select
                ' Rule operands are written into the SQL text through ToSqlLiteral rather than
                ' passed as parameters.
                sql.Append(" " & ToSqlLiteral(OperandValues(ruleColumn)))
            Next

            If Not noCondition Then
                command = New OleDbCommand()
                command.CommandText = sql.ToString()
                For Each parameterValue In parameterValues
                    ' OleDb parameters are positional, so they must be added in the same order as
                    ' the "?" markers above.
                    command.Parameters.AddWithValue("?", parameterValue)
                Next
                command.Transaction = transaction
                command.Connection = connection
                reader = command.ExecuteReader()
                ' Only a read row with count zero fails the check; if no row is read, the result
                ' stays True.
                If reader.Read() AndAlso CInt(reader.GetValue(0)) = 0 Then
                    result = False
                End If
                reader.Close()
            End If

            If Not result Then
                AddEntry(items)
            End If

        End If

        Return result

    End Function

    Public Sub SetErrorMessage(ByVal message As String)
        _errorMessage = message
    End Sub

    Public Overrides Function GetDeleteMessage() As String
        Return _errorMessage
    End Function

End Class
