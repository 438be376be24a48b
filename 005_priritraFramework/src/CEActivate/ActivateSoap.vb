' Declares the WCF service contract for the activation SOAP endpoint, with one operation that
' takes an ActivateRequest message and returns an ActivateResponse message.
Namespace CEActivate

    <System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.activation-service.example/activate", ConfigurationName:="CEActivate.ActivateSoap"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")> _
    Public Interface ActivateSoap

        ''' <summary>
        ''' A ReplyAction of "*" accepts a reply with any action header, so only the request action
        ''' is fixed.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.activation-service.example/activate/Activate", ReplyAction:="*")> _
        Function Activate(ByVal request As priritra.Framework.CEActivate.ActivateRequest) As priritra.Framework.CEActivate.ActivateResponse
    End Interface

End Namespace
