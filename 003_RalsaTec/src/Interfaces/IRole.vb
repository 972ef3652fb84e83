' A role: its id and name, an associated query id and name, and an Integer BBSystem.
Imports System

Namespace Interfaces
Public Interface IRole
   ReadOnly Property ID() As Integer
   ReadOnly Property Name() As String
   ReadOnly Property QueryID() As Integer
   ReadOnly Property QueryName() As String
   ReadOnly Property BBSystem() As Integer
End Interface
End Namespace
