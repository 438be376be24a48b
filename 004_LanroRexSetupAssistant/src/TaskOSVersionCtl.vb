''' <summary>
''' Fills the operating-system check step from a TaskOsVersion. The system name is always shown. A
''' supported version and edition shows just "Supported". Otherwise the message names the failing
''' check (the edition, using OSInfo.Edition, or the whole version) and reveals the
''' supported-systems label and list, which this code never hides again.
''' </summary>
Friend Class TaskOSVersionCtl

  Public Sub DisplayTask(ByVal task As TaskOsVersion)
    Me.txtSystem.Text = task.systemName

    If (task.isSupportedVersionOfWindows) Then
      If (task.isSupportedEditionOfWindows) Then
        Me.txtInfo.Text = "Supported"
      Else
        Me.txtInfo.Text = "The " & OSInfo.Edition & " edition of " & task.systemName & " is not supported. See the following list of supported systems to find out what you need in order to install LanroRex."
        Me.lblWhatVersions.Visible = True
        Me.listSupportedVersions.Visible = True
      End If
    Else
      Me.txtInfo.Text = "LanroRex is not compatible with this version of Windows. See the following list of supported systems to find out what you need in order to install LanroRex."
      Me.lblWhatVersions.Visible = True
      Me.listSupportedVersions.Visible = True
    End If
  End Sub

End Class
