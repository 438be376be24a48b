''' <summary>
''' Builds a text field holding a record's external_title, or its text_type_title when that is
''' absent, and gives every record the same cache key.
''' </summary>
Friend NotInheritable Class TextTypeTitleField
    Inherits CachedFieldBase

    Public Sub New(ByVal p As String)

        MyBase.New(p, False)

    End Sub



    Protected Overrides Function CreateField(ByVal ps As DataNode) As EntityField
        Dim col As String
        ' external_title, when present, takes priority over text_type_title.
        If ps.HasNamedValue("external_title") Then
            col = ps.GetRawValue("external_title").ToString()

        Else
            col = ps.GetRawValue("text_type_title").ToString()
        End If
        Dim tabl As EntityField
        ' The raw value is converted with ToString first, so the field stores a string whatever
        ' type the record held.
        tabl = New TextProperty(Me.FieldName, col)
        Return tabl

    End Function

    Protected Overrides Function GetCacheKey(ByVal ps As DataNode) As String
        ' This always returns "X", whatever the record.
        Dim col As String = "X"
        Return col

    End Function


End Class
