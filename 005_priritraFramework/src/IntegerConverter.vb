''' <summary>
''' Holds an integer option for the My contracts list. The option is parsed from stored text and
''' written back as plain digits, and it is limited to a range set at construction.
''' </summary>
Friend NotInheritable Class IntegerConverter
    Inherits ConvertibleProperty(Of Integer)

    ''' <summary>
    ''' The number of rows the My contracts list shows: 10 unless the user saved another.
    ''' </summary>
    Public Sub New(ByVal session As SessionContext)
        MyBase.New(session.GetCurrentConnection(), session.Policy.FindIntValue().Value, _
                   session.Options.FindIntValue().Value, "MyContracts", "Number of contracts to show")
        SetDecimalRange(10, 1, 100, 0)
    End Sub

    Protected Overrides Function ParseValue(ByVal value As String) As Integer
        Dim result As Integer
        If Not String.IsNullOrEmpty(value) AndAlso Integer.TryParse(value, result) Then
            Return result
        End If
        ' Falls back by running DefaultValue through this same method. For example, "abc" fails
        ' TryParse, so the parsed default is returned.
        Return ParseValue(DefaultValue)
    End Function

    Protected Overrides Function FormatValue(ByVal value As Integer) As String
        Return value.ToString()
    End Function
End Class
