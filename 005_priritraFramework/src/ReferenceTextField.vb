''' <summary>
''' A numeric field whose format string is read from a column of the node most recently passed to
''' Resolve or ResolveCore. Both methods store the node before delegating to the base class, and
''' until one of them runs, GetFormat returns an empty string.
''' </summary>
Friend Class ReferenceTextField
    Inherits NumericField

    Private mColumn As String
    Private mNode As DataNode

    Public Sub New(ByVal aName As String, ByVal aColumn As String)
        MyBase.New(aName)
        mColumn = aColumn
    End Sub

    Public Overrides Function GetFormat() As String
        If mNode Is Nothing Then
            Return ""
        End If
        Return mNode.GetStringOrEmpty(mColumn)
    End Function

    Public Overrides Function ResolveCore(ByVal aNode As DataNode) As String
        mNode = aNode
        Return MyBase.ResolveCore(aNode)
    End Function

    Public Overrides Function Resolve(ByVal aNode As DataNode) As String
        mNode = aNode
        Return MyBase.Resolve(aNode)
    End Function
End Class
