Namespace EA7
  ''' <summary>
  ''' Mark methods with this attribute to register this method as a handler for the
  ''' returned html to display on a profile widget.
  ''' </summary>
  Public Class ProfileDisplayHTMLAttribute
    Inherits Attribute

    Private mGuid As String

    Public ReadOnly Property ProfileDisplayHTMLGuid() As String
      Get
        Return mGuid
      End Get
    End Property

    Public Sub New(sGuid As String)
      ' Stored as given, with no format check. Nothing is accepted too.
      mGuid = sGuid
    End Sub
  End Class
End Namespace
