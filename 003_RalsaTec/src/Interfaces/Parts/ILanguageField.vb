' One translatable field: its GUID, name, default text, category, bound Control, and whether blank
' text may be stored.
Imports System
Imports System.Web.UI

Namespace Interfaces.Parts
Public Interface ILanguageField

   Property GUID() As String

   Property Name() As String
   Property DefaultText() As String
   Property Category() As String

   Property Ctrl() As Control

   Property CanStoreBlank() As Boolean

End Interface
End Namespace
