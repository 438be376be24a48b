''' <summary>
''' Renders a field value as SQL literal text. Nothing becomes null; names ending in _id, _no or
''' _length emit the value unquoted; all others are single-quoted with inner quotes doubled.
''' LoadFromXml ignores its input, and clones copy name and value.
''' </summary>
Friend NotInheritable Class SqlFieldDefinition
    Inherits EntityField

    Public Sub New(ByVal fld As String, ByVal val As Object)
        MyBase.New(fld, val)
    End Sub

    Public Overrides Sub LoadFromXml(ByVal cf As DbConnectionSettings, ByVal repele As System.Xml.XmlNode)
    End Sub

    Public Overrides Function CloneForParent(ByVal cf As DataNode) As EntityField

        Return New SqlFieldDefinition(Me.FieldName, Me.GetValue())
    End Function
    Public Overrides Function BuildValueText(ByVal source As DataNode) As String
        If Me.GetValue() Is Nothing Then
            Return "null"
        End If
        Dim IsID As Boolean = Me.FieldName.EndsWith("_id")
        If IsID Or Me.FieldName.EndsWith("_no") Or FieldName.EndsWith("_length") Then
            Return Me.GetValue().ToString
        Else
            ' For example, O'Brien becomes 'O''Brien'.
            Return "'" + Me.GetValue().ToString.Replace("'", "''") + "'"
        End If
    End Function
End Class
