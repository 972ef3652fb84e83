' Receives back-office change events; args is an untyped Object that handlers must cast according
' to eventType.
Imports RalsaTec.Interfaces.Backoffice

Namespace Interfaces.Backoffice
Public Interface IBackofficeCallback

    Function CallbackEvent(ByVal eventType As CallbackEventType, ByVal args As Object) As Boolean

End Interface

End Namespace
