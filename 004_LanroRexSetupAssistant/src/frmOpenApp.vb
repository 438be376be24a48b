' Shows a mock login screen filled in with the user's name, so they know which credentials to use,
' and then opens the application URL. The name comes from p_userName if it is set before the form
' loads; otherwise the current Windows account name is used. Clicking the picture, or clicking or
' typing in the sample fields, only shows an information prompt.
Imports System.Security.Principal

Friend Class frmOpenApp

    ''' <summary>
    ''' The caller sets this before the form loads to change the name shown; Nothing means the
    ''' current Windows account name is used.
    ''' </summary>
    Friend p_userName As String


    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        JustAPicture()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdOpenNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenNow.Click
        IISTools.StartUrl(IISTools.ApplicationUrl)
        ' Setting DialogResult closes the form when it is shown modally and returns OK to the
        ' caller after the URL is started.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub linkHelpLoggingIn_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkHelpLoggingIn.LinkClicked
        IISTools.StartWebsiteUrl("/support/installation/how-to-login-to-lanrorex")
    End Sub

    Private Sub frmOpenApp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim userName As String
        If p_userName Is Nothing Then
            userName = System.Security.Principal.WindowsIdentity.GetCurrent().Name
        Else
            userName = p_userName
        End If
        lblUserNameValue.Text = userName
        txtUserName.Text = userName
        ' The password box only holds instruction text in the sample screen.
        txtPassword.Text = "Enter your windows password here"
    End Sub

    Private Sub JustAPicture()
        NotificationTools.InformationPrompt("This is just an example picture of the login screen." & vbCrLf & "Please click the ""Open LanroRex"" button to open LanroRex.")
    End Sub

    Private Sub txtUserName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUserName.Click
        JustAPicture()
    End Sub

    Private Sub txtPassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.Click
        JustAPicture()
    End Sub

    ''' <summary>
    ''' One handler serves both sample text boxes, so a key press in either one shows the prompt.
    ''' </summary>
    Private Sub txtUserName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUserName.KeyDown, txtPassword.KeyDown
        JustAPicture()
    End Sub

End Class
