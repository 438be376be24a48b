' Licence step page. Licence details reach a TaskProductLicenceEdit either by parsing tagged
' clipboard lines or through the editor shown as a dialog. After a paste, the values are copied
' into ConfigTools and saved. The summary labels are then rebuilt from ConfigTools, and the setup
' form rechecks its tasks. The user-licence type goes through two mappings, from the pasted option
' text to a combo index and from that index to a ConfigTools.UalTypes value, and the two must stay
' in step.
Option Explicit On

Friend Class TaskProductLicenceCtl
  Implements IOnMoveNext

  Private Const TAG_CustomerName As String = "CUSTOMER NAME: "
  Private Const TAG_CustomerCode As String = "CUSTOMER CODE: "
  Private Const TAG_ApplicationCode As String = "APPLICATION CODE: "
  Private Const TAG_LicenceKey As String = "LICENCE KEY: "
  Private Const TAG_UserKey As String = "USER KEY: "
  Private Const TAG_UserOption As String = "USER OPTION: "

  Private ignoreDetailUpdates As Boolean = False

  ' reference to external licence details control
  Private editor As TaskProductLicenceEdit = New TaskProductLicenceEdit()

  Friend Sub ShowLicence()
    Me.editor.ShowLicence()
    Me.UpdateSummaryInfo()
  End Sub

  ''' <summary>
  ''' The summary is refreshed before RecheckAll, so both read the config state that was just saved.
  ''' </summary>
  Private Sub DoVerifyLicence()
    Me.UpdateSummaryInfo()

    frmSetupAssistant.GetForm.RecheckAll()
  End Sub

  Private Sub UpdateSummaryInfo()

    If (ConfigTools.IsLicenceValid()) Then
      Me.lblMainSummary.Text = "You have "
      ' Enterprise wins over a user count. For example, NumUsersLicenced = 10 gives "You have a 10
      ' user licence".
      If (ConfigTools.UalType = ConfigTools.UalTypes.Enterprise) Then
        Me.lblMainSummary.Text &= "an Enterprise licence"
      Else
        If (ConfigTools.NumUsersLicenced IsNot Nothing) Then
          Me.lblMainSummary.Text &= "a " & ConfigTools.NumUsersLicenced.Value.ToString() & " user licence"
        Else
          Me.lblMainSummary.Text = "a valid licence"
        End If
      End If
    Else
      Me.lblMainSummary.Text = "Please enter a valid licence"
    End If

    ' The detailed summary is refreshed whether or not the licence is valid.
    Me.lblSummary.Text = ConfigTools.GetSummaryInfo()
  End Sub

  Private Sub cmdPasteDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPasteDetails.Click
    Me.DoPasteDetails()
  End Sub

  Private Sub DoPasteDetails()
    Me.ignoreDetailUpdates = True

    ' Null or empty clipboard text skips parsing and falls through to the warning below.
    Dim licenceText As String = System.Windows.Forms.Clipboard.GetText()
    Dim linesFound As Boolean = False

    If (Not String.IsNullOrEmpty(licenceText)) Then
      For Each line As String In licenceText.Split(vbCrLf)
        ' Trimming lets a tag match even when the pasted line has surrounding whitespace.
        line = line.Trim()

        If (line.StartsWith(TAG_CustomerName)) Then
          Me.editor.txtCustomerName.Text = line.Replace(TAG_CustomerName, "")
          linesFound = True
        ElseIf (line.StartsWith(TAG_CustomerCode)) Then
          Me.editor.txtClientCode.Text = line.Replace(TAG_CustomerCode, "")
          linesFound = True
        ElseIf (line.StartsWith(TAG_LicenceKey)) Then
          Me.editor.txtYourProductLicenceKey.Text = line.Replace(TAG_LicenceKey, "")
          linesFound = True
        ElseIf (line.StartsWith(TAG_UserKey)) Then
          ' An empty USER KEY value keeps the editor's current key but still counts as a
          ' recognised line.
          Dim key As String = line.Replace(TAG_UserKey, "")
          If (key.Length > 0) Then
            Me.editor.txtUalKey.Text = key
          End If
          linesFound = True
        ElseIf (line.StartsWith(TAG_UserOption)) Then
          Dim [option] As String = line.Replace(TAG_UserOption, "")
          If ([option].Length > 0) Then
            ' Matching ignores case, so "enterprise" selects index 5. "10" selects index 2, and
            ' any other non-empty value resets to index 0.
            Select Case [option].ToUpper
              Case "5"
                Me.editor.cboUalType.SelectedIndex = 1
              Case "10"
                Me.editor.cboUalType.SelectedIndex = 2
              Case "15"
                Me.editor.cboUalType.SelectedIndex = 3
              Case "20"
                Me.editor.cboUalType.SelectedIndex = 4
              Case "ENTERPRISE"
                Me.editor.cboUalType.SelectedIndex = 5
              Case Else
                Me.editor.cboUalType.SelectedIndex = 0
            End Select
          End If
          linesFound = True
        End If
      Next
    End If

    ' Nothing is saved unless at least one tagged line was recognised. Fields missing from the
    ' paste keep whatever the editor already held, and those values are saved too.
    If (String.IsNullOrEmpty(licenceText) = True Or linesFound = False) Then
      NotificationTools.WarningPrompt("You need to select and copy the licence information from your confirmation email before clicking this button")
    Else
      ' Otherwise save entered data
      ConfigTools.ClientCode = Me.editor.txtClientCode.Text.Trim()
      ConfigTools.ClientName = Me.editor.txtCustomerName.Text.Trim()
      ConfigTools.LicenceKey = Me.editor.txtYourProductLicenceKey.Text.Trim()
      ConfigTools.UalKey = Me.editor.txtUalKey.Text.Trim()

      ' This is the reverse of the option mapping above. For example, index 2 becomes TenUser, and
      ' any index outside 1 to 5, including -1 for no selection, becomes None.
      Select Case Me.editor.cboUalType.SelectedIndex
        Case 1
          ConfigTools.UalType = ConfigTools.UalTypes.FiveUser
        Case 2
          ConfigTools.UalType = ConfigTools.UalTypes.TenUser
        Case 3
          ConfigTools.UalType = ConfigTools.UalTypes.FifteenUser
        Case 4
          ConfigTools.UalType = ConfigTools.UalTypes.TwentyUser
        Case 5
          ConfigTools.UalType = ConfigTools.UalTypes.Enterprise
        Case Else
          ConfigTools.UalType = ConfigTools.UalTypes.None
      End Select

      ' Saving comes before verification because the validity check and the summaries read
      ' ConfigTools.
      ConfigTools.SaveConfig()

      Me.DoVerifyLicence()
    End If

    Me.ignoreDetailUpdates = False
  End Sub

  ''' <summary>
  ''' Always returns True, so this step never blocks moving on.
  ''' </summary>
  Public Function DoMoveNext() As Boolean Implements IOnMoveNext.DoMoveNext

    Dim ok As Boolean = True

    Return ok

  End Function

  Private Sub cmdRequestFreeTrialLicence_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRequestFreeTrialLicence.Click
    ' The user must confirm before the trial page opens. Cancel leaves everything unchanged.
    If (NotificationTools.ConfirmOkCancel("You will now be redirected to http://www.lanrorex.example/free-trial" & vbCrLf & vbCrLf & "If you have already received a trial confirmation email please click Cancel")) Then
      IISTools.StartWebsiteUrl("/free-trial")
    End If
  End Sub

  Private Sub cmdRequestNewTrialLicence_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRequestNewTrialLicence.Click
    ' Re-verification runs only when the editor dialog returns OK. Any other result refreshes
    ' nothing.
    If (Me.editor.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
      DoVerifyLicence()
    End If
  End Sub
End Class
