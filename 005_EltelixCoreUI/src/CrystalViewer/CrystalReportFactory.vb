Imports Eltelix.PIA.Components

#If Not LITE Then
Namespace CrystalViewer
Public Class CrystalReportFactory

#Region " Private Structures/Declarations "
    'Declarations to kill the report window if the process terminates it abnormally (inc. UAE) 
    Private Const WM_CLOSE As Integer = &H10

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" _
    (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

#End Region

    Private Shared ReadOnly Property ReportCollection() As Hashtable
        Get
            If gbReports Is Nothing Then
                gbReports = New Hashtable
            End If
            Return gbReports
        End Get
    End Property

    Public Enum CrystalReportErrors
        CrystalReportError_ErrorInReport = 524
        CrystalReportError_DataBaseDLL = 534
    End Enum

    Private Structure tyReportInfo
        Public ReportObject As bbrep85_bi.CReport
        Public hWnd As IntPtr 'hWnd of closest parent
        Public FileName As String
        Public IsTemporaryFile As Boolean
        Public Sub New(ByVal ReportObject As bbrep85_bi.CReport, ByVal IsTempFile As Boolean)
            Me.ReportObject = ReportObject
            If ReportObject Is Nothing = False Then
                Me.hWnd = New System.IntPtr(ReportObject.Window.hWnd(True))
                Me.FileName = ReportObject.fileName
                Me.IsTemporaryFile = IsTempFile
            End If
        End Sub
    End Structure

#Region "private class variables"
    ' Crystal Declares
    Private Shared gbReports As Hashtable
#End Region

#Region "public methods"
    Public Shared Sub DestroyPreviewWindow(ByVal hWndPreview As IntPtr)
        If hWndPreview.Equals(IntPtr.Zero) = False AndAlso ReportCollection.ContainsKey(hWndPreview) Then
            'Grab it from the collection based on the preview window hwnd
            Dim rep As tyReportInfo = CType(ReportCollection(hWndPreview), tyReportInfo)

            'Remove it from the collection
            ReportCollection.Remove(hWndPreview)

            'Clean it up
            cleanUpRepItem(rep)
        End If
    End Sub
    Private Shared Sub cleanUpRepItem(ByVal repInfo As tyReportInfo)
        'Cleanup the report object
        Try
            If repInfo.ReportObject Is Nothing = False Then
                If repInfo.hWnd.Equals(IntPtr.Zero) = True Then
                    repInfo.hWnd = New System.IntPtr(repInfo.ReportObject.Window.hWnd(True))
                End If
                repInfo.ReportObject.Window.CloseMe()
                repInfo.ReportObject.CloseDown()
                repInfo.ReportObject = Nothing
            End If
        Catch
        End Try

        'Cleanup the temp file if necessary
        Try
            If repInfo.IsTemporaryFile Then
                If Len(repInfo.FileName) > 0 Then
                    Kill(repInfo.FileName)
                End If
            End If
        Catch
        End Try

        'NOTE: We really shouldn't kill the whole window
        'We just destroyed the oCReport.Window object but
        'that does not affect the other parent windows.
        'they still need to be 'in control' of their 'reports'
        'otherwise the entire project will be crippled for the
        'lifetime of its project execution
        'So print should destroy this window when ever it
        'sets the ReportViewer property to nothing
        'and the CustomizeOK function should do it too
        If repInfo.hWnd.Equals(IntPtr.Zero) = False Then
            Try
                Dim ret As Integer = SendMessage(repInfo.hWnd, WM_CLOSE, IntPtr.Zero, IntPtr.Zero)
            Catch ex As Exception

            End Try
        End If
    End Sub
    Public Shared Sub CleanUpCrystal()
        If ReportCollection.Count > 0 Then
            Dim entries(ReportCollection.Count - 1) As DictionaryEntry
            Dim entry As DictionaryEntry
            ReportCollection.CopyTo(entries, 0)
            ReportCollection.Clear()
            For Each entry In entries
                cleanUpRepItem(CType(entry.Value, tyReportInfo))
            Next
        End If
    End Sub
#End Region

End Class
End Namespace
#End If
