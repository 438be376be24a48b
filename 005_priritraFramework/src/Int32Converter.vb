''' <summary>
''' Holds an integer setting for how many contracts a list shows, built from the session's
''' connection, policy and option values, then limited by SetDecimalRange with the arguments 10, 1,
''' 100 and 0. ParseValue turns text into that integer, and empty or non-numeric text falls back to
''' parsing DefaultValue instead; FormatValue writes the number back with ToString.
''' </summary>
Friend NotInheritable Class Int32Converter
    Inherits ConvertibleProperty(Of Integer)

    ''' <summary>
    ''' The number of rows the My groups' contracts list shows: 10 unless the user saved another.
    ''' </summary>
    Public Sub New(ByVal session As SessionContext)
        MyBase.New(session.GetCurrentConnection(), session.Policy.FindIntValue().Value, _
                   session.Options.FindIntValue().Value, "MyGroupContracts", "Number of contracts to show")
        SetDecimalRange(10, 1, 100, 0)
    End Sub

    Protected Overrides Function ParseValue(ByVal text As String) As Integer
        Dim result As Integer
        If String.IsNullOrEmpty(text) Then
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
