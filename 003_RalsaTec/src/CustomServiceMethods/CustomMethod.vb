' Calls a custom method on the remote custom service. The argument object is XML-serialized with
' its assembly and type name and sent under a method Guid. The reply is then deserialized into the
' type it names. The two public entry points differ only in the connection string and in the flag
' passed on to type resolution.
Imports System.Web

Namespace CustomServiceMethods

  Public Class CustomMethod
    Public Shared Function CallMethod(ByVal sMethodGuid As String, ByVal oMethodArgs As Object) As Object
      Return CallMethodInternal(sMethodGuid, oMethodArgs, Utility.SharedUtilities.ConnectionString, False)
    End Function
    Public Shared Function CallMethodForBBAppFx(ByVal sMethodGuid As String, ByVal oMethodArgs As Object, ByVal connString As String) As Object
      Return CallMethodInternal(sMethodGuid, oMethodArgs, connString, True)
    End Function
    Private Shared Function CallMethodInternal(ByVal sMethodGuid As String, ByVal oMethodArgs As Object, ByVal connString As String, ByVal isBBAppFx As Boolean) As Object
      Dim oSvc As CustomService.CustomService = Utility.SharedUtilities.GetSvcProxy(connString)
      Dim oArgs As New CustomService.CustomMethodArgs
      With oArgs
        .MethodGuid = sMethodGuid
        .MethodArgs = Utility.SharedUtilities.XMLSerializeObject(oMethodArgs)
        ' When the arguments are Nothing, the type fields stay unset, since calling GetType on
        ' Nothing would throw.
        If Not (oMethodArgs Is Nothing) Then
          .MethodArgsAssemblyName = oMethodArgs.GetType.Assembly.GetName().Name
          .MethodArgsTypeName = oMethodArgs.GetType().FullName
        End If
      End With

      Dim oResponse As CustomService.CustomMethodResponse = oSvc.CustomMethod(oArgs)
      Return GetCustomResponseObject(oResponse, isBBAppFx)
    End Function
    Private Shared Function GetCustomResponseObject(ByVal oResponse As CustomService.CustomMethodResponse, ByVal isBBAppFx As Boolean) As Object
      ' The reply names its own assembly and type, so those names, not the caller, decide what
      ' kind of object comes back.
      Dim oType As System.Type = Utility.SharedUtilities.GetCustomType(oResponse.ResponseAssemblyName, oResponse.ResponseTypeName, True, isBBAppFx)
      Return Utility.SharedUtilities.XMLDeserializeObject(oResponse.Response, oType)
    End Function
  End Class
End Namespace
