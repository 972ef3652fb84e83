Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CustomService

    ''' <summary>
    ''' SOAP client of the custom web service: one CustomMethod call that carries the service login
    ''' and the database numbers in its headers, and returns the service's trace and error headers.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Web.Services.WebServiceBindingAttribute(Name:="CustomServiceSoap", [Namespace]:="Eltelix.WebService.MIVOTRA.CustomService")>
    Public Class CustomService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sent as a request header on each CustomMethod call, with whatever value it holds at call
        ''' time, so it must be assigned before calling.
        ''' </summary>
        Public ServiceAuthorizationHeaderValue As ServiceAuthorizationHeader

        ''' <summary>
        ''' Also a request header; while it is Nothing, no header of this kind is added to the
        ''' request.
        ''' </summary>
        Public ConnectionInfoHeaderValue As ConnectionInfoHeader

        ''' <summary>
        ''' An Out header: after each call it is filled from the response, so read it before the
        ''' next call.
        ''' </summary>
        Public ResponseTraceHeaderValue As ResponseTraceHeader

        ''' <summary>
        ''' Paired with the trace header and filled the same way, from the response of the latest
        ''' call.
        ''' </summary>
        Public ResponseErrorHeaderValue As ResponseErrorHeader

        <System.Web.Services.Protocols.SoapHeaderAttribute("ServiceAuthorizationHeaderValue"),
         System.Web.Services.Protocols.SoapHeaderAttribute("ConnectionInfoHeaderValue"),
         System.Web.Services.Protocols.SoapHeaderAttribute("ResponseTraceHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.Out),
         System.Web.Services.Protocols.SoapHeaderAttribute("ResponseErrorHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.Out),
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("Eltelix.WebService.MIVOTRA.CustomService/CustomMethod", RequestNamespace:="Eltelix.WebService.MIVOTRA.CustomService", ResponseNamespace:="Eltelix.WebService.MIVOTRA.CustomService", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>
        Public Function CustomMethod(ByVal args As CustomMethodArgs) As CustomMethodResponse
            ' Invoke wraps args in a document-literal body, attaches the In headers and, once the
            ' reply arrives, fills the Out header fields.
            Dim results() As Object = Me.Invoke("CustomMethod", New Object() {args})
            ' The first array element holds the deserialized return value.
            Return CType(results(0), CustomMethodResponse)
        End Function
    End Class
End Namespace
