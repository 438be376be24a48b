' A screen button that returns to the previous screen. Its caption is "Continue" unless another
' ReturnButtonKind is passed in, and one constructor also forwards an extra string to the base
' button.
Partial Friend NotInheritable Class ReturnToPreviousItem
    Inherits ScreenFunctionButton

    Public Sub New()
        MyBase.New(GetCaption(ReturnButtonKind.Continue), "Return to the previous screen", "return", "0")
    End Sub

    Public Sub New(ByVal extra As String)
        MyBase.New(GetCaption(ReturnButtonKind.Continue), "Return to the previous screen", "return", "0", extra)
    End Sub

    Public Sub New(ByVal kind As ReturnButtonKind)
        MyBase.New(GetCaption(kind), "Return to the previous screen", "return", "0")
    End Sub

    ''' <summary>
    ''' Only Continue maps to "Continue"; every other kind yields "Return".
    ''' </summary>
    Private Shared Function GetCaption(ByVal kind As ReturnButtonKind) As String
        If kind = ReturnButtonKind.Continue Then
            Return "Continue"
        End If
        Return "Return"
    End Function

End Class
