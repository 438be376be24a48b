' Shows a failure as a web screen that works with or without a user session. A
' UserMessageException shows only its message under the title "Alert". Any other exception shows a
' notice and a link; clicking the link runs an embedded script that builds a table of every
' message and stack trace in the InnerException chain. Menus load and the screen counts as idle
' only when the session has a Policy.
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Friend NotInheritable Class ErrorDisplayControl
	Inherits ScreenBase

	Protected _pendingException As Exception

#Region "Constructors"

	Public Sub New(ByVal context As SessionContext, ByVal ex As Exception)
		MyBase.New(context)
		' Without a context, the screen creates its own SessionContext with every flag set. This
		' gives Session a value before the logging call below reads Session.Caption.
		If context Is Nothing Then
			Session = New SessionContext()
			Session.IsDirty = True
			Session.IsReset = True
			Session.HasChanges = True
			Session.IsSaved = True
		End If
		_pendingException = ex
		' A database connection is passed to the log only when a real context was supplied.
		ApplicationLogEntry.LogException(Nothing, ex, Session.Caption, If(context IsNot Nothing, context.GetCurrentConnection(), Nothing))
	End Sub

#End Region  'Constructors

	Protected Overrides Sub AddScreenContent(ByVal content As WebControl)
		' UserMessageException shows only its message and any other exception type shows full
		' details.
		If TypeOf _pendingException Is UserMessageException Then
			Dim userEx As UserMessageException = CType(_pendingException, UserMessageException)
			AddMessageParagraph(content, userEx.Message)
		Else
			RenderErrorDetails(content, _pendingException)
		End If
	End Sub

	Protected Overrides Function ShouldShowConnectionReset() As Boolean
		Return False
	End Function

	Protected Overrides Function IsSessionRequired() As Boolean
		Return False
	End Function

	Protected Overrides Function HasUserLicenceLimit() As Boolean
		Return False
	End Function

	Protected Overrides Sub ProcessEvent(ByVal request As HttpRequest, ByVal response As HttpResponse, ByVal eventSource As String, ByVal eventName As String, ByVal eventArgument As String)
	End Sub

	Public Overrides Function GetScreenTitle() As String
		Dim title As String
		If TypeOf _pendingException Is UserMessageException Then
			title = "Alert"
		Else
			title = "An Error Has Occurred"
		End If
		Return title
	End Function

	Public Shared Sub AddMessageParagraph(ByVal content As WebControl, ByVal message As String)
		Dim para As New Literal()
		para.Text = "<p>" & message & "</p>"
		content.Controls.Add(para)
	End Sub

	Public Shared Sub RenderErrorDetails(ByVal content As WebControl, ByVal ex As Exception)
		Dim current As Exception
		Dim depth As Integer
		Dim detail As New Literal()
		Dim sb As New StringBuilder()
		sb.Append("<p>")
		sb.Append("An unexpected error has occurred. If you wish to communicate this error with your systems support team please provide them with the error details below.")
		sb.Append("</p>")
		' The details stay hidden until the link runs ShowErrorDetail, which replaces this span's
		' content with the table built below.
		sb.Append("<span id=""errorPlaceHolder""><a href=""javascript:ShowErrorDetail();"">Show Error Details</a></span>")
		sb.Append("<script id=""scrShowError"" type=""text/javascript"" language=""javascript"">" & vbCrLf)
		sb.Append("function ShowErrorDetail()" & vbCrLf)
		sb.Append("{" & vbCrLf)
		sb.Append("    var eph = document.getElementById(""errorPlaceHolder"");" & vbCrLf)
		sb.Append("    var msg = '<table border=""1"">';" & vbCrLf)
		current = ex
		depth = 0
		' Walks from the outer exception through each InnerException. Depth numbers the rows, so a
		' wrapped exception gives rows labelled 1 and 2.
		Do While current IsNot Nothing
			depth += 1
			Dim envInfo As String
			Dim message As String = content.Page.Server.HtmlEncode(current.Message)
			envInfo = ""
			Dim stackTrace As String = content.Page.Server.HtmlEncode(current.StackTrace)
			Dim appEx As AppException
			If TypeOf current Is AppException Then
				appEx = CType(current, AppException)
				' Context details are taken only from the outermost exception, and only when it is
				' an AppException.
				If depth = 1 Then
					envInfo = content.Page.Server.HtmlEncode(appEx.DescribeContext())
				End If
			End If
			If message.Length > 0 Then
				' Backslashes are escaped before quotes, so the added escapes are not doubled.
				' CRLF is replaced before lone CR or LF, so "a" CRLF "b" becomes "a<br>b" and not
				' two breaks. This keeps the single-quoted JavaScript string on one line.
				sb.Append("    msg += '<tr><th>Message&nbsp;" & depth.ToString() & "&nbsp;</th><th>" & message.Replace("\", "\\").Replace("'", "\'").Replace(vbCrLf, "<br>").Replace(vbCr, "<br>").Replace(vbLf, "<br>") & "</th></tr>';" & vbCrLf)
			End If
			If stackTrace IsNot Nothing AndAlso stackTrace.Length > 0 Then
				sb.Append("    msg += '<tr><th>Stack&nbsp;Trace&nbsp;" & depth.ToString() & "&nbsp;</th><th>" & stackTrace.Replace("\", "\\").Replace("'", "\'").Replace(vbCrLf, "<br>").Replace(vbCr, "<br>").Replace(vbLf, "<br>") & "</th></tr>';" & vbCrLf)
			End If
			If envInfo IsNot Nothing AndAlso envInfo.Length > 0 Then
				' The context text also turns each "; " separator into a line break.
				sb.Append("    msg += '<tr><th>Environment&nbsp;Info&nbsp;</th><th>" & envInfo.Replace("\", "\\").Replace("'", "\'").Replace("; ", "<br>").Replace(vbCrLf, "<br>").Replace(vbCr, "<br>").Replace(vbLf, "<br>") & "</th></tr>';" & vbCrLf)
			End If
			current = current.InnerException
		Loop
		sb.Append("    msg += '</table>';")
		sb.Append("    eph.innerHTML = msg;" & vbCrLf)
		sb.Append("}" & vbCrLf)
		sb.Append("</script>")
		detail.Text = sb.ToString()
		content.Controls.Add(detail)
	End Sub

	Protected Overrides Sub LoadMenuItems()
		' Menu items are loaded only when a session with a Policy exists, which a screen built
		' without a context may not have.
		If Session IsNot Nothing Then
			If Session.Policy IsNot Nothing Then
				MyBase.LoadMenuItems()
			End If
		End If
	End Sub

	Protected Overrides Function IsIdle() As Boolean
		' The screen reports itself idle only when there is a session that has a Policy.
		Dim idle As Boolean = False
		If Session IsNot Nothing Then
			If Session.Policy IsNot Nothing Then
				idle = True
			End If
		End If
		Return idle
	End Function

	Protected Overrides Function HasUserAccessLicence() As Boolean
		Return True
	End Function

End Class
