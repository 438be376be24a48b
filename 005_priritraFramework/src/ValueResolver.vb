''' <summary>
''' Base for objects that turn a DataNode into a string under a Label; Resolve delegates to
''' ResolveCore unless overridden.
''' </summary>
Friend MustInherit Class ValueResolver

    Public Label As String

    Public MustOverride Function ResolveCore(ByVal node As DataNode) As String

    Public Sub New(ByVal labelText As String)
        Label = labelText
    End Sub

    Public Overridable Function Resolve(ByVal node As DataNode) As String
        Return ResolveCore(node)
    End Function

End Class
