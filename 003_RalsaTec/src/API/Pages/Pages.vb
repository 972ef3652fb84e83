Imports Eltelix.NetCommunity.WebService.Interfaces

Namespace API.Pages
    Public MustInherit Class Pages

        ''' <summary>
        ''' Both PageId and TabId are required here, unlike BuildStandardLink, where TabId defaults
        ''' to 0. NavigateTo takes a link string rather than ids.
        ''' </summary>
        Public MustOverride Function GetName(ByVal PageId As Integer, ByVal TabId As Integer) As String

#Region "Build a page link"
        ''' <summary>
        ''' Builds a standard link to the specified page/tab
        ''' </summary>
        ''' <param name="PageId">Id of the page</param>
        ''' <param name="TabId">Id of the tab. </param>
        ''' <returns>String containing a standard link.</returns>
        ''' <remarks>Url will use vanity URL if set in the database, otherwise PageID and TabID.</remarks>
        Public MustOverride Function BuildStandardLink(ByVal PageId As Integer, Optional ByVal TabId As Integer = 0) As String
#End Region

#Region "Get the current MIVOTRA page"
        'Gets the current MIVOTRA page
        Public MustOverride ReadOnly Property CurrentPage() As NetCommunityPage
#End Region

#Region "Redirects to a Page"
        ''' <summary>
        ''' Redirects to another page.
        ''' </summary>
        ''' <param name="PageLink">the page to redirect to.</param>
        ''' <param name="BookMarkCurrentPage">if true, adds the current page to the "Recently Visited Pages" Modules</param>
        Public MustOverride Sub NavigateTo(ByVal PageLink As String, Optional ByVal BookMarkCurrentPage As Boolean = False)
#End Region
    End Class
End Namespace
