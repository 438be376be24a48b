' Resolves an event type id to the source tag of the first record in the EventTypes list loaded
' for that id, with caching switched on.
Option Strict On
Option Explicit On

Friend NotInheritable Class EventTypeResolver
    Inherits CachedLookup

    Protected _eventTypeKey As String

    Public Sub New(ByVal key As String, ByVal lookupKey As String)
        MyBase.New(DataNode.QualifyWithHash(key, lookupKey))
        _eventTypeKey = lookupKey
        _useCache = True
    End Sub

    Protected Overrides Function ResolveValue(ByVal val As Object, ByVal db As DataNode) As String
        Dim res As String = ""
        ' Non-numeric values, including Nothing, skip the query and return an empty string, as
        ' does a list that loads no record.
        If IsNumeric(val) Then
            Dim tempQuery As New EventTypeList(db.Owner, EntityList.QualifyListName("EventTypes"), CInt(val))
            tempQuery.Load()
            For Each r As EventTypeRecord In tempQuery
                res = r.GetRecord().GetSourceTag()
                Exit For
            Next
        End If
        Return res
    End Function

End Class
