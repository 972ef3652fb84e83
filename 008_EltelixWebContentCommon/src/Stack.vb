Imports System.Diagnostics
Imports System.Reflection

Public Class Stack
  ' ***************************************************************************
  ' ************************ Stack Information Functions **********************
  ' ***************************************************************************

  ' Get Name of Method/Function at Requested Frame of Stack
  '   0 = Get Method at this frame.  (this function doesn't matter...not called)
  '   1 = Get Method that called this function. (the function created the error)
  '   2 = (Who called function that created error)
  '   ... etc
  Private Shared Function GetName(ByVal iFrame As Integer) As String
    Dim sName As String = String.Empty
    Dim oStackTrace As StackTrace
    oStackTrace = New StackTrace 'Standard Stack Trace Constructor

    Dim oStackFrame As StackFrame = oStackTrace.GetFrame(iFrame) 'Get Frame of Interest
    Dim oMethod As MethodBase = oStackFrame.GetMethod 'Get Method at that Frame
    sName = oMethod.ReflectedType.Name & "." & oMethod.Name 'Name = Class.Method_or_Function
    oMethod = Nothing
    Return sName
  End Function

  ' Get Name of this Method/Function
  Public Shared Function GetMyName() As String
    Return GetName(2)
  End Function

  ' Get Name of Method/Function that Called this Function
  Public Shared Function GetMyCallerName() As String
    Return GetName(3)
  End Function

  ' Get Stack Trace into a single String e.g. "Method->CalledBy->CalledByMethodAbove...."
  Public Shared Function GetStackNames() As String
    Dim iLoop As Integer
    Dim oStackTrace As StackTrace
    Dim oStackFrame As StackFrame
    Dim oMethod As MethodBase
    Dim sMethod As String = String.Empty

    oStackTrace = New StackTrace 'Standard Stack Trace Constructor
    For iLoop = 0 To oStackTrace.GetFrames.Count - 1
      oStackFrame = oStackTrace.GetFrame(iLoop)
      Select Case iLoop
        Case 0 'Name of this Function (doesn't matter...not called)
        Case 1 'Name of Method/Function that called this function (Created error)
          oMethod = oStackFrame.GetMethod()
          sMethod = oMethod.ReflectedType.Name & "." & oMethod.Name
          oMethod = Nothing
        Case Else ' all other methods/functions on stack that will eventually lead to this function.
          oMethod = oStackFrame.GetMethod
          sMethod = oMethod.ReflectedType.Name & "." & oMethod.Name & "->" & sMethod
          oMethod = Nothing
      End Select
    Next iLoop
    Return sMethod
  End Function
End Class
