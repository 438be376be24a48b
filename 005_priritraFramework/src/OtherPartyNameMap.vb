''' <summary>
''' Cached field that gives each row's other-party name: the decoded other_party_id when the row has
''' one, otherwise a stored name or empty text. Every row returns the same empty cache key.
''' </summary>
Friend NotInheritable Class OtherPartyNameMap
    Inherits CachedFieldBase

    Public Sub New()
        MyBase.New("http://www.priritra.com/ns/data/dummy#CEOtherPartyName", False)
    End Sub

    Protected Overrides Function GetCacheKey(ByVal rowGroup As DataNode) As String

        Return ""

    End Function

    Protected Overrides Function CreateField(ByVal rowGroup As DataNode) As EntityField

        If rowGroup.HasNamedValue("other_party_id") Then
            Return New TextProperty(Me.FieldName, rowGroup.GetDecodedString("other_party_id"))
        End If
        Return New TextProperty(FieldName, rowGroup.GetStringOrEmpty("http://www.priritra.com/ns/data/dummy#OtherPartyName"))

    End Function
End Class
