#If Not LITE Then
Namespace CrystalViewer

Partial Public Class ExportUtility

    ' Opens the report in bbrep85, signs it on to its ODBC source when one is named, and writes it to sOutputFile as PDF.
    Private Shared Sub ExportWithBBREP(ByVal sOutputFile As String, ByVal sReportFile As String, ByVal sODBCSource As String, ByVal sUserName As String, ByVal sPassWord As String)
        Dim oReport As New bbrep85_bi.CReport
        Try
            oReport.fileName = sReportFile
            If Len(sODBCSource) > 0 Then oReport.LogOn(sODBCSource, sUserName, sPassWord)
            oReport.ExportToPDF(sOutputFile)
        Finally
            oReport.CloseDown()
        End Try
    End Sub

End Class
End Namespace
#End If
