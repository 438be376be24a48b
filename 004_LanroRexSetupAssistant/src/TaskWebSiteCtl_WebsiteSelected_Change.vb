''' <summary>
''' Dialog for picking another IIS website. The caller reads SelectedSite once the dialog returns
''' OK.
''' </summary>
Public Class TaskWebSiteCtl_WebsiteSelected_Change

    Private Sub TaskWebSiteCtl_WebsiteSelected_Change_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '# Get the application server number.
        Dim appSvrnumber As Integer? = IISTools.ApplicationServerNumber

        If appSvrnumber.HasValue Then
            '# If we have a valid application server number get the website name from IIS.
            txtCurrentWebsite.Text = IISTools.GetWebsiteName(appSvrnumber.Value)

            '# Build a list of the websites in IIS, ignoring the current website.
            Dim MoveToSites As New List(Of String)
            ' Names are compared by exact string equality, so only sites other than the current
            ' one are offered.
            For Each site As String In IISTools.GetWebsiteNames
                '# Ignore the current website name.
                If site = txtCurrentWebsite.Text Then Continue For

                '# Add the site to the list of sites.
                MoveToSites.Add(site)
            Next

            '# Display the websites that can be moved to.
            cboNewWebsite.Items.Clear()
            cboNewWebsite.Items.AddRange(MoveToSites.ToArray)

            ' A single candidate is preselected so Enter confirms it. With none or several, the
            ' button stays disabled until a pick is made.
            If MoveToSites.Count = 1 Then
                cboNewWebsite.SelectedIndex = 0
                cmdChange.Focus()

            Else
                cmdChange.Enabled = False
                cboNewWebsite.Focus()
            End If
        Else
            ' Without an application server number, no move is possible and only Cancel remains.
            txtCurrentWebsite.Text = "<None>"
            cboNewWebsite.Items.Clear()
            cmdChange.Enabled = False
        End If

    End Sub


    Private Sub cboNewWebsite_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboNewWebsite.SelectedIndexChanged
        cmdChange.Enabled = (cboNewWebsite.SelectedIndex > -1)
    End Sub

    Friend ReadOnly Property SelectedSite() As Integer?
        Get
            ' Precondition: an item is selected.
            Dim selection As String = cboNewWebsite.SelectedItem.ToString
            If String.IsNullOrEmpty(selection) Then Return Nothing

            '# Get the ID of the selected website.
            Return IISTools.GetWebsiteId(selection)
        End Get
    End Property

    Private Sub cmdChange_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdChange.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
