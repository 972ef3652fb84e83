Imports System.Web
Imports System.Web.UI

''' <summary>
''' access to specific values for some data elements.
''' This interface is used to make data tables code safe for use within the communityEngine.
''' </summary>
Namespace Interfaces

''' <summary>
''' Every member is Obsolete, so each use raises a compiler warning that names its replacement.
''' </summary>
Public Interface INetCommunityPage

    <Obsolete("Suggested alternative is the API.Pages.GetName method")>
    Function GetName(ByVal PageId As Integer, ByVal TabId As Integer) As String

    ''' <summary>
    ''' TabId defaults to 0 when it is omitted.
    ''' </summary>
    <Obsolete("Suggested alternative is the API.Pages.BuildStandardLink method")>
    Function BuildStandardLink(ByVal PageId As Integer, Optional ByVal TabId As Integer = 0) As String


    <Obsolete("Suggested alternatives are the script methods of System.Web.UI.ScriptManager")>
    Sub AddClientScript(ByVal ParentControl As Control)

End Interface
End Namespace
