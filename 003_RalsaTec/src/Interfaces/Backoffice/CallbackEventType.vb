' Callback event kinds; no member is 0, so an unset value matches none of them.
Namespace Interfaces.Backoffice
Public Enum CallbackEventType
    UseridPasswordChanged = 1
    RequestNoEmailChanged = 2
End Enum
End Namespace
