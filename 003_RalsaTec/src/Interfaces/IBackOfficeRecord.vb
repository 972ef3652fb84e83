' Reference to one back-office record: an Integer RecordID plus the system GUID held as a String.
Imports System

Namespace Interfaces
Public Interface IBackOfficeRecord

   ReadOnly Property RecordID() As Integer
   ReadOnly Property BackOfficeSystemGuid() As String
End Interface
End Namespace
