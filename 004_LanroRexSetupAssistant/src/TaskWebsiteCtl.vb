' Site picker for the website task: the dropdown lists IIS website names, and Select maps the
' chosen name to a server number. That number is stored on the task, and the setup form rechecks
' all tasks. DisplayTask must run before Select is clicked, because it sets _task.
Imports priritra.Framework.SoapExceptions
Imports priritra.Framework
Imports System.ServiceModel

Public Class TaskWebsiteCtl
    Dim createNewWebsite As Boolean = False
    Dim _task As TaskWebsite

    Friend Sub DisplayTask(ByVal task As TaskWebsite)
        _task = task
        If IISTools.IsInstalled() Then
            Me.cboWebsite.Items.Clear()
            Me.cboWebsite.Items.AddRange(IISTools.GetWebsiteNames)
            Dim c As Integer = cboWebsite.Items.Count
            ' With no sites, a placeholder item is shown and the box is disabled.
            If c = 0 Then
                cboWebsite.Items.Add("<Create New>")
                createNewWebsite = True
                cboWebsite.Enabled = False
            Else
                ' Selecting index 0 raises SelectedIndexChanged, which enables cmdSelect.
                cboWebsite.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelect.Click
        Dim webSiteDesc As String = cboWebsite.SelectedItem.ToString
        'change value to server number
        Dim serverNumber As Integer? = IISTools.GetWebsiteId(webSiteDesc)
        ' If the name does not resolve to an id, the task is left unchanged and a warning is
        ' shown.
        If serverNumber.HasValue Then
            _task.ChosenServerNumber = serverNumber
            frmSetupAssistant.GetForm.RecheckAll()
        Else
            NotificationTools.WarningPrompt("Please choose a website from the dropdown list above")
        End If

    End Sub

    Private Sub cboWebsite_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboWebsite.SelectedIndexChanged
        ' SelectedIndex -1 means nothing is selected, so Select stays disabled.
        Me.cmdSelect.Enabled = Me.cboWebsite.SelectedIndex > -1
    End Sub
End Class
