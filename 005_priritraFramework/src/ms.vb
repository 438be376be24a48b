Friend Enum SearchMode
    simple = 0
    advanced = 1
End Enum

Friend NotInheritable Class SearchModeSelector
    Inherits ConvertibleProperty(Of SearchMode)

#Region "Construction"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor for the class. The constructor is called by the client to create
    ''' an instance of SearchModeSelector, specifying its value.
    ''' </summary>
    ''' <param name="webSession"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal webSession As SessionContext)
        ' Options must be set, because its FindIntValue() is read here. The name and description
        ' are both "Contract Search Mode".
        MyBase.New(webSession.GetCurrentConnection(), webSession.Policy.FindIntValue().Value, _
                    webSession.Options.FindIntValue().Value, _
                    "Contract Search Mode", _
                    "Contract Search Mode")
        ' Simple is the default search mode.
        InitializeList(SearchMode.simple)
        AddKeyValue(SearchMode.simple, "Simple Mode")
        AddKeyValue(SearchMode.advanced, "Advanced Mode")
    End Sub
#End Region

#Region "Overridden Methods"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Convert from a string to a SearchMode
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Protected Overrides Function ParseValue(ByVal value As String) As SearchMode
        ' Only exactly "A" (case-sensitive) parses as advanced. Nothing, empty or any other text
        ' gives simple.
        If Not String.IsNullOrEmpty(value) Then
            If value = "A" Then
                Return SearchMode.advanced
            End If
        End If
        Return SearchMode.simple
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Convert from a SearchMode to a string
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Protected Overrides Function FormatValue(ByVal value As SearchMode) As String
        ' Round trip: simple is stored as "S" and advanced as "A". ParseValue never tests for "S",
        ' so it relies on the simple fallback.
        If value = SearchMode.simple Then
            Return "S"
        End If
        Return "A"
    End Function
#End Region

End Class
