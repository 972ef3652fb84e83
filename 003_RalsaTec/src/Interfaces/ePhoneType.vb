' Contact entry kinds, from Unknown 0 to Other 5.
Imports System

Namespace Interfaces
Public Enum ePhoneType
   Unknown = 0
   TelephoneNumber = 1
   FaxNumber = 2
   EmailAddress = 3
   WebAddressUrl = 4
   Other = 5
End Enum
End Namespace
