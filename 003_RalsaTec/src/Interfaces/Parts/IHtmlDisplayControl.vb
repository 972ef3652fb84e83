' Displays stored HTML, with a page design-mode flag and an array of MergeData.
Imports RalsaTec.API.Merge

Namespace Interfaces.Parts
Public Interface IHtmlDisplayControl
   Property StorageHTML() As String
   Property PageDesignMode() As Boolean
   Property MergeData() As MergeData()
End Interface

End Namespace
