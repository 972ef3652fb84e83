' Facebook session state: a service object, session key, user id, token, an expiry flag, read-only
' IsAuthenticated, and AuthenticateFacebook with a redirect URL.
Imports System

Namespace Interfaces.Services
Public Interface IFaceBookServiceProvider
   Property FaceBookService() As Object
   Property SessionKey() As String
   Property UserID() As String
   Property AuthToken() As String
   Property SessionExpires() As Boolean
   ReadOnly Property IsAuthenticated As Boolean

   Sub AuthenticateFacebook(ByVal sURLToRedirectToAfterAuthentication As String)

End Interface
End Namespace
