''' <summary>
''' A collection of sample names that is empty unless the mode is TEST, compared without regard to
''' case. In that mode it holds one name. Count, enumeration and the sync root all come from the
''' inner VB Collection.
''' </summary>
Friend NotInheritable Class SampleNameCollection
    Implements ICollection

    Private _names As Collection

    Public Sub New(ByVal mode As String)
        _names = New Collection()
        If mode.ToUpper() = "TEST" Then
            ' The second argument is the string key "Nothing", not a null key.
            _names.Add("Jordan", "Nothing")
        End If
    End Sub

    Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
    End Sub

    Public ReadOnly Property Count As Integer Implements ICollection.Count
        Get
            Return _names.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _names.GetEnumerator()
    End Function

    Public ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
        Get
            Return _names
        End Get
    End Property

End Class
