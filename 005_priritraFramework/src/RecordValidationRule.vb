''' <summary>
''' When CanDelete runs, looks up a row in the table named by Caption and copies its values onto the
''' record. Pairs from AddKeyValue map record columns (Values) to table columns (Entries) and form
''' the WHERE clause. AddComparison adds fixed column comparisons, and each FieldBinding names a
''' selected table column and the record field that receives it. The SQL runs on the caller's
''' connection and transaction.
''' </summary>
Friend NotInheritable Class RecordValidationRule
    Inherits SqlEntityBase

    ''' <summary>
    ''' The operator and value collections are keyed by column name, so adding the same column twice
    ''' makes Collection.Add throw.
    ''' </summary>
    Protected ComparedColumns As ArrayList
    Protected ComparisonOperators As Collection
    Protected ComparisonValues As Collection
    Protected FieldBindings As Collection

    Public Sub New(ByVal eCurRow As DataNode, ByVal strRoleTable As String, ByVal strUserKeyColumn As String, ByVal strRoleKeyColumn As String)
        MyBase.New(eCurRow)

        ComparedColumns = New ArrayList(5)
        ComparisonOperators = New Collection()
        ComparisonValues = New Collection()
        FieldBindings = New Collection()

        Me.Caption = strRoleTable
        Me.Values = New ArrayList(5)
        Me.Entries = New ArrayList(5)

        ' The user-key and role-key pair given to the constructor is always the first binding.
        FieldBindings.Add(New FieldBinding(strUserKeyColumn, strRoleKeyColumn), Nothing, Nothing, Nothing)
    End Sub

    Public Sub AddKeyValue(ByVal strColumn As String, ByVal strValueColumn As String)
        Me.Values.Add(strColumn)
        Me.Entries.Add(strValueColumn)
    End Sub

    Public Sub AddComparison(ByVal strColumn As String, ByVal eOperator As CompareOperator, ByVal kTable As Object)
        ComparedColumns.Add(strColumn)
        ComparisonOperators.Add(eOperator, strColumn, Nothing, Nothing)
        ComparisonValues.Add(kTable, strColumn, Nothing, Nothing)
    End Sub

    Public Sub AddFieldBinding(ByVal strSourceColumn As String, ByVal strSetColumn As String)
        FieldBindings.Add(New FieldBinding(strSourceColumn, strSetColumn), Nothing, Nothing, Nothing)
    End Sub

    Public Overrides Function CanDelete(ByVal eRow As DataNode, ByVal ePageParams As ItemCollection, ByVal cnDBConnection As System.Data.OleDb.OleDbConnection, ByVal trTransaction As System.Data.OleDb.OleDbTransaction) As Boolean
        Dim eReturnDefault As Boolean = True
        Dim dpAllPresent As Boolean = True

        ' The lookup is tried only if every key column has a value and none is an empty string.
        ' Example: a key holding "" skips the query, and True is returned.
        For Each strColumn As String In Me.Values
            If Not eRow.HasValue(strColumn) Then
                dpAllPresent = False
            ElseIf TypeOf eRow.GetItemValue(strColumn) Is String Then
                If eRow.GetItemValue(strColumn).ToString().Length = 0 Then
                    dpAllPresent = False
                End If
            End If
        Next

        If dpAllPresent Then
            Dim bFoundOneRecord As Boolean = True

            Dim sbJoinCriteria As New System.Text.StringBuilder(500)
            Dim sbReturnColumns As New System.Text.StringBuilder(200)

            For Each binding As FieldBinding In FieldBindings
                If sbReturnColumns.Length > 0 Then
                    sbReturnColumns.Append(",")
                End If
                ' Only the last token of each source column is selected, and that same token finds
                ' its ordinal in the reader later.
                sbReturnColumns.Append(DataNode.GetLastToken(binding.SourceColumn))
            Next

            Dim i As Integer
            For i = 0 To Me.Values.Count - 1
                Dim strColumn As String = Me.Values(i).ToString
                Dim strFilterColumn As String = Me.Entries(i).ToString

                If eRow.HasValue(strColumn) Then
                    If sbJoinCriteria.Length = 0 Then
                        sbJoinCriteria.Append("SELECT " & sbReturnColumns.ToString & " FROM " & Me.Caption & " WHERE")
                    Else
                        sbJoinCriteria.Append(" AND")
                    End If
                    ' Each filter uses the last token of the table column and the record value
                    ' rendered by ResolveValueText. The SELECT prefix is written only with the
                    ' first criterion.
                    sbJoinCriteria.Append(" " & DataNode.GetLastToken(strFilterColumn) & " = " & ResolveValueText(strColumn, eRow))
                    ' Set to False once any criterion is written, which lets the query run below.
                    bFoundOneRecord = False
                End If
            Next

            For Each strColumn As String In ComparedColumns
                sbJoinCriteria.Append(" AND " & DataNode.GetLastToken(strColumn))
                ' An operator other than the six listed raises a DataManagerException naming that
                ' operator.
                Select Case CInt(ComparisonOperators(strColumn))
                    Case CompareOperator.Equal : sbJoinCriteria.Append(" =")
                    Case CompareOperator.GreaterThan : sbJoinCriteria.Append(" >")
                    Case CompareOperator.GreaterThanOrEqual : sbJoinCriteria.Append(" >=")
                    Case CompareOperator.LessThan : sbJoinCriteria.Append(" <")
                    Case CompareOperator.LessThanOrEqual : sbJoinCriteria.Append(" <=")
                    Case CompareOperator.NotEqual : sbJoinCriteria.Append(" <>")
                    Case Else : Throw New DataManagerException("Unsupported operator type in validation rule :" & ComparisonOperators(strColumn).ToString(), Me.ToString)
                End Select
                ' Comparison values are rendered by ToSqlLiteral, while key values come from the
                ' record.
                sbJoinCriteria.Append(" " & ToSqlLiteral(ComparisonValues(strColumn)))
            Next

            If Not bFoundOneRecord Then
                Dim cmdRole As New System.Data.OleDb.OleDbCommand()
                Dim drRole As System.Data.OleDb.OleDbDataReader 'To open a DataReader

                cmdRole.CommandText = sbJoinCriteria.ToString()
                cmdRole.Transaction = trTransaction
                cmdRole.Connection = cnDBConnection
                drRole = cmdRole.ExecuteReader

                ' Only the first returned row is used. If there is none, the bound fields keep
                ' their current values.
                If drRole.Read Then
                    For Each binding As FieldBinding In FieldBindings
                        eRow.SetItemValue(binding.TargetField, drRole.GetValue(drRole.GetOrdinal(DataNode.GetLastToken(binding.SourceColumn))))
                    Next
                End If
                drRole.Close()
            End If

            If Not eReturnDefault Then AddEntry(ePageParams)
        End If

        Return eReturnDefault
    End Function

    ''' <summary>
    ''' Pairs a column read from the looked-up table (SourceColumn) with the record field it is
    ''' copied into (TargetField).
    ''' </summary>
    Friend NotInheritable Class FieldBinding
        Public SourceColumn As String
        Public TargetField As String
        Public Sub New(ByVal strSource As String, ByVal strSet As String)
            Me.SourceColumn = strSource
            Me.TargetField = strSet
        End Sub
    End Class

    Public Overrides Function GetDeleteMessage() As String
        Return "Unable to retrieve the value for this field from the database"
    End Function

End Class
