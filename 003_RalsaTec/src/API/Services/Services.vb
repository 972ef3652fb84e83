' Services hands out a Facebook provider through an abstract property that takes an optional
' application key and secret, both defaulting to Nothing. Facebook is an abstract class whose
' members each map onto IFaceBookServiceProvider. A derived class therefore writes the
' authentication, token and session handling once, and that code serves both the class and the
' interface.
Imports RalsaTec.Interfaces.Services

Namespace API.Services
    Public MustInherit Class Services
        ''' <summary>
        ''' Read with the application key and secret. Both parameters default to Nothing.
        ''' </summary>
        Public MustOverride ReadOnly Property Facebook(Optional ByVal ApplicationKey As String = Nothing, Optional ByVal ApplicationSecret As String = Nothing) As Facebook
    End Class

    Public MustInherit Class Facebook
        Implements Interfaces.Services.IFaceBookServiceProvider

        Public MustOverride Sub AuthenticateFacebook(ByVal sURLToRedirectToAfterAuthentication As String) Implements Interfaces.Services.IFaceBookServiceProvider.AuthenticateFacebook
        Public MustOverride Property AuthToken As String Implements Interfaces.Services.IFaceBookServiceProvider.AuthToken
        ''' <summary>
        ''' Typed as Object, so callers must cast it to whatever service type the derived class
        ''' stores.
        ''' </summary>
        Public MustOverride Property FaceBookService As Object Implements Interfaces.Services.IFaceBookServiceProvider.FaceBookService
        Public MustOverride ReadOnly Property IsAuthenticated As Boolean Implements Interfaces.Services.IFaceBookServiceProvider.IsAuthenticated
        Public MustOverride Property SessionExpires As Boolean Implements Interfaces.Services.IFaceBookServiceProvider.SessionExpires
        Public MustOverride Property SessionKey As String Implements Interfaces.Services.IFaceBookServiceProvider.SessionKey
        Public MustOverride Property UserID As String Implements Interfaces.Services.IFaceBookServiceProvider.UserID
    End Class
End Namespace
