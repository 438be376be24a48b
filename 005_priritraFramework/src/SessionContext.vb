''' <summary>
''' Carries per-session state for the screens: the active and previous database connections, the
''' current screen template, registered request handlers, status flags and lookup tables. Connection
''' switches are tracked so the previous connection stays available. CheckPolicy combines the access
''' rules with the current connection's provider.
''' </summary>
Friend Class SessionContext
    Protected Template As ScreenBase
    Public Layout As FormDefinition
    Public PropertyRegistry As New Hashtable
    Public Caption As String
    Public IsLocked As Boolean = False
    Public Options As UserRecord2
    Public Policy As AccessRules
    Public Label As String
    Public Timestamp As Date
    Public IsDirty As Boolean = False
    Public IsReset As Boolean = False
    Public HasChanges As Boolean = False
    Public IsSaved As Boolean = False
    Public IsValid As Boolean = False
    Public IsClosed As Boolean = False
    Private _currentConnection As DbConnectionSettings = Nothing
    Private _previousConnection As DbConnectionSettings = Nothing
    Public Depth As Integer = 0
    Public Limit As Integer
    Public Language As String
    Public Culture As Globalization.CultureInfo
    Public Renderer As CultureSelector
    Public Columns() As String
    Public Parameters As New Hashtable
    Public Attributes As New Hashtable
    Public Text As String
    Public Function GetCurrentConnection() As DbConnectionSettings
        Return _currentConnection
    End Function
    Public Sub SetCurrentConnection(ByVal connection As DbConnectionSettings)
        ' The previous connection changes only when the key differs. Setting A, then B, then B
        ' again leaves A as previous, and the first call leaves it Nothing.
        If _currentConnection IsNot Nothing Then
            If _currentConnection.Key <> connection.Key Then
                _previousConnection = _currentConnection
            End If
        End If
        _currentConnection = connection
    End Sub
    Public Function GetPreviousConnection() As DbConnectionSettings
        Return _previousConnection
    End Function
    Public Sub RegisterProperty(ByVal handler As RequestHandler)
        ' Hashtable.Add throws if a handler with the same Path is already registered.
        PropertyRegistry.Add(handler.Path, handler)
    End Sub
    Public Function GetTimestampText() As String
        Return Timestamp.ToString("yyyy-MM-dd HH:mm:ss")
    End Function
    Public Function GetTemplate() As ScreenBase
        Return Template
    End Function
    Public Sub SetTemplate(ByVal screen As ScreenBase)
        If Template IsNot Nothing Then
            ' The new screen inherits the counter of the one it replaces, so counting continues
            ' across template changes.
            screen.ScreenCounter = Template.ScreenCounter
        End If
        Template = screen
    End Sub
    Public Function CheckPolicy() As Boolean
        Dim result As Boolean = True
        If Policy IsNot Nothing And GetCurrentConnection() IsNot Nothing Then
            ' With no policy or no connection the check passes. Otherwise it fails only for a SQL
            ' Server connection whose policy is not loaded.
            result = Policy._isLoaded Or GetCurrentConnection().Provider <> DbConnectionSettings.ProviderKind.SQLCLIENT
        End If
        Return result
    End Function
End Class
