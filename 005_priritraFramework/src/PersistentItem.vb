''' <summary>
''' A step of the contract wizard, as WizardControl drives it. PersistentItem is the step class;
''' it answers these members with its own (see there).
''' </summary>
Friend MustInherit Class WizardStep
    Public MustOverride Function GetTitle() As String
    Public MustOverride Function GetMessages() As ItemCollection
    Public MustOverride Function IsEnabled() As Boolean
    Public MustOverride Function GetStepId() As System.Guid
    Public MustOverride Function GetEditFields() As System.Collections.IEnumerable
    Public MustOverride Function IsFinishButtonEnabledOnThisPage() As Boolean
    Public MustOverride Sub SetStepNumber(ByVal stepNumber As Integer)
    Public MustOverride Function HandleEvent(ByVal objRequest As System.Web.HttpRequest, _
                                             ByVal objResponse As System.Web.HttpResponse, _
                                             ByVal strAction As String, _
                                             ByVal strKey As String, _
                                             ByVal strValue As String) As Boolean
    Public MustOverride Function ValidateStep() As Boolean

    ''' <summary>
    ''' Run after an auto-postback of the step's fields, and after the step validated on Continue or
    ''' Finish. Both do nothing unless they are overridden.
    ''' </summary>
    Public Overridable Sub HandleAutoPostBack()
    End Sub

    Public Overridable Sub PostCommit()
    End Sub
End Class

''' <summary>
''' A wizard step with an identity and an enabled state.
''' </summary>
Friend MustInherit Class PersistentItem
    Inherits WizardStep

    ''' <summary>
    ''' Set to a new Guid in the constructor and exposed through Identifier, which GetStepId returns
    ''' to the wizard.
    ''' </summary>
    Private _identifier As System.Guid
    Private _enabled As Boolean

    ''' <summary>
    ''' Supplies the fields that the wizard receives through GetEditFields.
    ''' </summary>
    Public MustOverride Function LoadItems() As System.Collections.IEnumerable

    ''' <summary>
    ''' Every step starts enabled and with its own new Guid, so two step instances do not share an
    ''' id.
    ''' </summary>
    Public Sub New()
        _identifier = System.Guid.NewGuid()
        _enabled = True
    End Sub

    Public Overridable ReadOnly Property Identifier() As System.Guid
        Get
            Return _identifier
        End Get
    End Property

    ''' <summary>
    ''' The default of True makes ValidateStep pass, unless a subclass overrides this method or
    ''' ValidateStep.
    ''' </summary>
    Public Overridable Function IsVisible() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The default of False disables the Finish button on this step's page through
    ''' IsFinishButtonEnabledOnThisPage, unless a subclass overrides it.
    ''' </summary>
    Public Overridable Function IsComplete() As Boolean
        Return False
    End Function

    Public Overridable Function TryHandleRequest(ByVal objRequest As System.Web.HttpRequest, _
                                                 ByVal objResponse As System.Web.HttpResponse, _
                                                 ByVal strAction As String, _
                                                 ByVal strKey As String, _
                                                 ByVal strValue As String) As Boolean
        ' By default no event is handled, so HandleEvent returns False to the wizard.
        Return False
    End Function

    Public Overridable Sub OnActivate()
    End Sub

    Public Overridable Sub OnDeactivate()
    End Sub

    ''' <summary>
    ''' Receives the step number that the wizard passes to SetStepNumber. The base version ignores
    ''' it.
    ''' </summary>
    Public Overridable Sub Resize(ByVal intSize As Integer)
    End Sub

    Public Overridable Sub Initialize()
    End Sub

    ''' <summary>
    ''' IsEnabled reads this property, not the field, so a subclass that overrides Enabled also
    ''' changes what the wizard sees.
    ''' </summary>
    Public Overridable Property Enabled() As Boolean
        Get
            Return _enabled
        End Get
        Set(ByVal value As Boolean)
            _enabled = value
        End Set
    End Property

    ' The wizard's names for the members above.
    Public Overrides Function IsEnabled() As Boolean
        Return Enabled
    End Function

    Public Overrides Function GetStepId() As System.Guid
        Return Identifier
    End Function

    Public Overrides Function GetEditFields() As System.Collections.IEnumerable
        Return LoadItems()
    End Function

    Public Overrides Function IsFinishButtonEnabledOnThisPage() As Boolean
        Return IsComplete()
    End Function

    Public Overrides Sub SetStepNumber(ByVal stepNumber As Integer)
        ' Forwards the step number to Resize, which does nothing unless overridden.
        Resize(stepNumber)
    End Sub

    Public Overrides Function HandleEvent(ByVal objRequest As System.Web.HttpRequest, _
                                          ByVal objResponse As System.Web.HttpResponse, _
                                          ByVal strAction As String, _
                                          ByVal strKey As String, _
                                          ByVal strValue As String) As Boolean
        Return TryHandleRequest(objRequest, objResponse, strAction, strKey, strValue)
    End Function

    Public Overrides Function ValidateStep() As Boolean
        ' Validation passes or fails only on visibility, so any real field checks must come from
        ' an override of IsVisible or ValidateStep.
        Return IsVisible()
    End Function
End Class
