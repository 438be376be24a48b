Friend NotInheritable Class Int32Converter
    Inherits ConvertibleProperty(Of Integer)

    Protected Overrides Function ParseValue(ByVal text As String) As Integer
        Dim result As Integer
        If String.IsNullOrEmpty(text) Then
            ' Empty text, non-integer text, and values outside the Int32 range all fall back to
            ' parsing DefaultValue.
            Return ParseValue(DefaultValue)
        End If
        If Not Integer.TryParse(text, result) Then
            Return ParseValue(DefaultValue)
        End If
        Return result
    End Function

    Protected Overrides Function FormatValue(ByVal value As Integer) As String
        Return value.ToString()
    End Function

End Class
