' Keeps a list of DmEntityList items for one entity name, and each item gets the list key
' namespace as its caption. The list can be loaded from an XML node, whose namespace and
' entityname and listkeyxmlns attributes configure it and whose children each become an item. It
' can also be built from a schema id and a table name. The base class calls the Create overrides
' to make blank items or items filled from a reader.
Imports System.Xml

Friend NotInheritable Class XmlListEntity
    Inherits EntityList

    Protected Deferred As Boolean = False

    Sub New(ByVal model As DbConnectionSettings, ByVal dataReference As XmlNode)
        MyBase.New(model, dataReference.NamespaceURI, dataReference.Attributes("entityname").InnerText)
        _listKeyNamespace = dataReference.Attributes("listkeyxmlns").InnerText
        Dim n As XmlNode
        For Each n In dataReference.ChildNodes
            ' Each child node becomes its own item, in document order.
            Me.AddEntity(New DmEntityList(Me._database, Me._entityName, n))
        Next
    End Sub
    Protected Overrides Function CreateNewEntity() As DataFieldBase
        Dim e As DataFieldBase = New DmEntityList(Me._database, Me._entityName)
        e.SetCaption(GetListKeyNamespace())
        Return e
    End Function
    Protected Overrides Function CreateEntity(ByVal dataReader As System.Data.IDataReader) As DataFieldBase
        Dim e As New DmEntityList(Me._database, Me._entityName, dataReader)
        e.SetCaption(GetListKeyNamespace())
        Return e
    End Function


    Public Sub New(ByVal model As DbConnectionSettings, ByVal schemaId As String, ByVal tableName As String)
        MyBase.New(model, schemaId, tableName)
    End Sub


    Protected Overrides Function CreateInstance() As EntityList
        ' The copy gets the database, namespace and entity name but not the list key namespace,
        ' which stays unset until SetListKeyNamespace is called.
        Return New XmlListEntity(Me._database, Me._xmlNamespace, Me._entityName)
    End Function

    ''' <summary>
    ''' create a new entity and add it to this set (but does no database writes)
    ''' </summary>
    Public Function AddItem(ByVal srcDataRef As ObjectDefinition) As DmEntityList
        ' The item's entity name comes from srcDataRef, not from this list's _entityName.
        Dim x As New DmEntityList(_database, srcDataRef.GetName2())
        x.SetCaption(GetListKeyNamespace())
        x.SetEntity(srcDataRef)
        AddEntity(x)
        Return x
    End Function

    Public Overrides Function GetListKeyNamespace() As String
        Return _listKeyNamespace
    End Function

    Public Sub SetListKeyNamespace(ByVal value As String)
        _listKeyNamespace = value
    End Sub

    Public Function GetItemKind() As EntityList.FilterBuilder
        Return _queryBuilder
    End Function

    Protected Overrides Function UseGuidKeys() As Boolean
        ' The key style follows the Deferred field, which starts as False.
        Return Deferred
    End Function

End Class
