''' <summary>
''' Lookup that turns a table's one- or two-letter selectionOption code into display text; anything
''' unrecognised or not a string shows as an empty string.
''' </summary>
Friend NotInheritable Class SelectionOptionField

	Inherits CachedLookup

	Public Sub New(ByVal pTableName As String)
		MyBase.New(DataNode.QualifyWithHash(pTableName, "selectionOption"))
	End Sub

	''' <summary>
	''' E.g. "S" resolves to "Required" and "RR" to "Required with reminder", while a non-string
	''' value such as a DBNull gives "".
	''' </summary>
	Protected Overrides Function ResolveValue(ByVal value As Object, ByVal pNode As DataNode) As String
		If TypeOf value Is String Then
			Dim lChar As String = CType(value, String)
			Select Case lChar
				Case "N"
					Return "Not selected"
				Case "Y"
					Return "Available"
				Case "S"
					Return "Required"
				Case "RR"
					Return "Required with reminder"
				Case Else
					Return ""
			End Select
		Else
			Return ""
		End If
	End Function

End Class
