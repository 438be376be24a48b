''' <summary>
''' Activation check that depends on the licence and database-upgrade tasks passed in. It asks the
''' licence service to validate the default profile only when both are Valid, and otherwise reports
''' Unknown rather than Invalid. The panel is created once and refreshed with this task on each
''' GetNewControl call.
''' </summary>
Class TaskActivation
    Inherits SetupTask

    Private ctl As TaskActivationCtl

    Private productLicence As TaskProductLicence
    Private databaseUpgrade As TaskDatabaseUpgrade

    Public Sub New(ByVal productLicence As TaskProductLicence, ByVal databaseUpgrade As TaskDatabaseUpgrade)
        Me.productLicence = productLicence
        Me.databaseUpgrade = databaseUpgrade
    End Sub

    Public Overrides Sub CheckStatus()
        ' Uses the statuses last set on those tasks without rechecking them, so they must already
        ' have been checked.
        If (IsValid(databaseUpgrade.Status) And IsValid(productLicence.Status)) Then
            If (priritra.Framework.LicenceService.ValidateDefaultProfile()) Then
                _status = SetupTaskStatus.Valid
            Else
                _status = SetupTaskStatus.Invalid
            End If
        Else
            _status = SetupTaskStatus.Unknown
        End If
    End Sub

    Public Overrides Function GetNewControl(ByVal form As frmSetupAssistant) As System.Windows.Forms.UserControl
        If (ctl Is Nothing) Then ctl = New TaskActivationCtl
        ctl.ShowTask(Me)
        Return ctl
    End Function

    Public Overrides ReadOnly Property TaskName() As String
        Get
            Return ("Activation")
        End Get
    End Property

    Public Overrides ReadOnly Property TaskTooltip() As String
        Get
            Return ("Activate LanroRex to begin using it")
        End Get
    End Property

End Class
