' Shows one entity column either as a read-only DIV or as a multi-line text box, and copies the
' posted form value back into the entity. RenderEditor names the text box through AssignControlId.
' LoadPostedValue then reads the form under BuildControlId, so posting only works while both give
' the same id.
Imports System.Web
Imports System.Web.UI.WebControls

Friend NotInheritable Class EditableField
    Inherits EditField

    ''' <summary>
    ''' The text box gets a length limit only when this is greater than zero; zero or a negative
    ''' value leaves MaxLength unset.
    ''' </summary>
    Protected _maxLength As Integer
    Public Columns As Integer = 100

    Public Sub New(ByVal fieldName As String, ByVal columnName As String, ByVal entity As DataNode, ByVal editable As Boolean, _
                   ByVal maxLength As Integer, ByVal context As SessionContext, ByVal parentScreen As ScreenBase)
        MyBase.New(fieldName, columnName, entity, editable, context, parentScreen)
        _maxLength = maxLength
    End Sub

    Public Overrides Sub ApplyStyle(ByVal container As WebControl)
        Dim lit As New Literal
        If Entity.HasValue(ColumnName) Then
            Dim text As String = CStr(Entity.GetItemValue(ColumnName))
            ' The value is HTML-escaped before it goes into the DIV. With no value, a non-breaking
            ' space is written instead so the DIV is not left empty.
            lit.Text = "<DIV class=" & EditField.NotAllowedValueKey & " width=""" & GetWidth().ToString() & """>" & _
                TextProperty.EscapeHtml(text) & "</DIV>"
        Else
            lit.Text = "<DIV class=" & EditField.NotAllowedValueKey & " width=""" & GetWidth().ToString() & """>&nbsp;</DIV>"
        End If
        container.Controls.Add(lit)
    End Sub

    Protected Overrides Sub RenderEditor(ByVal container As WebControl)
        Dim tb As New TextBox
        If Entity.HasValue(ColumnName) Then
            tb.Text = Entity.GetItemValue(ColumnName).ToString()
        End If
        tb.TextMode = TextBoxMode.MultiLine
        tb.Height = New Unit(3.0, UnitType.Cm)
        tb.Width = GetWidth()
        tb.Columns = Columns
        tb.Rows = 5
        ' Zero is allowed through the constructor and simply means no limit.
        If _maxLength > 0 Then
            tb.MaxLength = _maxLength
        End If
        tb.CssClass = EditField.ValueKey
        AssignControlId(tb, ColumnName)
        container.Controls.Add(tb)
    End Sub

    Public Overrides Sub LoadPostedValue(ByVal request As HttpRequest)
        Dim postedValue As String = request.Form(Me.BuildControlId())
        ' A missing form key leaves the entity unchanged, but an empty posted string still
        ' overwrites the stored value.
        If postedValue IsNot Nothing Then
            Entity.SetItemValue(ColumnName, postedValue)
        End If
    End Sub

End Class
