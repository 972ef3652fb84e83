' Obsolete; its names match eCodeTableIds' internal tables but the numbers differ, for example
' Gender is 1 here versus -1000 there.
Imports System

Namespace Interfaces
<Obsolete("All Utility Code Table methods can take the eCodeTableIDs enum which includes these values. This enum is no longer needed.")>
Public Enum eMIVOTRACodeTable
   Unknown = 0
   Gender = 1
   EmailPhoneTypes = 2
   PhoneTypes = 3
   KeyInd = 4
   WebSitePhoneTypes = 5
   EventCategory = 6
End Enum
End Namespace
