' A field that shows a nested form either inline, as a table of that form's fields, or as a link
' button leading into it. Binding a row passes the row to the nested form and then builds the
' table. Following the link attaches the nested form to the parent screen, records the context
' depth on it and makes it the current template. The constructor without a form leaves Session
' unset, so handleGosub must be overridden.
Imports System.Web.UI

Friend Class DetailsLink
    Inherits EditField
    Public Session As NamedFormBase
    Public LinkText As String = "Show Details"
    Protected RequiresOverride As Boolean = False

    Public Sub New(ByVal arg_id As String, ByVal arg_text As String, ByVal arg_table As DataNode, ByVal arg_default As Boolean, ByVal arg_form As NamedFormBase, ByVal arg_context As SessionContext, ByVal arg_toolset As ScreenBase)
        MyBase.New(arg_id, arg_text, arg_table, arg_default, arg_context, arg_toolset)
        Session = arg_form
    End Sub

    Public Sub New(ByVal arg_id As String, ByVal arg_text As String, ByVal arg_table As DataNode, ByVal arg_default As Boolean, ByVal arg_context As SessionContext, ByVal arg_toolset As ScreenBase)
        MyBase.New(arg_id, arg_text, arg_table, arg_default, arg_context, arg_toolset)
        ' With no form, the base handleGosub would have no Session to work on, so it throws
        ' instead.
        RequiresOverride = True
    End Sub

    ''' <summary>
    ''' Reads nothing from the request, because this field posts no value of its own.
    ''' </summary>
    Public Overrides Sub LoadPostedValue(ByVal request As System.Web.HttpRequest)
    End Sub

    Public Overrides Sub OnBindControl(ByVal container As WebControls.WebControl, ByVal row As DataNode)
        Session.BindRecord(row)
        Me.ApplyStyle(container)
    End Sub

    Public Overrides Sub ApplyStyle(ByVal container As WebControls.WebControl)
        Dim showheaders As Boolean
        Dim tbl As New WebControls.Table

        ' If any field has a label, every row gets a label cell, even an empty one, so the columns
        ' stay aligned.
        showheaders = False ' must be on a per family basis

        ' A nested form with no rows is initialized before its fields are read.
        If Session.GetRowCount() = 0 Then
            Session.InitializeScreen()
        End If

        For Each cursub As EditField In Session.GetAllFields()
            If cursub.Label.Length > 0 Then showheaders = True '  any with headers
        Next

        For Each cursub As EditField In Session.GetAllFields()
            Dim row As New WebControls.TableRow
            tbl.Rows.Add(row)

            ' The label column appears only while this field is active.
            If showheaders And Me.GetActive() Then
                Dim c1 As New WebControls.TableCell
                c1.CssClass = EditField.NotAllowedValueKey
                c1.Text = "<nobr>" & cursub.Label & "</nobr>"
                row.Cells.Add(c1)
            End If

            ' elems
            Dim c2 = New WebControls.TableCell
            c2.CssClass = EditField.NotAllowedValueKey
            cursub.StyleControl(c2)
            row.Cells.Add(c2)
        Next
        container.Controls.Add(tbl)
    End Sub

    Protected Overrides Sub RenderEditor(ByVal container As WebControls.WebControl)
        Dim button As New WebControls.LinkButton

        button.Text = Me.LinkText & " >>>"
        button.CssClass = EditField.ValueKey
        ' The button ID comes from the nested form's field name, which ties the postback to that
        ' form.
        button.ID = "gosub_" & Session.GetFieldName()
        container.Controls.Add(button)
    End Sub

    Public Overridable Sub handleGosub(ByVal arg_parent As ScreenBase)
        If Me.RequiresOverride Then
            Throw New Exception(Me.ToString() + ": Must override handleGosub")
        End If

        Me.Session.AssignForm(arg_parent)
        ' The nested form records the current context depth before it becomes the template.
        Session.ScreenCounter = Context.Depth
        Context.SetTemplate(Session)
    End Sub
End Class
