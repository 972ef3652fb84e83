Namespace Interfaces.Parts
''' <summary>
''' Unlike the design control, this Initialize receives the current content along with the host.
''' </summary>
Public Interface ICustomPartDisplayControl

   '   this method is run when the content design control is loaded or the display control is loaded
   Sub Initialize(ByVal host As ICustomPartHost, ByVal CurrentContent As ICurrentContent)

End Interface
End Namespace
