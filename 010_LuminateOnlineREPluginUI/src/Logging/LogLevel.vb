' Logging levels as integers, from Core at zero up to Debug at three.
Namespace Logging
Public Enum LogLevel As Integer
    Core
    Warning
    Verbose
    Debug
End Enum
End Namespace
