' Validation rule that limits how many significant figures a decimal field may hold. The limit and
' the allowed number of decimal places are read from two other fields on the same record.
' CanDelete first rounds the value to the allowed decimal places and writes the rounded value
' back. It then counts the significant digits and adds itself to items if the count exceeds the
' limit, which makes GetDeleteMessage's text the reported message.
Imports System.Data.OleDb

Friend NotInheritable Class SignificantFiguresRule
    Inherits SqlEntityBase

    Public MessageFormat As String = "'{0}' may only have {1} significant figures"
    Public ReferenceField As String = Nothing
    Private fld_sf_name As String
    Private fld_dp_name As String

    Public Sub New(ByVal bo As DataNode, ByVal field_value_name As String, ByVal field_sf_name As String, ByVal field_dp_name As String)
        MyBase.New(bo)
        Values = New ArrayList(1)
        Values.Add(field_value_name) 'This is the main field involved in the validation
        fld_sf_name = field_sf_name
        fld_dp_name = field_dp_name
    End Sub

    Public Overrides Function CanDelete(ByVal bo As DataNode, ByVal items As ItemCollection, ByVal conn As OleDbConnection, ByVal trans As OleDbTransaction) As Boolean
        Dim pass As Boolean = True

        ' If any of the three fields is empty, the rule passes without checking.
        If bo.HasValue(Values(0).ToString) And bo.HasValue(fld_sf_name) And bo.HasValue(fld_dp_name) Then

            Dim amt_val As Decimal? = bo.ParseNullableDecimal(Values(0).ToString)
            Dim sf_len As Integer = CInt(bo.GetItemValue(fld_sf_name))
            ' Decimal.Round throws unless this is between 0 and 28.
            Dim max_pos As Integer = CInt(bo.GetItemValue(fld_dp_name))

            If amt_val.HasValue Then

                Dim amt As Decimal = amt_val.Value
                Dim str As String = amt.ToString

                'ensure by rounding that scale is not exceeded
                Dim round As Decimal = Decimal.Round(amt, max_pos)
                If round <> amt Then
                    bo.SetItemValue(Values(0).ToString, Decimal.Round(amt, max_pos))
                End If

                'reload values after possible rounding operation
                Dim reloaded As Decimal? = bo.ParseNullableDecimal(Values(0).ToString)
                If reloaded.HasValue Then
                    str = reloaded.Value.ToString
                Else
                    str = ""
                End If

                Dim dec As String = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
                Dim cult_dec As String = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator

                'remove the decimal separator and count the digits from the first to the last non-zero digit
                Dim num As String = str.Replace(dec, "").Replace(cult_dec, "")
                Dim first_sig As Integer = -1
                Dim last_sig As Integer = -1

                For ctr As Integer = 0 To num.Length - 1
                    If Char.IsDigit(num(ctr)) AndAlso num(ctr) <> "0" Then
                        If first_sig = -1 Then
                            first_sig = ctr
                        End If
                        last_sig = ctr
                    End If
                Next

                Dim sig_figs As Integer = last_sig - first_sig + 1

                If sig_figs > sf_len Then
                    pass = False
                    AddEntry(items)
                End If
            End If
        End If

        Return pass

    End Function

    Public Overrides Function GetDeleteMessage() As String
        ' The message shows the evaluated ReferenceField and the limit read from the
        ' significant-figures field.
        Return String.Format(MessageFormat, Context.GetEvaluatedString(ReferenceField), Context.GetItemValue(fld_sf_name))
    End Function

End Class
