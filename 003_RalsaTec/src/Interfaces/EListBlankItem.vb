' First-item choice for a list; eNone, value 0, is the default.
Imports System

Namespace Interfaces
Public Enum EListBlankItem
    eNone = 0
    eBlank = 1
    ePleaseSelect = 2
End Enum
End Namespace
