''' <summary>
''' A data-manager exception naming the field that has no such value, with the problem value passed
''' on unchanged.
''' </summary>
Friend NotInheritable Class NoSuchValueException
    Inherits DataManagerException

    Public Sub New(ByVal aFieldName As String, ByVal aProblemEnumValue As String)
        MyBase.New("No such value exists for field " & aFieldName, aProblemEnumValue)
    End Sub
End Class
