''' <summary>
''' Builds one text field joining user_id, sec_group_id and bus_unit_id with "x", so 12, 4 and 7
''' give "12x4x7"; GetCacheKey returns "X" for every node.
''' </summary>
Friend NotInheritable Class SecurityRoleFilter
  Inherits CachedFieldBase

  Public Sub New(ByVal fieldName As String)
    MyBase.New(fieldName, False)
  End Sub

  Protected Overrides Function GetCacheKey(ByVal node As DataNode) As String
    Return "X"
  End Function

  Protected Overrides Function CreateField(ByVal node As DataNode) As EntityField
    Dim name As String = FieldName
    Dim keyParts(4) As String

    keyParts(0) = node.GetText("user_id")
    keyParts(1) = "x"
    keyParts(2) = node.GetText("sec_group_id")
    keyParts(3) = "x"
    keyParts(4) = node.GetText("bus_unit_id")

    Return New TextProperty(name, String.Concat(keyParts))
  End Function

End Class
