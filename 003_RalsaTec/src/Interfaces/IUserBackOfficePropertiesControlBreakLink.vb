Imports System.Web.UI

Namespace Interfaces
Public Interface IUserBackOfficePropertiesControlBreakLink
    ''' <summary>
    ''' this event is thrown if the breaking of the link between this user's record and a membership site causes a block record to be created.
    ''' </summary>
    Event BreakLink As UserBackOfficePropertiesControlBreakLink

End Interface

''' <summary>
''' Handlers receive only the back-office system as an Integer, with no user or record id.
''' </summary>
Public Delegate Sub UserBackOfficePropertiesControlBreakLink(ByVal backofficeSystem As Integer)
End Namespace
