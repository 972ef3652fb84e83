' A user's identity: username, ids and back-office records, without the role check or anonymity
' flag found in ICurrentUser.
Imports System

Namespace Interfaces
Public Interface INetCommunityUser

   ReadOnly Property Username() As String
   ReadOnly Property UserID() As Integer
   ReadOnly Property RaisersEdgeID() As Integer
   ReadOnly Property EducationEdgeID() As Integer
   ReadOnly Property BackOfficeRecords() As IBackOfficeRecord()

End Interface
End Namespace
