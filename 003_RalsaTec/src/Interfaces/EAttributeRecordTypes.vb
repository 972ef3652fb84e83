' Attribute record ids; these are not flags, since Participant 6 equals Gift 2 Or Education 4.
Imports System

Namespace Interfaces
Public Enum EAttributeRecordTypes
    Constituent = 1
    Gift = 2
    Education = 4
    Participant = 6
    Fund = 10
    Job = 13
End Enum
End Namespace
