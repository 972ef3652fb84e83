' Abstract version number split into major, minor, build and revision parts, with Full giving the
' whole version as a string.
Namespace API.Utility
  Public MustInherit Class Version

#Region " Public Methods "

    Public MustOverride ReadOnly Property Major() As Integer

    Public MustOverride ReadOnly Property Minor() As Integer

    Public MustOverride ReadOnly Property Build() As Integer

    Public MustOverride ReadOnly Property Revision() As Integer

    Public MustOverride ReadOnly Property Full() As String

#End Region 'Public Methods

  End Class
End Namespace
