''' <summary>
''' Holds a named group of edit fields for one EditScreen, kept both in an ordered Collection and in
''' a Hashtable, each keyed by ColumnName. When AddItem gets a column name already present, it
''' removes the old field and appends the new one at the end. Only a field for a new column gets the
''' owner's session and the owner as script host, and only if those are unset. Every added field
''' registers its client and startup scripts with the owner.
''' </summary>
Friend Class FieldCollection
    Protected ItemsByKey As Hashtable = New Hashtable()
    Protected Items As Collection = New Collection()
    Protected Owner As EditScreen
    Public Name As String
    Public Description As String
    Public MaxWidth As Integer = 400
    Public IsEnabled As Boolean = True

    Public Sub New(ByVal aLabel As String, ByVal aTreeLabel As String, ByVal aParent As EditScreen)
        Owner = aParent
        Name = aLabel
        Description = aTreeLabel
    End Sub

    Public Sub AddItem(ByVal aElement As EditField)
        If ItemsByKey.ContainsKey(aElement.ColumnName) Then
            ItemsByKey.Remove(aElement.ColumnName)
            Items.Remove(aElement.ColumnName)
        Else
            If aElement.Context Is Nothing Then
                aElement.Context = Owner.Session
            End If
            If aElement.Scripts Is Nothing Then
                aElement.Scripts = Owner
            End If
        End If
        aElement.RegisterClientScripts(Owner)
        aElement.RegisterStartupScripts(Owner)
        Items.Add(aElement, aElement.ColumnName)
        ItemsByKey.Add(aElement.ColumnName, aElement)
    End Sub

    Public Function GetItems() As IEnumerable
        Return Items
    End Function

    Public Function GetCount() As Integer
        Return Items.Count
    End Function

    Public Function GetCompactName() As String
        Return Name.Replace(" ", "")
    End Function
End Class
