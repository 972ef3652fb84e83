' Stand-in for bbrep85 (bbrep85_bi, the report-engine COM component behind 005's Crystal
' viewer and PDF export). CReport opens a report file and exports it as a one-page PDF that
' lists the report file's text lines; there is no preview window here (hWnd is 0).
Imports System.IO
Imports System.Text

Namespace bbrep85_bi
    Public Class ReportWindow
        Public Function hWnd(ByVal Closest As Boolean) As Integer
            Return 0
        End Function
        Public Sub CloseMe()
        End Sub
    End Class

    Public Class CReport
        Public Property fileName As String
        Public ReadOnly Property Window As New ReportWindow
        Public Property ODBCSource As String
        Public Property UserName As String
        Public Property Password As String

        Public Sub LogOn(ByVal sODBCSource As String, ByVal sUserName As String, ByVal sPassWord As String)
            ODBCSource = sODBCSource : UserName = sUserName : Password = sPassWord
        End Sub

        Public Sub ExportToPDF(ByVal sOutputFile As String)
            Dim text As New StringBuilder("BT /F1 10 Tf 40 800 Td 12 TL")
            For Each line In File.ReadAllLines(fileName)
                text.Append(" (" & line.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") '")
            Next
            text.Append(" ET")
            Dim objs() As String = {"<< /Type /Catalog /Pages 2 0 R >>", "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 5 0 R >> >> /Contents 4 0 R >>",
                "<< /Length " & text.Length & " >>" & vbLf & "stream" & vbLf & text.ToString() & vbLf & "endstream",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Courier >>"}
            Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
            Dim offsets As New List(Of Integer)
            For i = 0 To objs.Length - 1
                offsets.Add(pdf.Length)
                pdf.Append((i + 1) & " 0 obj" & vbLf & objs(i) & vbLf & "endobj" & vbLf)
            Next
            Dim xref As Integer = pdf.Length
            pdf.Append("xref" & vbLf & "0 " & (objs.Length + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each o In offsets
                pdf.Append(o.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            pdf.Append("trailer << /Size " & (objs.Length + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF")
            File.WriteAllText(sOutputFile, pdf.ToString(), Encoding.GetEncoding(28591))
        End Sub

        Public Sub CloseDown()
        End Sub
    End Class
End Namespace
