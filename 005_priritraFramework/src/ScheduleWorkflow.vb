''' <summary>
''' An edit field for one workflow schedule record. It renders the start date and reminder details
''' as HTML and writes every schedule setting into hidden inputs. On postback it reads the same
''' inputs back into the entity. Each input name ends in the record's sched_type_id, so several
''' schedules can share one form without name clashes. IsEnabled controls whether the visible
''' details and the label appear.
''' </summary>
Friend NotInheritable Class ScheduleWorkflow
	Inherits EditField

	''' <summary>
	''' When False, GetLabel returns an empty string and BuildDateDisplay emits only the hidden
	''' inputs.
	''' </summary>
	Public IsEnabled As Boolean

	Public Sub New(ByVal name As String, ByVal record As DataNode, ByVal session As SessionContext, ByVal screen As ScreenBase)
		MyBase.New(name, DataNode.QualifyWithHash("wf_schedule", "sched_id"), record, True, session, screen)
		IsEnabled = True
		Initialize()
	End Sub

	Protected Sub Initialize()
		' Nothing
	End Sub

	''' <summary>
	''' This reads 13 settings back. The type_id, type_descr, simple_date, monitor_mand and
	''' first_event_date inputs are written out but not read back here.
	''' </summary>
	Public Overrides Sub LoadPostedValue(ByVal request As System.Web.HttpRequest)
		LoadStringValue("start_on_type", request)
		LoadStringValue("start_on_ref", request)
		LoadStringValue("repeat_type", request)
		LoadStringValue("repeat_ref", request)
		LoadStringValue("repeat_option", request)
		LoadStringValue("end_on_type", request)
		LoadStringValue("end_on_ref", request)
		LoadStringValue("reminder_type", request)
		LoadStringValue("reminder_ref", request)
		LoadIntegerValue("reminder_advance", request)
		LoadStringValue("reminder_text", request)
		LoadIntegerValue("secondary_role_ref", request)
		LoadStringValue("secondary_text", request)
	End Sub

	Private Sub LoadStringValue(ByVal name As String, ByVal request As System.Web.HttpRequest)
		Dim value As String
		' Form keys follow the pattern "sched_" & name & "_" & type id, which matches the names
		' BuildHiddenInput emits. For example, start_on_ref with type 3 is read from
		' "sched_start_on_ref_3".
		value = request.Form("sched_" & name & "_" & Entity.GetRawValue("sched_type_id").ToString())

		' If the field is missing from the post, the stored value is kept. An empty string is
		' still stored.
		If value IsNot Nothing Then
			Entity.SetValue(name, value)
		End If
	End Sub

	Private Sub LoadIntegerValue(ByVal name As String, ByVal request As System.Web.HttpRequest)
		Dim value As String
		value = request.Form("sched_" & name & "_" & Entity.GetRawValue("sched_type_id").ToString())

		' If the value is missing or not numeric, the entity value is cleared to Nothing. Numeric
		' text is converted with CType, which rounds decimals to an integer; "2.5" becomes 2 and
		' "3.6" becomes 4.
		If IsNumeric(value) Then
			Entity.SetValue(name, CType(value, Integer))
		Else
			Entity.SetValue(name, Nothing)
		End If
	End Sub

	Public Overrides Sub ApplyStyle(ByVal control As System.Web.UI.WebControls.WebControl)
		Dim display As New System.Web.UI.WebControls.Literal()
		' This is the read-only display: there is no inner wrapping span, and the class attribute
		' sits on the same span as the id and name.
		display.Text = BuildDateDisplay(Entity.GetDecodedString("start_on_ref"), "StartOn", False, True, "class=editfieldvalue ")
		control.Controls.Add(display)
	End Sub

	Protected Overrides Sub RenderEditor(ByVal control As System.Web.UI.WebControls.WebControl)
		Dim table As New System.Web.UI.WebControls.Table
		control.Controls.Add(table)
		Dim row As New System.Web.UI.WebControls.TableRow
		table.Rows.Add(row)
		Dim cell As New System.Web.UI.WebControls.TableCell
		row.Cells.Add(cell)

		' The editor is a table with a single cell that holds the start-on display, wrapped in an
		' extra span.
		RenderStartOnCell(cell)
	End Sub

	Public Sub RenderStartOnCell(ByVal cell As System.Web.UI.WebControls.TableCell)
		Dim display As New System.Web.UI.WebControls.Literal()
		display.Text = BuildDateDisplay(Entity.GetDecodedString("start_on_ref"), "StartOn", True, True, "class=editfieldvalue")
		cell.Controls.Add(display)

	End Sub

	Public Function IsSimpleDate() As Boolean
		Return Entity.GetText("simple_date") = "Y"
	End Function

	Public Function GetScheduleTypeId() As Integer
		Return CInt(Entity.GetRawValue("sched_type_id"))
	End Function

	Public Function GetStartOnDisplay(ByVal showDetails As Boolean, ByVal attributes As String) As String
		Return BuildDateDisplay(Entity.GetDecodedString("start_on_ref"), "StartOn", False, showDetails, attributes)
	End Function

	Protected Function BuildDateDisplay(ByVal dateValue As String, ByVal namePrefix As String, ByVal wrapSpan As Boolean, ByVal showDetails As Boolean, ByVal attributes As String) As String

		Dim html As New System.Text.StringBuilder(300)

		' The visible block needs both IsEnabled and showDetails. The hidden inputs after it are
		' written in every case, so the values still post back when the details are hidden.
		If Me.IsEnabled And showDetails Then
			html.Append("<div>")

			' With wrapSpan, attributes go on an outer span and the id and name go on an inner
			' one. Without it, all of them share one span.
			If wrapSpan Then
				html.Append("<span " & attributes & "><span ")
			Else
				html.Append("<span " & attributes)
			End If

			' For type 3 and prefix "StartOn", this produces id="sched_display_3"
			' name="dateStartOn3".
			html.Append(" id=""sched_display_")
			html.Append(GetScheduleTypeId().ToString())
			html.Append("""")
			html.Append(" name=""date")
			html.Append(namePrefix)
			html.Append(GetScheduleTypeId().ToString())
			html.Append("""")
			html.Append(">")

			Dim dateText As String = "Not Specified"
			' Any text that IsDate rejects, including an empty decoded value, is shown as "Not
			' Specified".
			If (IsDate(dateValue)) Then
				dateText = CType(dateValue, Date).ToShortDateString
			End If

			html.Append(dateText)

			html.Append("</span>")
			If (wrapSpan) Then
				html.Append("</span>")
			End If

			' The message and email divs are written even when they are empty, using ids that end
			' in the type id.
			html.Append("<div id=""sched_message_" & GetScheduleTypeId() & """>")
			If Entity.HasNamedValue("reminder_text") Then
				' The reminder text is HTML-encoded through FormatValue. FormatLabel returns the
				' label unchanged.
				html.Append(FormatLabel("Reminder Message: ") & FormatValue(Entity.GetRawValue("reminder_text").ToString))
			End If
			html.Append("</div>")

			html.Append("<div id=""sched_email_" & GetScheduleTypeId() & """>")
			Dim reminderEmail As String = Entity.GetDecodedString("reminder_type")
			If Not String.IsNullOrEmpty(reminderEmail) Then
				html.Append(FormatLabel("Reminder Email: ") & reminderEmail)
			End If
			html.Append("</div>")

			If Entity.HasNamedValue("next_reminder_date") Then
				html.Append("<div>")
				html.Append(FormatLabel("Next Reminder: ") & CType(Entity.GetRawValue("next_reminder_date"), Date).ToLongDateString)
				html.Append("</div>")
			End If

			If Entity.HasNamedValue("next_event_date") Then
				html.Append("<div>")
				html.Append(FormatLabel("Next Event: ") & CType(Entity.GetRawValue("next_event_date"), Date).ToLongDateString)
				html.Append("</div>")
			End If

			html.Append("</div>")
		End If

		' Every hidden input uses the same type-id suffix, so a postback can match it in
		' LoadStringValue and LoadIntegerValue.
		Dim scheduleType As String = GetScheduleTypeId().ToString()
		html.Append(BuildHiddenInput("type_id", scheduleType, Entity.GetText("sched_type_id")))
		html.Append(BuildHiddenInput("type_descr", scheduleType, Entity.GetDecodedString("sched_type_id")))
		html.Append(BuildHiddenInput("start_on_type", scheduleType, Entity.GetText("start_on_type")))
		html.Append(BuildHiddenInput("start_on_ref", scheduleType, Entity.GetText("start_on_ref")))
		html.Append(BuildHiddenInput("repeat_type", scheduleType, Entity.GetText("repeat_type")))
		html.Append(BuildHiddenInput("repeat_ref", scheduleType, Entity.GetText("repeat_ref")))
		html.Append(BuildHiddenInput("repeat_option", scheduleType, Entity.GetText("repeat_option")))
		html.Append(BuildHiddenInput("end_on_type", scheduleType, Entity.GetText("end_on_type")))
		html.Append(BuildHiddenInput("end_on_ref", scheduleType, Entity.GetText("end_on_ref")))
		html.Append(BuildHiddenInput("reminder_type", scheduleType, Entity.GetText("reminder_type")))
		html.Append(BuildHiddenInput("reminder_ref", scheduleType, Entity.GetText("reminder_ref")))
		html.Append(BuildHiddenInput("reminder_advance", scheduleType, Entity.GetText("reminder_advance")))
		html.Append(BuildHiddenInput("reminder_text", scheduleType, Entity.GetText("reminder_text")))
		html.Append(BuildHiddenInput("simple_date", scheduleType, Entity.GetText("simple_date")))
		html.Append(BuildHiddenInput("monitor_mand", scheduleType, Entity.GetText("monitor_mand")))
		html.Append(BuildHiddenInput("first_event_date", scheduleType, Entity.GetText("first_event_date")))
		html.Append(BuildHiddenInput("secondary_role_ref", scheduleType, Entity.GetText("secondary_role_ref")))
		html.Append(BuildHiddenInput("secondary_text", scheduleType, Entity.GetText("secondary_text")))

		Return html.ToString()
	End Function

	Private Function FormatValue(ByVal text As String) As String
		Return System.Web.HttpUtility.HtmlEncode(text)
	End Function

	Private Function FormatLabel(ByVal text As String) As String
		Return text
	End Function

	Private Function BuildHiddenInput(ByVal name As String, ByVal scheduleType As String, ByVal value As String) As String

		Dim parts(10) As String
		parts(0) = "<input type=hidden id=sched_"
		parts(1) = name
		parts(2) = "_"
		parts(3) = scheduleType
		' The value is trimmed and then attribute-encoded. Slot 5 is never assigned, and
		' String.Concat treats it as empty.
		parts(4) = " value=""" & System.Web.HttpUtility.HtmlAttributeEncode(value.Trim) & """"
		parts(6) = " name=sched_"
		parts(7) = name
		parts(8) = "_"
		parts(9) = scheduleType
		parts(10) = " />"

		Return String.Concat(parts)

	End Function

	Public Overrides Sub RegisterClientScripts(ByVal screen As ScreenBase)
		RegisterHoverScript(screen)
		' Adds the hover script and the workflow script file that the rendered markup relies on.
		screen.AddScriptFile("WorkflowFunctions.js")
	End Sub

	Public Overrides Function GetLabel() As String
		If IsEnabled Then
			Return Label
		Else
			Return ""
		End If
	End Function

End Class
