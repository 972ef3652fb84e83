' Supplies EA7 field list output as an untyped Object array.
Imports System

Namespace Interfaces
Public Interface IEA7FieldListProvider
   Function GetResponseOutput() As Object()
End Interface
End Namespace
