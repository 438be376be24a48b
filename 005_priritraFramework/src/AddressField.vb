' Builds a read-only text field that joins up to six address columns of a record into one HTML
' string, one part per line. CreateField calls appendLine for each column in a fixed order and
' falls back to "Unspecified" when none of them has a value.
Imports System.Text

Friend NotInheritable Class AddressField
    Inherits CachedFieldBase

    Public Sub New(ByVal addressFieldName As String)
        MyBase.New(addressFieldName, False)
    End Sub

    Protected Overrides Function GetCacheKey(ByVal record As DataNode) As String
        Return ""
    End Function

    Protected Overrides Function CreateField(ByVal record As DataNode) As EntityField
        Dim result As EntityField
        Dim address As New StringBuilder(300)
        appendLine("address1", record, address)
        appendLine("address2", record, address)
        appendLine("address3", record, address)
        appendLine("address4", record, address)
        appendLine("postcode", record, address)
        appendLine("country", record, address)
        If address.Length = 0 Then
            result = New TextProperty(FieldName, "Unspecified")
        Else
            result = New TextProperty(FieldName, address.ToString())
        End If
        Return result
    End Function

    Private Sub appendLine(ByVal columnName As String, ByVal record As DataNode, ByVal address As StringBuilder)
        If record.HasNamedValue(columnName) Then
            ' The separator goes only between parts, so "1 High St" followed by "AB1" gives "1
            ' High St<BR>AB1" with no leading break.
            If address.Length > 0 Then
                address.Append("<BR>")
            End If
            ' Each value is HTML-encoded because the parts are joined with raw <BR> markup.
            address.Append(System.Web.HttpUtility.HtmlEncode(Convert.ToString(record.GetRawValue(columnName))))
        End If
    End Sub
End Class
