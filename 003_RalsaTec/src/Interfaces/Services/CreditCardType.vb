' Card types as powers of two, so Visa Or Discover is 10.
Imports System

Namespace Interfaces.Services
Public Enum CreditCardType
   MasterCard = 1
   Visa = 2
   AmericanExpress = 4
   Discover = 8
   JCB = 16
   DinersClub = 32
   CarteBlanche = 64
   EnRoute = 128
   SwitchSolo = 256
End Enum
End Namespace
