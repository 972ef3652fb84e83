' Address CSS slots numbered by position, from CaptionCell 0 to TextArea 7.
Imports System

Namespace Interfaces.Parts
Public Enum AddressCSS
    CaptionCell
    ControlCell
    RequiredField
    Textbox
    TextboxWide
    TextboxNarrow
    DDList
    TextArea
End Enum
End Namespace
