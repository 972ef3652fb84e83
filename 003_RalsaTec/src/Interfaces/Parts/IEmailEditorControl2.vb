Imports System

Namespace Interfaces.Parts
''' <summary>
''' This does not inherit IEmailEditorControl, so callers must test for it separately before using
''' it.
''' </summary>
Public Interface IEmailEditorControl2

   Property HideNameField() As Boolean

   Property HideMoreOptions() As Boolean
   ''' <summary>
   ''' An Integer that corresponds to the EHTMLEditorFeatures Enumeration
   ''' </summary>
   Property FeaturesMode() As Integer
   Property SimplePageLinks() As Boolean

   Sub ResetTemplateEditor(ByVal RebindFormControls As Boolean)
End Interface
End Namespace
