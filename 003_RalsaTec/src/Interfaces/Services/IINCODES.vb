' Card brands numbered 0 to 13; unlike CreditCardType, Discover is 4 here, not 8.
Imports System

Namespace Interfaces.Services
Public Enum IINCODES
   Unknown = 0
   MasterCard = 1
   Visa = 2
   AmericanExpress = 3
   Discover = 4
   JCB = 5
   DinersClub = 6
   CarteBlanche = 7
   enRoute = 8
   Switch = 9
   Solo = 10
   Maestro = 11
   VisaElectron = 12
   Laser = 13
End Enum
End Namespace
