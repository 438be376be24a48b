' Lets the user choose which database server kind to set up and hands the choice back through the
' public databaseType field. The caller should read that field only after the form returns OK,
' since setting DialogResult closes a form shown with ShowDialog. On load, the Access group is
' disabled and a notice shown when the operating system is 64-bit. The link labels open help pages
' through IISTools.StartWebsiteUrl, which takes site-relative paths.
Imports priritra.Framework

Friend Class TaskDatabaseConnectionCtl_ChooseDatabaseType

    ''' <summary>
    ''' Cancel leaves this unchanged.
    ''' </summary>
    Public databaseType As ConfigTools.DatabaseServerChoiceType

    Private Sub TaskDatabaseConnectionCtl_ChooseDatabaseType_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblNotSupportedOn64BitSystem.Visible = ProcessorInfo.Is64BitOperatingSystem()
        ' The label's visibility acts as the flag here, so it must be set first.
        grpAccess.Enabled = Not lblNotSupportedOn64BitSystem.Visible
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdEasyOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEasyOption.Click
        databaseType = ConfigTools.DatabaseServerChoiceType.MsAccess
        ' The field is set before DialogResult so the value is ready once the form closes.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdTheBestOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTheBestOption.Click
        databaseType = ConfigTools.DatabaseServerChoiceType.SqlServer
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub linkWhatIsAccess_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkWhatIsAccess.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation/what-is-microsoft-access")
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation/what-is-microsoft-sql-server")
    End Sub

    Private Sub lnkDownloadSqlExpress_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDownloadSqlExpress.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation/get-sql-express")
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation/how-to-install-microsoft-sql-server")
    End Sub
End Class
