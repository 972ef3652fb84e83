Namespace API.Users
  ''' <summary>
  ''' Read-only view of one site user in which every member is left to a subclass. The ID properties
  ''' are Integers, so they cannot be Nothing.
  ''' </summary>
  Public MustInherit Class User

#Region " Public Methods "

    ''' <summary>
    ''' Gets the user's NetCommunity username
    ''' </summary>
    Public MustOverride ReadOnly Property Username() As String

    ''' <summary>
    ''' Gets the NetCommunity User ID
    ''' </summary>
    Public MustOverride ReadOnly Property UserID() As Integer

    ''' <summary>
    ''' Gets the user's Raisers Edge ID.
    ''' </summary>
    Public MustOverride ReadOnly Property RaisersEdgeID() As Integer

    ''' <summary>
    ''' Gets the user's Education Edge ID
    ''' </summary>
    Public MustOverride ReadOnly Property EducationEdgeID() As Integer

    ''' <summary>
    ''' Gets a value indicating whether or not the current user is anonymous
    ''' </summary>
    Public MustOverride ReadOnly Property IsAnonymous() As Boolean

    ''' <summary>
    ''' Gets a value indicating whether or not the user is the administrator of the site.
    ''' </summary>
    Public MustOverride ReadOnly Property IsAdmin() As Boolean

    ''' <summary>
    ''' Gets the Raisers Edge ID of the Constituent being viewed
    ''' </summary>
    Public MustOverride ReadOnly Property ConstituentBeingViewedRaisersEdgeID() As Integer

    ''' <summary>
    ''' Deterimines whether a user is in a specific role.
    ''' </summary>
    ''' <param name="RoleName">The name of the role who's membership is to be checked</param>
    Public MustOverride Function IsInRole(ByVal RoleName As String) As Boolean

#End Region ' Public Methods

#Region " Public Read-only Properties "

    ''' <summary>
    ''' Gets the list of BackOffice records
    ''' </summary>
    Public MustOverride ReadOnly Property BackOfficeRecords() As Collections.Generic.List(Of BackOfficeRecord)

    ''' <summary>
    ''' A name that can be displayed on the site
    ''' </summary>
    Public MustOverride ReadOnly Property DisplayName() As String

    ''' <summary>
    '''   Returns the constituent's First Name field mapped from Raisers Edge
    ''' </summary>
    ''' <value>The constituent's First Name field mapped from Raisers Edge</value>
    Public MustOverride ReadOnly Property FirstName() As String

    ''' <summary>
    '''   Returns the constituent's Last Name field mapped from Raisers Edge
    ''' </summary>
    ''' <value>The constituent's Last Name field mapped from Raisers Edge</value>
    Public MustOverride ReadOnly Property LastName() As String

    ''' <summary>
    ''' Gets the user's lookup id
    ''' </summary>
    Public MustOverride ReadOnly Property LookupID() As String

    ''' <summary>
    ''' Obsolete because it returns the back office GUID as a string; BackOfficeGuid returns a typed
    ''' Guid.
    ''' </summary>
    <Obsolete("Please consider using the BackOfficeGuid property as it'll return you an actual Guid and not a string")> _
    Public MustOverride ReadOnly Property InfinityGuid() As String
    ''' <summary>
    ''' Unlike InfinityGuid, this one has no typed Guid counterpart in this class.
    ''' </summary>
    Public MustOverride ReadOnly Property ConstituentBeingViewedInfinityGuid() As String
    Public MustOverride ReadOnly Property BackOfficeGuid() As Guid
    Public MustOverride ReadOnly Property SalesOrder() As RalsaTec.API.Utility.SalesOrder

#End Region ' Public Read-only Properties

  End Class
End Namespace
