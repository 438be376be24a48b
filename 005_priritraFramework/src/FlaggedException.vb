''' <summary>
''' Exception that keeps its inner exception and an IsHandled flag set once at construction.
''' </summary>
Friend NotInheritable Class FlaggedException
    Inherits System.Exception

    Public IsHandled As Boolean

    Public Sub New(ByVal handled As Boolean, ByVal msg As String, ByVal inner As System.Exception)
        MyBase.New(msg, inner)
        IsHandled = handled
    End Sub

End Class
