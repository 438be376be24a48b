' Holds one record's fields as EntityField objects in case-insensitive tables, keyed by a
' qualified name: the entity type's namespace, then "#", then the field name. Values come in
' through LoadFromReader or SetValue/SetItemValue. These choose a field class from MapFieldType or
' from the value's runtime type, and then go through AddChild, which replaces any field of the
' same name. Reads go through FindItem, GetItemValue and HasValue. Those unwrap cached fields, and
' a name marked with FlagName is first handed to OnFlagProcessed so a subclass can fill it on
' demand. Registered lookups and resolvers take over string evaluation and display-name resolution
' for their names, while derived classes supply the item name, path parts and lifecycle hooks.
Imports System.Xml

''' <summary>
''' Abstract Model Class
''' </summary>
Friend MustInherit Class DataNode

    ''' <summary>
    ''' Properties Stored in Hashtable
    ''' </summary>
    Private props As New Hashtable(StringComparer.CurrentCultureIgnoreCase)
    ''' <summary>
    ''' Names flagged for on-demand loading, with the name as both key and value; FindItem and
    ''' HasValue remove an entry once its hook has run.
    ''' </summary>
    Private MemProps As New Hashtable(StringComparer.CurrentCultureIgnoreCase)
    ''' <summary>
    ''' CachedLookup objects whose _keyVersion is false, keyed by LookupName; GetEvaluatedString
    ''' passes them the field's text.
    ''' </summary>
    Private ReferenceProps As New Hashtable(StringComparer.CurrentCultureIgnoreCase)
    ''' <summary>
    ''' ValueResolver objects keyed by Label, consulted by ResolveName and ResolveNameWithMode
    ''' before falling back to DisplayNameFormatter.
    ''' </summary>
    Private DynaPropBags As New Hashtable(StringComparer.CurrentCultureIgnoreCase)
    ''' <summary>
    ''' CachedLookup objects whose _keyVersion is true; GetEvaluatedValue consults them first and
    ''' passes the raw value rather than its text.
    ''' </summary>
    Private DynaPropParsers As New Hashtable(StringComparer.CurrentCultureIgnoreCase)
    Private InheritanceStack As New ArrayList(30)
    ''' <summary>
    ''' Item names recorded by Initialize; the Contains check lets OnItemAdded run only the first
    ''' time a name is seen.
    ''' </summary>
    Private CallStack As New ArrayList(30)
    ''' <summary>
    ''' State saved by BeginEdit and restored by EndEdit; it is Ready whenever no edit is open.
    ''' </summary>
    Private SchemaStackType As RecordState = RecordState.Ready
    Public State As RecordState = RecordState.Ready
    ''' <summary>
    ''' Entries added here and in OtherHandlers are only stored and handed back by the Get...Entries
    ''' methods; nothing in this class runs them.
    ''' </summary>
    Private handlers As New Collection
    Private OtherHandlers As New Collection
    ''' <summary>
    ''' Child nodes by key; unlike the field tables this Hashtable uses the default comparer, so
    ''' these keys are case-sensitive.
    ''' </summary>
    Private Behaviors As New Hashtable
    Public Owner As DbConnectionSettings
    Public Label As String
    Public Context As DataFieldBase

    ''' <summary>
    ''' Set to False for the whole of LoadFromReader and back to True when it finishes.
    ''' </summary>
    Private _shouldLoadPostProc As Boolean = True
    ''' <summary>
    ''' Change entries, created on the first TrackChange; callstack_ovrriden turns True at the same
    ''' moment, and ClearChanges resets both.
    ''' </summary>
    Private callstack_saved As List(Of String)
    Private callstack_ovrriden As Boolean = False

    Protected MustOverride Function GetItemName() As String

    Public MustOverride Function GetKind() As String

    Public MustOverride Function GetPathParts() As String()

    Public MustOverride Function GetSourceTag() As String

    ''' <summary>
    ''' Runs the lifecycle hooks at once. In Visual Basic, derived-class field initializers run
    ''' after the base constructor, so overrides called from here do not yet see them.
    ''' </summary>
    Public Sub New(ByVal ownerSettings As DbConnectionSettings)
        Owner = ownerSettings
        Initialize()
    End Sub

    ''' <summary>
    ''' Passing False leaves the hooks unrun until the caller invokes Initialize.
    ''' </summary>
    Public Sub New(ByVal ownerSettings As DbConnectionSettings, ByVal callInitialize As Boolean)
        Owner = ownerSettings

        If callInitialize Then
            Initialize()
        End If
    End Sub

    ''' <summary>
    ''' Hook order is OnInitialized, then OnItemAdded (first call for this item name only), then
    ''' OnLoaded, then OnSaved. A second call repeats every hook except OnItemAdded.
    ''' </summary>
    Public Sub Initialize()
        OnInitialized()
        Dim ParentList As ArrayList = CallStack
        If Not ParentList.Contains(GetItemName()) Then
            CallStack.Add(GetItemName())
            OnItemAdded()
        End If
        OnLoaded()
        OnSaved()
    End Sub

    ''' <summary>
    ''' The empty default makes LoadFromReader pick a field class from the column's runtime type and
    ''' makes SetItemValue use its Case Else branch. Overrides return one of the "DMProperty..."
    ''' names, or "Nothing" to skip the value.
    ''' </summary>
    Public Overridable Function MapFieldType(ByVal ID As String) As String
        '
        Dim ret As String = ""

        Return ret
        '
    End Function

    Private Function PropertyExists(ByVal ID As String) As Boolean
        '
        Return props.ContainsKey(ID)
        '
    End Function

    Private Sub StoreProperty(ByVal p As EntityField)
        '
        props.Add(p.FieldName, p)
        '
    End Sub

    ''' <summary>
    ''' Hashtable returns Nothing for an unknown key, so this yields Nothing rather than throwing.
    ''' </summary>
    Private Function GetProperty(ByVal ID As String) As EntityField
        '
        Return DirectCast(props.Item(ID), EntityField)
        '
    End Function

    Private Sub DeleteProperty(ByVal ID As String)
        '
        props.Remove(ID)
        '
    End Sub

    ''' <summary>
    ''' Includes each PropertyCollection together with every field it contains, because AddChild
    ''' stores both.
    ''' </summary>
    Friend Function GetItems() As IEnumerable
        Return Me.props.Values
    End Function

    Public Function Contains(ByVal ID As String) As Boolean
        '
        Return PropertyExists(ID)
        '
    End Function

    ''' <summary>
    ''' Takes a short name; because GetItemValue uses FindItem with optional_ False, an unknown name
    ''' throws NoSuchValueException.
    ''' </summary>
    Public Function GetRawValue(ByVal ID As String) As Object
        '
        Return GetItemValue(GetQualifiedName(ID))
        '
    End Function

    Public Overridable Function GetPath() As String
        '
        Dim ret As String = ""
        ' Each path part is read through GetText. Parts {"a","b"} with a=10 and b missing give
        ' "10/", while a missing and b=5 give "5", because a leading empty part leaves ret empty.
        Dim l As String() = GetPathParts()

        For Each c As String In l
            If ret.Length = 0 Then
                ret = GetText(c).ToString
            Else
                ret = ret & "/" & GetText(c).ToString
            End If
        Next

        Return ret
        '
    End Function

    ''' <summary>
    ''' Later path parts overwrite earlier ones, so with parts {"a","b"} both set the result is b's
    ''' value; when none is set the result is Nothing.
    ''' </summary>
    Public Function FindIntValue() As Nullable(Of Integer)
        '
        Dim cnt As Nullable(Of Integer) = Nothing
        Dim l As String() = GetPathParts()

        For Each c As String In l
            If HasNamedValue(c) Then
                cnt = CType(GetRawValue(c), Integer)
            End If
        Next

        Return cnt
        '
    End Function

    Public Function GetNullableInt(ByVal propertyName As String) As Nullable(Of Integer)
        '
        Dim cnt As Nullable(Of Integer) = Nothing

        ' Expects an already qualified name; DBNull, Nothing and empty strings give Nothing, and
        ' CType turns text such as "12" into 12.
        If Me.HasValue(propertyName) Then
            cnt = CType(GetItemValue(propertyName), Integer)
        End If

        Return cnt
        '
    End Function

    Public Function GetNullableIntByName(ByVal propertyName As String) As Nullable(Of Integer)
        '
        Return GetNullableInt(GetQualifiedName(propertyName))
        '
    End Function

    Public Function GetLastNullableInt() As Nullable(Of Integer)
        '
        Dim cnt As Nullable(Of Integer) = Nothing

        ' Unlike FindIntValue, a node with no path parts returns 0 here instead of Nothing.
        If GetPathParts().Length = 0 Then
            Return 0
        End If

        Dim l As String() = GetPathParts()

        For Each c As String In l
            If HasNamedValue(c) Then
                cnt = CType(GetRawValue(c), Integer)
            End If
        Next

        Return cnt
        '
    End Function

    Public Function GetStringValue(ByVal ID As String) As String
        '
        Return GetEvaluatedValue(GetQualifiedName(ID)).ToString()
        '
    End Function

    ''' <summary>
    ''' A key-version lookup receives the raw field value; any other name falls through to the
    ''' text-based evaluation.
    ''' </summary>
    Public Overridable Function GetEvaluatedValue(ByVal ID As String) As Object
        '
        If DynaPropParsers.ContainsKey(ID) Then
            Dim parser As CachedLookup = DirectCast(DynaPropParsers(ID), CachedLookup)
            Return parser.Lookup(GetItemValue(ID), Me)
        Else
            Return GetEvaluatedString(ID)
        End If
        '
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no Context, when Group is Nothing, or when Group is not a T;
    ''' the last case falls off the end of the function.
    ''' </summary>
    Public Function GetContext(Of T As EntityList)() As T
        '
        If Context IsNot Nothing Then
            Dim l = Context
            If l.Group Is Nothing Then
                Return Nothing
            ElseIf TypeOf l.Group Is T Then
                Return DirectCast(CObj(Context.Group), T)
            End If
        End If
        '
    End Function

    Public Overridable Function GetBusUnitId() As Integer
        '
        If HasNamedValue("bus_unit_id") Then
            Return CInt(GetRawValue("bus_unit_id"))
        Else
            Return 3
        End If
        '
    End Function

    Public Overridable Function GetFullPath() As String
        '
        Dim ret As String = GetPath()
        Return ret
        '
    End Function

    Public Function GetName2() As String
        '
        Dim ret As String = GetItemName()
        Return ret
        '
    End Function

    Public Overridable Function GetPathSegments() As String()
        Return GetPathParts()
    End Function

    Public Overridable Function GetChildNames() As String()
        Dim ret() As String = New String() {}
        Return ret
    End Function

    ''' <summary>
    ''' semantic Type Namespace Uri of the current node
    ''' </summary>
    Public Function GetNamespacedName() As String
        ' Same namespace form as QualifyName, built from this node's own item name.
        Dim uriString As String = "http://www.priritra.com/ns/data/" & GetItemName()
        Return uriString
    End Function

    ''' <summary>
    ''' return a semantic type Namespace Uri by giving the entity Type
    ''' </summary>
    ''' <param name="entityType">entity type</param>
    ''' <returns>namespace uri</returns>
    Public Shared Function QualifyName(ByVal entityType As String) As String
        Dim uriString As String = "http://www.priritra.com/ns/data/" & entityType
        Return uriString
    End Function

    Public Overridable Sub OnStateChanged(ByVal ctx As RecordState)
        '
    End Sub

    ''' <summary>
    ''' A second BeginEdit while editing returns early, so the state saved by the first call is not
    ''' overwritten with Editing.
    ''' </summary>
    Public Sub BeginEdit()
        '
        If State = RecordState.Editing Then
            Exit Sub
        End If

        SchemaStackType = State
        State = RecordState.Editing
        '
    End Sub

    Public Sub EndEdit()
        '
        If State = RecordState.Editing Then
            State = SchemaStackType
            SchemaStackType = RecordState.Ready
        End If
        '
    End Sub

    Friend Sub ClearChanges()
        callstack_ovrriden = False
        callstack_saved = Nothing
    End Sub

    ''' <summary>
    ''' Entries are appended as given, duplicates included, and the flag returned by HasChanges
    ''' stays True until ClearChanges.
    ''' </summary>
    Friend Sub TrackChange(ByVal entry As String)

        If callstack_saved Is Nothing Then
            callstack_saved = New List(Of String)
            callstack_ovrriden = True
        End If

        callstack_saved.Add(entry)

    End Sub

    Friend Function HasChanges() As Boolean
        Return callstack_ovrriden
    End Function

    Friend Function GetChangedKeys() As String()
        ' With no tracked changes this gives an empty array rather than Nothing; otherwise it
        ' gives a new array copied from the list.
        If callstack_saved Is Nothing Then Return New String() {}
        Return callstack_saved.ToArray
    End Function

    Public Overridable Function GetSourceName() As String
        '
        Dim ret = GetSourceTag()
        Return ret
        '
    End Function

    Public Overridable Function GetDefaultName() As String

        Return ""
    End Function

    Public Function GetDecodedString(ByVal ID As String) As String
        '
        Return GetEvaluatedString(GetQualifiedName(ID))
        '
    End Function

    ''' <summary>
    ''' Expects a qualified name. A reference lookup gets the field's text, which is "" when empty
    ''' or missing. A stored field gives its text, resolving a cached field against this node first.
    ''' Any other name gives "" instead of throwing, and a merely flagged name is not loaded here
    ''' because Contains does not process flags.
    ''' </summary>
    Public Overridable Function GetEvaluatedString(ByVal ID As String) As String
        '
        Dim ret As String
        If ReferenceProps.ContainsKey(ID) Then
            Dim parser As CachedLookup = DirectCast(ReferenceProps(ID), CachedLookup)
            ret = parser.Lookup(GetStringOrEmpty(ID), Me)
        ElseIf Contains(ID) Then
            Dim obj As EntityField = FindItem(ID, False)
            If TypeOf obj Is CachedFieldBase Then
                Dim prop As CachedFieldBase = DirectCast(obj, CachedFieldBase)
                ret = prop.GetCachedField(Me).GetValueText()
            Else
                ret = obj.GetValueText()
            End If
        Else
            ret = ""
        End If
        Return ret
        '
    End Function

    Public Overridable Sub OnItemAdded()
        '
    End Sub

    ''' <summary>
    ''' Hashtable.Add throws ArgumentException if a lookup with the same LookupName is already
    ''' registered in the chosen table.
    ''' </summary>
    Public Sub RegisterDefinition(ByVal p As CachedLookup)
        '
        If p._keyVersion Then
            DynaPropParsers.Add(p.LookupName, p)
        Else
            ReferenceProps.Add(p.LookupName, p)
        End If
        '
    End Sub

    Public Function GetResolvedName(ByVal propertyname As String) As String
        '
        Return ResolveName(GetQualifiedName(propertyname))
        '
    End Function

    ''' <summary>
    ''' Expects a qualified name; a registered resolver answers through ResolveCore, and otherwise
    ''' DisplayNameFormatter formats the value.
    ''' </summary>
    Public Function ResolveName(ByVal propertyname As String) As String
        '
        If DynaPropBags.ContainsKey(propertyname) Then
            Dim prsr As ValueResolver = DirectCast(DynaPropBags(propertyname), ValueResolver)
            Return prsr.ResolveCore(Me)
        End If
        Return DisplayNameFormatter.FormatValue(Me, propertyname)
        '
    End Function

    ''' <summary>
    ''' With useCore True this is ResolveName; with False a registered resolver answers through
    ''' Resolve instead of ResolveCore.
    ''' </summary>
    Public Function ResolveNameWithMode(ByVal propertyname As String, ByVal useCore As Boolean) As String
        '
        If useCore Then
            Return ResolveName(propertyname)
        End If

        If DynaPropBags.ContainsKey(propertyname) Then
            Dim prsr As ValueResolver = DirectCast(DynaPropBags(propertyname), ValueResolver)
            Return prsr.Resolve(Me)
        End If
        Return DisplayNameFormatter.FormatValue(Me, propertyname)
        '
    End Function

    Public Overridable Sub OnLoaded()

    End Sub

    ''' <summary>
    ''' Registering a second resolver with the same Label throws ArgumentException from
    ''' Hashtable.Add.
    ''' </summary>
    Public Sub RegisterResolver(ByVal p As ValueResolver)
        '
        DynaPropBags.Add(p.Label, p)
        '
    End Sub

    Public Function GetResolvers() As IEnumerable
        Return DynaPropBags.Values
    End Function

    Public Function GetObject(ByVal ID As String) As EntityList
        '
        Return DirectCast(GetItemValue(ID), EntityList)
        '
    End Function

    ''' <summary>
    ''' A cached field is resolved against this node repeatedly until the result is no longer a
    ''' cached field. Any EntityField it yields is then unwrapped through GetValue until a plain
    ''' value remains.
    ''' </summary>
    Public Function GetItemValue(ByVal ID As String) As Object
        '
        Dim ret As Object
        Dim obj As EntityField = FindItem(ID, False)

        If obj Is Nothing Then
            ret = Nothing
        ElseIf TypeOf obj Is CachedFieldBase Then
            ret = obj
            Do While TypeOf ret Is CachedFieldBase
                ret = DirectCast(ret, CachedFieldBase).GetCachedField(Me).GetValue()
            Loop
            Do While TypeOf ret Is EntityField
                ret = DirectCast(ret, EntityField).GetValue()
            Loop
        Else
            ret = obj.GetValue()
        End If

        Return ret
        '
    End Function

    ''' <summary>
    ''' With optional_ True, flags are not processed and a missing name returns Nothing. With False,
    ''' a flagged name gets one OnFlagProcessed call, is unflagged and looked up again, and a name
    ''' still missing throws NoSuchValueException.
    ''' </summary>
    Public Function FindItem(ByVal ID As String, ByVal optional_ As Boolean) As EntityField
        '
        Dim found As Boolean = False
        Dim ret As EntityField = Nothing

        If PropertyExists(ID) Then
            ret = GetProperty(ID)
            found = True
        ElseIf Not optional_ AndAlso IsFlagged(ID) Then
            ' The hook runs before the flag is cleared, so it can add the field through AddChild
            ' or SetItemValue for the retry below.
            OnFlagProcessed(ID)
            UnflagName(ID)
            If PropertyExists(ID) Then
                ret = GetProperty(ID)
                found = True
            End If
        End If

        If Not found And Not optional_ Then
            Throw New NoSuchValueException(ID, ToString())
        End If

        Return ret
        '
    End Function

    ''' <summary>
    ''' Takes a short name and gives "" when the field is missing, DBNull, Nothing or empty.
    ''' </summary>
    Public Function GetText(ByVal ID As String) As String
        '
        Dim ret As String
        If HasNamedValue(ID) Then
            ret = GetRawValue(ID).ToString()
        Else
            ret = ""
        End If
        Return ret
        '
    End Function

    ''' <summary>
    ''' Same as GetText but for an already qualified name.
    ''' </summary>
    Public Function GetStringOrEmpty(ByVal ID As String) As String
        '
        Dim ret As String
        If HasValue(ID) Then
            ret = GetItemValue(ID).ToString()
        Else
            ret = ""
        End If
        Return ret
        '
    End Function

    Public Function GetNullableDecimal(ByVal ID As String) As Nullable(Of Decimal)
        '
        Return ParseNullableDecimal(GetQualifiedName(ID))
        '
    End Function

    ''' <summary>
    ''' Decimal.TryParse uses the current culture; text that does not parse, such as "abc", gives
    ''' Nothing, as does a missing or empty field.
    ''' </summary>
    Public Function ParseNullableDecimal(ByVal ID As String) As Nullable(Of Decimal)
        '
        Dim ret As Nullable(Of Decimal) = Nothing

        If HasValue(ID) Then
            Dim parsed As Decimal
            If Decimal.TryParse(GetStringOrEmpty(ID).ToString(), parsed) Then
                ret = parsed
            Else
                ret = Nothing
            End If
        End If

        Return ret
        '
    End Function

    ''' <summary>
    ''' Adds one field per column through AddChild, replacing same-named fields. A DBNull column is
    ''' skipped entirely, so an earlier value under that name is kept rather than cleared. Types not
    ''' listed below, such as Boolean or Double, become SqlFieldDefinition fields.
    ''' </summary>
    Public Sub LoadFromReader(ByVal reader As IDataReader)
        Dim typeName As String
        Dim fieldType As String
        Dim fieldName As String
        Dim coll As PropertyCollection
        Dim doc As XmlDocument
        Dim item As EntityField

        _shouldLoadPostProc = False

        For b As Integer = 0 To reader.FieldCount - 1
            fieldName = GetQualifiedName(reader.GetName(b))
            fieldType = MapFieldType(fieldName)
            ' The full CLR type name of the value, for example "System.Int32".
            typeName = reader.GetValue(b).GetType().ToString()

            If typeName = "System.DBNull" Then
                fieldType = "Nothing"
            End If

            If fieldType = "" Then
                Select Case typeName
                    Case "System.String", "OleDbType.VarChar", "OleDbType.Char", "OleDbType.LongVarChar"
                        fieldType = "DMPropertyString"
                    Case "System.Int32", "System.Int64", "System.Int16", "OleDbType.BigInt", "OleDbType.Integer", "OleDbType.SmallInt"
                        fieldType = "DMPropertyInteger"
                    Case "System.Decimal"
                        fieldType = "DMPropertyDecimal"
                    Case "System.DateTime"
                        fieldType = "DMPropertyDate"
                End Select
            End If

            Select Case fieldType
                Case "DMPropertyString"
                    AddChild(New TextProperty(fieldName, CStr(reader.GetValue(b))))
                Case "DMPropertyInteger"
                    ' CInt throws OverflowException for an Int64 value outside the Int32 range.
                    AddChild(New XmlFieldValue(fieldName, CInt(reader.GetValue(b))))
                Case "DMPropertyDecimal"
                    AddChild(New DecimalField(fieldName, CDec(reader.GetValue(b))))
                Case "DMPropertyDate"
                    AddChild(New DateTimeValue(fieldName, CDate(reader.GetValue(b))))
                Case "DMPropertyTimestamp"
                    AddChild(New DateFieldValue(fieldName, CDate(reader.GetValue(b))))
                Case "DMPropertyCollection"
                    doc = New XmlDocument()
                    ' With no resolver the XML parser does not fetch external resources.
                    doc.XmlResolver = Nothing
                    doc.LoadXml(CStr(reader.GetValue(b)))
                    coll = New PropertyCollection(Owner, doc.DocumentElement)
                    AddChild(coll)
                    ' AddChild already added these items for a PropertyCollection; adding them
                    ' again replaces each with itself.
                    For Each item In coll.Items()
                        AddChild(item)
                    Next
                Case "DMPropertyBinary"
                    AddChild(New BinaryDataProperty(fieldName, reader.GetValue(b)))
                Case "Nothing"
                Case Else
                    AddChild(New SqlFieldDefinition(fieldName, reader.GetValue(b)))
            End Select
        Next

        _shouldLoadPostProc = True
    End Sub

    ''' <summary>
    ''' Takes the last "/" segment and keeps the part before "#", so "…/data/order#total" gives
    ''' "order".
    ''' </summary>
    Public Shared Function GetLocalName(ByVal value As String) As String
        Dim parts As String() = value.Split("/".ToCharArray())
        Dim tail As String() = parts(parts.Length - 1).Split("#".ToCharArray())
        Return tail(0)
    End Function

    ''' <summary>
    ''' Gives the part after "#" in the last segment ("total" in the example above); a value without
    ''' "#" makes tail(1) throw IndexOutOfRangeException.
    ''' </summary>
    Public Shared Function GetLocalSuffix(ByVal value As String) As String
        Dim parts As String() = value.Split("/".ToCharArray())
        Dim tail As String() = parts(parts.Length - 1).Split("#".ToCharArray())
        Return tail(1)
    End Function

    Public Shared Function QualifyWithHash(ByVal entityType As String, ByVal name As String) As String
        Dim ret As String = QualifyName(entityType) & "#" & name
        Return ret
    End Function

    ''' <summary>
    ''' Like QualifyWithHash but inserts "/virtual" before the "#", so virtual names never collide
    ''' with stored ones.
    ''' </summary>
    Public Shared Function QualifyVirtual(ByVal entityType As String, ByVal name As String) As String
        Dim ret As String = QualifyName(entityType) & "/virtual#" & name
        Return ret
    End Function

    ''' <summary>
    ''' String.Split on a non-null string returns at least one element, so "a#b#c" gives "c" and a
    ''' value without "#" is returned whole.
    ''' </summary>
    Public Shared Function GetLastToken(ByVal value As String) As String
        Dim ret As String
        Dim parts As String()
        Dim sep(0) As Char
        sep(0) = "#"c
        parts = value.Split(sep)
        If parts.Length = 0 Then
            ret = ""
        Else
            ret = parts.GetValue(parts.Length - 1).ToString()
        End If
        Return ret
    End Function

    ''' <summary>
    ''' "a#b#c" gives "a", and a value without "#" is returned whole.
    ''' </summary>
    Private Shared Function GetFirstToken(ByVal value As String) As String
        Dim ret As String
        Dim parts As String()
        Dim sep(0) As Char
        sep(0) = "#"c
        parts = value.Split(sep)
        If parts.Length = 0 Then
            ret = ""
        Else
            ret = parts.GetValue(0).ToString()
        End If
        Return ret
    End Function

    Public Function GetVirtualName(ByVal name As String) As String
        Dim ret As String = QualifyVirtual(GetName2(), name)
        Return ret
    End Function

    ''' <summary>
    ''' Every short-name accessor goes through this; for item name "order" and name "total" it gives
    ''' the order namespace, then "#total".
    ''' </summary>
    Public Function GetQualifiedName(ByVal name As String) As String
        Dim ret As String = QualifyWithHash(GetName2(), name)
        Return ret
    End Function

    ''' <summary>
    ''' Processes a flagged name as FindItem does but never throws. A field counts as present unless
    ''' its value is DBNull, Nothing or "", so 0 and whitespace text both count as values.
    ''' </summary>
    Public Function HasValue(ByVal ID As String) As Boolean
        Dim ret As Boolean
        Dim found As Boolean

        If PropertyExists(ID) Then
            found = True
        ElseIf IsFlagged(ID) Then
            OnFlagProcessed(ID)
            UnflagName(ID)
            found = PropertyExists(ID)
        Else
            found = False
        End If

        If found Then
            Dim val As Object
            Dim field As EntityField = GetProperty(ID)
            ret = True
            val = field.GetValue()
            If TypeOf val Is DBNull Then
                ret = False
            ElseIf TypeOf val Is String Then
                If CStr(val).Length = 0 Then
                    ret = False
                End If
            ElseIf val Is Nothing Then
                ret = False
            End If
        End If

        Return ret
    End Function

    Public Function HasNamedValue(ByVal ID As String) As Boolean
        Return HasValue(GetQualifiedName(ID))
    End Function

    Public Sub SetValue(ByVal ID As String, ByVal value As Object)
        SetItemValue(GetQualifiedName(ID), value)
    End Sub

    ''' <summary>
    ''' Replaces any field of the same name, sets its owner to this node, and recurses into
    ''' collections, so nested collections are flattened into this table too.
    ''' </summary>
    Public Sub AddChild(ByVal p As EntityField)
        If PropertyExists(p.FieldName) Then
            DeleteProperty(p.FieldName)
        End If

        StoreProperty(p)
        p._owner = Me

        If TypeOf p Is PropertyCollection Then
            Dim coll As PropertyCollection = DirectCast(p, PropertyCollection)
            For Each item As EntityField In coll.Items()
                AddChild(item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' FindItem is called with optional_ True, so a flagged name is not loaded here: a new field is
    ''' created instead, and FindItem then finds it ahead of the flag.
    ''' </summary>
    Public Sub SetItemValue(ByVal ID As String, ByVal value As Object)
        Dim existing As EntityField = FindItem(ID, True)

        If existing IsNot Nothing Then
            Dim notNumeric As Boolean = Not IsNumeric(value)
            ' An existing XmlFieldValue given non-numeric input is set to Nothing: "abc" clears
            ' it, while "42" is passed to SetValue as it is.
            If notNumeric And TypeOf existing Is XmlFieldValue Then
                existing.SetValue(Nothing)
            Else
                existing.SetValue(value)
                ' A list stored into an existing field gets that field as its _schema.
                If TypeOf value Is EntityList Then
                    Dim list As EntityList = DirectCast(value, EntityList)
                    list._schema = existing
                End If
            End If
            Return
        End If

        Dim fieldType As String = MapFieldType(ID)
        Dim intField As XmlFieldValue
        Dim decValue As Nullable(Of Decimal)
        Dim decField As DecimalField
        Dim parsed As Decimal
        Dim coll As PropertyCollection
        Dim doc As XmlDocument
        Dim item As EntityField
        Dim otherDecValue As Nullable(Of Decimal)

        Select Case fieldType
            Case "DMPropertyString"
                AddChild(New TextProperty(ID, CStr(value)))
            Case "DMPropertyInteger"
                If TypeOf value Is Integer Then
                    AddChild(New XmlFieldValue(ID, CInt(value)))
                Else
                    ' Non-Integer numbers go through Convert.ToInt32, which rounds to even, so
                    ' Double 2.5 gives 2 and 3.5 gives 4; non-numeric input leaves the field
                    ' Nothing.
                    intField = New XmlFieldValue(ID, 0)
                    If IsNumeric(value) Then
                        intField.SetValue(Convert.ToInt32(value))
                    Else
                        intField.SetValue(Nothing)
                    End If
                    AddChild(intField)
                End If
            Case "DMPropertyDecimal"
                If TypeOf value Is Integer Then
                    decValue = Convert.ToDecimal(value)
                    AddChild(New DecimalField(ID, decValue))
                Else
                    decField = New DecimalField(ID, Decimal.Zero)
                    If value Is Nothing Then
                        decField.SetValue(Nothing)
                    ElseIf Decimal.TryParse(value.ToString(), parsed) Then
                        decField.SetValue(parsed)
                    Else
                        ' Text that is no number is kept, as an existing decimal field keeps it, so
                        ' the record's number rules refuse it.
                        decField.SetValue(value)
                    End If
                    AddChild(decField)
                End If
            Case "DMPropertyDate"
                AddChild(New DateTimeValue(ID, CDate(value)))
            Case "DMPropertyTimestamp"
                AddChild(New DateFieldValue(ID, CDate(value)))
            Case "DMPropertyCollection"
                doc = New XmlDocument()
                doc.XmlResolver = Nothing
                doc.LoadXml(CStr(value))
                coll = New PropertyCollection(Owner, doc.DocumentElement)
                AddChild(coll)
                For Each item In coll.Items()
                    AddChild(item)
                Next
            Case "DMPropertyBinary"
                AddChild(New BinaryDataProperty(ID, value))
            Case "Nothing"
            ' Checks run in order: EntityList, Decimal or Double, then Integer or numeric. A
            ' numeric string therefore becomes an XmlFieldValue through CInt, so "3.7" gives 4,
            ' and Nothing matches no test and becomes a SqlFieldDefinition.
            Case Else
                If TypeOf value Is EntityList Then
                    AddChild(New XmlBackedProperty(ID, DirectCast(value, EntityList)))
                ElseIf TypeOf value Is Decimal Or TypeOf value Is Double Then
                    otherDecValue = Convert.ToDecimal(value)
                    AddChild(New DecimalField(ID, otherDecValue))
                ElseIf TypeOf value Is Integer Or IsNumeric(value) Then
                    AddChild(New XmlFieldValue(ID, CInt(value)))
                ElseIf TypeOf value Is String Or TypeOf value Is Char Then
                    AddChild(New TextProperty(ID, value.ToString()))
                ElseIf TypeOf value Is DateTime Then
                    AddChild(New DateTimeValue(ID, CDate(value)))
                ElseIf TypeOf value Is EntityField Then
                    AddChild(DirectCast(value, EntityField))
                Else
                    AddChild(New SqlFieldDefinition(ID, value))
                End If
        End Select
    End Sub

    Public Sub RemoveChild(ByVal ID As String)
        '
        DeleteProperty(ID)
        '
    End Sub

    ''' <summary>
    ''' The node is created by a fresh document but not appended to it; its OwnerDocument is that
    ''' document.
    ''' </summary>
    Public Function ToXml() As XmlNode
        Dim doc As New XmlDocument()
        Dim ret As XmlNode = WriteXml(doc)
        Return ret
    End Function

    ''' <summary>
    ''' The node's namespace is built from this node's item name.
    ''' </summary>
    Friend Function WriteXml(ByVal parent As XmlNode) As XmlNode
        Dim node As XmlNode

        If TypeOf parent Is XmlDocument Then
            Dim doc As XmlDocument = DirectCast(parent, XmlDocument)
            node = doc.CreateNode(XmlNodeType.Element, "dmentity", QualifyName(GetItemName()))
        Else
            node = parent.AppendChild(parent.OwnerDocument.CreateNode(XmlNodeType.Element, "dmentity", QualifyName(GetItemName())))
        End If

        ' Keeps a field only if its local name has a value under this entity's namespace, under
        ' the "<item name>_options" namespace, or under the "app_wizard_step_info" namespace.
        For Each field As EntityField In GetItems()
            If HasNamedValue(GetLastToken(field.FieldName)) Then
                node.AppendChild(field.AppendXmlTo(node))
            ElseIf HasValue(QualifyWithHash(GetName2() & "_options", GetLastToken(field.FieldName))) Then
                node.AppendChild(field.AppendXmlTo(node))
            ElseIf HasValue(QualifyName("app_wizard_step_info") & "#" & GetLastToken(field.FieldName)) Then
                node.AppendChild(field.AppendXmlTo(node))
            End If
        Next

        Return node
    End Function

    Public Sub RegisterChild(ByVal key As String, ByVal child As DataNode)
        Behaviors.Add(key, child)
    End Sub

    Friend Function GetChild(ByVal key As String) As DataNode
        Dim ret As DataNode
        If Behaviors.ContainsKey(key) Then
            ret = DirectCast(Behaviors(key), DataNode)
        Else
            ret = Nothing
        End If
        Return ret
    End Function

    Public Sub FlagName(ByVal ID As String)
        If Not MemProps.ContainsKey(ID) Then
            MemProps.Add(ID, ID)
        End If
    End Sub

    Public Sub UnflagName(ByVal ID As String)
        If MemProps.ContainsKey(ID) Then
            MemProps.Remove(ID)
        End If
    End Sub

    ''' <summary>
    ''' Names are copied first because the hook may add or remove flags, and changing a Hashtable
    ''' while enumerating it throws InvalidOperationException; unlike FindItem, this leaves the
    ''' flags set.
    ''' </summary>
    Public Sub ProcessFlags()
        Dim names As New Collection
        Dim flagged As String

        For Each flagged In MemProps.Values
            names.Add(flagged)
        Next

        For Each flagged In names
            OnFlagProcessed(flagged)
        Next
    End Sub

    Private Function IsFlagged(ByVal ID As String) As Boolean
        Return MemProps.ContainsKey(ID)
    End Function

    Public Overridable Sub OnFlagProcessed(ByVal ID As String)

    End Sub

    Public Overridable Sub OnSaved()

    End Sub

    Public Overridable Sub OnInitialized()

    End Sub

    ''' <summary>
    ''' Stored only; GetListEntries returns the same Collection, not a copy.
    ''' </summary>
    Public Sub AddListEntry(ByVal entry As SqlEntityBase)
        handlers.Add(entry)
    End Sub

    Public Sub ClearListEntries()
        handlers.Clear()
    End Sub

    Public Sub ClearSourceEntries()
        OtherHandlers.Clear()
    End Sub

    Friend Function GetListEntries() As IEnumerable
        Return handlers
    End Function

    Public Sub AddSourceEntry(ByVal entry As ValidationRuleBase)
        OtherHandlers.Add(entry)
    End Sub

    Friend Function GetSourceEntries() As IEnumerable
        Return OtherHandlers
    End Function

    Friend Function GetDefinitions() As IEnumerable
        Return ReferenceProps.Values
    End Function

    Friend Function GetCachedDefinitions() As IEnumerable
        Return DynaPropParsers.Values
    End Function

    ''' <summary>
    ''' Gives the qualified names of all stored fields, collection fields and their children
    ''' included, in Hashtable order.
    ''' </summary>
    Friend Function GetItemNames() As IEnumerable
        Dim ret As IEnumerable
        Dim names As New Collection

        For Each field As EntityField In GetItems()
            names.Add(field.FieldName)
        Next

        ret = names
        Return ret
    End Function

    ''' <summary>
    ''' Both defaults return False; subclasses override them.
    ''' </summary>
    Public Overridable Function IsHidden() As Boolean
        Return False
    End Function

    Public Overridable Function IsRequired() As Boolean
        Return False
    End Function

End Class
