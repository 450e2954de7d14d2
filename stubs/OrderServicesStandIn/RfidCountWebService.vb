' Stand-in for the customer's ASMX web service (POST /Sydarel_WebService.asmx), operation
' GetRFIDCount: SOAP 1.1, document/literal wrapped, namespace http://customer-ws.example/.
Module RfidCountWebService
    Private ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly Ws As XNamespace = "http://customer-ws.example/"

    Sub GetRFIDCount(ctx As HttpListenerContext, body As String)
        Dim action = If(ctx.Request.Headers("SOAPAction"), "").Trim(""""c)
        Dim id As String = Nothing
        Try
            id = XDocument.Parse(body).Descendants(Ws + "GetRFIDCount").Elements(Ws + "Container_ID").FirstOrDefault()?.Value.Trim()
        Catch ex As Xml.XmlException
        End Try
        If action <> "http://customer-ws.example/GetRFIDCount" OrElse id Is Nothing Then
            Fault(ctx, "soap:Client", "Not a GetRFIDCount request with a Container_ID")
        ElseIf Not Counts.ContainsKey(id) Then
            Fault(ctx, "soap:Server", "Unknown container " & id)   ' HTTP 500: the proxy throws a SoapException
        Else
            Envelope(ctx, 200, New XElement(Ws + "GetRFIDCountResponse", New XElement(Ws + "GetRFIDCountResult", Counts(id).ToString())))
        End If
    End Sub

    Private Sub Fault(ctx As HttpListenerContext, code As String, message As String)
        Envelope(ctx, 500, New XElement(Soap + "Fault", New XElement("faultcode", code), New XElement("faultstring", message)))
    End Sub

    Private Sub Envelope(ctx As HttpListenerContext, status As Integer, content As XElement)
        Dim env As New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Soap.NamespaceName),
                                New XElement(Soap + "Body", content))
        Reply(ctx, status, "text/xml; charset=utf-8", "<?xml version=""1.0"" encoding=""utf-8""?>" & env.ToString(SaveOptions.DisableFormatting))
    End Sub
End Module
