' Emits the client-side plumbing that lets screen buttons post a command back to the server. The
' constructor registers a script function, doCommandScreenAction, and two hidden inputs,
' __EVENTTARGET and __EVENTARGUMENT. A CommandButton renders an HTML button whose onclick passes
' its command name to that function. The function writes the command into __EVENTTARGET and
' submits Form1, so the command arrives with the posted form. ProcessEvent is overridden with an
' empty body, leaving command handling to derived screens.
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls

Friend MustInherit Class CommandScreenBase
    Inherits ScreenBase

    Protected ScreenContext As SessionContext
    Protected _defaultScope As String = "DEFAULT"

    Public Sub New(ByVal pFcParentUserInterface As ScreenBase, ByVal pobjWebSession As SessionContext)
        MyBase.New(pFcParentUserInterface, pobjWebSession)
        ' Runs after the base constructor, so the script and hidden fields are registered on every
        ' command screen before any derived constructor adds content.
        Me.AddInlineScript("WebAppCommandHandler", BuildCommandScript().ToString())
        Me.AddHtmlFragment(BuildHiddenFields().ToString())
    End Sub  ' New

    Protected Function BuildCommandScript() As StringBuilder
        Dim strUrlPath As String
        strUrlPath = Me.Session.GetCurrentConnection().Key
        If Not (Me.Session.GetPreviousConnection() Is Nothing) Then strUrlPath = Me.Session.GetPreviousConnection().Key

        Dim sb As New System.Text.StringBuilder(500)
        sb.Append(vbCrLf)
        sb.Append("function doCommandScreenAction(cmdAction) {")
        sb.Append(vbCrLf)
        sb.Append("   document.getElementById(""__EVENTTARGET"").value = cmdAction;")
        sb.Append(vbCrLf)
        ' Assumes the page's form is named Form1; the hidden input must already exist in the page
        ' for getElementById to find it.
        sb.Append("   Form1.submit();")
        sb.Append(vbCrLf)
        sb.Append("}")

        Return sb
    End Function  ' BuildCommandScript

    Protected Function BuildHiddenFields() As StringBuilder
        Dim sb As New System.Text.StringBuilder(500)
        sb.Append(vbCrLf)
        ' Starts as "return", the same command the default CommandButton sends, so a plain submit
        ' reads as a return request.
        sb.Append("<INPUT type=""hidden"" id=""__EVENTTARGET"" name=""__EVENTTARGET"" value=""return"">")
        sb.Append(vbCrLf)
        sb.Append("<INPUT type=""hidden"" id=""__EVENTARGUMENT"" name=""__EVENTARGUMENT"" value=""0"">")
        sb.Append(vbCrLf)
        Return sb
    End Function  ' BuildHiddenFields

    Protected Overrides Sub ProcessEvent(ByVal pobjRequest As HttpRequest, ByVal pobjResponse As HttpResponse, ByVal pstrCommand As String, ByVal pstrArgument As String, ByVal pstrTarget As String)
    End Sub

    Protected NotInheritable Class CommandButton
        Inherits Literal

        Public Sub New()
            ' Without arguments the button is labelled OK and sends "return" when clicked.
            SetAll("OK", "return", "Return to the previous screen")
        End Sub

        Public Sub New(ByVal pstrButtonName As String, ByVal pstrButtonCommand As String, ByVal pstrDescription As String)
            SetAll(pstrButtonName, pstrButtonCommand, pstrDescription)
        End Sub

        Private Sub SetAll(ByVal pstrButtonName As String, ByVal pstrButtonCommand As String, ByVal pstrDescription As String)
            Dim ls As New StringBuilder(200)
            ls.Append("<input type=""button""")
            ls.Append(" class=""screenfunctionbutton""")
            ls.Append(" title=""" & pstrDescription & """")
            ' The command name is placed inside single quotes in the onclick handler, for example
            ' doCommandScreenAction('save') for a command of save.
            ls.Append(" onclick=""doCommandScreenAction('" & pstrButtonCommand & "')""")
            ls.Append(" value=""" & pstrButtonName & """>")
            Me.Text = ls.ToString
        End Sub

    End Class

End Class  ' Class CommandScreenBase
