' Field data types; NotSpecified is 0, and Date and Boolean are bracketed because they are VB
' keywords.
Imports System

Namespace Interfaces
Public Enum EFieldDataTypes
    NotSpecified = 0
    Text = 1
    Number = 2
    [Date] = 3
    Currency = 4
    [Boolean] = 5
    CodeTable = 6
    ConstitID = 7
    FuzzyDate = 8
End Enum
End Namespace
