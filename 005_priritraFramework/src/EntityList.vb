''' <summary>
''' Holds a keyed, ordered collection of entities loaded from one database table through a nested
''' query builder, and keeps a side table of removed entities so they can be restored or carried
''' into copies. Construction fixes the table, select columns and ordering; Load or LoadTop then
''' runs the query and passes each row through CreateEntity, ApplyColumnValues and AddEntity.
''' Derived classes supply entity creation, the list key name and optional hooks. Each entity lives
''' in both _items and _itemsByKey, and AddEntity, RemoveByKey and RestoreKey keep them in step. In
''' deferred mode the query only counts rows, and Count reads the total from the single returned
''' record.
''' </summary>
Friend MustInherit Class EntityList
    Implements IEnumerable
    Implements IList

    ''' <summary>
    ''' Entities in insertion or load order; enumeration, indexing and sorting read from this.
    ''' </summary>
    Private _items As New ArrayList
    ''' <summary>
    ''' The same entities keyed by GetKeyValue; Hashtable.Add throws on a duplicate key, so two
    ''' entities with one key cannot both be held.
    ''' </summary>
    Private _itemsByKey As New Hashtable
    ''' <summary>
    ''' Removed entities keyed by their key value, kept for RestoreKey, Copy and CopyKeys; only
    ''' Clear empties it, and Load does not.
    ''' </summary>
    Private _deletedItems As New Hashtable

    Protected Friend _queryBuilder As FilterBuilder
    Protected _entityName As String
    Public _xmlNamespace As String
    Public _schema As EntityField
    ''' <summary>
    ''' Default field values keyed by column name, filled into entities that lack them; _columnNames
    ''' keeps the iteration order.
    ''' </summary>
    Protected _columnValues As New Microsoft.VisualBasic.Collection
    Protected _columnNames As New Microsoft.VisualBasic.Collection
    Protected _listKeyNamespace As String = ""
    Public _database As DbConnectionSettings
    ''' <summary>
    ''' When True, loads ask the builder for a count only, and Count reports the stored "listcount"
    ''' instead of the number of items.
    ''' </summary>
    Public _isDeferred As Boolean = False

    Protected MustOverride Function CreateEntity(ByVal reader As System.Data.IDataReader) As DataFieldBase
    Protected MustOverride Function CreateNewEntity() As DataFieldBase
    Protected MustOverride Function CreateInstance() As EntityList
    Public MustOverride Function GetListKeyNamespace() As String


    ''' <summary>
    ''' Each constructor sets the table, then the select columns, then any ordering, in that order,
    ''' on a fresh builder for the given connection.
    ''' </summary>
    Public Sub New(ByVal database As DbConnectionSettings, ByVal xmlNamespace As String, ByVal entityName As String)
        _xmlNamespace = xmlNamespace
        _entityName = entityName

        _database = database
        _queryBuilder = New FilterBuilder(database)

        _queryBuilder.SetFrom(entityName)
        ' GetSelectColumns is overridable and runs here, before a derived constructor's own body,
        ' so an override must not rely on fields that body sets.
        LoadSelectColumns()
    End Sub

    Public Sub New(ByVal database As DbConnectionSettings, ByVal xmlNamespace As String, ByVal entityName As String, ByVal orderBy As String, ByVal orderMode As LoadMode, ByVal thenBy As String, ByVal thenMode As LoadMode)
        _xmlNamespace = xmlNamespace
        _entityName = entityName
        _database = database
        _queryBuilder = New FilterBuilder(database)

        _queryBuilder.SetFrom(entityName)
        LoadSelectColumns()
        ' The first call gives the primary sort key; the second call adds the tie-breaker.
        _queryBuilder.AddOrderBy(orderBy, orderMode)
        _queryBuilder.AddOrderBy(thenBy, thenMode)
    End Sub

    Public Sub New(ByVal database As DbConnectionSettings, ByVal xmlNamespace As String, ByVal entityName As String, ByVal orderBy As String, ByVal orderMode As LoadMode)
        _xmlNamespace = xmlNamespace
        _entityName = entityName
        _database = database
        _queryBuilder = New FilterBuilder(database)
        _queryBuilder.SetFrom(entityName)
        LoadSelectColumns()

        _queryBuilder.AddOrderBy(orderBy, orderMode)
    End Sub

    Protected Sub LoadSelectColumns()
        Dim columns As String() = GetSelectColumns()
        For i As Integer = 0 To columns.Length - 1
            Dim column As String = columns(i)

            _queryBuilder.AddSelectColumn(column)
        Next
    End Sub
    ''' <summary>
    ''' Default selects every column with a single "*"; overrides narrow the column list.
    ''' </summary>
    Protected Overridable Function GetSelectColumns() As String()
        Dim columns(0) As String
        columns(0) = "*"
        Dim result As String() = columns
        Return result
    End Function

    ''' <summary>
    ''' Resets the live items but keeps deleted ones, so a reload followed by RestoreKey can bring
    ''' back an entity that the new query no longer returns.
    ''' </summary>
    Public Sub Load()
        _items = New ArrayList
        _itemsByKey = New Hashtable

        _queryBuilder.CountOnly = _isDeferred
        OnBeforeLoad()

        Dim reader As System.Data.IDataReader = _queryBuilder.ExecuteReader()
        Try
            Do While reader.Read
                Dim k As DataFieldBase
                k = CreateEntity(reader)
                ApplyColumnValues(k)
                If _isDeferred Then
                    ' Deferred rows carry a count, not a real entity, so the list key field is set
                    ' to -1.
                    k.GetRecord().SetItemValue(GetListKeyNamespace(), -1)
                End If

                AddEntity(k)
            Loop
        Finally
            ' Closing in Finally frees the reader even when entity creation throws; OnAfterLoad is
            ' then skipped.
            reader.Close()
        End Try

        OnAfterLoad()
    End Sub

    ''' <summary>
    ''' Same as Load but stops after maxCount entities; with maxCount 0 or less nothing is added,
    ''' although the query still runs.
    ''' </summary>
    Public Sub LoadTop(ByVal maxCount As Integer)
        _items = New ArrayList
        _itemsByKey = New Hashtable

        _queryBuilder.CountOnly = _isDeferred
        OnBeforeLoad()

        Dim reader As System.Data.IDataReader = _queryBuilder.ExecuteReader()
        Dim loaded As Integer = 0
        Try
            Do While reader.Read And loaded < maxCount
                Dim k As DataFieldBase
                k = CreateEntity(reader)
                ApplyColumnValues(k)
                If _isDeferred Then
                    k.GetRecord().SetItemValue(GetListKeyNamespace(), -1)
                End If

                AddEntity(k)

                loaded += 1
            Loop
        Finally
            reader.Close()
        End Try

        OnAfterLoad()
    End Sub


    Protected Overridable Sub OnBeforeLoad()
    End Sub
    Protected Overridable Sub OnAfterLoad()
    End Sub

    ''' <summary>
    ''' Entry point for every addition, whether from loading, IList.Add, Copy or RestoreKey; it
    ''' ensures a key name and, if enabled, a generated key value before indexing.
    ''' </summary>
    Public Overridable Sub AddEntity(ByVal entity As DataFieldBase)
        If entity.GetKeyName() = "" Then
            entity.SetCaption(GetListKeyNamespace())
        End If

        ' A new GUID string is only assigned when the key field has no value, so a key that is
        ' already loaded is kept.
        If UseGuidKeys() Then
            If Not entity.GetRecord().HasValue(entity.GetKeyName()) Then
                entity.GetRecord().SetItemValue(entity.GetKeyName(), System.Guid.NewGuid().ToString)
            End If
        End If

        _items.Add(entity)
        ' A Nothing key makes Hashtable.Add throw, and so does a duplicate; in both cases the
        ' entity is already in _items, so the two stores no longer match.
        _itemsByKey.Add(entity.GetKeyValue(), entity)
        ' Back-link from the entity to the list that owns it.
        entity.Group = Me
    End Sub

    ''' <summary>
    ''' Default off; derived lists return True to have AddEntity generate missing keys.
    ''' </summary>
    Protected Overridable Function UseGuidKeys() As Boolean
        Dim result As Boolean = False
        Return result
    End Function

    Public Function GetFirst() As DataFieldBase
        ' Throws on an empty list, as the ArrayList indexer rejects index 0.
        Return GetAt(0)
    End Function

    Public Function GetAt(ByVal index As Integer) As DataFieldBase
        Dim k As DataFieldBase = CType(_items(index), DataFieldBase)
        Return k
    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown key, because the Hashtable indexer does so.
    ''' </summary>
    Public Function GetByKey(ByVal key As String) As DataFieldBase
        Dim k As DataFieldBase = CType(_itemsByKey(key), DataFieldBase)
        Return k
    End Function

    ''' <summary>
    ''' An unknown key is ignored; a known one leaves both live stores but is kept as deleted only
    ''' when HasAllColumns passes.
    ''' </summary>
    Public Sub RemoveByKey(ByVal key As String)
        If _itemsByKey.ContainsKey(key) = True Then

            Dim k As DataFieldBase = CType(Me._itemsByKey(key), DataFieldBase)
            If HasAllColumns(key) Then
                _deletedItems(key) = k
            End If
            _items.Remove(k)
            Me._itemsByKey.Remove(key)

        End If
    End Sub
    ''' <summary>
    ''' Keys are copied first because removing from a Hashtable while enumerating its Keys throws an
    ''' InvalidOperationException.
    ''' </summary>
    Public Sub RemoveAllKeys()
        Dim keys As New List(Of String)
        For Each key As String In Me._itemsByKey.Keys
            keys.Add(key)
        Next

        For Each key As String In keys
            RemoveByKey(key)
        Next
    End Sub

    ''' <summary>
    ''' The key must be present, since GetByKey returns Nothing otherwise. The result is True only
    ''' when every path part of the record has a named value; the loop stops at the first missing
    ''' one.
    ''' </summary>
    Public Function HasAllColumns(ByVal key As String) As Boolean
        Dim record As DataNode = Me.GetByKey(key).GetRecord()
        Dim result As Boolean = True
        For Each part As String In record.GetPathParts()
            If record.HasNamedValue(part) = False Then
                result = False
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Moves a deleted entity back into both live stores; if none was kept, a blank entity with the
    ''' default column values and the given key is added in its place.
    ''' </summary>
    Public Sub RestoreKey(ByVal key As String)
        If _deletedItems.ContainsKey(key) Then
            'list has presented in deleted collection, undeleting
            Dim k As DataFieldBase = CType(Me._deletedItems(key), DataFieldBase)
            _items.Add(k)
            Me._itemsByKey.Add(k.GetKeyValue(), k)
            Me._deletedItems.Remove(key)

        Else
            'list has not been loaded, creating deleted object temporarily
            Dim k As DataFieldBase = CreateNewEntity()
            ApplyColumnValues(k)

            ' The key is set before AddEntity, so the GUID step finds a value and leaves it, and
            ' the entity is indexed under this key.
            k.GetRecord().SetItemValue(k.GetKeyName(), key)
            AddEntity(k)
        End If
    End Sub

    Public Function ContainsKey(ByVal key As String) As Boolean
        Return Me._itemsByKey.ContainsKey(key)
    End Function


    ''' <summary>
    ''' Only fills fields the entity has no value for, so loaded data always wins over list
    ''' defaults; the hook runs afterwards for each entity.
    ''' </summary>
    Private Sub ApplyColumnValues(ByVal entity As DataFieldBase)
        For Each s As String In Me._columnNames
            If entity.GetRecord().HasValue(s) = False Then
                entity.GetRecord().SetItemValue(s, Me._columnValues(s))
            End If
        Next

        '--global props
        OnEntityLoaded(entity)
    End Sub

    Protected Overridable Sub OnEntityLoaded(ByVal entity As DataFieldBase)
    End Sub

    ''' <summary>
    ''' A VB Collection item cannot be replaced in place, so an existing value is removed and
    ''' re-added under the same key; the name is added to _columnNames only the first time, so it
    ''' stays listed once. VB Collection keys ignore case.
    ''' </summary>
    Protected Sub SetColumnValue(ByVal name As String, ByVal value As Object)
        If _columnValues.Contains(name) Then
            _columnValues.Remove(name)
            _columnValues.Add(value, name)
        Else
            _columnNames.Add(name)
            _columnValues.Add(value, name)
        End If
    End Sub

    ''' <summary>
    ''' Prefixes the name with a fixed namespace URI, with no separator added; for example "orders"
    ''' is appended straight after the trailing "#".
    ''' </summary>
    Public Shared Function QualifyListName(ByVal name As String) As String
        Dim ns As String = "http://www.namespaces.example/ns/data/lists#"
        Dim n As String = ns + name
        Return n
    End Function

    ''' <summary>
    ''' Live entities go through AddEntity, so they are re-keyed and their Group now points at the
    ''' copy. The default-value collections are shared, not duplicated, so SetColumnValue on either
    ''' list affects both.
    ''' </summary>
    Public Function Copy() As EntityList
        Dim n As EntityList = CreateInstance()
        For Each k As DataFieldBase In Me
            n.AddEntity(k)
        Next

        For Each k As DataFieldBase In GetDeletedItems()
            n._deletedItems.Add(k.GetKeyValue(), k)
        Next
        n._columnNames = _columnNames
        n._columnValues = _columnValues

        n._listKeyNamespace = GetListKeyNamespace()
        Return n
    End Function

    ''' <summary>
    ''' Like Copy, but carries over only deleted entities, defaults and key namespace; the new list
    ''' starts with no live entities.
    ''' </summary>
    Public Function CopyKeys() As EntityList
        Dim n As EntityList = Me.CreateInstance()

        For Each k As DataFieldBase In GetDeletedItems()
            n._deletedItems.Add(k.GetKeyValue(), k)
        Next
        n._columnNames = _columnNames
        n._columnValues = _columnValues

        n._listKeyNamespace = GetListKeyNamespace()

        Return n
    End Function

    ''' <summary>
    ''' Each record's change log is cleared, then holds only the given change.
    ''' </summary>
    Public Sub MarkAll(ByVal change As String)
        For Each k As DataFieldBase In Me
            k.GetRecord().ClearChanges()
            k.GetRecord().TrackChange(change)
        Next
    End Sub

    ''' <summary>
    ''' Builds a "dmlist" element naming the table and key namespace, with one child per live
    ''' entity. The element is created from parent's document but not attached, so the caller must
    ''' append it. An XmlDocument's own OwnerDocument is Nothing, so parent should be a node inside
    ''' a document.
    ''' </summary>
    Public Function ToXml(ByVal parent As System.Xml.XmlNode) As System.Xml.XmlNode
        Dim listNode As System.Xml.XmlNode = parent.OwnerDocument.CreateNode(System.Xml.XmlNodeType.Element, "dmlist", Me._xmlNamespace)

        Dim keyNsAttribute, entityAttribute As System.Xml.XmlAttribute
        entityAttribute = parent.OwnerDocument.CreateAttribute("entityname")
        entityAttribute.InnerText = Me._entityName
        listNode.Attributes.Append(entityAttribute)

        keyNsAttribute = parent.OwnerDocument.CreateAttribute("listkeyxmlns")
        keyNsAttribute.InnerText = GetListKeyNamespace()
        listNode.Attributes.Append(keyNsAttribute)

        For Each k As DataFieldBase In Me
            listNode.AppendChild(k.WriteXmlItem(listNode))
        Next

        Return listNode
    End Function


    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Dim ae As IEnumerator = _items.GetEnumerator
        Return ae
    End Function


    ''' <summary>
    ''' Copies the deleted entities' values into a new collection, in Hashtable order, which is not
    ''' the order of removal.
    ''' </summary>
    Public Function GetDeletedItems() As ICollection
        Dim adds As New Microsoft.VisualBasic.Collection
        Dim dei As IDictionaryEnumerator = Me._deletedItems.GetEnumerator

        Do While dei.MoveNext
            Dim o As Object = dei.Current
            Dim dec As DictionaryEntry = Nothing
            If o Is Nothing Then
                'do nothing
            Else
                dec = CType(o, DictionaryEntry)
            End If
            adds.Add(dec.Value)
        Loop

        Return adds
    End Function


    ''' <summary>
    ''' Sorts a copy, so _items keeps its order; equal values keep their relative order.
    ''' </summary>
    Public Function GetSortedBy(ByVal column As String, ByVal ascending As Boolean) As IEnumerable
        Dim k As DataFieldBase = Nothing
        Dim cc As New ArrayList(_items.Count)
        For Each k In _items
            cc.Add(k)
        Next

        Dim cd As System.Collections.IEnumerable = MergeSort(cc, column, ascending)
        Return cd
    End Function

    ''' <summary>
    ''' ArrayList.Sort is not stable, so entities the comparer ranks equal may change order, unlike
    ''' GetSortedBy.
    ''' </summary>
    Public Function GetSortedWith(ByVal comparer As IComparer) As IEnumerable
        Dim cc As New ArrayList(_items.Count)
        Dim k As DataFieldBase = Nothing
        For Each k In _items
            cc.Add(k)
        Next
        cc.Sort(comparer)
        Return cc
    End Function

    ''' <summary>
    ''' Top-down merge sort on one field's values. CInt rounds halves to even, so 3 items split 2/1
    ''' and 5 items split 2/3; any list of 2 or more gives two non-empty halves.
    ''' </summary>
    Private Function MergeSort(ByVal list As ArrayList, ByVal column As String, ByVal ascending As Boolean) As ArrayList
        If list.Count <= 1 Then
            Return list
        End If

        'divide
        Dim p As Integer = CInt(list.Count / 2)
        Dim left As ArrayList = MergeSort(list.GetRange(0, p), column, ascending)
        Dim right As ArrayList = MergeSort(list.GetRange(p, list.Count - p), column, ascending)

        Dim r As New ArrayList(list.Count)
        Dim l1 As Integer = 0
        Dim l2 As Integer = 0
        Dim s As String = ""

        ' Each index is set to -1 once its half is used up; the loop runs until both are, taking
        ' from the other half after one runs out.
        Do While l1 >= 0 Or l2 >= 0
            If l1 < 0 Then
                s = "B"
            ElseIf l2 < 0 Then
                s = "A"
            Else
                Dim o1, o2 As DataFieldBase
                o1 = CType(left(l1), DataFieldBase)
                o2 = CType(right(l2), DataFieldBase)

                If ascending = True Then
                    ' Ties pick "A", the left item, in both directions, which keeps the sort
                    ' stable. For example, ascending values 3 and 3 keep the left 3 first.
                    If o1.GetRecord().GetItemValue(column) > o2.GetRecord().GetItemValue(column) Then
                        s = "B"
                    Else
                        s = "A"
                    End If

                Else
                    If o1.GetRecord().GetItemValue(column) < o2.GetRecord().GetItemValue(column) Then
                        s = "B"
                    Else
                        s = "A"
                    End If
                End If

            End If

            Select Case s
                Case "A"
                    r.Add(left(l1))
                    l1 = l1 + 1
                    If l1 >= left.Count Then
                        l1 = -1
                    End If

                Case "B"
                    r.Add(right(l2))
                    l2 = l2 + 1
                    If l2 >= right.Count Then
                        l2 = -1
                    End If

            End Select


        Loop

        Return r
    End Function


    ''' <summary>
    ''' Goes through AddEntity, so a duplicate key throws.
    ''' </summary>
    Public Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
        AddEntity(CType(value, DataFieldBase))
        Return 0
    End Function

    ''' <summary>
    ''' Also empties the deleted items, so nothing removed before this call can be restored.
    ''' </summary>
    Public Sub Clear() Implements System.Collections.IList.Clear
        _items = New ArrayList
        _itemsByKey = New Hashtable
        _deletedItems = New Hashtable
    End Sub

    ''' <summary>
    ''' Matches by key value, not by reference, scanning in list order; the result is -1 when no
    ''' entity has that key.
    ''' </summary>
    Public Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
        Dim ai As Integer = 0 '--the index of the list index
        Dim ak As Integer = -1 '-- return value typed of the list index
        Dim ca As DataFieldBase
        Dim cb As DataFieldBase = CType(value, DataFieldBase)
        For Each ca In Me
            If ca.GetKeyValue() = cb.GetKeyValue() Then
                ak = ai
                Exit For
            Else
                ai += 1
            End If
        Next

        Return ak
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert

    End Sub

    Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
        Get
            Dim result As Boolean = False
            Return result
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
        Get
            Dim result As Boolean = True
            Return result
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.IList.IsSynchronized
        Get
            Dim result As Boolean = False
            Return result
        End Get
    End Property

    Default Public Property Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
        Get
            Dim o As Object = _items(index)
            Return o
        End Get
        Set(ByVal value As Object)

        End Set

    End Property

    ''' <summary>
    ''' Values that are not entities are ignored; entities are removed by key, so any entity with an
    ''' equal key removes the stored one.
    ''' </summary>
    Public Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
        If TypeOf (value) Is DataFieldBase Then
            Dim o As DataFieldBase = CType(value, DataFieldBase)
            RemoveByKey(o.GetKeyValue())
        End If
    End Sub

    ''' <summary>
    ''' Removes by key, so the entity may be kept as deleted as RemoveByKey decides; an index out of
    ''' range throws.
    ''' </summary>
    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
        Dim k As DataFieldBase = CType(_items(index), DataFieldBase)
        RemoveByKey(k.GetKeyValue())
    End Sub

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.IList.SyncRoot
        Get
            Dim o As Object = Nothing
            Return o
        End Get
    End Property

    ''' <summary>
    ''' True for any entity whose key is held, even if it is a different object.
    ''' </summary>
    Public Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
        Dim c As Boolean = False
        If TypeOf (value) Is DataFieldBase Then
            Dim b As DataFieldBase = CType(value, DataFieldBase)
            c = _itemsByKey.ContainsKey(b.GetKeyValue())
        End If
        Return c
    End Function

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.IList.CopyTo
        _items.CopyTo(array, index)
    End Sub

    ''' <summary>
    ''' In deferred mode the count comes from the one record the count query returns. For example,
    ''' one item with listcount 42 gives 42; no items, several items, or no listcount value gives 0.
    ''' </summary>
    Public ReadOnly Property Count() As Integer Implements System.Collections.IList.Count
        Get
            Dim result As Integer
            If _isDeferred Then
                result = 0
                If _items.Count = 1 Then
                    Dim k As DataFieldBase = CType(Me(0), DataFieldBase)

                    If k.GetRecord().HasNamedValue("listcount") Then
                        result = CInt(k.GetRecord().GetRawValue("listcount"))
                    End If
                End If
            Else
                result = _items.Count
            End If
            Return result
        End Get
    End Property


    ''' <summary>
    ''' Query builder that can add an IN filter built from the keys of another list's entities.
    ''' </summary>
    Friend NotInheritable Class FilterBuilder
        Inherits QueryBuilder

        Public Sub New(ByVal database As DbConnectionSettings)
            MyBase.New(database)
        End Sub

        ''' <summary>
        ''' Uses the other list's key namespace as the field whose values go inside the IN list.
        ''' </summary>
        Public Sub AppendInClause(ByVal column As String, ByVal list As EntityList)
            AppendInClauseFor(column, list.GetListKeyNamespace(), list)
        End Sub


        ''' <summary>
        ''' The joining word depends on nesting: at level 0 an empty clause starts with "WHERE" and
        ''' a non-empty one adds " AND"; when nested, " OR" is added only if the clause already has
        ''' text. For example, two entities with keys 5 and 7 on an empty clause give "WHERE col IN
        ''' (5,7)".
        ''' </summary>
        Public Sub AppendInClauseFor(ByVal column As String, ByVal keyName As String, ByVal list As EntityList)
            Dim first As Boolean = True
            For Each d As DataFieldBase In list
                If first = True Then
                    If NestingLevel = 0 And WhereClause.Length = 0 Then
                        WhereClause.Append("WHERE")
                    ElseIf NestingLevel = 0 Then
                        WhereClause.Append(" AND")
                    Else
                        If WhereClause.Length > 0 Then
                            WhereClause.Append(" OR")
                        End If

                    End If

                    WhereClause.Append(" " + column + " IN (")
                Else
                    WhereClause.Append(",")
                End If

                ' Value text comes from the record's own formatting of the key field; FindItem is
                ' passed False.
                WhereClause.Append(d.GetRecord().FindItem(keyName, False).BuildValueText(d.GetRecord()))
                d.GetKeyValue()

                first = False
            Next

            ' With no entities, a condition that can never be true is added, so the query returns
            ' no rows instead of producing an empty IN list.
            If first Then
                '--empty collection, make a criteria to return no record
                If WhereClause.Length = 0 Then
                    WhereClause.Append("WHERE " + column + " = -1 AND 1=0")
                Else
                    WhereClause.Append(" AND " + column + " = -1 AND 1=0")
                End If
            Else
                WhereClause.Append(")")
            End If

        End Sub
    End Class
End Class
