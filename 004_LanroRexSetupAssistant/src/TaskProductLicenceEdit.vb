' Edits the client details and licence keys that ConfigTools holds. ShowLicence copies the stored
' values into the fields, and the form's Load handler does not fill them itself. On save, the form
' asks about at most one missing or invalid item. If the user agrees, or nothing is missing, it
' writes the trimmed values back, saves the configuration and closes with OK.
Imports Microsoft.SqlServer.Management.Smo

Public Class TaskProductLicenceEdit

    Friend Sub ShowLicence()
        txtClientCode.Text = ConfigTools.ClientCode
        txtCustomerName.Text = ConfigTools.ClientName
        txtYourProductLicenceKey.Text = ConfigTools.LicenceKey
        txtUalKey.Text = ConfigTools.UalKey
        ' This relies on the integer value of UalType matching the combo position that the save
        ' handler maps back, so index 2 round-trips as TenUser.
        cboUalType.SelectedIndex = CType(ConfigTools.UalType, Integer)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdSaveLicence_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveLicence.Click
        ' This starts True, so when every check passes the save goes ahead with no prompt.
        Dim retValue As Boolean = True
        Dim failedControl As Control = Nothing
        ' Because the checks form an ElseIf chain, only the first empty field is asked about, and
        ' later gaps go unmentioned once the user answers Yes.
        If String.IsNullOrEmpty(txtCustomerName.Text) Then
            retValue = NotificationTools.ConfirmYesNo("Do you wish to continue without having entered your name?")
            failedControl = txtCustomerName
        ElseIf String.IsNullOrEmpty(txtClientCode.Text) Then
            retValue = NotificationTools.ConfirmYesNo("Do you wish to continue without having entered your customer code?")
            failedControl = txtClientCode
        ElseIf String.IsNullOrEmpty(txtYourProductLicenceKey.Text) Then
            retValue = NotificationTools.ConfirmYesNo("Do you wish to continue without having entered your licence key?")
            failedControl = txtYourProductLicenceKey
        ElseIf String.IsNullOrEmpty(txtUalKey.Text) Then
            retValue = NotificationTools.ConfirmYesNo("Do you wish to continue without having entered your user licence key?")
            failedControl = txtUalKey
        ElseIf cboUalType.SelectedIndex = 0 Then ' None
            retValue = NotificationTools.ConfirmYesNo("Do you wish to continue without having entered your user licence type?")
            failedControl = cboUalType
        ElseIf Not ConfigTools.IsLicenceValid() Then
            retValue = NotificationTools.ConfirmYesNo("Do you wish to continue without having entered a valid licence")
            ' No field is to blame here, so answering No leaves focus unchanged.
            failedControl = Nothing
        End If
        If retValue Then
            ConfigTools.ClientCode = txtClientCode.Text.Trim
            ConfigTools.ClientName = txtCustomerName.Text.Trim
            ConfigTools.LicenceKey = txtYourProductLicenceKey.Text.Trim
            ConfigTools.UalKey = txtUalKey.Text.Trim
            ' Index 0 and any other unlisted index, such as -1 when nothing is selected, store
            ' None.
            Select Case cboUalType.SelectedIndex
                Case 1 : ConfigTools.UalType = ConfigTools.UalTypes.FiveUser
                Case 2 : ConfigTools.UalType = ConfigTools.UalTypes.TenUser
                Case 3 : ConfigTools.UalType = ConfigTools.UalTypes.FifteenUser
                Case 4 : ConfigTools.UalType = ConfigTools.UalTypes.TwentyUser
                Case 5 : ConfigTools.UalType = ConfigTools.UalTypes.Enterprise
                Case Else : ConfigTools.UalType = ConfigTools.UalTypes.None
            End Select
            ConfigTools.SaveConfig()
            ' Setting DialogResult on a modal form closes it, so the form stays open on
            ' Cancel-free paths only when the user declines.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        ElseIf Not IsNothing(failedControl) Then
            ' Moves the user to the first empty field so it can be filled in before saving again.
            failedControl.Focus()
        End If
    End Sub

    Private Sub TaskProductLicenceEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        txtCustomerName.Focus()
        txtCustomerName.Select()
    End Sub


End Class
