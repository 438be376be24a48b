' Lets the user pick SQL Server or MS Access as the database server in a setup wizard step.
' RefreshScreen copies the stored ConfigTools choice into the radio buttons. UpdateConfirmButton
' relabels the save button and shows the confirm panel. DoSave writes the selection back and makes
' the main form recheck every task. DoMoveNext runs when the wizard advances and asks for
' confirmation while the panel is showing. The ignoreEvents flag, shared by RefreshScreen and
' UpdateConfirmButton, stops changes made by code from revealing the panel.
Imports LanroRex.SetupAssistant.ConfigTools.DatabaseServerChoiceType
Imports Microsoft.SqlServer.Management.Smo
Imports System.Data.SqlClient

Public Class TaskSqlServerDatabaseCtl
    Implements IOnMoveNext

    Private choiceText As String = Nothing
    ''' <summary>
    ''' Starts True so CheckedChanged events raised before the first RefreshScreen do not reveal the
    ''' confirm panel.
    ''' </summary>
    Private ignoreEvents As Boolean = True

    Friend Sub RefreshScreen()
        ' Must be set before the radio buttons change, because their CheckedChanged handlers call
        ' UpdateConfirmButton, which would otherwise show the panel.
        ignoreEvents = True

        'Can't use access on 64 bit systems
        Me.rdoUseAccess.Enabled = Not priritra.Framework.ProcessorInfo.Is64BitOperatingSystem

        If ConfigTools.DatabaseServerChoice = ConfigTools.DatabaseServerChoiceType.MsAccess Then

            'MS Access can't be used on a 64 bit system
            If priritra.Framework.ProcessorInfo.Is64BitOperatingSystem Then
                ' A stored Access choice on a 64 bit system is switched to SQL Server, and the
                ' panel and notice are shown so the user must confirm the new choice.
                rdoUseSqlServer.Checked = True
                pnlConfirmChoice.Visible = True
                lblNotSupportedOn64BitSystem.Visible = True
            Else
                rdoUseAccess.Checked = True
                pnlConfirmChoice.Visible = False
            End If

        ElseIf ConfigTools.DatabaseServerChoice = ConfigTools.DatabaseServerChoiceType.SqlServer Then
            rdoUseSqlServer.Checked = True
            pnlConfirmChoice.Visible = False
        Else
            ' Any other stored value defaults to SQL Server but still needs confirming, so the
            ' panel is shown.
            rdoUseSqlServer.Checked = True
            pnlConfirmChoice.Visible = True
        End If

        ' Called directly because setting Checked to its current value raises no CheckedChanged,
        ' and the button caption would otherwise stay stale.
        UpdateConfirmButton()
        ignoreEvents = False
    End Sub

    Private Sub cboDatabaseServer_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim t As DataTable = SmoApplication.EnumAvailableSqlServers(False)
    End Sub

    Private Sub lblSqlServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub lnkDownloadSqlExpress_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDownloadSqlExpress.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation/get-sql-express.aspx")
    End Sub

    Private Sub cmdDontUnderstand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation/what-is-microsoft-sql-server.aspx")
    End Sub

    Private Sub linkWhatIsAccess_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkWhatIsAccess.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation/what-is-microsoft-access.aspx")
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        DoSave()
    End Sub

    Private Sub DoSave()
        ' Whatever is not SQL Server is saved as MS Access.
        If rdoUseSqlServer.Checked Then
            ConfigTools.DatabaseServerChoice = ConfigTools.DatabaseServerChoiceType.SqlServer
        Else
            ConfigTools.DatabaseServerChoice = ConfigTools.DatabaseServerChoiceType.MsAccess
        End If

        'Force recreation of form so next step works correctly
        frmSetupAssistant.GetForm.RecheckAll()
    End Sub

    Private Sub rdoUseSqlServer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoUseSqlServer.CheckedChanged
        UpdateConfirmButton()
    End Sub

    Private Sub rdoUseAccess_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoUseAccess.CheckedChanged
        UpdateConfirmButton()
    End Sub

    Private Sub UpdateConfirmButton()

        If choiceText Is Nothing Then
            ' The placeholder is filled with the server name, giving for example "Confirm SQL
            ' Server".
            choiceText = "Confirm {0}"
        End If

        If rdoUseSqlServer.Checked Then
            cmdSave.Text = String.Format(choiceText, "SQL Server")
        Else
            cmdSave.Text = String.Format(choiceText, "MS Access")
        End If

        ' Only changes the user makes reveal the panel; during RefreshScreen the visibility it set
        ' is kept.
        If Not ignoreEvents Then
            pnlConfirmChoice.Visible = True
        End If
    End Sub

    Public Function DoMoveNext() As Boolean Implements IOnMoveNext.DoMoveNext
        If pnlConfirmChoice.Visible Then
            ' The prompt quotes the button caption, for example "Do you want to 'Confirm MS
            ' Access'?".
            Dim response As DialogResult = NotificationTools.ConfirmYesNoCancel("Do you want to '" & cmdSave.Text & "'?")
            Select Case response
                Case DialogResult.Yes
                    DoSave()
                    Return True
                Case DialogResult.No
                    ' The wizard moves on without saving, so the stored choice stays as it was.
                    Return True
                Case DialogResult.Cancel
                    ' Cancel keeps the wizard on this step.
                    Return False
            End Select
        Else
            Return True
        End If
    End Function

    Private Sub TaskSqlServerDatabaseCtl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
