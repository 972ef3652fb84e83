' Read-only view of the current chapter: its id and name, IRole arrays for three groups, and the
' last viewed member's back-office id.
Namespace Interfaces
Public Interface ICurrentChapter

    ReadOnly Property ChapterID() As Integer

    ReadOnly Property ChapterName() As String

    ReadOnly Property ContentManagersRoles() As IRole()
    ReadOnly Property DataManagersRoles() As IRole()
    ReadOnly Property MembersRoles() As IRole()

    ReadOnly Property LastViewedMemberRaisersEdgeID() As Integer

End Interface
End Namespace
