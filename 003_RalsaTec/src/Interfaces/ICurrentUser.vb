' The signed-in user: a role check by name, ids, an anonymity flag, back-office records and the
' viewed constituent's id; it repeats INetCommunityUser's five members without inheriting that
' interface.
Imports System

Namespace Interfaces
Public Interface ICurrentUser
    Function IsInRole(ByVal RoleName As String) As Boolean
    ReadOnly Property Username() As String
    ReadOnly Property UserID() As Integer
    ReadOnly Property RaisersEdgeID() As Integer
    ReadOnly Property EducationEdgeID() As Integer
    ReadOnly Property IsAnonymous() As Boolean
    ReadOnly Property BackOfficeRecords() As IBackOfficeRecord()
    ReadOnly Property ConstituentBeingViewedRaisersEdgeID() As Integer


End Interface
End Namespace
