' A stored transaction: its id, a data String, the user, the processed and last-changed dates, and
' the back-office id.
Imports System

Namespace Interfaces.Transactions
Public Interface ITransaction
   Property ID() As Integer
   Property Data() As String

   Property UserID() As Integer
   Property ProcessedDate() As DateTime

   Property DateLastChanged As DateTime

   Property BackofficeID() As Integer
End Interface
End Namespace
