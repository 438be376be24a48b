' Describes one object or table as a DataNode: its name, kind, caption, key field lists and flags,
' with property values held as child items. It can be built from a table name alone, from a data
' reader, or from an XML definition whose children each name a property type. It can also be built
' by copying every item, entry, definition and resolver of another DataNode. CopyProperties pushes
' item values the other way, and the overridden getters expose the stored fields to DataNode
' callers.
Imports System.Xml

#Region " ObjectDefinition "

Friend NotInheritable Class ObjectDefinition
  Inherits DataNode

  Protected ObjectName As String
  Protected PrimaryKeyFields As String() = New String() {}
  Protected UniqueFields As String() = New String() {}
  Protected ForeignKeys As String() = New String() {}
  Public Caption As String = ""
  ''' <summary>
  ''' Both flags start True, and only the copying constructor overwrites them.
  ''' </summary>
  Private _isHidden As Boolean = True
  Private _isRequired As Boolean = True
  Private _kind As String
  Private _defaultName As String

#Region "    Constructors   "

  Friend Sub New(ByVal Owner As DbConnectionSettings, ByVal pTableName As String) 'new entry without DM information
    MyBase.New(Owner)

    ObjectName = pTableName
    _kind = ObjectName
  End Sub


  Friend Sub New(ByVal Owner As DbConnectionSettings, ByVal pTableName As String, ByVal dr As System.Data.IDataReader)
    MyBase.New(Owner)

    ObjectName = pTableName
    _kind = ObjectName
    LoadFromReader(dr)
  End Sub


  Friend Sub New(ByVal Owner As DbConnectionSettings, ByVal vNode As XmlNode)
    MyBase.New(Owner)

    Dim node1 As XmlNode
    Dim sOneProp As String
    Dim db As EntityField
    Dim s() As String

    ' The object name is the last '/'-separated segment of the namespace URI, so 'urn/app/orders'
    ' gives 'orders'; a trailing slash gives an empty name.
    s = vNode.NamespaceURI.Split("/".ToCharArray)
    ObjectName = s.GetValue(s.GetUpperBound(0)).ToString

    _kind = ObjectName

    For Each node1 In vNode.ChildNodes
      ' The DMPropertyType attribute of each child picks the field class created for it.
      sOneProp = node1.Attributes("DMPropertyType").InnerText
      db = Nothing
      Select Case sOneProp

        Case "DMPropertyInteger"
          db = New XmlFieldValue(Owner, node1)

        Case "DMPropertyCollection"
          db = New PropertyCollection(Owner, node1)

        Case "DMPropertyString"
          db = New TextProperty(Owner, node1)

        Case "DMPropertyList"
          db = New XmlBackedProperty(Owner, node1)

        Case "DMPropertyUnknown"
          db = New SqlFieldDefinition(node1.NamespaceURI, node1.InnerText)

      End Select

      AddChild(db)
    Next

  End Sub


  Friend Sub New(ByVal pDMElement As DataNode)
    MyBase.New(pDMElement.Owner)

    ' Flags are processed before any getter is read, so the values copied below reflect them.
    pDMElement.ProcessFlags()

    Caption = pDMElement.GetSourceTag()
    _defaultName = pDMElement.GetDefaultName()
    ObjectName = pDMElement.GetName2()
    _kind = pDMElement.GetKind()

    For Each prop As String In pDMElement.GetItemNames()
      If pDMElement.HasValue(prop) Then
        ' Only items that hold a value are copied, each cloned for the source node.
        Me.AddChild(pDMElement.FindItem(prop, False).CloneForParent(pDMElement))
      End If
    Next
    For Each prop As SqlEntityBase In pDMElement.GetListEntries()
      Me.AddListEntry(prop)
    Next

    For Each prop As ValidationRuleBase In pDMElement.GetSourceEntries()
      Me.AddSourceEntry(prop)
    Next
    ' Ordinary and cached definitions are both registered through the same RegisterDefinition
    ' call.
    For Each prop As CachedLookup In pDMElement.GetDefinitions()
      Me.RegisterDefinition(prop)
    Next
    For Each prop As CachedLookup In pDMElement.GetCachedDefinitions()
      Me.RegisterDefinition(prop)
    Next

    For Each prop As ValueResolver In pDMElement.GetResolvers()
      Me.RegisterResolver(prop)
    Next

    ' Key lists map across by getter: path parts become PrimaryKeyFields, path segments become
    ' UniqueFields and child names become ForeignKeys, matching the overrides below.
    Me.PrimaryKeyFields = pDMElement.GetPathParts()
    Me.UniqueFields = pDMElement.GetPathSegments()
    Me.ForeignKeys = pDMElement.GetChildNames()
    Me._isHidden = pDMElement.IsHidden()
    Me._isRequired = pDMElement.IsRequired()
    Me.State = pDMElement.State
  End Sub

#End Region

#Region "    Methods     "

  ''' <summary>
  ''' Values flow from this object into the target.
  ''' </summary>
  Public Sub CopyTo(ByVal target As DataNode)
    CopyProperties(Me, target)
  End Sub

  Public Shared Sub CopyProperties(ByVal source As DataNode, ByVal target As DataNode)
    source.ProcessFlags()
    ' For each item name the source lists, the target ends up mirroring the source. Valued items
    ' are cloned across, and items that are empty in the source are cleared in the target. Names
    ' the source does not list are left untouched.
    For Each prop As String In source.GetItemNames()
      If source.HasValue(prop) Then
        target.AddChild(source.FindItem(prop, False).CloneForParent(source))
      ElseIf target.HasValue(prop) Then
        target.SetItemValue(prop, Nothing)
      End If
    Next
  End Sub

#End Region

#Region "    PUBLIC PROPERTIES     "

  Protected Overrides Function GetItemName() As String
    GetItemName = ObjectName
  End Function

  Public Overrides Function GetKind() As String
    GetKind = _kind
  End Function

  Public Overrides Function GetSourceTag() As String
    GetSourceTag = Caption
  End Function

  Public Overrides Function GetPathParts() As String()
    GetPathParts = PrimaryKeyFields
  End Function

  Public Sub SetPrimaryKeyFields(ByVal value As String())
    PrimaryKeyFields = value
  End Sub

  Public Overrides Function GetPathSegments() As String()
    GetPathSegments = UniqueFields
  End Function

  Public Overrides Function GetChildNames() As String()
    GetChildNames = ForeignKeys
  End Function

  Public Overrides Function IsHidden() As Boolean
    IsHidden = _isHidden
  End Function

  Public Overrides Function IsRequired() As Boolean
    IsRequired = _isRequired
  End Function

  Public Overrides Function GetDefaultName() As String
    GetDefaultName = _defaultName
  End Function

#End Region

End Class
#End Region
