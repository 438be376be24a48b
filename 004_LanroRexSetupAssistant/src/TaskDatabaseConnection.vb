''' <summary>
''' A setup task that checks whether the configured database connection string works. It sets the
''' task status, infers the server type from the provider text, and builds a status message.
''' GetNewControl reuses a single control and passes the task to it, so the control can display this
''' state.
''' </summary>
Friend Class TaskDatabaseConnection
    Inherits SetupTask

#Region "Global Declarations"

    Private ctl As TaskDatabaseConnectionCtl
    Private _message As String

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' The status starts as Invalid and becomes Valid only when a non-empty string passes
    ''' VerifyConnection.
    ''' </summary>
    Public Overrides Sub CheckStatus()
        _status = SetupTaskStatus.Invalid
        If Not String.IsNullOrEmpty(ConfigTools.DatabaseConnectionString) Then
            If DBTools.VerifyConnection(ConfigTools.DatabaseConnectionString, Nothing, Nothing) Then
                _status = SetupTaskStatus.Valid
                ' IndexOf > 0 ignores a match at position 0. For example, "Provider=SQLOLEDB;..."
                ' has SQLOLEDB at index 9, which selects SqlServer. If neither text is found, the
                ' earlier server choice is kept.
                If ConfigTools.DatabaseConnectionString.ToUpper.IndexOf(".JET.") > 0 Then
                    ConfigTools.DatabaseServerChoice = ConfigTools.DatabaseServerChoiceType.MsAccess
                ElseIf ConfigTools.DatabaseConnectionString.ToUpper.IndexOf("SQLOLEDB") > 0 Then
                    ConfigTools.DatabaseServerChoice = ConfigTools.DatabaseServerChoiceType.SqlServer
                End If
            End If
        End If
        If _status = SetupTaskStatus.Valid Then
            ' Any choice other than SqlServer, including one kept from before, produces the Access
            ' message.
            If ConfigTools.DatabaseServerChoice = ConfigTools.DatabaseServerChoiceType.SqlServer Then
                _message = "MS SQL Server Connection is VALID"
            Else
                _message = "MS Access Connection is VALID"
            End If
        Else
            If String.IsNullOrEmpty(ConfigTools.DatabaseConnectionString) Then
                _message = "Please set up the database connection"
            Else
                _message = "Connection is INVALID"
            End If
        End If
    End Sub

    Public Overrides Function GetNewControl(ByVal form As frmSetupAssistant) As System.Windows.Forms.UserControl
        ' The control is built on the first call and reused afterwards, but it is refreshed from
        ' this task on every call.
        If ctl Is Nothing Then
            ctl = New TaskDatabaseConnectionCtl()
        End If
        ctl.DisplayConnectionString(Me)
        Return ctl
    End Function

    Public Overrides ReadOnly Property TaskName As String
        Get
            Return "Database Connection"
        End Get
    End Property

    Public Overrides ReadOnly Property TaskTooltip As String
        Get
            Return "Configure the database connection to use for the LanroRex database"
        End Get
    End Property

    ''' <summary>
    ''' CheckStatus is the only code that sets this value, so it is Nothing until CheckStatus has
    ''' run.
    ''' </summary>
    Friend ReadOnly Property Message As String
        Get
            Return _message
        End Get
    End Property


#End Region
End Class
