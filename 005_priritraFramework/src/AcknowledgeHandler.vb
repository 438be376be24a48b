''' <summary>
''' Handles the ACKNOWLEDGE command for a session, matched without regard to case; any other event
''' name has no effect. When the session already shows an AcknowledgeReminderScreen, the target id
''' and argument go straight to that screen. Otherwise a new AcknowledgeReminderScreen is built
''' around the procedure name and the current template, so the screen it replaces stays reachable
''' from it, and it becomes the session's template. FormDefinition is the abstract base that fixes
''' the ExecuteCommand signature each handler overrides.
''' </summary>
Friend NotInheritable Class AcknowledgeHandler
    Inherits FormDefinition

    Public Overrides Sub ExecuteCommand(ByVal request As System.Web.HttpRequest, ByVal response As System.Web.HttpResponse, ByVal eventName As String, ByVal procName As String, ByVal targetId As String, ByVal eventArgument As String, ByVal parentSession As SessionContext)

        Dim configKey As String = eventName.ToUpper()
        Select Case configKey
            Case "ACKNOWLEDGE"
                If TypeOf parentSession.GetTemplate() Is AcknowledgeReminderScreen Then
                    CType(parentSession.GetTemplate(), AcknowledgeReminderScreen).ProcessCommand(request, response, targetId, eventArgument)

                Else
                    ' The sub-context copies the parent's connection owner, state flags, options,
                    ' caption, policy and timestamp, and takes this handler as its Layout, so
                    ' commands reaching it come back here.
                    Dim subView As New SessionContext
                    subView.SetCurrentConnection(parentSession.Policy.Owner)
                    subView.IsDirty = parentSession.IsDirty
                    subView.IsReset = parentSession.IsReset
                    subView.HasChanges = parentSession.HasChanges
                    subView.IsSaved = parentSession.IsSaved
                    subView.Options = parentSession.Options
                    subView.Caption = parentSession.Caption
                    subView.Policy = parentSession.Policy
                    subView.Timestamp = parentSession.Timestamp
                    subView.Layout = Me
                    Dim parentAccept As New AcknowledgeReminderScreen(procName, parentSession.GetTemplate(), parentSession)

                    subView.SetTemplate(parentAccept)

                    ' The parent session shows the new screen too, so the next ACKNOWLEDGE on it
                    ' takes the first branch instead of building another screen.
                    parentSession.SetTemplate(parentAccept)

                End If
        End Select
    End Sub

End Class

''' <summary>
''' The session's command handler (SessionContext.Layout): ScreenBase passes it the commands of a
''' postback.
''' </summary>
Friend MustInherit Class FormDefinition
    Public MustOverride Sub ExecuteCommand(ByVal request As System.Web.HttpRequest, ByVal response As System.Web.HttpResponse, ByVal eventName As String, ByVal procName As String, ByVal targetId As String, ByVal eventArgument As String, ByVal parentSession As SessionContext)
End Class
