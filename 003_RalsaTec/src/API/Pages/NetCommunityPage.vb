' Describes a site page through its read-only name, title, ID, keywords and description, plus one
' action that attaches a stylesheet URL. Each member is abstract and supplied by a derived class.
Imports Eltelix.NetCommunity.WebService.Interfaces

Namespace API.Pages
    Public MustInherit Class NetCommunityPage

        Public MustOverride ReadOnly Property Name As String

        Public MustOverride ReadOnly Property Title As String

        Public MustOverride Sub AddStylesheet(ByVal StyleheetURL As String)

        Public MustOverride ReadOnly Property Id As Integer

        Public MustOverride ReadOnly Property Keywords As List(Of String)

        Public MustOverride ReadOnly Property Description As String
    End Class
End Namespace
