Imports System

Namespace Interfaces
''' <summary>
''' Back-office products
''' </summary>
Public Enum ESystems

    ''' <summary>
    ''' .Net Solutions
    ''' </summary>
    eCRM = 0

    ''' <summary>
    ''' Education Edge
    ''' </summary>
    eEE = 1
End Enum
End Namespace
