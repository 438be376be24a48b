' A read-only field that shows the record's column value as HTML-escaped help text inside a span
' with the editfieldhelp class. Editor rendering produces the same output, and posted form values
' are ignored.
Imports System.Web
Imports System.Web.UI.WebControls

Friend NotInheritable Class EditFieldHelpControl
    Inherits EditField

    Protected _displayIndex As Integer

    Public Sub New(ByVal label As String, ByVal columnKey As String, ByVal record As DataNode, ByVal session As SessionContext, ByVal parentScreen As ScreenBase)
        MyBase.New(label, columnKey, record, False, session, parentScreen)
    End Sub

    Public Overrides Sub ApplyStyle(ByVal container As WebControl)
        Dim helpText As New Literal()
        Dim text As String
        ' A missing value still renders the span, just with no text in it.
        If Entity.HasValue(ColumnName) Then
            text = Entity.GetItemValue(ColumnName).ToString()
        Else
            text = ""
        End If
        helpText.Text = "<span class=""editfieldhelp"">" & TextProperty.EscapeHtml(text) & "</span>"
        container.Controls.Add(helpText)
    End Sub

    Protected Overrides Sub RenderEditor(ByVal container As WebControl)
        ApplyStyle(container)
    End Sub

    Public Overrides Sub LoadPostedValue(ByVal request As HttpRequest)
    End Sub

End Class
