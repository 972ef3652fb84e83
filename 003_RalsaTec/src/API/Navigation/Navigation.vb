Imports Eltelix.NetCommunity.WebService.Interfaces

Namespace API.Navigation

    Public MustInherit Class Navigation

        ''' <summary>
        ''' Same signature as Documents.GetDocumentURL.
        ''' </summary>
        Public MustOverride Function GetDocumentURL(ByVal DocumentId As Integer) As String

        ''' <summary>
        ''' Gets a URL to an XML file containing the menu structure for a given menu ID.
        ''' </summary>
        ''' <param name="MenuId">Id of the menu. This is the same Id that's specified for menu parts in the administration site.</param>
        ''' <param name="Refresh">Force the XML to be updated and cached with the latest version of the menu.</param>
        ''' <returns>URL to the menu XML</returns>
        ''' <remarks>See the eltelix-navigation.js file on the Eltelix CMS site for a ready-made function to </remarks>
        Public MustOverride Function GetMenuXmlURL(ByVal MenuId As Integer, Optional ByVal Refresh As Boolean = False) As String

        ''' <summary>
        ''' Returns the menu XML itself, where GetMenuXmlURL returns a URL to it. Refresh has the
        ''' same meaning in both.
        ''' </summary>
        Public MustOverride Function GetMenuXml(ByVal MenuId As Integer, Optional ByVal Refresh As Boolean = False) As String

        ''' <summary>
        ''' Builds a custom URL to the specified page ID for the page's default tab
        ''' </summary>
        ''' <param name="PageId">Id of the page.</param>
        ''' <param name="TabId">Optional. Id of the tab.</param>
        ''' <returns>String: a custom friendly URL to the page.</returns>
        Public MustOverride Function GetPageURL(ByVal PageId As Integer, Optional ByVal TabId As Integer = 0) As String

        Public MustOverride Function GetVanityURL(ByVal VanityText As String) As String
        ''' <summary>
        ''' CallbackFunctionName and Context default to empty strings, not Nothing.
        ''' </summary>
        Public MustOverride Function GetPartEditURL(ByVal PartId As Integer, ByVal PartTypeId As Integer, Optional ByVal CallbackFunctionName As String = "", Optional ByVal Context As String = "") As String

        Public MustOverride Function GetStyleSheetURL(ByVal StyleSheetId As Integer) As String

    End Class

End Namespace
