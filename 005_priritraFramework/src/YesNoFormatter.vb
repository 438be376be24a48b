''' <summary>
''' Shows Y as Yes and N as No, ignoring case; any other value keeps its own text.
''' </summary>
Friend NotInheritable Class YesNoFormatter
	Inherits CachedLookup

	Public Sub New(ByVal a As String)
		MyBase.New(a)
	End Sub

	Protected Overrides Function ResolveValue(ByVal a As Object, ByVal b As DataNode) As String
		Dim c As String = a.ToString.ToUpper
		If c = "Y" Then
			Return "Yes"
		ElseIf c = "N" Then
			Return "No"
		Else
			Return a.ToString
		End If
	End Function

End Class
