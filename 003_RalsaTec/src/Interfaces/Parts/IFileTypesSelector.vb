' Selected file types held in a Dictionary, so each String key appears only once.
Imports System
Imports System.Collections.Generic

Namespace Interfaces.Parts
Public Interface IFileTypesSelector
   Property SelectedTypes() As Dictionary(Of String, String)

End Interface
End Namespace
