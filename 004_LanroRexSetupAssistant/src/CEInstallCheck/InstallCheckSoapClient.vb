' Client proxy for the InstallCheck SOAP service. Each constructor passes its endpoint choice to
' ClientBase: a configuration name, an address override, or an explicit binding and address. Each
' operation then forwards its arguments over the channel that ClientBase opens and returns the
' service's reply unchanged.
Option Strict On
Option Explicit On


Namespace CEInstallCheck
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")>  _
    Partial Public Class InstallCheckSoapClient
        Inherits System.ServiceModel.ClientBase(Of LanroRex.SetupAssistant.CEInstallCheck.InstallCheckSoap)
        Implements LanroRex.SetupAssistant.CEInstallCheck.InstallCheckSoap
        
        ''' <summary>
        ''' Reads the one endpoint configured for this contract from the application configuration.
        ''' ClientBase fails if there is none or more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Takes the binding from the named configuration entry but replaces its address with the
        ''' one given.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration file entry at all.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Each call is a remote round trip, so network or service failures surface as exceptions
        ''' from the channel, not as a return value.
        ''' </summary>
        Public Function IntMultiply(ByVal x As Integer, ByVal y As Integer) As Integer Implements LanroRex.SetupAssistant.CEInstallCheck.InstallCheckSoap.IntMultiply
            Return MyBase.Channel.IntMultiply(x, y)
        End Function
        
        Public Function CanAccessConfig() As Boolean Implements LanroRex.SetupAssistant.CEInstallCheck.InstallCheckSoap.CanAccessConfig
            Return MyBase.Channel.CanAccessConfig
        End Function
    End Class
End Namespace
