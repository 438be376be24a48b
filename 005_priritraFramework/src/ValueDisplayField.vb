''' <summary>
''' Converts values to display text by routing each lookup through the shared FormatValue, which
''' writes dates as their long date string plus the time of day, and all other values through
''' ToString.
''' </summary>
Friend NotInheritable Class ValueDisplayField
    Inherits CachedLookup

    Public Sub New(ByVal strPrefix As String)
        MyBase.New(strPrefix, False)
    End Sub

    Protected Overrides Function ResolveValue(ByVal itmValue As Object, ByVal rec As DataNode) As String
        Return FormatValue(itmValue)
    End Function

    ''' <summary>
    ''' Renders a value for display, showing dates with their time of day
    ''' </summary>
    Public Shared Function FormatValue(ByVal itmValue As Object) As String
        Dim result As String
        If TypeOf itmValue Is DateTime Then
            Dim dtmValue As DateTime = CDate(itmValue)
            ' The time parts are not zero-padded, so 9:05:03 shows as "9:5:3" after the date.
            result = dtmValue.ToLongDateString() & " " & dtmValue.Hour.ToString() & ":" & dtmValue.Minute.ToString() & ":" & dtmValue.Second.ToString()
        Else
            result = itmValue.ToString()
        End If
        Return result
    End Function
End Class
