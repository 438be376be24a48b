' Collects changed data nodes, validation rules and after-save actions, then validates them and
' writes the nodes to an OLE DB database. Callers queue rows through SaveItems, QueueEntry or
' AddEntry and register rules and actions, then call SaveChanges, ApplyChanges or
' ApplyChangesSkipChecks. All three run UpdateAndValidate, but only SaveChanges reaches the write
' step. That method opens a connection and, when allowed, begins a transaction. It validates every
' queued node, then runs an INSERT, UPDATE or DELETE per node state and the after-save actions,
' and finally commits or rolls back and ends each node's edit. Messages from every step go into
' one ItemCollection that the row helpers share for the duration of a call.
Imports System.Text

Friend NotInheritable Class DataPersister

#Region "Fields"
    ''' <summary>
    ''' Combined with the per-call flag: a transaction is begun and committed only when both this
    ''' field and the argument of UpdateAndValidate are True.
    ''' </summary>
    Protected _useTransaction As Boolean
    ''' <summary>
    ''' Nothing in this class removes entries, so a second save on the same instance visits the same
    ''' nodes again, in the order they were queued.
    ''' </summary>
    Protected _pendingEntries As New List(Of PendingEntry)
    Protected _afterSaveActions As New Collection
    Protected _preValidators As New Collection
    ''' <summary>
    ''' Replaced at the start of each UpdateAndValidate; the row helpers write their messages into
    ''' it, so they depend on being called from within that method.
    ''' </summary>
    Protected _results As ItemCollection
    ''' <summary>
    ''' These two tables are handed to every list entry during validation, so what one row's entries
    ''' store is visible to later rows and later saves on this instance.
    ''' </summary>
    Protected _keyCache As New Hashtable
    Protected _identityValues As New Hashtable
    ''' <summary>
    ''' Once SetPopulatedFields has been called, only list entries whose first value is a key of
    ''' _populatedFields take part in validation.
    ''' </summary>
    Protected _hasPopulatedFields As Boolean = False
    Protected _populatedFields As New Hashtable
    ''' <summary>
    ''' Supplies both the connection string for each save and the target passed to the audit writer.
    ''' </summary>
    Public _connectionSource As DbConnectionSettings
    Private _auditUserId As Integer
    Private _auditEnabled As Boolean = False
#End Region

#Region "Constructors"
    ''' <summary>
    ''' if logging is desired, it goes as a parameter
    ''' </summary>
    ''' <param name="connectionSettings"></param>
    ''' <param name="useTransaction"></param>
    ''' <param name="auditUserId"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal connectionSettings As DbConnectionSettings, ByVal useTransaction As Boolean, ByVal auditUserId As Integer)
        _connectionSource = connectionSettings
        _useTransaction = useTransaction
        _auditUserId = auditUserId
        ' Supplying a user id is what turns auditing on; entries queued as audited are logged only
        ' by instances built with this constructor.
        _auditEnabled = True
    End Sub
    Public Sub New(ByVal connectionSettings As DbConnectionSettings, ByVal useTransaction As Boolean)
        _connectionSource = connectionSettings
        _useTransaction = useTransaction
        ' Without a user id, entries queued as audited are still written but never logged.
        _auditEnabled = False
    End Sub
#End Region

#Region "Add"

    ''' <summary>
    ''' SaveItems with auditing off for every queued row.
    ''' </summary>
    Public Sub SaveAll(ByVal items As EntityList, ByVal beginEdit As Boolean)
        SaveItems(items, beginEdit, False)
    End Sub

    Public Sub SaveItems(ByVal items As EntityList, ByVal beginEdit As Boolean, ByVal audited As Boolean)
        For Each item As DataFieldBase In items
            ' With beginEdit, rows still in insert state are left out of the queue entirely and so
            ' are not written; without it every live row is queued as it is.
            If item.GetRecord().State = RecordState.insert And beginEdit Then
                'don't add to the list
            Else
                If beginEdit Then
                    item.GetRecord().BeginEdit()
                End If

                QueueEntry(item.GetRecord(), audited)
            End If
        Next
        ' Process deleted items after all rows have been processed
        For Each item As DataFieldBase In items.GetDeletedItems()
            ' Deleted rows are queued after all live rows, so their DELETE statements run after
            ' the list's inserts and updates; they always get BeginEdit, whatever beginEdit says.
            item.GetRecord().BeginEdit()
            QueueEntry(item.GetRecord(), audited)
        Next

    End Sub

    ''' <summary>
    ''' The audited flag only takes effect if this instance was built with an audit user id.
    ''' </summary>
    Public Sub QueueEntry(ByVal node As DataNode, ByVal audited As Boolean)
        '' Create and add to list
        _pendingEntries.Add(New PendingEntry(node, audited))
    End Sub

    ''' <summary>
    ''' Same as QueueEntry with auditing off.
    ''' </summary>
    Public Sub AddEntry(ByVal node As DataNode)
        '' Create and add to list
        _pendingEntries.Add(New PendingEntry(node, False))
    End Sub

    ''' <summary>
    ''' Pre-validators run before any row check, on the same connection and transaction, and
    ''' ApplyChangesSkipChecks bypasses them entirely.
    ''' </summary>
    Public Sub AddPreValidator(ByVal rule As ValidationRule)
        _preValidators.Add(rule)
    End Sub

    ''' <summary>
    ''' Actions run in the order added, only from SaveChanges, after all rows are written and before
    ''' the commit or rollback.
    ''' </summary>
    Public Sub AddAfterSaveAction(ByVal action As AfterSaveAction)
        _afterSaveActions.Add(action)
    End Sub

#End Region

#Region "Update "

    ''' <summary>
    ''' Validates, writes, runs after-save actions and finishes with commit or rollback, using a
    ''' transaction only if the instance was created with useTransaction True.
    ''' </summary>
    Public Function SaveChanges() As ItemCollection
        Dim results As ItemCollection
        results = UpdateAndValidate(True, True, False)
        Return results
    End Function

    ''' <summary>
    ''' Passing useTransaction False also skips the write, after-save and commit steps in
    ''' UpdateAndValidate, so this only validates the queued rows and reports a saved message when
    ''' they pass.
    ''' </summary>
    Public Function ApplyChanges() As ItemCollection
        Dim results As ItemCollection
        results = UpdateAndValidate(False, True, False)
        Return results
    End Function

    ''' <summary>
    ''' No pre-validator is called, and every entry, whatever its state, goes only through the
    ''' removal checks of ValidateRelations; as with ApplyChanges, nothing is written.
    ''' </summary>
    Public Function ApplyChangesSkipChecks() As ItemCollection
        Dim results As ItemCollection
        ' argument transaction is set to false, means that this method never uses transaction
        ' validation of all contained tables is performed, even if validation at table level is turned off
        results = UpdateAndValidate(False, True, True)
        Return results
    End Function

    ''' <summary>
    ''' Steps run in a fixed order, each gated by canContinue: connect, begin transaction, validate,
    ''' write, after-save actions, commit or rollback, close. A failed connect or transaction start
    ''' skips everything up to the close. A validation failure skips writes and actions but still
    ''' rolls back. Exceptions are recorded as messages where they occur, kept in lastError, and the
    ''' last one is rethrown only after the connection is closed.
    ''' </summary>
    Private Function UpdateAndValidate(ByVal useTransaction As Boolean, ByVal validate As Boolean, ByVal skipChecks As Boolean) As ItemCollection
        Dim canContinue As Boolean = True
        Dim connected As Boolean
        Dim noRowChanges As Boolean
        Dim succeeded As Boolean = True
        Dim isValid As Boolean
        Dim connection As OLEDB.OleDbConnection = Nothing
        connected = False
        Dim node As DataNode
        Dim entry As PendingEntry
        Dim rule As ValidationRule
        Dim transaction As OLEDB.OleDbTransaction
        Dim results As ItemCollection
        Dim lastError As Exception = Nothing
        'initialize messages object
        _results = New ItemCollection
        results = _results
        If canContinue Then
            'connect to database
            connection = New OLEDB.OleDbConnection
            Try
                connection.ConnectionString = GetConnectionString()
                connection.Open()
                connected = True
            Catch ex As Exception
                lastError = ex
                ' connected stays False here, so none of the later steps touch the connection,
                ' including the close.
                _results.Add(New QueryParameters(MessageKind.DatabaseError, ColumnInfo.ConnectionFailed, ColumnType.Active))
                canContinue = False
            End Try
        End If

        'starts transaction
        transaction = Nothing
        ' And binds tighter than AndAlso, so this reads (canContinue And useTransaction) AndAlso
        ' _useTransaction; with the instance flag False, transaction stays Nothing and later
        ' statements run without one.
        If canContinue And useTransaction AndAlso _useTransaction Then
            Try
                transaction = connection.BeginTransaction
            Catch ex As Exception
                lastError = ex
                _results.Add(New QueryParameters(MessageKind.DatabaseError, ColumnInfo.TransactionFailed, ColumnType.Active))
                canContinue = False
            End Try
        End If

        entry = Nothing
        node = Nothing
        isValid = True
        If canContinue And validate Then
            Try
                ' Every rule runs even after one fails, so all of their messages are collected.
                For Each rule In _preValidators
                    If skipChecks Then
                        'skip validation
                    Else
                        If Not rule.Validate(_results, connection, transaction) Then
                            isValid = False
                        End If
                    End If
                Next

                For Each entry In _pendingEntries
                    node = entry.Table
                    ' Deleted rows, or every row under skipChecks, get only removal checks; other
                    ' rows go through SaveRelatedRows, which is passed the validity so far, so key
                    ' allocators run only while nothing has failed yet.
                    If (node.State = RecordState.delete Or skipChecks) Then
                        If Not Me.ValidateRelations(node, connection, transaction, useTransaction) Then
                            isValid = False
                        End If

                    Else
                        If Not Me.SaveRelatedRows(node, connection, transaction, useTransaction, isValid) Then
                            isValid = False
                        End If
                    End If
                Next

                If isValid Then
                    If useTransaction Then
                        '' Do not log. Log after Commit
                    Else
                        ' Without a transaction there is no commit step to report success from, so
                        ' the saved message is added here instead.
                        _results.Add(New QueryParameters(MessageKind.RecordSaved, ColumnInfo.Save, ColumnType.Active))
                    End If
                Else
                    'Validation failed, reject changes
                    _results.Add(New QueryParameters(MessageKind.ValidationError, ColumnInfo.Save, ColumnType.Active, "", "", node))
                    ' The error message above carries node, which is the last entry visited rather
                    ' than the one that failed, or Nothing for an empty queue; succeeded False
                    ' still leads to a rollback below.
                    canContinue = False      ' no database action
                    succeeded = False      ' validation failed
                End If

            Catch ex As Exception
                ' An exception from a rule or check stops validation of the remaining entries and
                ' is rethrown at the end.
                lastError = ex
                succeeded = False
                canContinue = False
                _results.Add(New QueryParameters(MessageKind.DatabaseError, ColumnInfo.Save, ColumnType.Active))
            End Try

        End If

        '   apply updates
        noRowChanges = True
        ' Reached only from SaveChanges after validation passed; with the instance flag off,
        ' transaction is Nothing and each statement takes effect on its own.
        If canContinue And useTransaction Then

            Try
                For Each entry In _pendingEntries
                    node = entry.Table

                    ' The Select below reads State again after this call, so if the call changes
                    ' State, the new value decides which statement runs.
                    node.OnStateChanged(node.State)
                    Select Case node.State
                        Case RecordState.update ' update row
                            noRowChanges = False
                            ' A failed statement only clears succeeded; the loop continues with
                            ' later entries, so every failing statement leaves its own message.
                            If Not Me.UpdateRow(node, connection, transaction) Then
                                succeeded = False
                            Else
                                ' The audit record is written right after each successful
                                ' statement and before the commit, keyed by the value from
                                ' GetLastNullableInt.
                                If entry.IsAudited And _auditEnabled Then

                                    AuditLogger.WriteAuditRecord(_connectionSource, node.GetName2(), AuditLogger.AuditAction.Uec, node.GetLastNullableInt().Value, _auditUserId)
                                End If
                            End If
                        Case RecordState.insert ' insert row
                            noRowChanges = False
                            If Not Me.InsertRow(node, connection, transaction) Then
                                succeeded = False
                            Else
                                If entry.IsAudited And _auditEnabled Then
                                    AuditLogger.WriteAuditRecord(_connectionSource, node.GetName2(), AuditLogger.AuditAction.Uea, node.GetLastNullableInt().Value, _auditUserId)
                                End If
                            End If
                        Case RecordState.delete ' delete row
                            If Not Me.DeleteRow(node, connection, transaction) Then
                                succeeded = False
                            Else
                                If entry.IsAudited And _auditEnabled Then

                                    AuditLogger.WriteAuditRecord(_connectionSource, node.GetName2(), AuditLogger.AuditAction.Ued, node.GetLastNullableInt().Value, _auditUserId)
                                End If
                            End If
                    End Select
                Next

            Catch ex As Exception
                ' An exception here, including one from an audit write, abandons the remaining
                ' entries.
                lastError = ex
                succeeded = False

                _results.Add(New QueryParameters(MessageKind.DatabaseError, ColumnInfo.Save, ColumnType.Active))
            End Try

        End If

        ' Write failures do not clear canContinue, so actions still run after a failed write; each
        ' action's exception is recorded, the next action still runs, and any failure turns the
        ' commit into a rollback.
        If canContinue And useTransaction Then
            Dim action As AfterSaveAction
            For Each action In _afterSaveActions
                Try
                    action.Execute()
                Catch ex As Exception
                    lastError = ex
                    succeeded = False
                    _results.Add(New QueryParameters(MessageKind.DatabaseError, ColumnInfo.Save, ColumnType.Active))
                End Try
            Next
        End If
        ' Finish transaction
        If connected And useTransaction Then
            ' With the instance flag off no transaction exists, so neither branch runs: nodes stay
            ' in edit and inserted nodes keep their insert state.
            If _useTransaction AndAlso transaction IsNot Nothing Then
                If succeeded Then
                    ' Commit and free transaction
                    Try
                        transaction.Commit()
                        ' For transactional saves, success is reported only once the commit has
                        ' gone through.
                        _results.Add(New QueryParameters(MessageKind.RecordSaved, ColumnInfo.Save, ColumnType.Active))
                        ' Inserted rows now exist, so a later save of the same rows updates them.
                        For Each pending As PendingEntry In _pendingEntries
                            If pending.Table.State = RecordState.insert Then pending.Table.State = RecordState.update
                        Next
                        ' If Commit throws, the catch skips this call and the nodes stay in edit.
                        FinalizeEntries()
                    Catch ex As Exception
                        lastError = ex
                        _results.Add(New QueryParameters(MessageKind.DatabaseError, ColumnInfo.CommitFailed, ColumnType.Active))
                    End Try
                Else
                    ' Rollback transaction and free transaction
                    Try
                        ' Reached for validation failures as well as for failed writes or
                        ' after-save actions.
                        transaction.Rollback()
                        ' also undo unique key generation
                        For Each pending As PendingEntry In _pendingEntries
                            Dim rolledBack As DataNode = pending.Table
                            ' Each value stored in _identityValues is treated as a child name: a
                            ' value "OrderId" removes that child from every queued node still in
                            ' insert state that has it, so the node carries no key from the
                            ' rolled-back work.
                            For Each keyName As String In _identityValues.Values
                                If rolledBack.State = RecordState.insert And rolledBack.HasValue(keyName) Then
                                    rolledBack.RemoveChild(keyName)
                                End If
                            Next
                        Next
                        ' Edits are ended here as after a commit.
                        FinalizeEntries()
                    Catch ex As Exception
                        lastError = ex
                        _results.Add(New QueryParameters(MessageKind.DatabaseError, ColumnInfo.RollbackFailed, ColumnType.Active))
                    End Try
                End If
            End If
        End If
        ' The close runs on every path where the open succeeded, including before the rethrow
        ' below.
        If connected Then

            'close connection
            connection.Close()
        End If
        If lastError IsNot Nothing Then
            ' Only the last exception becomes the inner exception; earlier ones survive only as
            ' messages in the collection, which the caller does not receive when this throws.
            Throw New Exception("UpdateAndValidate Failed", lastError)
        End If
        Return results
    End Function


    ''' <summary>
    ''' Validates one row and performs a number of tests and operations on validity.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <param name="connection"></param>
    ''' <param name="transaction"></param>
    ''' <param name="dirty"></param>
    ''' <param name="checkAgain"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function SaveRelatedRows(ByVal node As DataNode, ByVal connection As OLEDB.OleDbConnection, ByVal transaction As OLEDB.OleDbTransaction, ByVal dirty As Boolean, ByVal checkAgain As Boolean) As Boolean
        ' Makes two passes over the node's list entries. The first covers every entry that is not
        ' a UniqueKeyAllocator; the second covers the allocators, and runs only if the first pass
        ' passed and checkAgain is True. Before CanDelete is called, each entry gets the dirty
        ' flag and the shared alias and lookup tables. Suppressed entries are skipped, and so are
        ' entries filtered out by IsPopulated.
        Dim isValid As Boolean = True
        Dim item As SqlEntityBase
        For Each item In node.GetListEntries()
            If TypeOf item Is UniqueKeyAllocator Then
            Else
                item.IsDirty = dirty
                item.Aliases = _identityValues
                item.Lookup = _keyCache
                If Not item.IsSuppressed Then
                    If IsPopulated(item) Then
                        If Not item.CanDelete(node, _results, connection, transaction) Then isValid = False
                    End If
                End If
            End If
        Next
        ' For example, after a pre-validator has failed, the caller passes checkAgain False, so no
        ' allocator runs for this row even if its own checks pass.
        If isValid And checkAgain Then
            For Each item In node.GetListEntries()
                If TypeOf item Is UniqueKeyAllocator Then
                    ' Same setup as the first pass, repeated because allocators were skipped
                    ' there.
                    item.IsDirty = dirty
                    item.Aliases = _identityValues
                    item.Lookup = _keyCache
                    If Not item.IsSuppressed Then
                        If Me.IsPopulated(item) Then
                            If Not item.CanDelete(node, _results, connection, transaction) Then isValid = False
                        End If
                    End If
                End If
            Next

        End If
        Return isValid
    End Function

    ''' <summary>
    ''' Validates one row and performs a number of tests and operations on validity
    ''' </summary>
    ''' <param name="node"></param>
    ''' <param name="connection">database connection, which is used for the operations</param>
    ''' <param name="transaction">transactions under which the operations should be performed</param>
    ''' <param name="useTransaction"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function ValidateRelations(ByVal node As DataNode, ByVal connection As OLEDB.OleDbConnection, ByVal transaction As OLEDB.OleDbTransaction, ByVal useTransaction As Boolean) As Boolean
        ' Asks every source entry whether the node may be removed; all are asked even after a
        ' refusal, so each refusal leaves its message.
        Dim isValid As Boolean = True
        Dim rule As ValidationRuleBase
        For Each rule In node.GetSourceEntries()
            If rule.ValidateRemoval(node, _results, connection, transaction) = False Then
                isValid = False
            End If
        Next
        Return isValid
    End Function

    ''' <summary>
    ''' Inserts one row.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <param name="connection">the database connection which is used for the insert</param>
    ''' <param name="transaction">the transaction within which the insert should be performed</param>
    ''' <returns>boolean indicating whether the database call has been successful</returns>
    ''' <remarks></remarks>
    Protected Function InsertRow(ByVal node As DataNode, ByVal connection As OLEDB.OleDbConnection, ByVal transaction As OLEDB.OleDbTransaction) As Boolean

        Dim columnName As String
        Dim field As EntityField
        Dim item As SqlEntityBase
        Dim accepted As Boolean
        Dim succeeded As Boolean = False
        Dim hasColumns As Boolean = False
        Dim tableName As String = node.GetName2()
        Dim valueList As New StringBuilder(800)
        Dim columnList As New StringBuilder(800)
        Dim parameters As ArrayList = New ArrayList(30)

        'fields
        For Each item In node.GetListEntries()
            ' Suppressed entries, skipped during validation, have CanDelete run here just before
            ' the statement is built; the returned flag does not stop the insert.
            If item.IsSuppressed Then
                accepted = item.CanDelete(node, _results, connection, transaction)
            End If
        Next

        'values
        For Each field In node.GetItems()
            ' A column is named by the last token of the field name and is included only when the
            ' node has a value under that name that is not one of its path segments.
            columnName = DataNode.GetLastToken(field.FieldName)
            If node.HasNamedValue(columnName) Then
                Dim position As Integer = System.Array.IndexOf(Of String)(node.GetPathSegments(), columnName)
                If position < 0 Then

                    ' Commas go before every column and value except the first, keeping both lists
                    ' aligned.
                    If hasColumns Then
                        columnList.Append(",")
                        valueList.Append(",")
                    Else
                        'first element is processed
                        hasColumns = True
                    End If

                    columnList.Append(columnName)

                    ' Dirty fields become positional ? markers with a parameter added in the same
                    ' order; clean ones are written as literal text. Fields A dirty and B clean
                    ' give (A,B) VALUES (?,<B literal>) with one parameter.
                    If field.IsDirty() Then
                        valueList.Append("?")
                        parameters.Add(field.CreateParameter())
                    Else
                        valueList.Append(field.BuildValueText(node))
                    End If
                End If
            End If
        Next

        'perform db action
        If hasColumns Then

            ' With no qualifying column no statement runs and False is returned, which the caller
            ' counts as a failed save.
            Dim sql As String = "INSERT INTO " & tableName & " (" & columnList.ToString & ")" &
                 "  VALUES (" & valueList.ToString & ")"

            Dim command As New OLEDB.OleDbCommand
            command.CommandText = sql
            command.Connection = connection
            command.Transaction = transaction
            Dim parameter As OLEDB.OleDbParameter
            For Each parameter In parameters
                command.Parameters.Add(parameter)
            Next
            Try
                command.ExecuteNonQuery()
                succeeded = True
            Catch ex As Exception
                ' The error text, stack trace and full SQL go into the messages; the exception is
                ' not rethrown, so only the False result reaches the caller.
                _results.Add(New QueryParameters(MessageKind.DatabaseError, ColumnInfo.StatementFailed, ColumnType.Active, "", "Message: " & ex.Message & " | Stack Trace: " _
                                   & ex.StackTrace & " | Command: " & sql, node))
            End Try
        End If

        Return succeeded
    End Function

    ''' <summary>
    ''' Updates one row: specified elements are updated.
    ''' </summary>
    ''' <param name="node"></param>
    ''' <param name="connection">the database connection which is used for the updates</param>
    ''' <param name="transaction">the transaction within which the updates should be performed</param>
    ''' <returns>boolean indicating whether the database call has been successful</returns>
    ''' <remarks></remarks>
    Protected Function UpdateRow(ByVal node As DataNode, ByVal connection As OLEDB.OleDbConnection, ByVal transaction As OLEDB.OleDbTransaction) As Boolean
        ' Builds one UPDATE from a SET list of changed non-key columns and a WHERE list of the
        ' node's path parts; parameters are collected SET first, then WHERE, matching the order of
        ' ? markers in the text.
        Dim columnName As String
        Dim itemName As String
        Dim field As EntityField
        Dim item As SqlEntityBase
        Dim succeeded As Boolean
        Dim hasColumns As Boolean
        Dim accepted As Boolean
        Dim tableName As String = node.GetName2()

        ' update fields
        Dim setList As New StringBuilder(800)

        hasColumns = False
        Dim parameters As New ArrayList(30)
        succeeded = False

        ' update fields
        For Each item In node.GetListEntries()
            ' As in InsertRow, suppressed entries run here and their result does not affect the
            ' update.
            If item.IsSuppressed Then
                accepted = item.CanDelete(node, _results, connection, transaction)
            End If
        Next

        ' fields without key
        For Each itemName In node.GetItemNames()
            columnName = DataNode.GetLastToken(itemName)

            Dim changed As Boolean = False
            ' When the node tracks changes, a column counts as changed only if it is in
            ' GetChangedKeys; otherwise every column that is not a child name counts.
            If node.HasChanges() Then
                changed = System.Array.IndexOf(Of String)(node.GetChangedKeys(), columnName) >= 0
            Else
                changed = System.Array.IndexOf(Of String)(node.GetChildNames(), columnName) < 0
            End If

            If changed Then
                If node.Contains(node.GetQualifiedName(columnName)) Then
                    field = node.FindItem(itemName, False)
                    ' Path parts are left out of SET because they form the WHERE clause below.
                    If System.Array.IndexOf(Of String)(node.GetPathParts(), columnName) < 0 Then
                        If hasColumns Then
                            setList.Append(", ")
                        Else
                            'first element is processed
                            hasColumns = True
                        End If

                        ' UPDATEDATE and UPDATEUSER, matched regardless of case, are written from
                        ' fresh values (the current time and zero) instead of the field's own
                        ' value, and never as parameters.
                        If columnName.ToUpper = "UPDATEDATE" Then
                            Dim updateDate As New DateTimeValue("dummy", Now())
                            setList.Append(columnName & " = " & updateDate.BuildValueText(node))
                        ElseIf columnName.ToUpper = "UPDATEUSER" Then
                            Dim updateUser As New XmlFieldValue("dummy", 0)
                            setList.Append(columnName & " = " & updateUser.BuildValueText(node))
                        Else
                            If field.IsDirty() Then
                                setList.Append(columnName & " = ? ")
                                parameters.Add(field.CreateParameter())
                            Else
                                setList.Append(columnName & " = " & field.BuildValueText(node))
                            End If
                        End If
                    End If
                End If
            End If

        Next
        'key fields
        Dim condition As New StringBuilder(100)
        Dim hasCondition As Boolean = False
        Dim qualifiedName As String = ""
        Dim keyName As String
        ' Each path part is looked up under its hash-qualified name and added after WHERE, then
        ' AND; parts ID dirty and SUB clean give WHERE ID =  ? AND SUB = <literal>, adding one
        ' parameter after the SET parameters.
        For Each keyName In node.GetPathParts()
            'condition fields always mandatory
            qualifiedName = DataNode.QualifyWithHash(node.GetName2(), keyName)
            field = node.FindItem(qualifiedName, False)
            If hasCondition Then                       ' indicates whether "WHERE xxx = ?" or "AND xxx = ?"
                condition.Append(" AND " & keyName & " = ")
            Else
                condition.Append(" WHERE " & keyName & " = ")
                hasCondition = True
            End If
            If field.IsDirty() Then
                condition.Append(" ?")
                parameters.Add(field.CreateParameter())
            Else
                condition.Append(field.BuildValueText(node))
            End If
        Next

        'Perform Update:
        If hasColumns Then

            ' The WHERE text follows SET directly; when no column qualified, no statement runs and
            ' the row counts as saved.
            Dim sql As String = "UPDATE " + tableName + " SET " & setList.ToString & condition.ToString

            Dim command As New OLEDB.OleDbCommand
            command.CommandText = sql
            command.Connection = connection
            command.Transaction = transaction
            Dim parameter As OLEDB.OleDbParameter
            For Each parameter In parameters
                command.Parameters.Add(parameter)
            Next

            Try
                command.ExecuteNonQuery()
                succeeded = True
            Catch ex As Exception
                _results.Add(New QueryParameters(MessageKind.DatabaseError, ColumnInfo.StatementFailed, ColumnType.Active, "", "Message: " & ex.Message & " | Stack Trace: " _
                               & ex.StackTrace & " | Command: " & sql, node))
            End Try

        Else
            'no fields changed, return true
            succeeded = True
        End If

        Return succeeded
    End Function

    ''' <summary>
    ''' Builds the WHERE clause the same way as UpdateRow, always executes the DELETE, and on an
    ''' exception records the SQL in a message and returns False.
    ''' </summary>
    Protected Function DeleteRow(ByVal node As DataNode, ByVal connection As OLEDB.OleDbConnection, ByVal transaction As OLEDB.OleDbTransaction) As Boolean
        Dim succeeded As Boolean
        Dim parameters As ArrayList
        Dim qualifiedName As String
        Dim hasCondition As Boolean
        Dim command As OLEDB.OleDbCommand
        Dim parameter As OLEDB.OleDbParameter
        Dim field As EntityField
        Dim sql As String
        Dim tableName As String = node.GetName2()
        parameters = New ArrayList(30)        ' parameters
        succeeded = False
        Dim condition As New StringBuilder(100)
        hasCondition = False
        qualifiedName = ""

        ' delete values
        For Each keyName As String In node.GetPathParts()
            qualifiedName = DataNode.QualifyWithHash(node.GetName2(), keyName)
            field = node.FindItem(qualifiedName, False)
            If hasCondition Then
                condition.Append(" AND " & keyName & " = ")
            Else
                condition.Append(" WHERE " & keyName & " = ")
                hasCondition = True
            End If
            If field.IsDirty() Then
                condition.Append("?")
                parameters.Add(field.CreateParameter())
            Else
                condition.Append(field.BuildValueText(node))
            End If
        Next

        'Create delete statement
        sql = "DELETE FROM " + tableName + " " + condition.ToString
        command = New OLEDB.OleDbCommand
        command.CommandText = sql
        command.Connection = connection
        command.Transaction = transaction

        For Each parameter In parameters
            command.Parameters.Add(parameter)
        Next
        Try
            command.ExecuteNonQuery()
            succeeded = True
        Catch ex As Exception
            _results.Add(New QueryParameters(MessageKind.DatabaseError, ColumnInfo.StatementFailed, ColumnType.Active, "", "Message: " & ex.Message & " | Stack Trace: " _
                               & ex.StackTrace & " | Command: " & sql, node))
        End Try

        Return succeeded
    End Function

    ''' <summary>
    ''' Reserves the next number for a key namespace in table DMUniqueKey, running under the given
    ''' transaction so the increment is undone together with it on rollback.
    ''' </summary>
    Protected Function GetNextUniqueKey(ByVal keyXmlns As String, ByVal connection As OLEDB.OleDbConnection, ByVal transaction As OLEDB.OleDbTransaction) As Integer
        Dim nextKey As Integer
        Dim affected As Integer
        Dim command As New OLEDB.OleDbCommand
        command.Connection = connection
        command.Transaction = transaction
        command.CommandText = "UPDATE DMUniqueKey SET nextValue = nextValue + 1 WHERE keyXmlns = ?"
        ' Nothing is stored as an empty string; this single parameter is reused by the INSERT and
        ' SELECT below, which each have one ? marker.
        command.Parameters.AddWithValue("@keyXmlns", If(keyXmlns, String.Empty))
        affected = command.ExecuteNonQuery()
        ' No row updated means the namespace is new: it is created with nextValue 2 and 1 is
        ' returned, so the next call returns 2.
        If affected = 0 Then
            ' no item found for this xmlns
            command.CommandText = "INSERT INTO DMUniqueKey (keyXmlns, nextValue) VALUES (?, 2)"
            command.ExecuteNonQuery()
            nextKey = 1
        Else
            ' The row was just incremented, so nextValue - 1 is the reserved number: a stored 5
            ' becomes 6 and 5 is returned; if the read finds no row, 0 is returned.
            command.CommandText = "SELECT nextvalue - 1 FROM DMUniqueKey WHERE keyXmlns = ?"
            Dim reader As OLEDB.OleDbDataReader = command.ExecuteReader
            If reader.Read Then
                nextKey = reader.GetInt32(0)
            End If
            reader.Close()
        End If
        Return nextKey

    End Function

#End Region


    ''' <summary>
    ''' Checks the keys of _identityValues, whereas the rollback step reads its values.
    ''' </summary>
    Private Function HasIdentityValue(ByVal key As String) As Boolean
        Return _identityValues.ContainsKey(key)
    End Function

    ''' <summary>
    ''' Hashtable.Add throws on a name already present, including one added by an earlier call; once
    ''' called, the filter stays on for the life of the instance.
    ''' </summary>
    Public Sub SetPopulatedFields(ByVal names As String())
        '' Setup List of populated Fields
        _hasPopulatedFields = True
        For Each name As String In names
            _populatedFields.Add(name, name)
        Next
    End Sub

    ''' <summary>
    ''' Unless control variable is switched on, all rows are allowed.
    ''' Currently only the first value is checked.
    ''' </summary>
    Protected Function IsPopulated(ByVal item As SqlEntityBase) As Boolean
        If _hasPopulatedFields Then
            ' With the filter on, an entry without values counts as not populated and is skipped
            ' by validation.
            If item.Values Is Nothing Then
                Return False
            End If

            ' With populated names {"A"}, Values {"A","B"} passes and {"B","A"} does not.
            Return _populatedFields.ContainsKey(item.Values(0))
        Else
            Return True
        End If
    End Function

    Public Function GetConnectionString() As String
        Return _connectionSource.GetConnectionString()
    End Function

    ''' <summary>
    ''' Called after both commit and rollback; the nodes remain queued afterwards.
    ''' </summary>
    Public Sub FinalizeEntries()
        '' release all cached objects to be garbage collected
        For Each entry As PendingEntry In _pendingEntries
            entry.Table.EndEdit()
        Next
    End Sub

    ''' <summary>
    ''' Pairs a queued node with whether a successful write of it is audited.
    ''' </summary>
    Protected NotInheritable Class PendingEntry
        Public Table As DataNode
        Public IsAudited As Boolean

        Public Sub New(ByVal table As DataNode, ByVal audited As Boolean)
            Me.Table = table
            IsAudited = audited
        End Sub
    End Class

End Class

''' <summary>
''' Work queued with DataPersister.AddAfterSaveAction; it runs inside the transaction after the rows
''' are written.
''' </summary>
Friend MustInherit Class AfterSaveAction
    ''' <summary>
    ''' UpdateAndValidate catches exceptions from each action separately: it records them, keeps
    ''' running later actions and rolls the transaction back.
    ''' </summary>
    Public MustOverride Sub Execute()
End Class
