' Judges whether the configured database server choice is usable and supplies the control for
' making that choice. CheckStatus sets the inherited status field from the current choice, while
' GetNewControl creates a single control on first use and refreshes it on every call.
Imports priritra.Framework

Class TaskSqlServerDatabase
    Inherits SetupTask

    ''' <summary>
    ''' The status is Invalid when no choice is made, or when MsAccess is chosen on a 64-bit
    ''' operating system; any other choice is Valid.
    ''' </summary>
    Public Overrides Sub CheckStatus()

        If ConfigTools.DatabaseServerChoice = ConfigTools.DatabaseServerChoiceType.Unknown Then

            _status = SetupTaskStatus.Invalid

        ElseIf ConfigTools.DatabaseServerChoice = ConfigTools.DatabaseServerChoiceType.MsAccess _
        And ProcessorInfo.Is64BitOperatingSystem() = True Then

            _status = SetupTaskStatus.Invalid

        Else

            _status = SetupTaskStatus.Valid

        End If

    End Sub

    Private ctl As TaskSqlServerDatabaseCtl

    Public Overrides Function GetNewControl(ByVal form As frmSetupAssistant) As System.Windows.Forms.UserControl

        If ctl Is Nothing Then
            ctl = New TaskSqlServerDatabaseCtl
        End If

        ctl.RefreshScreen()

        Return ctl

    End Function

    Public Overrides ReadOnly Property TaskName() As String
        Get
            Return "Database Type"
        End Get
    End Property

    Public Overrides ReadOnly Property TaskTooltip() As String
        Get
            Return "Select the type of database server to use for LanroRex"
        End Get
    End Property

End Class
