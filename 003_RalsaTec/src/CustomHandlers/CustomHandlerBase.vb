' Base HTTP handler with session access, via IRequiresSessionState. Subclasses override
' ProcessRequest and reach the API object through the protected API property. That property
' returns Nothing until Initialize has been called.
Imports System.Web.SessionState

Namespace CustomHandlers
  Public Class CustomHandlerBase
    Implements System.Web.IHttpHandler, IRequiresSessionState

#Region " Members "
    ''' <summary>
    ''' Set only by Initialize; nothing in this class checks it for Nothing.
    ''' </summary>
    Private mApi As RalsaTec.API.NetCommunity

#End Region 'Members

#Region " Public Methods (Members) "
    Public Sub Initialize(ByVal api As RalsaTec.API.NetCommunity)
      mApi = api
    End Sub

#End Region ' Public Methods (Members)

#Region " Public Methods - Overridden "

    Public Overridable ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
      Get
        ' False, so ASP.NET does not pool and reuse a handler instance, and the per-instance mApi
        ' is never shared across requests.
        Return False
      End Get
    End Property

    Public Overridable Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
      'Does nothing; to be overridden
    End Sub

#End Region ' Public Methods - Overridden

#Region " Protected read-only members "

    Protected ReadOnly Property API() As RalsaTec.API.NetCommunity
      Get
        Return mApi
      End Get
    End Property

#End Region ' Protected read-only members

  End Class
End Namespace
