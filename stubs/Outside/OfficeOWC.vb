' Stand-in for the Office Web Components spreadsheet (Microsoft.Office.Interop.OWC) and for
' Excel's automation object, which 004's Excel export creates through CreateObject.
' The spreadsheet keeps its cells and exports them as the HTML table that Excel opens.
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.OWC
    Public Enum SheetExportActionEnum
        ssExportActionNone = 0
        ssExportActionOpenInExcel = 1
    End Enum

    Public Enum SheetExportFormat
        ssExportHTML = 0
        ssExportXMLSpreadsheet = 1
    End Enum

    Public Class Spreadsheet
        Public ReadOnly Property ActiveSheet As New Worksheet

        ''' <summary>
        ''' The format argument is ignored, so this stub always writes the sheet as an HTML table,
        ''' whereas OWC writes XML Spreadsheet markup when ssExportXMLSpreadsheet is passed.
        ''' </summary>
        Public Sub Export(fileName As String, action As SheetExportActionEnum, format As SheetExportFormat)
            File.WriteAllText(fileName, ActiveSheet.ToHtml())
            If action = SheetExportActionEnum.ssExportActionOpenInExcel Then Process.Start(fileName)
        End Sub
    End Class

    Public Class Worksheet
        Private ReadOnly _cells As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, Object))

        Public Property Name As String = "Sheet1"

        Public Property Cells(row As Integer, column As Integer) As Object
            Get
                Dim cols As SortedDictionary(Of Integer, Object) = Nothing
                Dim value As Object = Nothing
                If _cells.TryGetValue(row, cols) AndAlso cols.TryGetValue(column, value) Then Return value
                Return Nothing
            End Get
            Set(value As Object)
                If Not _cells.ContainsKey(row) Then _cells(row) = New SortedDictionary(Of Integer, Object)
                _cells(row)(column) = value
            End Set
        End Property

        Friend Function ToHtml() As String
            Dim lastColumn = If(_cells.Count = 0, 0, _cells.Values.Max(Function(c) If(c.Count = 0, 0, c.Keys.Max())))
            Dim html As New Text.StringBuilder("<html><body><table>" & vbCrLf)
            For row = 1 To If(_cells.Count = 0, 0, _cells.Keys.Max())
                html.Append("<tr>")
                For column = 1 To lastColumn
                    html.Append("<td>").Append(WebUtility.HtmlEncode(Convert.ToString(Cells(row, column)))).Append("</td>")
                Next
                html.Append("</tr>" & vbCrLf)
            Next
            Return html.Append("</table></body></html>").ToString()
        End Function
    End Class
End Namespace

Namespace Excel
    ''' <summary>Excel's Application object, made by CreateObject("Excel.Application").</summary>
    <ProgId("Excel.Application")>
    Public Class Application
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property Workbooks As New Workbooks
    End Class

    Public Class Workbooks
        Public Function Open(fileName As String) As Workbook
            If Not File.Exists(fileName) Then Throw New FileNotFoundException(fileName)
            Return New Workbook(fileName)
        End Function
    End Class

    Public Class Workbook
        Public Sub New(fileName As String)
            Me.FullName = fileName
        End Sub

        Public ReadOnly Property FullName As String

        ''' <summary>
        ''' The body is empty, so nothing is closed or saved in this stub, unlike Excel, where Close
        ''' closes the workbook and True for saveChanges saves it first.
        ''' </summary>
        Public Sub Close(Optional saveChanges As Boolean = False)
        End Sub
    End Class
End Namespace
