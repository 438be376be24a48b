''' <summary>
''' Turns a stored security group id into display text. ResolveValue converts the value with CInt,
''' reads the sec_group row with that number, and returns the row's source tag, or an empty string
''' when no row is found; the reader is closed after either outcome.
''' </summary>
Friend NotInheritable Class SecGroupNameField
    Inherits CachedLookup

    Public Sub New(ByVal p_columnName As String)
        MyBase.New(p_columnName)
    End Sub

    Protected Overrides Function ResolveValue(ByVal p_value As Object, ByVal p_node As DataNode) As String
        Dim l_result As String
        Dim l_reader As IDataReader
        Dim l_builder As QueryBuilder

        l_builder = New QueryBuilder(p_node.Owner)

        l_reader = l_builder.ReadByNumber("sec_group", "sec_group_id", CInt(p_value))
        l_result = ""
        If l_reader.Read Then
            Dim l_sgMd As New SecurityGroupTable(p_node.Owner, l_reader)
            l_result = l_sgMd.GetSourceTag()
        End If
        l_reader.Close()
        Return l_result
    End Function
End Class
