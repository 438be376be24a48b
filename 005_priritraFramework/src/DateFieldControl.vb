' Shows and reads back a date field on an EditField-based form. ApplyStyle shows the stored date
' as long-date text, optionally followed by the short time, inside a span. RenderEditor fills a
' TextBox with the short date and gives it its id through AssignControlId. LoadPostedValue reads
' the form field under BuildControlId and stores only the date part when the text parses.
Imports System.Web

''' <summary>
''' Genreer kode for tekstvelde
''' </summary>
''' <remarks>
''' Dette en en delklasse af EditField. Den kan bruges til at repræsentere et felt af typen Dato(date)
''' </remarks>
Friend NotInheritable Class DateFieldControl
    Inherits EditField
    ''' <summary>
    ''' When True, the display text is wrapped in nobr so it stays on one line.
    ''' </summary>
    Public NoWrap As Boolean = True
    ' When True the time of day follows the date in the display.
    Public IncludeTime As Boolean = False

    Public Sub New(ByVal name As String, ByVal label As String, ByVal record As DataNode, ByVal allowEdit As Boolean, ByVal session As SessionContext, ByVal screen As ScreenBase)
        MyBase.New(name, label, record, allowEdit, session, screen)
        ' Default width of 100 pixels, which RenderEditor applies through GetWidth.
        Me.SetWidthValue(New Web.UI.WebControls.Unit(100, Web.UI.WebControls.UnitType.Pixel))


    End Sub

    Public Overrides Sub LoadPostedValue(ByVal request As System.Web.HttpRequest)
        Dim form As System.Collections.Specialized.NameValueCollection = request.Form
        Dim posted As String = form(Me.BuildControlId())
        ' A missing or unparsable value leaves the stored value unchanged. A posted value with a
        ' time of day is stored as midnight of that day.
        If (posted IsNot Nothing) And IsDate(posted) Then
            Entity.SetItemValue(ColumnName, CDate(posted).Date)
        End If
    End Sub

    Public Overrides Sub ApplyStyle(ByVal container As System.Web.UI.WebControls.WebControl)

        Dim output As New System.Web.UI.WebControls.Literal
        Dim record As DataNode = Entity
        Dim text As String
        If record.HasValue(ColumnName) = True Then
            Dim value As Date = CDate(Entity.GetItemValue(ColumnName))
            ' Long date and short time follow the current culture's patterns.
            text = value.ToLongDateString
            If Me.IncludeTime Then text = text & " " & value.ToShortTimeString
        Else
            text = ""
        End If
        If Me.NoWrap Then
            output.Text = "<span class=" & EditField.NotAllowedValueKey & "><nobr>" & text & "</nobr></span>"
        Else
            output.Text = "<span class=" & EditField.NotAllowedValueKey & ">" & text & "</span>"
        End If

        container.Controls.Add(output)

    End Sub

    ''' <summary>
    ''' Generer html kode til indtastningsfelt(edit)
    ''' </summary>
    ''' <param name="container">NamingContainer</param>
    Protected Overloads Overrides Sub RenderEditor(ByVal container As System.Web.UI.WebControls.WebControl)

        Dim box As New System.Web.UI.WebControls.TextBox

        Dim record As DataNode = Entity
        If record.HasValue(ColumnName) = True Then
            ' The stored value goes through ToString and back through CDate, so the box shows only
            ' the short date. Text that does not parse as a date is shown as it is.
            Dim text As String = Entity.GetItemValue(ColumnName).ToString
            If IsDate(text) Then
                text = CDate(text).ToShortDateString
            End If
            box.Text = text
        End If
        box.Width = GetWidth()
        ' Caps typed input at 30 characters.
        box.MaxLength = 30
        box.CssClass = EditField.ValueKey

        Me.AssignControlId(box, ColumnName)
        container.Controls.Add(box)

    End Sub

End Class
