' Outcome of a card request; Approved is 0, which is also the default of an unset value.
Imports System

Namespace Interfaces.Services
Public Enum ECreditCardResultCode
    Approved = 0
    BBValidationError = 1
    GateWayDecline = 2
End Enum
End Namespace
