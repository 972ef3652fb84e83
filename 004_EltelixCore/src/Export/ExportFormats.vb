' Numbers the supported export formats, starting at 1 with character-delimited output.
Option Strict On
Option Explicit On 

Namespace Export
    Public Enum ExportFormats
        CharacterDelimited = 1
        XML = 2
        XML_TextWriter = 3
        Excel = 4
    End Enum
End Namespace
