''' <summary>
''' Turns a contract text row into display text by building a fresh formatter for the record on each
''' call and delegating to it. ResolveCore first uses a stored display_format. Failing that, it
''' formats numerically when both significant_figures and decimal_places parse, and otherwise falls
''' back to a display-name formatter. Resolve ignores display_format and also requires the labelled
''' value itself to parse as a decimal before it formats numerically.
''' </summary>
Friend NotInheritable Class ContractTextField
    Inherits ValueResolver

    Public Sub New()
        ' The parameterless form binds to the hash-qualified numeric_value column of
        ' cm_contract_text.
        MyBase.New(DataNode.QualifyWithHash("cm_contract_text", "numeric_value"))
    End Sub

    Public Sub New(ByVal strPrefix As String)
        MyBase.New(strPrefix)
    End Sub

    Private Function DataItemDisplayFormat(ByVal rec As DataNode) As ValueResolver
        Dim result As ValueResolver
        If rec.HasValue(DataNode.QualifyVirtual("cm_contract_text", "display_format")) Then
            result = New ReferenceTextField(Me.Label, DataNode.QualifyVirtual("cm_contract_text", "display_format"))
        Else
            Dim sfDecimalPlaces As Nullable(Of Decimal)
            Dim sfSignificantFigures As Nullable(Of Decimal)

            sfSignificantFigures = rec.ParseNullableDecimal(DataNode.QualifyVirtual("cm_contract_text", "significant_figures"))
            sfDecimalPlaces = rec.ParseNullableDecimal(DataNode.QualifyVirtual("cm_contract_text", "decimal_places"))
            ' Both settings must be present; if either is missing, for example decimal places set
            ' but significant figures empty, the display-name formatter is used instead.
            If sfSignificantFigures.HasValue And sfDecimalPlaces.HasValue Then
                ' CType from Decimal to Integer rounds to the nearest whole number with ties to
                ' even, so a stored 2.5 becomes 2.
                result = New NumericFormatField2(Me.Label, CType(sfSignificantFigures.Value, Integer), CType(sfDecimalPlaces.Value, Integer), True)
            Else
                result = New DisplayNameFormatter(Me.Label)
            End If
        End If
        Return result
    End Function

    Public Overrides Function ResolveCore(ByVal rec As DataNode) As String
        Return Me.DataItemDisplayFormat(rec).ResolveCore(rec)
    End Function

    Public Overrides Function Resolve(ByVal rec As DataNode) As String
        Dim result As ValueResolver
        Dim sfSignificantFigures As Nullable(Of Decimal)
        Dim sfDecimalPlaces As Nullable(Of Decimal)

        sfSignificantFigures = rec.ParseNullableDecimal(DataNode.QualifyVirtual("cm_contract_text", "significant_figures"))
        sfDecimalPlaces = rec.ParseNullableDecimal(DataNode.QualifyVirtual("cm_contract_text", "decimal_places"))
        ' Unlike ResolveCore, a value that does not parse as a decimal goes to the display-name
        ' formatter even when both numeric settings exist.
        If sfSignificantFigures.HasValue And sfDecimalPlaces.HasValue And rec.ParseNullableDecimal(Me.Label).HasValue Then
            result = New NumericFormatField2(Me.Label, CType(sfSignificantFigures.Value, Integer), CType(sfDecimalPlaces.Value, Integer), False, "")
        Else
            result = New DisplayNameFormatter(Me.Label)
        End If

        Return result.Resolve(rec)
    End Function
End Class
