' Email editor contract: template, name, subject, HTML and merge-field settings, plus Reset,
' ValidateFields, which returns a String, and Save, which returns an Integer.
Imports System
Imports System.Web.UI

Namespace Interfaces.Parts
Public Interface IEmailEditorControl

   Property TemplateID() As Integer
   Property DisplayOptions() As Boolean
   Property FieldListProviders() As Object()
   ''' <summary>
   ''' These are flags; for example, Profile Or UserRegistration gives 5.
   ''' </summary>
   Property MergeFields() As EMergeFields

   Property EmailTypeID() As Eltelix.Web.Content.Common.Enumerations.EmailType

   Sub Reset()
   Function ValidateFields() As String
   Function Save() As Integer

   Property CustomMergeFields() As API.Merge.MergeFields

   Property StorageHTML() As String

   Property EmailName() As String
   Property EmailSubject() As String

   Property FAFMode() As Boolean
   Property FAFRecipientListClientID() As String
   Property FAFRecipientTestListClientID() As String

End Interface
End Namespace
