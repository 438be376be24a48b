''' <summary>
''' A cached lookup that turns a one-letter status code into a label: O gives Open, C gives Closed,
''' X gives Cancelled.
''' </summary>
Friend NotInheritable Class StatusCodeField
    Inherits CachedLookup

    Public Sub New(ByVal tableName As String, ByVal columnName As String)
        MyBase.New(DataNode.QualifyWithHash(tableName, columnName))
    End Sub

    Protected Overrides Function ResolveValue(ByVal value As Object, ByVal record As DataNode) As String
        Dim result As String
        Dim code As String = value.ToString()
        ' Codes are compared case-sensitively, so "o" or any other text yields "Invalid Code".
        If code = "O" Then
            result = "Open"
        ElseIf code = "C" Then
            result = "Closed"
        ElseIf code = "X" Then
            result = "Cancelled"
        Else
            result = "Invalid Code"
        End If
        Return result
    End Function

End Class
