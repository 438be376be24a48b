' Edits a Y/N column as a pair of auto-posting radio buttons and, while the value is "N", an inner
' CheckListField for choosing items from the supplied list. RenderEditor builds a three-row table,
' and ApplyStyle renders read-only text that lists the selected items when the value is "N".
' LoadPostedValue reads the inner checklist before SaveFormValue writes the new Y/N value back to
' the entity. GetChildFields exposes the inner field to the framework.
#Region "Imports statements"

Imports System.Text
Imports System.Web.UI.WebControls

#End Region

Friend NotInheritable Class YesNoFieldControl
    Inherits YesNoField

    ''' <summary>
    ''' Created in the constructor with an empty label and bound to p_screenName rather than to this
    ''' field's column.
    ''' </summary>
    Protected InnerField As CheckListField

    Public Sub New(ByVal p_label As String, ByVal p_fieldName As String, ByVal p_entity As DataNode, ByVal p_editable As Boolean, ByVal p_screenName As String, ByVal p_items As EntityList, ByVal p_sessionContext As SessionContext, ByVal p_screen As ScreenBase)
        MyBase.New(p_label, p_fieldName, p_entity, p_editable, p_sessionContext, p_screen)
        InnerField = New CheckListField("", p_screenName, p_entity, p_editable, p_items, p_sessionContext, p_screen)
    End Sub

    Protected Overrides Sub RenderEditor(ByVal p_webControl As System.Web.UI.WebControls.WebControl)
        ' A missing value is treated as "Y", so a new record renders with the Yes button checked.
        Dim l_value As String = "Y"

        If Me.Entity.HasValue(Me.ColumnName) Then
            l_value = Me.Entity.GetItemValue(Me.ColumnName).ToString
        Else
            l_value = "Y"
        End If

        Dim l_table = New Table
        l_table.CssClass = ValueKey
        p_webControl.Controls.Add(l_table)

        Dim l_yesRow = New TableRow
        l_table.Rows.Add(l_yesRow)

        Dim l_yesLeftCell = New TableCell
        l_yesRow.Cells.Add(l_yesLeftCell)

        Dim l_yesControl As RadioButton = New RadioButton
        l_yesControl.Text = ""
        l_yesControl.CssClass = ValueKey
        l_yesControl.ID = "edit_" & ColumnName & "_Y"
        ' Both buttons share the group name edit_ plus the column name, so only one of them can be
        ' checked in the browser.
        l_yesControl.GroupName = "edit_" & ColumnName
        l_yesControl.AutoPostBack = True
        l_yesControl.Checked = (l_value = "Y")
        l_yesLeftCell.Controls.Add(l_yesControl)

        Dim l_yesRightCell = New TableCell
        l_yesRightCell.Text = GetDisplayText("Y")
        l_yesRow.Cells.Add(l_yesRightCell)


        Dim l_noRow = New TableRow
        l_table.Rows.Add(l_noRow)

        Dim l_noLeftCell = New TableCell
        l_noRow.Cells.Add(l_noLeftCell)

        Dim l_noControl As RadioButton = New RadioButton()
        l_noControl.Text = ""
        l_noControl.CssClass = ValueKey
        l_noControl.ID = "edit_" & ColumnName & "_N"
        l_noControl.GroupName = "edit_" & ColumnName
        l_noControl.Checked = (l_value = "N")
        l_noControl.AutoPostBack = True
        l_noLeftCell.Controls.Add(l_noControl)

        Dim l_noRightCell = New TableCell
        l_noRightCell.Text = GetDisplayText("N")
        l_noRow.Cells.Add(l_noRightCell)

        Dim l_emptyRow = New TableRow
        l_table.Rows.Add(l_emptyRow)

        Dim l_emptyLeftCell = New TableCell
        l_emptyRow.Cells.Add(l_emptyLeftCell)

        Dim l_yesNoCell = New TableCell
        l_emptyRow.Cells.Add(l_yesNoCell)

        ' The third row holds the inner checklist: it is editable when the stored value is "N" and
        ' otherwise only decorated.
        If Entity.GetItemValue(ColumnName).ToString = "N" Then
            InnerField.ShowEditor(l_yesNoCell)
        Else
            InnerField.DecorateControl(l_yesNoCell)
        End If

    End Sub

    Public Overrides Sub ApplyStyle(ByVal p_webControl As System.Web.UI.WebControls.WebControl)

        Dim l_builder As StringBuilder = New StringBuilder(500)
        l_builder.Append("<span class=" & NotAllowedValueKey & "><nobr>")

        l_builder.Append(Me.GetDisplayText(Entity.GetItemValue(ColumnName).ToString) & "</nobr>")

        ' Selected items are listed by matching each item's key value against the keys of the
        ' inner field's SelectedItems, one line per match.
        If Entity.GetItemValue(ColumnName).ToString = "N" Then

            Dim l_type As DataFieldBase
            For Each l_type In Me.InnerField.Items
                If Me.InnerField.SelectedItems.ContainsKey(l_type.GetKeyValue()) Then
                    l_builder.Append("<br /><nobr>- " & l_type.GetRecord().GetSourceTag() & "</nobr>")
                End If
            Next
        End If

        l_builder.Append("</span>")

        Dim l_label As New Literal
        l_label.Text = l_builder.ToString

        p_webControl.Controls.Add(l_label)

    End Sub

    Public Overrides Sub LoadPostedValue(ByVal request As System.Web.HttpRequest)


        ' The check uses the value from before this post, because SaveFormValue runs afterwards.
        ' Switching from Y to N therefore shows the checklist but does not read it in the same
        ' post.
        If Entity.GetItemValue(ColumnName).ToString = "N" Then
            Me.InnerField.LoadPostedValue(request)
        End If

        SaveFormValue(request)

    End Sub

    Protected Sub SaveFormValue(ByVal request As System.Web.HttpRequest)

        Dim l_str As String
        Dim l_postvalues As System.Collections.Specialized.NameValueCollection = request.Form

        l_str = l_postvalues("edit_http:edit_" & ColumnName)

        If Not l_str Is Nothing Then
            ' Only the part after the last underscore is stored, so a posted "edit_active_N"
            ' splits into edit, active, N and stores "N". If the key is absent, the entity keeps
            ' its value.
            Dim l_splitCodes() As String = l_str.Split("_".ToCharArray())
            l_str = l_splitCodes.GetValue(l_splitCodes.GetUpperBound(0)).ToString

            Entity.SetItemValue(ColumnName, l_str)
        End If
    End Sub

    Protected Overrides Function GetChildFields() As Collection
        Dim l_collection As Collection
        l_collection = New Collection
        l_collection.Add(Me.InnerField)

        Return l_collection
    End Function

End Class
