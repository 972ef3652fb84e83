' Abstract sales order reached through User.SalesOrder. It exposes the order's Guid and a pending
' flag, and sets the anonymous user cookie's lifetime in days, which may be fractional.
Namespace API.Utility
  Public MustInherit Class SalesOrder

#Region " Public Methods "

    Public MustOverride Sub SetAnonymousUserCookieExpiration(ByVal daysUntilAnonymousUserCookieExpires As Double)
#End Region ' Public Methods

#Region " Public Read-only Properties "

    Public MustOverride ReadOnly Property ID() As Guid


    Public MustOverride ReadOnly Property HasPending() As Boolean

#End Region ' Public Read-only Properties

  End Class
End Namespace
