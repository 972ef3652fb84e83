' Editor feature modes 0 to 7; the FeaturesMode properties store them as Integer.
Imports System

Namespace Interfaces.Parts
Public Enum EHTMLEditorFeatures
   Full = 0
   Simple = 1
   User = 2
   PADSS = 3
   FAFSMALL = 4
   FAFMEDIUM = 5
   FAFLARGE = 6
   FAFMERGEONLY = 7
End Enum
End Namespace
