''' <summary>
''' Holds two plain string fields, First and Second, and has no behavior.
''' </summary>
Friend Class NamePair

    Public First As String
    Public Second As String

End Class
