''' <summary>
''' Produces display text for a value based on the record's "entry_mode" setting: a whole number in
''' mode T, a "figures,decimals" pair in mode N, and empty text in every other mode. The name is
''' passed to the CachedLookup base, and ResolveValue overrides its resolution step.
''' </summary>
Friend NotInheritable Class NumericFormatField
    Inherits CachedLookup

    Protected _entryMode As String

    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

    Protected Overrides Function ResolveValue(ByVal value As Object, ByVal record As DataNode) As String
        Dim result As String
        Dim number As Integer
        Dim decimals As Integer
        Dim figures As Integer
        ' The mode comes from the record, not from the value; the value itself is read only in
        ' mode T.
        Dim mode As String = record.GetText("entry_mode")
        ' Mode T shows the whole number, with 0 shown as "Unlimited". Non-numeric values show as
        ' empty.
        If mode = "T" Then
            If IsNumeric(value) Then
                ' CInt rounds half to even, so 2.5 shows as 2.
                number = CInt(value)
                If number = 0 Then
                    result = "Unlimited"
                Else
                    result = number.ToString()
                End If
            Else
                result = ""
            End If
        ElseIf mode = "D" Then
            ' Mode D yields empty text, the same as an unrecognised mode.
            result = ""
        ElseIf mode = "N" Then
            ' In mode N the value argument is ignored. Missing settings default to 24 figures and
            ' 6 decimal places, so a record with neither setting gives "24,6".
            If record.HasNamedValue("significant_figures") Then
                figures = CInt(record.GetRawValue("significant_figures"))
            Else
                figures = 24
            End If
            If record.HasNamedValue("decimal_places") Then
                decimals = CInt(record.GetRawValue("decimal_places"))
            Else
                decimals = 6
            End If
            result = figures.ToString() & "," & decimals.ToString()
        Else
            result = ""
        End If
        Return result
    End Function

End Class
