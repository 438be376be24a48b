''' <summary>
''' An enumerable list of query parameters stored in a VB Collection. AddCreateAction and
''' AddEditAction build entries for a given key. The filter methods return new collections, leaving
''' this one unchanged, that keep only active entries, only inactive entries, or those a host
''' accepts.
''' </summary>
Friend NotInheritable Class ItemCollection
    Implements IEnumerable

    Protected _items As Collection

    Public Sub New()
        _items = New Collection()
    End Sub

    Public Sub Add(ByVal query As QueryParameters)
        _items.Add(query)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _items.GetEnumerator()
    End Function

    Public Sub AddCreateAction(ByVal key As String)
        ' Both create and edit actions are marked Active, so FilterActive keeps them and
        ' FilterInactive drops them.
        Dim query As New QueryParameters(MessageKind.Create, ColumnInfo.None, ColumnType.Active)
        query.Key = key
        _items.Add(query)
    End Sub

    Public Sub AddEditAction(ByVal key As String)
        Dim query As New QueryParameters(MessageKind.Edit, ColumnInfo.None, ColumnType.Active)
        query.Key = key
        _items.Add(query)
    End Sub

    Public Function FilterActive() As ItemCollection
        Dim result As New ItemCollection()
        ' Each stored item is cast to QueryParameters, so only that type may be added.
        For Each query As QueryParameters In Me
            If query.Filter = ColumnType.Active Then
                result.Add(query)
            End If
        Next
        Return result
    End Function

    Public Function FilterInactive() As ItemCollection
        Dim result As New ItemCollection()
        For Each query As QueryParameters In Me
            If query.Filter = ColumnType.Inactive Then
                result.Add(query)
            End If
        Next
        Return result
    End Function

    Public Function Filter(ByVal host As IEditFieldHost) As ItemCollection
        Dim result As New ItemCollection()
        For Each query As QueryParameters In Me
            ' Which entries are kept is decided entirely by the host's MatchesDefinition.
            If host.MatchesDefinition(query) Then
                result.Add(query)
            End If
        Next
        Return result
    End Function

    Public Function GetCount() As Integer
        Return _items.Count
    End Function

End Class
