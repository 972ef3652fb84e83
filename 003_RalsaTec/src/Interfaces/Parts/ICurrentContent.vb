' Content of one part instance, both shared and personal. GetContent and GetPersonalContent take
' the target Type and return an Object for the caller to cast, and SaveContent and
' SavePersonalContent store an object. The personalization ids, the mode flags and SiteID are
' read-only; ContentID, ContentGuid and ContentString can be set.
Imports System
Imports System.Data.Common

Namespace Interfaces.Parts
Public Interface ICurrentContent

   Property ContentID() As Integer

   Property ContentGuid() As Guid

   ReadOnly Property PersonalizationContextID() As Integer
   ReadOnly Property PersonalizationContextTypeID() As Integer
   ReadOnly Property PersonalizationOwnerUserID() As Integer

   Property ContentString() As String

   Function GetContent(ByVal Type As System.Type) As Object

   Sub SaveContent(ByVal Content As Object)

   ReadOnly Property InDesignMode() As Boolean
   ReadOnly Property InPersonalEditMode() As Boolean

   Function GetPersonalContent(ByVal Type As Type) As Object

   Sub SavePersonalContent(ByVal PersonalContent As Object)

   ReadOnly Property SiteID() As Integer
End Interface
End Namespace
