' Page contexts 0 to 5; Event is bracketed because it is a VB keyword.
Imports System

Namespace Interfaces
Public Enum eContext
   Unknown = 0
   Donation = 1
   FundRaiser = 2
   Membership = 3
   [Event] = 4
   Filter = 5
End Enum
End Namespace
