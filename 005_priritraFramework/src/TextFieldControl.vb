''' <summary>
''' Genreer kode for tekstvelde
''' </summary>
''' <remarks>
''' Dette en en delklasse af EditField. Den kan bruges til at repræsentere et alfanumerisk felt.
''' </remarks>
Friend NotInheritable Class TextFieldControl
    Inherits EditField
    Protected _maxLengthValue As Integer
    Public NoWrap As Boolean = False ' Skal teksten forblive på en linje eller må den brydes
    Public ColumnCount As Integer = 100    ' bredde på indtastningsfeltet
    Public IsVisible2 As Boolean = True
    Public SplitValues As Boolean = False
    Private _keyPressScript As String = ""
    Public IsPassword As Boolean = False

    ''' <summary>
    ''' The fixed text every view shows for a stored password; posted back, it keeps the stored value.
    ''' </summary>
    Private Const PasswordMask As String = "**********"

    ''' <summary>
    ''' Read-only rendering: each value becomes one div, and several values are stacked as table
    ''' rows.
    ''' </summary>
    Public Overloads Overrides Sub ApplyStyle(ByVal container As System.Web.UI.WebControls.WebControl)

        ' Hidden fields render nothing here, while the editor still renders them with the
        ' invisible class.
        If Not IsVisible2 Then Return

        ' Afhængig af mode vises felterne anderledes
        Dim record As DataNode = Entity
        Dim text As String = record.GetStringOrEmpty(ColumnName).ToString()
        Dim values As String() = New String(-1) {}

        ' A password shows ten fixed stars, so neither the stored value nor its length reaches the
        ' page.
        If IsPassword Then
            Dim masked(0) As String
            masked(0) = PasswordMask
            values = masked
        ElseIf SplitValues Then
            ' Each comma-separated part gets its own row, so "a,b" gives two rows. Split always
            ' returns at least one element, even for empty text.
            values = text.Split(",".ToCharArray)
        End If
        ' The array is still empty only when neither password nor splitting applies; the whole
        ' text then becomes one value.
        If values.Length = 0 Then
            Dim whole(0) As String
            whole(0) = text
            values = whole

        End If

        Dim table As New System.Web.UI.WebControls.Table
        table.CssClass = EditField.NotAllowedValueKey
        Dim output As New System.Web.UI.WebControls.Literal

        For Each value As String In values

            ' Det skal være muligt at vise tekst der også er Links
            ' Hvis feltet starter med http:// Vises indholdet som et link

            Dim row As New System.Web.UI.WebControls.TableRow
            table.Rows.Add(row)
            Dim cell As New System.Web.UI.WebControls.TableCell
            row.Cells.Add(cell)

            Dim isLink As Boolean = False
            Dim style As String
            If value.Length > 7 Then
                If Left(value, 7).ToLower = "http://" Then
                    isLink = True
                End If
            End If

            If IsWidthUnset() Then
                style = "width: auto;"
            Else
                style = "width: " & GetWidth().ToString & ";"
            End If

            output = New System.Web.UI.WebControls.Literal
            cell.Controls.Add(output)
            If isLink Then
                ' The href is attribute-encoded and the link text HTML-encoded; the link opens in
                ' a new window.
                output.Text = "<div class=" & EditField.NotAllowedValueKey & " style=""" & style & """><a href=""" & System.Web.HttpUtility.HtmlAttributeEncode(value) & """ target=""_blank"">" & System.Web.HttpUtility.HtmlEncode(value) & "</a></div>"
            Else
                If String.IsNullOrEmpty(value) Then
                    ' A non-breaking space keeps an empty value from collapsing the div.
                    output.Text = "<div class=" & EditField.NotAllowedValueKey & " style=""" & style & """>&nbsp;</div>"
                Else
                    If NoWrap Then
                        output.Text = "<div class=" & EditField.NotAllowedValueKey & " style=""" & style & """><nobr>" & System.Web.HttpUtility.HtmlEncode(value) & "</nobr></div>"
                    Else
                        output.Text = "<div class=" & EditField.NotAllowedValueKey & " style=""" & style & """>" & System.Web.HttpUtility.HtmlEncode(value) & "</div>"
                    End If
                End If
            End If

        Next

        ' With one value, only the last Literal is added to the container and the table is not
        ' used.
        If values.Length = 1 Then
            container.Controls.Add(output)
        Else
            container.Controls.Add(table)
        End If

    End Sub

    ''' <summary>
    ''' Generer html kode til indtastningsfelt(edit)
    ''' </summary>
    ''' <param name="container">NamingContainer</param>
    Protected Overloads Overrides Sub RenderEditor(ByVal container As System.Web.UI.WebControls.WebControl)

        Me.RenderTextBox(container, False)

    End Sub

    ''' <summary>
    ''' Generer html kode til indtastningsfelt(edit)
    ''' </summary>
    ''' <param name="container">NamingContainer</param>
    ''' <param name="isReadOnly">Kan styre at feltet er readonly</param>
    Private Sub RenderTextBox(ByVal container As System.Web.UI.WebControls.WebControl, ByVal isReadOnly As Boolean)

        Dim box As New System.Web.UI.WebControls.TextBox
        Dim record As DataNode = Entity
        If record.HasValue(ColumnName) = True Then
            box.Text = Entity.GetItemValue(ColumnName).ToString
        End If
        ' The key-press handler is attached only when a script was set.
        If _keyPressScript <> "" Then
            box.Attributes.Add("OnKeyPress", _keyPressScript)
        End If
        box.Width = GetWidth()
        box.Columns = ColumnCount
        box.MaxLength = _maxLengthValue
        If IsPassword = True Then
            If Not String.IsNullOrEmpty(box.Text) Then
                ' A password-mode TextBox does not render its Text. The read-only view's fixed mask
                ' stands in the box for the stored value, which never reaches the page;
                ' LoadPostedValue keeps the stored value when the mask comes back.
                box.Attributes.Add("value", PasswordMask)
            End If
            box.TextMode = System.Web.UI.WebControls.TextBoxMode.Password
        End If

        If IsVisible2 Then
            box.CssClass = EditField.ValueKey
        Else
            box.CssClass = EditField.ValueKey & "invisible"
        End If
        box.ReadOnly = isReadOnly


        ' The id must match BuildControlId, which LoadPostedValue uses to find the posted value.
        Me.AssignControlId(box, ColumnName)
        container.Controls.Add(box)
    End Sub

    Public Overrides Sub LoadPostedValue(ByVal request As System.Web.HttpRequest)
        ' A missing field, or a password's mask, leaves the stored value unchanged; presence is
        ' checked in the combined request collections, while the value is read from Form.
        Dim posted As String = request(Me.BuildControlId())
        If posted IsNot Nothing And Not (IsPassword And posted = PasswordMask) Then
            Entity.SetItemValue(ColumnName, request.Form(Me.BuildControlId()))
        End If
    End Sub

    Protected Overrides Sub OnDecorateControl(ByVal container As System.Web.UI.WebControls.WebControl)
        Dim box As New System.Web.UI.WebControls.TextBox
        Dim record As DataNode = Entity
        If record.HasValue(ColumnName) = True Then
            If IsPassword Then
                ' Same fixed mask as the read-only view.
                box.Text = PasswordMask
            Else
                box.Text = Entity.GetItemValue(ColumnName).ToString
            End If
        End If

        box.Width = GetWidth()
        box.MaxLength = _maxLengthValue
        box.Columns = ColumnCount
        box.CssClass = EditField.NotAllowedValueKey
        box.ReadOnly = True

        Me.AssignControlId(box, ColumnName)
        container.Controls.Add(box)

    End Sub

    Public Sub SetKeyPressScript(ByVal keyPressScript As String)
        Me._keyPressScript = keyPressScript

    End Sub

#Region "Constructors"
    Public Sub New(ByVal name As String, ByVal label As String, ByVal record As DataNode, ByVal allowEdit As Boolean, ByVal maxLength As Integer, ByVal session As SessionContext, ByVal screen As ScreenBase)

        MyBase.New(name, label, record, allowEdit, session, screen)

        Me._maxLengthValue = maxLength    ' Max længde af felt

    End Sub
#End Region

End Class
