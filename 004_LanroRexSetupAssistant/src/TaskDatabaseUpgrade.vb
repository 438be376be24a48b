''' <summary>
''' Decides whether the database needs an upgrade by comparing the version in its DM_version table
''' with the version the data dictionary requires. CheckStatus reads the database only after the
''' connection task is valid. GetNewControl picks a control by the resulting status. Each control is
''' created once and reused.
''' </summary>
Friend Class TaskDatabaseUpgrade
    Inherits SetupTask

    Dim ctl_NoConnection As TaskDatabaseUpgradeCtl_NoConnection
    Dim ctl_Required As TaskDatabaseUpgradeCtl
    Friend dd As priritra.Framework.DataManager.DMDataDictionary
    Friend requiredVersion As String = ""
    Friend currentDbVersion As String = ""
    Friend isCurrentDbVersionLoaded As Boolean = False
    Dim connectionTask As TaskDatabaseConnection

    Public Sub New(ByVal dbConnectionTask As TaskDatabaseConnection)
        MyBase.New()
        connectionTask = dbConnectionTask
    End Sub

    Public Overrides Sub CheckStatus()
        ' If the connection task is not valid, the database is not read and the status becomes
        ' Unknown.
        If SetupTaskStatusHelper.IsValid(connectionTask.Status) Then
            LoadDatabaseVersions()
            ' A plain string comparison, so "1.2" and "01.02" count as different; if the read
            ' failed, the status is always Invalid.
            If isCurrentDbVersionLoaded AndAlso (currentDbVersion = requiredVersion) Then
                _status = SetupTaskStatus.Valid
            Else
                _status = SetupTaskStatus.Invalid
            End If
        Else
            _status = SetupTaskStatus.Unknown
        End If
    End Sub

    Public Overrides Function GetNewControl(ByVal form As frmSetupAssistant) As System.Windows.Forms.UserControl
        ' Unknown gets the no-connection control; Valid and Invalid both get the upgrade control.
        Select Case Status
            Case SetupTaskStatus.Unknown
                If ctl_NoConnection Is Nothing Then
                    ctl_NoConnection = New TaskDatabaseUpgradeCtl_NoConnection
                End If
                Return ctl_NoConnection
            Case Else
                If ctl_Required Is Nothing Then
                    ctl_Required = New TaskDatabaseUpgradeCtl
                End If
                ' Runs on every call so the reused control shows this task's current values.
                ctl_Required.ShowTask(Me)
                Return ctl_Required
        End Select
    End Function

    Public Overrides ReadOnly Property TaskName() As String
        Get
            Return "Database Upgrade"
        End Get
    End Property

    Public Overrides ReadOnly Property TaskTooltip() As String
        Get
            Return "Install database upgrades"
        End Get
    End Property

    Private Sub LoadDatabaseVersions()
        Dim dummy As Boolean = True
        dd = New priritra.Framework.DataManager.DMDataDictionary("CEG3")
        requiredVersion = dd.applicationVersion
        checkCurrentDbVersion()
    End Sub

    Private Sub checkCurrentDbVersion()
        ' Reset first so that a failure in this call cannot leave an earlier True in place.
        isCurrentDbVersionLoaded = False
        Try
            Dim myConn As OleDb.OleDbConnection = New OleDb.OleDbConnection(ConfigTools.DatabaseConnectionString)
            myConn.Open()
            loadVersionInfo(myConn)
            myConn.Close()
            ' loadVersionInfo catches its own errors, so a failed query still counts as loaded,
            ' with version "00.00.00".
            isCurrentDbVersionLoaded = True
        Catch ex As Exception
        End Try

    End Sub

    Private Sub loadVersionInfo(ByRef myCon As OleDb.OleDbConnection)
        Dim myCmdSelect As OleDb.OleDbCommand = New OleDb.OleDbCommand("SELECT * FROM DM_version", myCon)
        Try
            Dim myReader As OleDb.OleDbDataReader = myCmdSelect.ExecuteReader(CommandBehavior.SequentialAccess)
            ' Only the first column of the first row is used; with no rows, currentDbVersion keeps
            ' its previous value.
            If myReader.Read Then
                Dim oVersionString As Object = myReader.GetValue(0)
                Dim oDateString As Object = myReader.GetValue(1)
                currentDbVersion = oVersionString.ToString
                If currentDbVersion = "" Then
                    currentDbVersion = "00.00.00"
                End If
            End If
        Catch ex As Exception
            currentDbVersion = "00.00.00"
        End Try

    End Sub
End Class
