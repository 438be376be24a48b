' Allocates integer keys per namespace for records, and registers a database-choice configuration
' setting. UniqueKeyAllocator does its work in CanDelete. It resolves a namespace suffix from
' FieldName and takes the key from a counter node, its Lookup cache or the record. Only when none
' of these applies does it call AllocateUniqueKey. That method bumps a counter row in DMUniqueKey
' inside the caller's transaction, then checks the candidate over a second connection. CanDelete
' must run before AllocateUniqueKey, because it sets the connection string used for that check.
Imports System.Data.OleDb
Imports priritra.Framework.ConfigurationManager

#Region "Special applications"

Friend NotInheritable Class UniqueKeyAllocator
  Inherits SqlEntityBase

  ''' <summary>
  ''' When True and no counter node exists, the Lookup cache is bypassed and the record's own key is
  ''' kept unless it is negative.
  ''' </summary>
  Public ForceAllocate As Boolean = False
  Public FieldName As String
  Public KeyName As String

  ''' <summary>
  ''' Optional node holding one counter per suffix. Only the four-argument constructor sets it;
  ''' there the first argument is the counter and the third goes to the base.
  ''' </summary>
  Private _counterNode As DataNode
  ''' <summary>
  ''' Taken from the record's owner in CanDelete and used by AllocateUniqueKey to open its check
  ''' connection.
  ''' </summary>
  Private _connectionString As String

  Public Sub New(ByVal a As DataNode, ByVal b As String)
    MyBase.New(a)
    FieldName = b
    KeyName = b
    _counterNode = Nothing
  End Sub

  Public Sub New(ByVal a As DataNode, ByVal b As String, ByVal c As String)
    MyBase.New(a)
    FieldName = b
    KeyName = c
    _counterNode = Nothing
  End Sub

  Public Sub New(ByVal a As DataNode, ByVal b As String, ByVal c As DataNode, ByVal d As String)
    MyBase.New(c)
    FieldName = b
    KeyName = d
    _counterNode = a
  End Sub

  ''' <summary>
  ''' Always returns True. When IsDirty, it makes sure the record holds a key under KeyName, reusing
  ''' an existing key where possible and allocating one otherwise.
  ''' </summary>
  Public Overrides Function CanDelete(ByVal recValue As DataNode, ByVal recRow As ItemCollection, ByVal activeConnection As OleDbConnection, ByVal activeTransaction As OleDbTransaction) As Boolean
    If recValue IsNot Nothing Then
      _connectionString = recValue.Owner.GetConnectionString()
    End If

    If IsDirty Then
      Dim suffix As String
      ' An 'NSFROMFIELD:' prefix means the suffix is read from a record field. For
      ' 'NSFROMFIELD:ns' the text of field 'ns' is used, because Mid from position 13 skips the
      ' 12-character prefix.
      If Left(FieldName, 12) = "NSFROMFIELD:" Then
        suffix = recValue.GetText(Mid(FieldName, 13))
      Else
        suffix = FieldName
      End If

      Dim theCounter As DataNode = _counterNode
      If theCounter Is Nothing Then
        theCounter = recValue.GetChild(suffix)
      End If

      Dim ukey As Integer
      If theCounter Is Nothing Then
        If ForceAllocate Then
          If recValue.HasValue(KeyName) Then
            ukey = CInt(recValue.GetItemValue(KeyName))
            ' A negative stored key counts as not yet allocated.
            If ukey < 0 Then
              ukey = AllocateUniqueKey(suffix, activeConnection, activeTransaction)
            End If
          Else
            ' Allocate a new key in the table
            ukey = AllocateUniqueKey(suffix, activeConnection, activeTransaction)
          End If
        Else
          ' The Lookup cache is checked first, so every record with the same suffix reuses one
          ' key; new keys are added to the cache below.
          If Lookup.ContainsKey(suffix) Then
            ukey = CInt(Lookup(suffix))
          Else
            If recValue.HasValue(KeyName) Then
              ukey = CInt(recValue.GetItemValue(KeyName))
            Else
              If HasCachedKey(suffix) Then
                ukey = GetCachedKey(suffix)
              Else
                ukey = AllocateUniqueKey(suffix, activeConnection, activeTransaction)
              End If
            End If
            Lookup.Add(suffix, ukey)
          End If
        End If

      Else

        ' With a counter node, the key lives on that node under the suffix name. A fresh or
        ' negative value is written back so later records see it.
        If theCounter.HasValue(suffix) Then
          ukey = CInt(theCounter.GetItemValue(suffix))
          If ukey < 0 Then
            ukey = AllocateUniqueKey(suffix, activeConnection, activeTransaction)
            theCounter.SetItemValue(suffix, ukey)
          End If
        Else
          ' Allocate a new key in the table
          ukey = AllocateUniqueKey(suffix, activeConnection, activeTransaction)
          theCounter.SetItemValue(suffix, ukey)
        End If
      End If

      ' Only the first suffix seen for a KeyName is kept as its alias.
      If Not Aliases.ContainsKey(KeyName) Then
        Aliases.Add(KeyName, suffix)
      End If
      recValue.SetItemValue(KeyName, ukey)
      Return True

    Else
      Return True
    End If
  End Function

  Private Function HasCachedKey(ByVal a As String) As Boolean
    Return Lookup.ContainsKey(a)
  End Function

  Private Function GetCachedKey(ByVal a As String) As Integer
    Return CInt(Lookup(a))
  End Function

  ''' <summary>
  ''' Claims the next counter value for uniKeySuffix and retries while the candidate already appears
  ''' in the target table. The loop ends when the candidate is unused or after 500 attempts, and the
  ''' last candidate is returned.
  ''' </summary>
  Protected Function AllocateUniqueKey(ByVal uniKeySuffix As String, ByVal activeConnection As OleDbConnection, ByVal activeTransaction As OleDbTransaction) As Integer
    Dim readCmd As New OleDbCommand
    Dim recordCount As Integer
    Dim exists As Boolean

    readCmd.Connection = activeConnection
    readCmd.Transaction = activeTransaction
    ' OleDb binds by position, so this one parameter feeds the single ? in each of the three
    ' statements below.
    readCmd.Parameters.AddWithValue("@keyXmlns", uniKeySuffix)
    exists = False
    Dim nbTry As Integer = 0
    Do While Not exists And nbTry < 500

      nbTry = nbTry + 1
      readCmd.CommandType = CommandType.Text
      readCmd.CommandText = "UPDATE DMUniqueKey SET nextValue = nextValue + 1 WHERE keyXmlns = ?"
      ' If the update throws, the error is passed on to the caller.
      recordCount = readCmd.ExecuteNonQuery
      ' With no counter row yet, the row starts at 2 so that 1 is handed out now. Otherwise
      ' nextValue - 1 after the increment is the value just claimed: 7 becomes 8 and 7 is
      ' returned.
      If recordCount = 0 Then
        readCmd.CommandText = "INSERT INTO DMUniqueKey (keyXmlns, nextValue) VALUES (?, 2)"
        readCmd.ExecuteNonQuery()
        AllocateUniqueKey = 1
      Else
        readCmd.CommandText = "SELECT nextvalue - 1 FROM DMUniqueKey WHERE keyXmlns = ?"
        Dim rdr As OleDbDataReader = readCmd.ExecuteReader
        If rdr.Read = True Then
          AllocateUniqueKey = CInt(rdr.GetInt32(0))
        End If
        rdr.Close()
      End If

      ' Open a new connection to control validation
      Dim controlConnection As OleDbConnection = Nothing
      Dim controlException As Exception = Nothing

      ' Validation status
      Dim controlOpenOK As Boolean = False
      Dim controlTransaction As Boolean = False

      ' The suffix is split into the table name and the column that must not already hold the key,
      ' each bracket-quoted as an identifier, since the suffix may come from record data.
      Dim controlTable As String = "[" & DataNode.GetLocalName(uniKeySuffix).Replace("]", "]]") & "]"
      Dim controlField As String = "[" & DataNode.GetLocalSuffix(uniKeySuffix).Replace("]", "]]") & "]"

      Try
        controlConnection = New OleDb.OleDbConnection(_connectionString)
        controlConnection.Open()
        controlOpenOK = True
      Catch ex As Exception
        controlException = New Exception("allocateUniqueKey: Validation failed at open connection", ex)
      End Try

      Dim controlCommand As OleDbCommand

      Dim controlHasTransaction As OleDbTransaction = Nothing
      If controlException Is Nothing Then
        Try
          ' The check runs on its own connection, outside activeTransaction. Read-uncommitted
          ' isolation lets the count include rows that other transactions have not yet committed.
          controlHasTransaction = controlConnection.BeginTransaction(IsolationLevel.ReadUncommitted)
          controlTransaction = True
        Catch ex As Exception
          controlException = New Exception("allocateUniqueKey: Validation failed at begin transaction", ex)
        End Try
      End If

      If controlException Is Nothing Then
        Try
          controlCommand = New OleDb.OleDbCommand("SELECT COUNT(*) FROM " & controlTable & " WHERE " & controlField & " = " & AllocateUniqueKey.ToString, controlConnection, controlHasTransaction)
          Dim controlResult As Integer
          controlResult = CInt(controlCommand.ExecuteScalar)
          ' exists is True when no row holds the candidate, which ends the loop. A match sends the
          ' loop round to claim the next value.
          exists = (controlResult = 0)
        Catch ex As Exception
          controlException = New Exception("allocateUniqueKey: Validation failed at select", ex)
        End Try
      End If

      ' Cleanup runs before any stored error is rethrown, so the transaction is committed and the
      ' connection closed whenever they were started.
      If controlTransaction Then
        controlHasTransaction.Commit()
      End If


      If controlOpenOK Then
        controlConnection.Close()
      End If

      If Not controlException Is Nothing Then
        Throw controlException
      End If

    Loop

  End Function

  ''' <summary>
  ''' Message paired with this allocator's CanDelete check, worded for a failed key allocation.
  ''' </summary>
  Public Overrides Function GetDeleteMessage() As String
    GetDeleteMessage = "Unable to allocate a new identifier for this record"
  End Function


End Class

''' <summary>
''' Configuration setting named DBCHOICE; each call to getNewConfigKey returns a new
''' StaticConfigKey(False).
''' </summary>
Friend NotInheritable Class DbChoiceSetting
  Inherits ConfigSetting

  Private _choice As String = "U"

  Public Sub New()
    MyBase.New(True)
  End Sub

  Public Overrides ReadOnly Property Name() As String
    Get
      Name = "DBCHOICE"
    End Get
  End Property

  Public Overrides Function getNewConfigKey() As ConfigKey
    getNewConfigKey = New StaticConfigKey(False)
  End Function

End Class
#End Region
