' Licence-key setup step. Its status is Valid or Invalid, taken from ConfigTools.IsLicenceValid,
' and its page is a single TaskProductLicenceCtl that is reused.
Option Strict On
Option Explicit On

Friend Class TaskProductLicence
  Inherits SetupTask

  Private ctl As TaskProductLicenceCtl

  Public Overrides Sub CheckStatus()
    If (ConfigTools.IsLicenceValid() = True) Then
      _status = SetupTaskStatus.Valid
    Else
      _status = SetupTaskStatus.Invalid
    End If

  End Sub

  Public Overrides ReadOnly Property TaskName() As String
    Get
      Return "Product Licence Key"
    End Get
  End Property

  Public Overrides ReadOnly Property TaskTooltip() As String
    Get
      Return "Enter product licence key"
    End Get
  End Property

  ''' <summary>
  ''' The control is created on the first call and kept after that. ShowLicence runs on every call,
  ''' so the reused control shows the current licence each time.
  ''' </summary>
  Public Overrides Function GetNewControl(ByVal form As frmSetupAssistant) As System.Windows.Forms.UserControl
    If (ctl Is Nothing) Then
      ctl = New TaskProductLicenceCtl
    End If
    ctl.ShowLicence()
    Return ctl
  End Function


End Class
