''' <summary>
''' Edits a multi-select value as one checkbox per row of Items, checked when its key is in
''' SelectedItems, which every render re-reads from the entity's column. The editable and decorated
''' views share RenderCheckBoxes and differ only in whether the boxes are enabled; ApplyStyle
''' instead lists the selected items' encoded source tags, or EmptyText when none match. Box ids
''' follow list_&lt;column&gt;_&lt;key&gt;, plus a hidden list_&lt;column&gt;_safety field set to Y
''' when any item was rendered. Because unchecked boxes post nothing, ReadPostedSelections acts only
''' when that field returns Y, then adds keys posted as on and removes the rest.
''' </summary>
Friend NotInheritable Class CheckListField
	Inherits EditField

	Public SelectedItems As EntityList
	Public ItemFilter As PropertyCollection
	Public Items As EntityList
	Public EmptyText As String = "None"

	Public Sub New(ByVal a As String, ByVal b As String, ByVal c As DataNode, ByVal d As Boolean, ByVal e As EntityList, ByVal f As SessionContext, ByVal g As ScreenBase)
		MyBase.New(a, b, c, d, f, g)
		Me.SelectedItems = CType(c.GetItemValue(b), EntityList)
		Me.Items = e
	End Sub

	Public Overrides Sub LoadPostedValue(ByVal a As System.Web.HttpRequest)
		Me.ReadPostedSelections(a)
	End Sub

	Public Overrides Sub ApplyStyle(ByVal a As System.Web.UI.WebControls.WebControl)
		Dim b As System.Web.UI.WebControls.Table
		Dim c As System.Web.UI.WebControls.TableRow
		Dim d As System.Web.UI.WebControls.TableCell
		Dim e As DataFieldBase

		Me.SelectedItems = CType(Me.Entity.GetItemValue(Me.ColumnName), EntityList)

		b = New System.Web.UI.WebControls.Table
		b.CssClass = EditField.NotAllowedValueKey

		For Each e In Me.Items
			If (Me.SelectedItems.ContainsKey(e.GetKeyValue())) Then
				c = New System.Web.UI.WebControls.TableRow
				b.Rows.Add(c)

				d = New System.Web.UI.WebControls.TableCell
				c.Cells.Add(d)

				d.Text = ("<nobr>" & "- " & System.Web.HttpUtility.HtmlEncode(e.GetRecord().GetSourceTag())) + "</nobr>"
			End If
		Next e

		If (b.Rows.Count = 0) Then
			a.Controls.Add(Me.CreateNotAllowedLiteral(Me.EmptyText))
		Else
			a.Controls.Add(b)
		End If
	End Sub

	Protected Overrides Sub RenderEditor(ByVal a As System.Web.UI.WebControls.WebControl)
		Me.RenderCheckBoxes(True, a)
	End Sub

	Protected Overrides Sub OnDecorateControl(ByVal a As System.Web.UI.WebControls.WebControl)
		Me.RenderCheckBoxes(False, a)
	End Sub

	Protected Sub RenderCheckBoxes(ByVal a As Boolean, ByVal b As System.Web.UI.WebControls.WebControl)
		Dim c As System.Web.UI.WebControls.Table
		Dim c1 As System.Web.UI.WebControls.TableCell
		Dim c2 As System.Web.UI.WebControls.TableRow
		Dim c3 As System.Web.UI.WebControls.CheckBox
		Dim e As DataFieldBase

		Me.SelectedItems = CType(Me.Entity.GetItemValue(Me.ColumnName), EntityList)

		c = New System.Web.UI.WebControls.Table
		c.CssClass = EditField.ValueKey
		c.Width = Me.GetWidth()

		For Each e In Me.Items
			c2 = New System.Web.UI.WebControls.TableRow
			c.Rows.Add(c2)

			c1 = New System.Web.UI.WebControls.TableCell
			c2.Cells.Add(c1)

			c3 = New System.Web.UI.WebControls.CheckBox
			c3.ID = "list_" & Me.ColumnName & "_" & e.GetKeyValue()
			c3.Checked = Me.SelectedItems.ContainsKey(e.GetKeyValue())
			c3.Text = e.GetRecord().GetSourceTag()
			c3.Width = Me.GetWidth()
			c3.Enabled = a

			c1.Controls.Add(c3)
		Next e

		If Not c1 Is Nothing Then
			Dim c4 As System.Web.UI.WebControls.HiddenField
			c4 = New System.Web.UI.WebControls.HiddenField
			c4.ID = "list_" & Me.ColumnName & "_safety"
			c4.Value = "Y"
			c1.Controls.Add(c4)
		End If

		If (c.Rows.Count = 0) Then
			b.Controls.Add(Me.CreateNotAllowedLiteral("None"))
		Else
			b.Controls.Add(c)
		End If
	End Sub

	Protected Sub ReadPostedSelections(ByVal a As System.Web.HttpRequest)
		Dim b As System.Web.HttpRequest
		Dim c As DataFieldBase
		Dim d As String

		b = a

		If b.Form("list_" & Me.ColumnName & "_safety") = "Y" Then
			For Each c In Me.Items
				d = a.Form(("list_" & Me.ColumnName & "_") + c.GetKeyValue())

				If (d = "on") Then
					If Not Me.SelectedItems.ContainsKey(c.GetKeyValue()) Then Me.SelectedItems.RestoreKey(c.GetKeyValue())
				Else
					If (Me.SelectedItems.ContainsKey(c.GetKeyValue()) = True) Then Me.SelectedItems.RemoveByKey(c.GetKeyValue())
				End If
			Next c
		End If
	End Sub

End Class
