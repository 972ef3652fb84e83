Imports System.Collections.Generic
Imports Eltelix.NetCommunity.WebService.Interfaces

Namespace API.RSS
    Public Class PostRssStoryArgs
        Public FeedId As Integer
        Public StoryId As Integer
        Public Title As String
        Public Body As String
        Public LinkUrl As String
        Public LinkedSitePageId As Integer
        Public Categories As String
        ''' <summary>
        ''' A DateTime field, so it stays DateTime.MinValue if left unset.
        ''' </summary>
        Public PublicationDate As DateTime
        Public Approved As ApprovalState
    End Class



    ''' <summary>
    ''' FeedId values from GetAllFeeds are the ones PostStory and GetFeedUrl take. PostStory
    ''' documents returning the StoryId when it succeeds.
    ''' </summary>
    Public MustInherit Class RSS

        ''' <summary>
        ''' Gets all RSS feeds on a CMS site
        ''' </summary>
        ''' <returns>Generic List of RssInfo</returns>
        Public MustOverride Function GetAllFeeds() As List(Of RssInfo)

        ''' <summary>
        ''' Posts a new story to the RSS feed.
        ''' </summary>
        ''' <returns>Integer (StoryId if successful)</returns>
        Public MustOverride Function PostStory(ByVal args As PostRssStoryArgs) As Integer

        ''' <summary>
        ''' Returns the URL to the RSS feed XML.
        ''' </summary>
        ''' <returns>String: Feed URL</returns>
        Public MustOverride Function GetFeedUrl(ByVal FeedId As Integer) As String

    End Class

    Public Class RssInfo
        Public FeedId As Integer
        Public WeblogPartId As Integer
        Public WeblogPartTitle As String
        Public Title As String
        Public LinkUrl As String
        Public Description As String
        Public EditorsEmail As String
        Public ImageId As Integer
        Public ImageLinkUrl As String
        Public Moderated As Boolean
    End Class

End Namespace
