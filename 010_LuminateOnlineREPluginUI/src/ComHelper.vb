''' <summary>
''' Maps each ProgId value to a COM prog-id string, with any other value giving an empty string, and
''' asks the session context, cast to IBBCOMRoomate, to create that object in the caller's
''' apartment, casting the result to T. ReleaseComObject passes a non-Nothing object to
''' Marshal.ReleaseComObject and returns the remaining reference count, or -1 for Nothing.
''' </summary>
Friend Class ComHelper

  Private Sub New()

  End Sub

  Public Enum ProgId
    CQueryServer
    CSqlStmt
  End Enum

  Public Shared Function CreateInSameApartment(Of T)(
    ByVal sessionContext As Eltelix.PIA.RE7.BBInterfaces.IBBSessionContext,
    ByVal progId As ProgId) As T
    Return CType(DirectCast(sessionContext, Eltelix.PIA.RE7.BBInterfaces.IBBCOMRoomate).CreateObjectInSameApartment(ComHelper.GetProgId(progId)), T)

  End Function

  Public Shared Function ReleaseComObject(ByVal obj As Object) As Integer
    If obj IsNot Nothing Then
      Return Runtime.InteropServices.Marshal.ReleaseComObject(obj)
    End If
    Return -1
  End Function

  Private Shared Function GetProgId(ByVal progId As ComHelper.ProgId) As String
    Select Case progId
      Case ComHelper.ProgId.CQueryServer
        Return "requex7.cqueryserver"
      Case ComHelper.ProgId.CSqlStmt
        Return "requex7.csqlstmt"
      Case Else
        Return String.Empty
    End Select
  End Function

End Class
