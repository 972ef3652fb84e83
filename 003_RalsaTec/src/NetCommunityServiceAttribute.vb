''' <summary>
''' Attribute that tags a class with a service type Guid string, given once in the constructor and
''' read-only afterward.
''' </summary>
Public Class NetCommunityServiceAttribute
  Inherits Attribute

  Private msServiceTypeGuid As String

  Public ReadOnly Property ServiceTypeGuid() As String
    Get
      Return msServiceTypeGuid
    End Get
  End Property

  Public Sub New(ByVal sServiceTypeGuid As String)
    msServiceTypeGuid = sServiceTypeGuid
  End Sub
End Class
