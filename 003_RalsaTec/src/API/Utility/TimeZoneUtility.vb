' Abstract time zone lookups. They find one zone by numeric id or by name, list all zones, or
' return the current user's or the site's zone.
Namespace API.Utility
  Public MustInherit Class TimeZoneUtility

#Region " Public Methods "

    Public MustOverride Function TimeZone(ByVal ID As Integer) As DataObjects.TimeZone
    Public MustOverride Function TimeZone(ByVal Name As String) As DataObjects.TimeZone
    Public MustOverride Function TimeZones() As List(Of DataObjects.TimeZone)
    Public MustOverride Function UserTimeZone() As DataObjects.TimeZone
    Public MustOverride Function SiteTimeZone() As DataObjects.TimeZone

#End Region ' Public Methods

  End Class
End Namespace
