''' <summary>
''' Tests a node against one field: Present and Missing check whether it has a value, and EqualTo
''' compares the stored value with Value but passes nodes that lack the field. Any other operator
''' reaches the end and returns False, the Boolean default.
''' </summary>
Friend NotInheritable Class ColumnFilter
	Inherits TargetFilter

	Public FieldName As String

	Public [Operator] As FieldKind

	Public Value As Object

	Public Sub New(ByVal a As String, ByVal b As FieldKind, ByVal c As Object)
		FieldName = a
		[Operator] = b
		Value = c
	End Sub

	Public Sub New(ByVal a As String, ByVal b As FieldKind)
		FieldName = a
		[Operator] = b
	End Sub

	Public Overrides Function IsApplicable(ByVal a As DataNode) As Boolean

		Select Case Me.[Operator]
			Case FieldKind.Present
				Return a.HasValue(Me.FieldName)
			Case FieldKind.Missing
				Return Not a.HasValue(Me.FieldName)
			Case FieldKind.EqualTo
				If a.HasValue(Me.FieldName) Then
					Return (a.GetItemValue(Me.FieldName).Equals(Me.Value))
				Else
					Return True
				End If
		End Select

	End Function
End Class
