''' <summary>
''' A wizard step with an identity and an enabled state.
''' </summary>
Friend MustInherit Class PersistentItem
    Inherits WizardStep

    Private _identifier As System.Guid
    Private _enabled As Boolean

    Public MustOverride Function LoadItems() As System.Collections.IEnumerable
    Public MustOverride Function GetTitle() As String
    Public MustOverride Function GetMessages() As ItemCollection

    Public Sub New()
        ' Every construction gets a fresh Guid, so two instances of the same step have different
        ' identifiers.
        _identifier = System.Guid.NewGuid()
        ' Steps start enabled.
        _enabled = True
    End Sub

    Public Overridable ReadOnly Property Identifier() As System.Guid
        Get
            Return _identifier
        End Get
    End Property

    ''' <summary>
    ''' By default a step is always visible and never complete.
    ''' </summary>
    Public Overridable Function IsVisible() As Boolean
        Return True
    End Function

    Public Overridable Function IsComplete() As Boolean
        Return False
    End Function

    Public Overridable Function TryHandleRequest(ByVal objRequest As System.Web.HttpRequest, _
                                                 ByVal objResponse As System.Web.HttpResponse, _
                                                 ByVal strAction As String, _
                                                 ByVal strKey As String, _
                                                 ByVal strValue As String) As Boolean
        ' By default no request is handled, and False is returned.
        Return False
    End Function

    ''' <summary>
    ''' The activation, resize and initialize hooks do nothing unless they are overridden.
    ''' </summary>
    Public Overridable Sub OnActivate()
    End Sub

    Public Overridable Sub OnDeactivate()
    End Sub

    Public Overridable Sub Resize(ByVal intSize As Integer)
    End Sub

    Public Overridable Sub Initialize()
    End Sub

    Public Overridable Property Enabled() As Boolean
        Get
            Return _enabled
        End Get
        Set(ByVal value As Boolean)
            _enabled = value
        End Set
    End Property
End Class
