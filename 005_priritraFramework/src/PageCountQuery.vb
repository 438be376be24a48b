''' <summary>
''' A cached lookup that turns a stored number into a name. ResolveValue reads the matching
''' cm_text_type row for the configured text type and returns its source name, or an empty string
''' when no row is found. The reader is closed either way.
''' </summary>
Friend NotInheritable Class PageCountQuery
    Inherits CachedLookup

    Protected _pageTextType As String

    Public Sub New(ByVal tableName As String, ByVal textType As String)
        MyBase.New(DataNode.QualifyWithHash(tableName, textType), True)
        _pageTextType = textType
    End Sub

    Protected Overrides Function ResolveValue(ByVal value As Object, ByVal record As DataNode) As String
        Dim query As New QueryBuilder(record.Owner)
        Dim reader As IDataReader = query.ReadByNumber("cm_text_type", _pageTextType, CInt(value))
        Dim result As String = ""
        If reader.Read() Then
            Dim field As New UserDefinedTextField(record.Owner, reader)
            result = field.GetSourceName()
        End If
        reader.Close()
        Return result
    End Function

End Class
