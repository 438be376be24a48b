' Defines a WCF SOAP service contract that lets client proxies call the two operations of a remote
' install-check service, each matched by its SOAP action URI.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace CEInstallCheck
    
    ''' <summary>
    ''' Client endpoint settings must name this configuration name to bind to the contract.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://lanrorex.com/", ConfigurationName:="CEInstallCheck.InstallCheckSoap")>  _
    Public Interface InstallCheckSoap
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://lanrorex.com/IntMultiply", ReplyAction:="*")>  _
        Function IntMultiply(ByVal x As Integer, ByVal y As Integer) As Integer
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://lanrorex.com/CanAccessConfig", ReplyAction:="*")>  _
        Function CanAccessConfig() As Boolean
    End Interface
    
End Namespace
