' Result of a card authorization: ResultCode takes one of approval, validation error or gateway
' decline, BBValidationErrorCode and GatewayResultCode carry the codes, and the upper-case
' properties return strings, including RAW_RESULT_STATUS.
Imports System

Namespace Interfaces.Services
Public Interface ICreditCardAuthorizationResponse
   ReadOnly Property ResultCode() As ECreditCardResultCode
   ReadOnly Property BBValidationErrorCode() As ECreditCardErrorCode
   ReadOnly Property GatewayResultCode() As Integer
   ReadOnly Property ResultText() As String
   ReadOnly Property RAW_RESULT_STATUS() As String

   ReadOnly Property AUTHCODE() As String
   ReadOnly Property PNREF() As String
   ReadOnly Property RESPMSG() As String
   ReadOnly Property AVSADDR() As String
   ReadOnly Property AVSZIP() As String
   ReadOnly Property REASONCODE() As String
   ReadOnly Property CVV2MATCH() As String
End Interface
End Namespace
