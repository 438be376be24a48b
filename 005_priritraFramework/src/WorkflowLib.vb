' Emails a summary after a reminder processing run, and also holds a delete check for business
' units. SendSummaryEmail loads the process by id, counts its events per event type, and sets the
' status to OK, ERROR or FAILED. It sends mail only when the preferences ask for that outcome.
' BuildSummaryBody and the row helpers turn the counts into an HTML table. BusinessUnitSecurity
' copies sec_group_id into bus_unit_id for business-unit records before every delete is allowed.
Imports System.Net.Mail
Imports System.Text

''' <summary>
''' Produces the summary output of a reminder processing run.
''' </summary>
Friend NotInheritable Class ReminderProcessor2

	Private _processId As Integer
	Private _database As DbConnectionSettings
	Private _accessRules As AccessRules

	Public Sub New(ByVal processId As Integer, ByVal rules As AccessRules)
		_processId = processId
		_accessRules = rules
		_database = rules.Owner
	End Sub

	Public Sub SendSummaryEmail()

		Dim preferences As New WorkflowPreferences(_database)
		' Nothing is built unless a primary address exists and at least one of the email-on-error
		' or email-on-success flags is set.
		If preferences.GetPrimaryEmail().Length > 0 And (preferences.IsEmailOnError() Or preferences.IsEmailOnSuccess()) Then

			Dim processingDate As String
			Dim index As Integer

			Dim success As Boolean = True
			Dim statusPrefix As String = "{STATUS}: "
			' The {STATUS} and {DATE} tokens are replaced only after the status and processing
			' date are known.
			Dim subject As String = statusPrefix & _accessRules.GetSourceTag() & " - Processing Summary for {DATE}"
			Dim status As String = "OK"
			Dim message As String = "Reminder processing completed successfully"

			Dim eventTypeNames As New Dictionary(Of Integer, String)(10)
			Dim eventCounts As New Dictionary(Of Integer, Integer)(10)
			Dim errorCount As Integer = 0

			Dim processes As New ProcessRecord(_database, EntityList.QualifyListName("CurrentProcess"), _processId)
			processes.Load()
			Dim processRow As ProcessRecord2 = CType(processes(0), ProcessRecord2)
			Dim process As ProcessEntity = CType(processRow.GetRecord(), ProcessEntity)

			processingDate = CType(process.GetRawValue("processing_date"), Date).ToShortDateString
			Dim events As ScheduleEventQuery = process.GetProcessEvent()
			For Each processEvent As WorkflowScheduleEvent2 In events

				Dim eventRecord As WorkflowScheduleEvent = CType(processEvent.GetRecord(), WorkflowScheduleEvent)
				Dim eventTypeId As Integer = CType(eventRecord.GetRawValue("event_type_id"), Integer)

				' Each type's name is taken from the first event of that type. The count
				' dictionary is updated alongside it, so both dictionaries end with the same keys.
				If Not eventTypeNames.ContainsKey(eventTypeId) Then
					eventTypeNames.Item(eventTypeId) = eventRecord.GetDecodedString("event_type_id")
				End If

				If eventCounts.ContainsKey(eventTypeId) Then
					eventCounts.Item(eventTypeId) += 1
				Else
					eventCounts.Item(eventTypeId) = 1
				End If

				' Each event whose type passes IsKnownEventCode counts as an error for the status
				' decision.
				If EventTypeRecord2.IsKnownEventCode(eventTypeId) Then errorCount += 1

			Next

			' A process_status of "C" with no errors stays OK. "C" with, say, 2 error events
			' becomes ERROR. Any other status is FAILED, whatever the counts.
			If process.GetRawValue("process_status").ToString = "C" Then
				If errorCount > 0 Then
					success = False
					message = "Reminder processing completed but errors did occur"
					status = "ERROR"
				End If
			Else
				success = False
				message = "Processing failed to complete"
				status = "FAILED"
			End If

			' And binds tighter than Or, so mail goes out either when the run succeeded and
			' success mail is on, or when it did not and error mail is on.
			If success And preferences.IsEmailOnSuccess() Or Not success And preferences.IsEmailOnError() Then
				Dim smtpServer As String = preferences.GetSmtpServer()
				Try
					' Instantiate a new instance of MailMessage
					Using mail As New MailMessage

						' Set the sender address of the mail message
						mail.From = New MailAddress(preferences.GetEmailFromAddress())

						' Set the recipient address of the mail message
						mail.To.Add(preferences.GetPrimaryEmail())

						' Each additional address is copied onto the message.
						For index = 0 To preferences.GetAdditionalEmails().Length - 1
							mail.CC.Add(preferences.GetAdditionalEmails()(index))
						Next

						' Send the body as HTML
						mail.IsBodyHtml = True

						' Set the body of the mail message
						mail.Body = BuildSummaryBody(message, process, eventCounts, eventTypeNames)

						' Set the subject of the mail message
						mail.Subject = subject.Replace("{DATE}", processingDate).Replace("{STATUS}", status)

						' Set the priority
						If success Then
							' ERROR and FAILED runs are sent at High priority.
							mail.Priority = MailPriority.Normal
						Else
							mail.Priority = MailPriority.High
						End If

						' Instantiate a new instance of SmtpClient
						Using client As New SmtpClient(smtpServer)
							' Credentials from the preferences are applied to the client before
							' Send.
							preferences.ApplySmtpCredentials(client)
							client.Send(mail)
						End Using
					End Using

				Catch ex As Exception
				End Try
			End If
		End If

	End Sub

	Private Function BuildSummaryBody( _
	 ByVal message As String, _
	 ByVal process As ProcessEntity, _
	 ByVal eventCounts As Dictionary(Of Integer, Integer), _
	 ByVal eventTypeNames As Dictionary(Of Integer, String) _
	) As String

		Dim html As New StringBuilder(1000)

		html.Append("<p><span style=""font-weight: normal;"">")
		html.AppendLine("This is a system generated message from <span font-style=""italic"";>")
		html.AppendLine(_accessRules.GetSourceTag())
		html.Append("</span>:</span></p>")

		html.Append("<p><span style=""font-weight: bold;"">")
		html.AppendLine(message)
		html.Append("</span></p>")

		html.Append("<table>")
		' Rows of &nbsp; act as blank spacers between the table's sections.
		AppendRow(html, "&nbsp;", "&nbsp;")
		AppendHeaderRow(html, "Processing Time")
		AppendRow(html, "Start Time", CType(process.GetRawValue("process_start_time"), Date).ToString)
		If process.HasNamedValue("process_end_time") Then
			AppendRow(html, "End Time", CType(process.GetRawValue("process_end_time"), Date).ToString)
		Else
			AppendRow(html, "End Time", "Not Complete")
		End If
		AppendRow(html, "&nbsp;", "&nbsp;")
		AppendHeaderRow(html, "Number of events processed")
		Dim total As Integer = 0
		' Rows appear in the order that event types were first seen. Total adds up the counts of
		' those types.
		For Each eventTypeId As Integer In eventTypeNames.Keys
			If eventCounts.ContainsKey(eventTypeId) Then
				' A type is shaded red when it is one of the error codes and at least one event of
				' it occurred.
				Dim highlight As Boolean = EventTypeRecord2.IsKnownEventCode(eventTypeId) And eventCounts.Item(eventTypeId) > 0
				AppendFlaggedRow(html, eventTypeNames.Item(eventTypeId), eventCounts.Item(eventTypeId).ToString, highlight)
				total += eventCounts.Item(eventTypeId)
			Else
				AppendRow(html, eventTypeNames.Item(eventTypeId), "0")
			End If
		Next
		AppendRow(html, "Total", total.ToString)
		html.Append("<tr>")
		html.Append("</tr>")
		html.Append("</table>")

		Return html.ToString

	End Function

	Private Sub AppendRow(ByVal html As StringBuilder, ByVal label As String, ByVal value As String)
		AppendFlaggedRow(html, label, value, False)
	End Sub

	Private Sub AppendFlaggedRow(ByVal html As StringBuilder, ByVal label As String, ByVal value As String, ByVal highlight As Boolean)
		If highlight Then
			html.Append("<tr style=""background-color: red;"">")
		Else
			html.Append("<tr>")
		End If
		html.Append("<td>")
		html.Append("<nobr>")
		html.Append(label)
		html.Append("</nobr>")
		html.Append("</td>")
		html.Append("<td>")
		html.Append("<nobr>&nbsp;")
		html.Append(value)
		html.Append("</nobr>")
		html.Append("</td>")
		html.Append("</tr>")
	End Sub

	Private Sub AppendHeaderRow(ByVal html As StringBuilder, ByVal title As String)
		html.Append("<tr style=""background-color: #5F9CBD; color: white;"">")
		html.Append("<td colspan=""2"">")
		html.Append("<nobr>")
		html.Append(title)
		html.Append("</nobr>")
		html.Append("</td>")
		html.Append("</tr>")
	End Sub

End Class

Friend NotInheritable Class BusinessUnitSecurity

	Inherits SqlEntityBase

	Public Overrides Function GetDeleteMessage() As String
		Return ""
	End Function

	Public Sub New(ByVal record As DataNode)
		MyBase.New(record)
	End Sub

	''' <summary>
	''' Determine BusUnit as it is a Management Group.
	''' </summary>
	Public Overrides Function CanDelete(ByVal record As DataNode, ByVal items As ItemCollection, ByVal connection As System.Data.OleDb.OleDbConnection, ByVal transaction As System.Data.OleDb.OleDbTransaction) As Boolean

		' This runs before the delete is allowed. For a business unit that has a sec_group_id, the
		' record's bus_unit_id is set to that id.
		If record.GetText("is_bus_unit") = "Y" Then
			If record.HasNamedValue("sec_group_id") Then
				record.SetValue("bus_unit_id", CType(record.GetRawValue("sec_group_id"), Integer))
			End If
		End If
		' Deletion is never refused by this check.
		Return True
	End Function

End Class
