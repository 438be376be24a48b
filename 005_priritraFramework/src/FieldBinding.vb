''' <summary>
''' Pairs a source control with an entity name and a column alias; DisplayName starts out equal to
''' the alias unless it is set later.
''' </summary>
Friend NotInheritable Class FieldBinding
    Public Source As FieldKind2
    Public Name As String
    Public [Alias] As String
    Public DisplayName As String = ""

    Public Sub New(ByVal p_screenControl As FieldKind2, ByVal p_entityName As String, ByVal p_columnName As String)
        Source = p_screenControl
        Name = p_entityName
        [Alias] = p_columnName
        DisplayName = [Alias]
    End Sub
End Class
