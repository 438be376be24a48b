' Renders a drop-down for one field of a record and saves the posted choice back into that record.
' Options come either from an entity list (keys as values, source tags as text) or from parallel
' value and label arrays. RenderEditor builds the options in a fixed order (optional prompt, then
' extra items from AddItem, then the main entries) and selects the entry that matches the stored
' value. ApplyStyle shows the current value's text as read-only markup instead. LoadPostedValue
' stores numeric answers as numbers only while StoreAsNumber holds, and RenderEditor may reset
' that flag from the items it renders.
Imports System.Web
Imports System.Web.UI.WebControls

Friend NotInheritable Class SelectionField
	Inherits EditField

	Protected Items As EntityList
	Protected UsesDataSource As Boolean
	Protected Values As String()
	Protected Labels As String()
	Public PromptText As String = "Please select a value"
	Public ShowPrompt As Boolean = False
	Public AutoPostBack As Boolean = False
	Public OnChangeScript As String = Nothing
	Protected ExtraItems As New Collection
	Protected SelectedIndex As Integer
	Protected StoreAsNumber As Boolean
	Public ItemPrefix As String = Nothing

	Public Sub New(ByVal label As String, ByVal fieldKey As String, ByVal node As DataNode, ByVal required As Boolean, ByVal itemList As EntityList, ByVal sessionContext As SessionContext, ByVal parent As ScreenBase)
		MyBase.New(label, fieldKey, node, required, sessionContext, parent)
		Items = itemList
		UsesDataSource = True
		StoreAsNumber = True
	End Sub

	Public Sub New(ByVal label As String, ByVal fieldKey As String, ByVal node As DataNode, ByVal required As Boolean, ByVal valueList As String(), ByVal labelList As String(), ByVal sessionContext As SessionContext, ByVal parent As ScreenBase)
		MyBase.New(label, fieldKey, node, required, sessionContext, parent)
		Values = valueList
		Labels = labelList
		UsesDataSource = False
		StoreAsNumber = False
	End Sub

	Public Overrides Sub LoadPostedValue(ByVal request As HttpRequest)
		Dim posted As String
		posted = request.Form(BuildControlId())
		If posted IsNot Nothing Then
			Dim isNumber As Boolean = False
			' isNumber is true for text such as "42" or "-3" and false for "N2" or empty text.
			If TypeOf posted Is String Then
				Dim number As Integer
				isNumber = Integer.TryParse(posted, number)
			End If
			' A numeric value node is added only for fields with no mapped type; for example,
			' posting "5" in list mode adds an XmlFieldValue, while "N2" goes to the branch below.
			If StoreAsNumber And Entity.MapFieldType(ColumnName) = "" And isNumber Then
				Entity.AddChild(New XmlFieldValue(ColumnName, Convert.ToInt32(posted)))
			Else
				' Replaced like a number above, so an earlier integer does not turn a text such as "N2" into Nothing.
				If Entity.MapFieldType(ColumnName) = "" Then Entity.RemoveChild(ColumnName)
				Entity.SetItemValue(ColumnName, posted)
			End If
		End If
	End Sub

	Public Overrides Sub ApplyStyle(ByVal control As WebControl)
		Dim output As New Literal
		If UsesDataSource Then
			If Entity.HasValue(ColumnName) Then
				output.Text = "<span class=" & NotAllowedValueKey & "><nobr>" & HttpUtility.HtmlEncode(Items.GetByKey(Entity.GetItemValue(ColumnName).ToString).GetRecord().GetSourceTag()) & "</nobr></span>"
			Else
				output.Text = "<span class=" & NotAllowedValueKey & "><nobr></nobr></span>"
			End If
		Else
			If Entity.HasValue(ColumnName) Then
				' The label is the one at the same index as the stored value's position in Values.
				output.Text = "<span class=" & NotAllowedValueKey & "><nobr>" & Labels(Array.IndexOf(Values, Entity.GetItemValue(ColumnName).ToString)) & "</nobr></span>"
			Else
				output.Text = "<span class=" & NotAllowedValueKey & "><nobr></nobr></span>"
			End If
		End If
		control.Controls.Add(output)
	End Sub

	Protected Overrides Sub RenderEditor(ByVal control As WebControl)
		Dim list As New DropDownList
		AssignControlId(list, ColumnName)
		Dim item As DataFieldBase
		Dim listItem As ListItem
		Dim script As String = ""

		If Not String.IsNullOrEmpty(OnChangeScript) Then
			script = script & OnChangeScript & ";"
		End If
		If AutoPostBack Then
			script = script & "__doPostBack('autopostback_" & list.ID & "');"
		End If
		If Not String.IsNullOrEmpty(script) Then
			list.Attributes("onchange") = script
		End If

		SelectedIndex = -1
		If UsesDataSource Then
			' A prompt is added when there is more than one choice or ShowPrompt is set; with one
			' item, no extras and ShowPrompt False, no prompt is added.
			If Items.Count + ExtraItems.Count > 1 Or ShowPrompt Then
				listItem = New ListItem(PromptText, "")
				list.Items.Add(listItem)
				If Not Entity.HasValue(ColumnName) Then
					' The prompt is preselected only when the record has no value yet.
					SelectedIndex = 0
				End If
			End If
			AddExtraItems(list)
			For Each item In Items
				If item.GetRecord().HasValue(ColumnName) Then
					' Each item holding the column resets StoreAsNumber, so the last such item
					' decides how the next post is stored.
					StoreAsNumber = TypeOf item.GetRecord().FindItem(ColumnName, False) Is XmlFieldValue
				End If
				Dim text As String
				If String.IsNullOrEmpty(ItemPrefix) Then
					text = item.GetRecord().GetSourceTag()
				Else
					text = ItemPrefix & item.GetRecord().GetSourceTag()
				End If
				listItem = New ListItem(text, item.GetKeyValue())
				list.Items.Add(listItem)
				If Entity.HasValue(ColumnName) AndAlso item.GetKeyValue() = Entity.GetItemValue(ColumnName).ToString Then
					' The index counts the prompt and the extra items, and a later match replaces
					' an earlier one.
					SelectedIndex = list.Items.Count - 1
				End If
			Next
		Else
			' In array mode the prompt is never selected, so an empty value leaves SelectedIndex
			' at -1.
			If Values.Length + ExtraItems.Count > 1 Or ShowPrompt Then
				listItem = New ListItem(PromptText, "")
				list.Items.Add(listItem)
			End If
			AddExtraItems(list)
			' Labels must have at least as many entries as Values, since both are read at index i.
			For i As Integer = Values.GetLowerBound(0) To Values.GetUpperBound(0)
				listItem = New ListItem(Labels(i), Values(i))
				list.Items.Add(listItem)
				If Entity.HasValue(ColumnName) AndAlso Values(i) = Entity.GetItemValue(ColumnName).ToString Then
					SelectedIndex = list.Items.Count - 1
				End If
			Next
		End If

		list.Width = GetWidth()
		list.CssClass = ValueKey
		list.SelectedIndex = SelectedIndex
		control.Controls.Add(list)
	End Sub

	Private Sub AddExtraItems(ByVal list As DropDownList)
		For Each extra As ListItem In ExtraItems
			list.Items.Add(extra)
			If Entity.HasValue(ColumnName) AndAlso extra.Value = Entity.GetItemValue(ColumnName).ToString Then
				SelectedIndex = list.Items.Count - 1
			End If
		Next
	End Sub

	Public Sub AddItem(ByVal text As String, ByVal value As String)
		ExtraItems.Add(New ListItem(text, value))
	End Sub

	Public Sub SetItems(ByVal itemList As EntityList)
		Items = itemList
	End Sub

End Class
