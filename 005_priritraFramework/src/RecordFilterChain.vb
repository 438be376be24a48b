' Wraps another SQL entity so that its delete check runs only when every attached TargetFilter
' applies to the node. The constructor copies the inner entity's Values and stores one filter. On
' a delete check, IsDirty, Aliases and Lookup are copied to the inner entity before the call is
' passed on. If any filter does not apply, deletion is allowed without asking the inner entity.
Imports System.Data.OleDb

Friend NotInheritable Class RecordFilterChain
    Inherits SqlEntityBase
    Protected _filters As Collection
    Protected _innerFilter As SqlEntityBase

    Public Sub New(ByVal node As DataNode, ByVal inner As SqlEntityBase, ByVal filter As TargetFilter)
        MyBase.New(node)
        _filters = New Collection
        Dim value As String
        If inner.Values IsNot Nothing Then
            ' Values becomes a separate ArrayList filled with the inner items, so adding to it
            ' here does not change the inner list.
            Values = New ArrayList(inner.Values.Count)
            For Each value In inner.Values
                Values.Add(value)
            Next
        End If
        _innerFilter = inner
        _filters.Add(filter)
    End Sub

    Public Overrides Function CanDelete(ByVal node As DataNode, ByVal items As ItemCollection, ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction) As Boolean
        Dim applies As Boolean = True
        Dim filter As TargetFilter
        For Each filter In _filters
            If Not filter.IsApplicable(node) Then
                applies = False
                Exit For
            End If
        Next
        If applies Then
            ' This state is copied on every call, so the inner check always sees this entity's
            ' current values.
            _innerFilter.IsDirty = IsDirty
            _innerFilter.Aliases = Aliases
            _innerFilter.Lookup = Lookup
            Return _innerFilter.CanDelete(node, items, connection, transaction)
        Else
            Return True
        End If
    End Function

    Public Overrides Function GetDeleteMessage() As String
        Return _innerFilter.GetDeleteMessage()
    End Function
End Class
