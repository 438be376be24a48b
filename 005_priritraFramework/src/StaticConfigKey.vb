#Region "TypeAndBUConfigurationKey"

''' <summary>
''' ConfigKey variant whose authorisation answer is fixed when it is created and whose string value
''' never changes.
''' </summary>
Friend NotInheritable Class StaticConfigKey
    Inherits priritra.Framework.ConfigurationManager.ConfigKey

    ''' <summary>
    ''' Set only by the constructor, so every Authorised call on one instance gives the same answer.
    ''' </summary>
    Protected IsAuthorised As Boolean

    ''' <summary>
    ''' Authorised always returns the constructor flag, and StringValue ignores assignments.
    ''' </summary>
    Public Sub New(ByVal key As Boolean)
        IsAuthorised = key
    End Sub

    Public Overrides Property StringValue() As String
        Get
            ' The setter stores nothing, so this constant comes back whatever was assigned.
            Return ""
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Function Authorised() As Boolean
        Return IsAuthorised
    End Function

End Class

#End Region
