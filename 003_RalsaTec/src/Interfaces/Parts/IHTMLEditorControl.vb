' HTML editor contract, hidden from COM by ComVisible(False), covering merge fields, layout and
' email modes, stored HTML, a CSS id, the feature mode, the skin and the Height.
Imports System
Imports System.Web.UI.WebControls

Namespace Interfaces.Parts
<System.Runtime.InteropServices.ComVisible(False)>
Public Interface IHTMLEditorControl

   ''' <summary>
   ''' These are flags; for example, Donation Or UserRegistration is 6.
   ''' </summary>
   Property MergeFields() As EMergeFields
   Property CustomMergeFields() As API.Merge.MergeFields
   ''' <summary>
   ''' Read-only counterpart of the settable CustomMergeFields.
   ''' </summary>
   ReadOnly Property MergeFieldsInContent() As API.Merge.MergeFields

   Property FieldListProvider() As Object()

   Property LayoutMode() As Boolean
   Property EmailMode() As Boolean

   Property StorageHTML() As String

   Property CSSID() As Integer

   ''' <summary>
   ''' An Integer that corresponds to the EHTMLEditorFeatures Enumeration
   ''' </summary>
   Property FeaturesMode() As Integer

   Property SkinVariant() As String

   Property Height() As Unit

   Sub ValidateFields()

   Property SimplePageLinks() As Boolean
End Interface
End Namespace
