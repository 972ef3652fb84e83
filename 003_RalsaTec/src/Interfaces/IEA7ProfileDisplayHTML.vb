' Builds an EA7 profile display from stored HTML, a page, a record id and a design flag, and
' returns it as an Object.
Imports System
Imports System.Web.UI

Namespace Interfaces
   Public Interface IEA7ProfileDisplayHTML
      Function GetHTMLControl(sStorageHTML As String, oPage As Page, iEA7RecordsID As Integer, _
                              bDesignDisplay As Boolean) As Object

   End Interface
End Namespace
