Imports System.Web
Imports Eltelix.NetCommunity.WebService.Interfaces

Namespace CustomServiceMethods
''' <summary>
''' Attribute used to set the guid of a web service method.
''' By doing this, a renamed (and properly registered) web method will ~always~ wind up
''' calling the the same code during execution.
''' </summary>
  <AttributeUsage(AttributeTargets.All)>
  Public Class CustomServiceMethodAttribute
    Inherits Attribute
    Implements Eltelix.NetCommunity.WebService.Interfaces.ICustomServiceHandlerAttribute

    ''' <summary>
    ''' Stored exactly as given. Nothing checks that it holds the three colon-separated GUIDs
    ''' described below.
    ''' </summary>
    Private ms_HandlerGuid As String
    ''' <param name="sHandlerGuid">Format is: Module GUID:class GUID:method GUID</param>
    Public Sub New(sHandlerGuid As String)
      ms_HandlerGuid = sHandlerGuid
    End Sub

    ''' <summary>
    ''' Exposed only through ICustomServiceHandlerAttribute. Keep this value fixed so a renamed
    ''' method still resolves to the same handler.
    ''' </summary>
    Public ReadOnly Property HandlerGuid As String Implements ICustomServiceHandlerAttribute.HandlerGuid
      Get
        Return ms_HandlerGuid
      End Get
    End Property
  End Class
End Namespace
