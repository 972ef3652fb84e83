Imports System.Web.UI
Imports RalsaTec.Interfaces.Backoffice
Namespace Interfaces
Public Interface IUserBackOfficePropertiesControl
    ''' <summary>
    ''' Id of the selected backoffice system
    ''' </summary>
    Property BackofficeID() As Integer

    ''' <summary>
    ''' access to the NetCommunity.
    ''' </summary>
    Property NetCommunity() As INetCommunity

    Property CurrentUser() As ICurrentUser

    ''' <summary>
    ''' The user being edited is supplied separately from CurrentUser.
    ''' </summary>
    Property SelectedUser() As INetCommunityUser


End Interface
End Namespace
