''' <summary>
''' Wizard step that shows the website holding the application, either an existing one
''' (DisplaySelectedSite) or one about to be created (DisplayChosenSite), and lets the user create,
''' remove or move the application. Both display methods store the site in currentWebsiteNumber,
''' which the button handlers and DoMoveNext then use as the target website. After each create,
''' remove or move, the setup form's RecheckAll is called. DoMoveNext offers to create the
''' application while the create panel is showing and returns whether the wizard may go on.
''' </summary>
Friend Class TaskWebsiteCtl_WebsiteSelected
    Implements IOnMoveNext

    ''' <summary>
    ''' Holds the original lblHelp text, used as a format template with a {0} placeholder; it is
    ''' captured on the first SetLabel call.
    ''' </summary>
    Private defaultLabel As String = Nothing

    Friend currentWebsiteNumber As Integer

    Public Sub DisplaySelectedSite(ByVal site As Integer)
        currentWebsiteNumber = site

        txtWebsiteName.Text = GetWebsiteName(site)
        txtApplicationName.Text = IISTools.ApplicationVirtualDirectoryName()
        SetLabel("is")
        pnlCreateApplication.Visible = False
        ' The change-website panel is only shown when there is more than one website to move the
        ' application to.
        pnlChangeWebsite.Visible = GetWebsiteNames.Count > 1
        pnlVirtualDirectory.Visible = True
    End Sub

    Public Sub DisplayChosenSite(ByVal site As Integer)
        currentWebsiteNumber = site
        txtWebsiteName.Text = GetWebsiteName(site)
        SetLabel("will be")
        pnlCreateApplication.Visible = True
        pnlChangeWebsite.Visible = False
        pnlVirtualDirectory.Visible = False
    End Sub

    Private Sub SetLabel(ByVal tag As String)
        ' The template is captured only once, so later calls format from it rather than from text
        ' whose placeholder has already been replaced.
        If String.IsNullOrEmpty(defaultLabel) Then
            defaultLabel = lblHelp.Text
        End If
        ' For example, "is" gives "LanroRex is installed into this website."
        lblHelp.Text = String.Format(defaultLabel, tag)
    End Sub

    Private Sub TaskWebsiteCtl_WebsiteSelected_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Height = 230
    End Sub

    Private Sub cmdCreateApplication_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreateApplication.Click
        If String.IsNullOrEmpty(txtNewApplicationName.Text.Trim) Then
            InformationPrompt("Please enter an application name")
            txtNewApplicationName.Focus()

        ElseIf WebApplicationExists(txtNewApplicationName.Text, currentWebsiteNumber, True) Then
            WarningPrompt("An application called """ & txtNewApplicationName.Text & """ already exists. Please try another name.")

        Else
            CreateWebApplication(txtNewApplicationName.Text, currentWebsiteNumber)
            frmSetupAssistant.GetForm().RecheckAll()
        End If
    End Sub

    Private Sub cmdRemoveApplication_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveApplication.Click
        RemoveWebApplication(txtApplicationName.Text, currentWebsiteNumber)
        frmSetupAssistant.GetForm().RecheckAll()
    End Sub

    Private Sub cmdChangeWebsite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChangeWebsite.Click
        Using dlg As New TaskWebSiteCtl_WebsiteSelected_Change

            If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then

                Dim newSite = dlg.SelectedSite

                ' The name is checked against the destination website, and the move only happens
                ' when no application of that name exists there.
                If WebApplicationExists(txtApplicationName.Text, newSite, True) Then
                    WarningPrompt("An application called """ & txtApplicationName.Text & """ already exists at the selected website. Please try another name or website.")
                Else
                    MoveWebApplication(txtApplicationName.Text, currentWebsiteNumber, newSite)
                    frmSetupAssistant.GetForm().RecheckAll()
                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' True lets the wizard advance and False keeps it on this step. Yes creates the application,
    ''' or stays on a duplicate name; No advances without creating; Cancel stays. When the create
    ''' panel is hidden, the step always advances.
    ''' </summary>
    Public Function DoMoveNext() As Boolean Implements IOnMoveNext.DoMoveNext
        If pnlCreateApplication.Visible Then
            Dim ans As DialogResult = ConfirmYesNoCancel("Would you like to create the LanroRex application?")
            Select Case ans
                Case Windows.Forms.DialogResult.Yes
                    Dim appname As String = txtNewApplicationName.Text
                    ' Empty or blank text falls back to "LanroRex".
                    If String.IsNullOrEmpty(appname.Trim) Then
                        appname = "LanroRex"
                    End If

                    If WebApplicationExists(appname, currentWebsiteNumber, True) Then
                        WarningPrompt("An application called """ & appname & """ already exists. Please try another name.")
                        Return False
                    Else
                        CreateWebApplication(appname, currentWebsiteNumber)
                        Return True
                    End If
                Case Windows.Forms.DialogResult.No
                    Return True
                Case Windows.Forms.DialogResult.Cancel
                    Return False
            End Select
        Else
            Return True
        End If
    End Function
End Class
