' Client side of a SOAP activation service. Activate wraps a request string in
' ActivateRequestBody, then in an unwrapped ActivateRequest message, and sends it through the
' ClientBase channel. The reply comes back as ActivateResponse, and its body carries an
' ActivationResult, which Activate returns. The constructors only pass endpoint configuration
' names, addresses or bindings on to ClientBase, so the endpoint is set entirely by configuration
' or by the caller.
Option Strict On
Option Explicit On

Namespace CEActivate

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class ActivateRequest

        ''' <summary>
        ''' With IsWrapped False, this body element named Activate, in the service namespace, is the
        ''' whole SOAP body, and no extra wrapper element surrounds it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.activation.example/activate", Name:="Activate", Order:=0)> _
        Public Body As ActivateRequestBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As ActivateRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub

    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.activation.example/activate")> _
    Partial Public Class ActivateRequestBody

        ''' <summary>
        ''' EmitDefaultValue False leaves the element out of the message when activationRequest is
        ''' Nothing, instead of sending an empty element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public activationRequest As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal activationRequest As String)
            MyBase.New()
            Me.activationRequest = activationRequest
        End Sub

    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"), _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Partial Public Class ActivateResponse

        ''' <summary>
        ''' The reply body is read from the ActivateResponse element in the same namespace, so a
        ''' reply under another element name or namespace does not bind to Body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.activation.example/activate", Name:="ActivateResponse", Order:=0)> _
        Public Body As ActivateResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As ActivateResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub

    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://www.activation.example/activate")> _
    Partial Public Class ActivateResponseBody

        ''' <summary>
        ''' If the reply omits ActivateResult, this field stays Nothing, because EmitDefaultValue
        ''' False makes the element optional.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public ActivateResult As ActivationResult

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal ActivateResult As ActivationResult)
            MyBase.New()
            Me.ActivateResult = ActivateResult
        End Sub

    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
    Partial Public Class ActivateSoapClient
        Inherits System.ServiceModel.ClientBase(Of ActivateSoap)
        Implements ActivateSoap

        ''' <summary>
        ''' Each overload hands its arguments straight to ClientBase, which resolves the endpoint
        ''' from the named configuration or from the explicit binding and address.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public Function CEActivate_ActivateSoap_Activate(ByVal request As ActivateRequest) As ActivateResponse Implements ActivateSoap.Activate
            Return MyBase.Channel.Activate(request)
        End Function

        ''' <summary>
        ''' Takes a plain request string and returns only the ActivationResult, hiding the message
        ''' and body types from callers.
        ''' </summary>
        Public Function Activate(ByVal activationRequest As String) As ActivationResult
            Dim inValue As ActivateRequest = New ActivateRequest()
            inValue.Body = New ActivateRequestBody()
            inValue.Body.activationRequest = activationRequest
            ' The cast to ActivateSoap sends the call through the interface implementation above,
            ' which forwards it to the channel. Calling Activate on Me here would pick this string
            ' overload instead.
            Dim retVal As ActivateResponse = CType(Me, ActivateSoap).Activate(inValue)
            Return retVal.Body.ActivateResult
        End Function

    End Class


End Namespace
