''' <summary>
''' Activation of this installation. The request names the application, the client code and the
''' product licence key. The activation service (CEActivate) answers it; an Activated answer's
''' Crypto is stored with the request in app_application.activation. An installation is activated when what is stored was issued for
''' its current request.
''' </summary>
Friend NotInheritable Class ActivationChecker

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True when the stored activation was issued for this application's current request and
    ''' holds an activation key.
    ''' </summary>
    Public Shared Function IsActivated(ByVal policy As AccessRules) As Boolean
        If Not policy.HasNamedValue("activation") Then
            Return False
        End If
        Dim stored As Byte() = TryCast(policy.GetRawValue("activation"), Byte())
        If stored Is Nothing Then
            Return False
        End If
        ' Stored as the request, a line feed, then the activation key (see StoreActivation).
        Dim parts As String() = System.Text.Encoding.UTF8.GetString(stored).Split(New Char() {ControlChars.Lf}, 2)
        Return parts.Length = 2 AndAlso parts(0) = BuildRequest(policy) AndAlso parts(1).Trim().Length > 0
    End Function

    ''' <summary>
    ''' Sends the request to the activation service and stores what an Activated answer returns.
    ''' msg carries the service's message, or the error when the service could not be reached.
    ''' </summary>
    Public Shared Function ActivateOnline(ByVal app As AccessRules, ByRef msg As String) As Boolean
        Dim answer As CEActivate.ActivationResult
        Try
            ' The endpoint is the client's configured one (contract CEActivate.ActivateSoap).
            Dim client As New CEActivate.ActivateSoapClient()
            answer = client.Activate(BuildRequest(app))
        Catch ex As Exception
            msg = "Unable to contact the activation service: " & ex.Message
            Return False
        End Try

        msg = answer.Message
        If answer.Activated Then
            StoreActivation(app, answer.Crypto)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The request key sent for manual activation (by e-mail or the web): application code,
    ''' client code and product licence key.
    ''' </summary>
    Public Shared Function GetRequestKey(ByVal app As AccessRules, ByRef msg As String) As String
        msg = ""
        Return BuildRequest(app)
    End Function

    ''' <summary>
    ''' An activation key entered by hand. Only the activation service can tell a key it issued and
    ''' nothing here can check one, so a key entered by hand is refused and nothing is stored.
    ''' </summary>
    Public Shared Function ApplyActivationKey(ByVal app As AccessRules, ByRef msg As String, ByVal activationKey As String) As Boolean
        If activationKey Is Nothing OrElse activationKey.Trim().Length = 0 Then
            msg = "No activation key was entered."
        Else
            msg = "The activation key could not be verified. Please activate online."
        End If
        Return False
    End Function

    Private Shared Function BuildRequest(ByVal app As AccessRules) As String
        Dim clientCode As String = ""
        Dim licenceKey As String = ""
        If app._configController.hasSetting("CLIENTCODE") Then
            clientCode = app._configController.getSetting("CLIENTCODE").Value
        End If
        If app._configController.hasSetting("PRODUCTLICENCE") Then
            licenceKey = app._configController.getSetting("PRODUCTLICENCE").Key
        End If
        Return app._appCode & "|" & clientCode & "|" & licenceKey
    End Function

    Private Shared Sub StoreActivation(ByVal app As AccessRules, ByVal activationKey As String)
        Dim stored As Byte() = System.Text.Encoding.UTF8.GetBytes(BuildRequest(app) & ControlChars.Lf & activationKey)
        Dim connection As New System.Data.OleDb.OleDbConnection(app.Owner.GetConnectionString())
        connection.Open()
        Try
            Dim command As New System.Data.OleDb.OleDbCommand("UPDATE app_application SET activation = ? WHERE app_id = ?", connection)
            command.Parameters.AddWithValue("activation", stored)
            command.Parameters.AddWithValue("app_id", app.GetRawValue("app_id"))
            command.ExecuteNonQuery()
        Finally
            connection.Close()
        End Try
        app.SetValue("activation", stored)
    End Sub

End Class
