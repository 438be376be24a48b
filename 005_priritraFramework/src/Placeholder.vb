''' <summary>
''' An empty class with no members, fields or behavior of its own.
''' </summary>
Friend Class Placeholder
End Class
