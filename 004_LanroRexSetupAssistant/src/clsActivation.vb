''' <summary>
''' Activation of this installation through the framework's default application profile: online
''' through the activation service, or by hand with a request key and the activation key issued
''' for it.
''' </summary>
Friend Class clsActivation

    ''' <summary>
    ''' Asks the activation service to activate. errorMessage carries the service's message, or
    ''' the error when the service could not be reached.
    ''' </summary>
    Public Shared Function DoActivate(ByRef errorMessage As String) As Boolean
        Return priritra.Framework.LicenceService.TryGetDefaultProfileMessage(errorMessage)
    End Function

    ''' <summary>
    ''' Activates with an activation key received for this installation's request key.
    ''' </summary>
    Public Shared Function DoActivate(ByRef errorMessage As String, ByVal activationKey As String) As Boolean
        Return priritra.Framework.LicenceService.SetDefaultProfileValue(errorMessage, activationKey)
    End Function

    ''' <summary>
    ''' The request key to send for manual activation. False, with errorMessage set, when none
    ''' could be made.
    ''' </summary>
    Public Shared Function RequestKey(ByRef errorMessage As String, ByRef requestKeyText As String) As Boolean
        requestKeyText = priritra.Framework.LicenceService.GetDefaultProfileValue(errorMessage)
        Return String.IsNullOrEmpty(errorMessage)
    End Function

End Class
