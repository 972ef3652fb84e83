' Applies language text; LanguageMetaData is exposed as an untyped Object.
Imports System

Namespace Interfaces.Parts
Public Interface ICustomPartHostHandler
   Sub ApplyLanguage()
   ReadOnly Property LanguageMetaData() As Object
End Interface
End Namespace
