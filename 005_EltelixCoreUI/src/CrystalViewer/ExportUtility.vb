#If Not LITE Then
Namespace CrystalViewer

Partial Public Class ExportUtility

    ''' <summary>
    ''' Compiled only without LITE; passes every argument unchanged to ExportWithBBREP, with the
    ''' ODBC source and credentials defaulting to empty strings.
    ''' </summary>
    Public Shared Sub ExportReportToPDF(ByVal sOutputFile As String, ByVal sReportFile As String, Optional ByVal sODBCSource As String = "", Optional ByVal sUserName As String = "", Optional ByVal sPassWord As String = "")
        ExportWithBBREP(sOutputFile, sReportFile, sODBCSource, sUserName, sPassWord)
    End Sub

End Class
End Namespace
#End If
