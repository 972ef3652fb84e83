Imports System.Web
Imports System.Web.UI
Imports RalsaTec
Imports RalsaTec.Interfaces.Parts
Imports RalsaTec.Utility

''' <summary>
''' The web host's side, as small as 003 needs it: the API object with the members the server
''' controls call (page names and links, the current page's stylesheets, the part-edit link), and the
''' part host that hands that API to the parts. The other API members belong to the web host.
''' </summary>
Public Class SiteApi
    Inherits API.NetCommunity

    ''' <summary>
    ''' Only Pages and Navigation get values. Every other overridden API member stays Nothing, so a
    ''' control that uses one of them receives Nothing.
    ''' </summary>
    Public Sub New(page As Page, pageNames As Dictionary(Of Integer, String))
        Pages = New SitePages(page, pageNames)
    End Sub

    ''' <summary>
    ''' A read-only auto property, so it can be assigned only here in the constructor.
    ''' </summary>
    Public Overrides ReadOnly Property Pages As API.Pages.Pages
    Public Overrides ReadOnly Property Navigation As API.Navigation.Navigation = New SiteNavigation()
    Public Overrides ReadOnly Property Services As API.Services.Services
    Public Overrides ReadOnly Property CustomTransactions As API.Transactions.CustomTransactions
    Public Overrides ReadOnly Property Transactions As API.Transactions.Transactions
    Public Overrides ReadOnly Property Users As API.Users.Users
    Public Overrides ReadOnly Property Utility As API.Utility.Utility
    Public Overrides ReadOnly Property Documents As API.Documents.Documents
    Public Overrides ReadOnly Property Parts As API.Parts.Parts
    Public Overrides ReadOnly Property Rss As API.RSS.RSS
    Public Overrides ReadOnly Property Images As API.Images.Images
    Public Overrides ReadOnly Property Settings As API.Settings.Settings
    Public Overrides ReadOnly Property Emails As API.Emails.Emails
    Public Overrides ReadOnly Property AppFxWebServiceProvider As Eltelix.AppFx.WebAPI.AppFxWebServiceProvider
End Class

''' <summary>
''' Answers page names and links from the dictionary it is given, and exposes the page being served
''' as CurrentPage.
''' </summary>
Public Class SitePages
    Inherits API.Pages.Pages
    Private ReadOnly _names As Dictionary(Of Integer, String)

    Public Sub New(page As Page, names As Dictionary(Of Integer, String))
        _names = names
        CurrentPage = New SitePage(page)
    End Sub

    ''' <summary>
    ''' TabId is ignored. An id that is not in the dictionary makes the Dictionary indexer throw
    ''' KeyNotFoundException instead of returning a default name. With {12, "Home"}, GetName(12, 0)
    ''' gives "Home".
    ''' </summary>
    Public Overrides Function GetName(PageId As Integer, TabId As Integer) As String
        Return _names(PageId)
    End Function

    ''' <summary>
    ''' A tab is appended only when it is positive. BuildStandardLink(12) gives "page.aspx?pid=12",
    ''' and BuildStandardLink(12, 2) gives "page.aspx?pid=12&amp;tab=2". A zero or negative TabId
    ''' leaves the tab out.
    ''' </summary>
    Public Overrides Function BuildStandardLink(PageId As Integer, Optional TabId As Integer = 0) As String
        Return "page.aspx?pid=" & PageId & If(TabId > 0, "&tab=" & TabId, "")
    End Function

    ''' <summary>
    ''' Set once, in the constructor, to a SitePage wrapping the same Page.
    ''' </summary>
    Public Overrides ReadOnly Property CurrentPage As API.Pages.NetCommunityPage

    ''' <summary>
    ''' BookMarkCurrentPage is ignored. This works only inside a request, since it goes through
    ''' HttpContext.Current, and the one-argument Redirect also ends the current response.
    ''' </summary>
    Public Overrides Sub NavigateTo(PageLink As String, Optional BookMarkCurrentPage As Boolean = False)
        HttpContext.Current.Response.Redirect(PageLink)
    End Sub
End Class

''' <summary>The page being served; stylesheets go into its head as link tags.</summary>
Public Class SitePage
    Inherits API.Pages.NetCommunityPage
    Private ReadOnly _page As Page

    Public Sub New(page As Page)
        _page = page
    End Sub

    ''' <summary>
    ''' Each call adds another link element, even when the same URL is passed twice. The page needs
    ''' an HtmlHead in its tree, because Header is Nothing otherwise.
    ''' </summary>
    Public Overrides Sub AddStylesheet(StyleheetURL As String)
        Dim link As New HtmlControls.HtmlLink With {.Href = StyleheetURL}
        link.Attributes("rel") = "stylesheet"
        _page.Header.Controls.Add(link)
    End Sub

    ''' <summary>
    ''' Fixed values: whatever page is wrapped, it reports itself as page 1, "Example", with no
    ''' keywords and an empty description.
    ''' </summary>
    Public Overrides ReadOnly Property Name As String = "Example"
    Public Overrides ReadOnly Property Title As String = "Example page"
    Public Overrides ReadOnly Property Id As Integer = 1
    Public Overrides ReadOnly Property Keywords As New List(Of String)
    Public Overrides ReadOnly Property Description As String = ""
End Class

''' <summary>
''' GetPartEditURL is the only member here that returns a value; all the others throw
''' NotSupportedException.
''' </summary>
Public Class SiteNavigation
    Inherits API.Navigation.Navigation

    ''' <summary>The client call that opens the part editor (the button adds "return false;").</summary>
    Public Overrides Function GetPartEditURL(PartId As Integer, PartTypeId As Integer, Optional CallbackFunctionName As String = "", Optional Context As String = "") As String
        ' The callback goes in as a bare identifier, and the context goes in inside single quotes.
        ' GetPartEditURL(5, 3) gives "ApiEditPart(5,3,null,'');". With callback "done" and context
        ' "x" it gives "ApiEditPart(5,3,done,'x');".
        Return String.Format("ApiEditPart({0},{1},{2},'{3}');", PartId, PartTypeId, If(CallbackFunctionName = "", "null", CallbackFunctionName), Context)
    End Function

    Public Overrides Function GetDocumentURL(DocumentId As Integer) As String
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetMenuXmlURL(MenuId As Integer, Optional Refresh As Boolean = False) As String
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetMenuXml(MenuId As Integer, Optional Refresh As Boolean = False) As String
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetPageURL(PageId As Integer, Optional TabId As Integer = 0) As String
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetVanityURL(VanityText As String) As String
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetStyleSheetURL(StyleSheetId As Integer) As String
        Throw New NotSupportedException()
    End Function
End Class

''' <summary>The part host: gives parts the API and their stored content.</summary>
Public Class SiteHost
    Implements ICustomPartHost
    ''' <summary>
    ''' Keeps the API it is given. NetCommunity is never assigned, so it stays Nothing.
    ''' </summary>
    Public Sub New(api As API.NetCommunity)
        Me.API = api
    End Sub
    ''' <summary>
    ''' Each host starts with its own empty SiteContent. Because the property is writable, a caller
    ''' can swap in other content.
    ''' </summary>
    Public Property Content As ICurrentContent = New SiteContent() Implements ICustomPartHost.Content
    Public ReadOnly Property NetCommunity As Interfaces.INetCommunity Implements ICustomPartHost.NetCommunity
    Public ReadOnly Property API As API.NetCommunity Implements ICustomPartHost.API
End Class

''' <summary>A part's stored content, kept as XML through SharedUtilities.</summary>
Public Class SiteContent
    Implements ICurrentContent
    ''' <summary>
    ''' ContentID and ContentGuid are plain storage. ContentString holds the XML that SaveContent
    ''' writes and GetContent reads.
    ''' </summary>
    Public Property ContentID As Integer Implements ICurrentContent.ContentID
    Public Property ContentGuid As Guid Implements ICurrentContent.ContentGuid
    Public Property ContentString As String Implements ICurrentContent.ContentString
    ''' <summary>
    ''' Never assigned, so these read-only members are always 0 or False.
    ''' </summary>
    Public ReadOnly Property PersonalizationContextID As Integer Implements ICurrentContent.PersonalizationContextID
    Public ReadOnly Property PersonalizationContextTypeID As Integer Implements ICurrentContent.PersonalizationContextTypeID
    Public ReadOnly Property PersonalizationOwnerUserID As Integer Implements ICurrentContent.PersonalizationOwnerUserID
    Public ReadOnly Property InDesignMode As Boolean Implements ICurrentContent.InDesignMode
    Public ReadOnly Property InPersonalEditMode As Boolean Implements ICurrentContent.InPersonalEditMode
    Public ReadOnly Property SiteID As Integer Implements ICurrentContent.SiteID

    ''' <summary>
    ''' Reads back only what SaveContent last wrote, or what was put into ContentString; Type must
    ''' match the type that was saved.
    ''' </summary>
    Public Function GetContent(Type As Type) As Object Implements ICurrentContent.GetContent
        Return SharedUtilities.XMLDeserializeObject(ContentString, Type)
    End Function
    Public Sub SaveContent(Content As Object) Implements ICurrentContent.SaveContent
        ContentString = SharedUtilities.XMLSerializeObject(Content)
    End Sub
    ''' <summary>
    ''' Personal content is not kept: reading it always gives Nothing, and SavePersonalContent
    ''' discards its argument.
    ''' </summary>
    Public Function GetPersonalContent(Type As Type) As Object Implements ICurrentContent.GetPersonalContent
        Return Nothing
    End Function
    Public Sub SavePersonalContent(PersonalContent As Object) Implements ICurrentContent.SavePersonalContent
    End Sub
End Class
