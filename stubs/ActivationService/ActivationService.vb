' Stand-in for the vendor's remote activation web service, the CEActivate SOAP service that
' priritra.Framework's ActivateSoapClient (005_priritraFramework/src/CEActivate) calls from
' ActivationChecker.ActivateOnline. A licence server is not rebuilt here: this program listens on
' 127.0.0.1 and answers every well-formed Activate request with Activated = false and a message.
' It speaks what the client's contract sets out: SOAP 1.1 over HTTP (basicHttpBinding), action
' http://www.activation-service.example/activate/Activate, body element Activate with
' activationRequest, answer ActivateResponse/ActivateResult {Activated, Message}, all in the
' namespace http://www.activation.example/activate. Any other request gets a SOAP fault.
'   mono ActivationService.exe [port]      (default port 8731; runs until killed)

Module ActivationService

    Private Const SoapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const BodyNamespace As String = "http://www.activation.example/activate"
    Private Const ActivateAction As String = "http://www.activation-service.example/activate/Activate"
    Private Const DefaultPort As Integer = 8731
    Private Const RefusalMessage As String = "Activation is refused by this stand-in."

    Function Main(ByVal args As String()) As Integer
        Dim port As Integer = DefaultPort
        If args.Length > 0 AndAlso Not Integer.TryParse(args(0), port) Then
            Console.Error.WriteLine("Usage: ActivationService.exe [port]")
            Return 2
        End If

        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Activation service stand-in listening on http://127.0.0.1:" & port & "/")

        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Answer(context)
            Catch ex As Exception
                Console.Error.WriteLine("Request failed: " & ex.Message)
            End Try
        Loop
    End Function

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim request As HttpListenerRequest = context.Request
        If request.HttpMethod <> "POST" Then
            Send(context, 405, "text/plain; charset=utf-8", "Only SOAP POST requests are served.")
            Return
        End If

        ' SOAP 1.1 sends the action, quoted, in the SOAPAction header.
        Dim action As String = request.Headers("SOAPAction")
        If action IsNot Nothing Then action = action.Trim().Trim(""""c)
        If action <> ActivateAction Then
            SendFault(context, "soap:Client", "Server did not recognize the value of HTTP Header SOAPAction: " & action & ".")
            Return
        End If

        Dim envelope As New XmlDocument()
        Try
            Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
                envelope.LoadXml(reader.ReadToEnd())
            End Using
        Catch ex As XmlException
            SendFault(context, "soap:Client", "The request is not well-formed XML: " & ex.Message)
            Return
        End Try

        Dim names As New XmlNamespaceManager(envelope.NameTable)
        names.AddNamespace("soap", SoapNamespace)
        names.AddNamespace("a", BodyNamespace)
        Dim activate As XmlNode = envelope.SelectSingleNode("/soap:Envelope/soap:Body/a:Activate", names)
        If activate Is Nothing Then
            SendFault(context, "soap:Client", "The request body holds no Activate element in namespace " & BodyNamespace & ".")
            Return
        End If
        Dim activationRequest As XmlNode = activate.SelectSingleNode("a:activationRequest", names)
        Console.WriteLine("Activate request refused: " & If(activationRequest Is Nothing, "(no request)", activationRequest.InnerText))

        Send(context, 200, "text/xml; charset=utf-8", WriteEnvelope(
            Sub(w)
                w.WriteStartElement("ActivateResponse", BodyNamespace)
                w.WriteStartElement("ActivateResult", BodyNamespace)
                w.WriteElementString("Activated", BodyNamespace, "false")
                w.WriteElementString("Message", BodyNamespace, RefusalMessage)
                w.WriteEndElement()
                w.WriteEndElement()
            End Sub))
    End Sub

    Private Sub SendFault(ByVal context As HttpListenerContext, ByVal code As String, ByVal reason As String)
        Console.WriteLine("Fault: " & reason)
        Send(context, 500, "text/xml; charset=utf-8", WriteEnvelope(
            Sub(w)
                w.WriteStartElement("soap", "Fault", SoapNamespace)
                w.WriteElementString("faultcode", code)
                w.WriteElementString("faultstring", reason)
                w.WriteEndElement()
            End Sub))
    End Sub

    Private Function WriteEnvelope(ByVal writeBody As Action(Of XmlWriter)) As String
        Dim text As New StringBuilder()
        Dim settings As New XmlWriterSettings()
        settings.OmitXmlDeclaration = True
        Using w As XmlWriter = XmlWriter.Create(text, settings)
            w.WriteStartElement("soap", "Envelope", SoapNamespace)
            w.WriteStartElement("soap", "Body", SoapNamespace)
            writeBody(w)
            w.WriteEndElement()
            w.WriteEndElement()
        End Using
        Return text.ToString()
    End Function

    Private Sub Send(ByVal context As HttpListenerContext, ByVal status As Integer, ByVal contentType As String, ByVal body As String)
        Dim bytes As Byte() = New UTF8Encoding(False).GetBytes(body)
        context.Response.StatusCode = status
        context.Response.ContentType = contentType
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.OutputStream.Close()
    End Sub

End Module
