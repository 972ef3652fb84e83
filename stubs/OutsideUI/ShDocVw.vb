' Stand-in for the Internet Explorer browser control (AxMicrosoft.PIA.IE.ShDocVw.AxWebBrowser,
' its DWebBrowserEvents2 event classes, Microsoft.PIA.IE.ShDocVw's constants) and for the
' WBCustomizer COM object that 005's BBBrowser and WebBrowserWrapper use. AxWebBrowser is a
' managed control: Navigate2 loads the page (http or file), parses it into mshtml's
' HTMLDocument, raises the browser's events and shows the page's text.
Imports System.Net
Imports System.Text.RegularExpressions

Namespace Microsoft.PIA.IE.ShDocVw
    Public Enum CommandStateChangeConstants
        CSC_UPDATECOMMANDS = -1
        CSC_NAVIGATEFORWARD = 1
        CSC_NAVIGATEBACK = 2
    End Enum
End Namespace

Namespace AxMicrosoft.PIA.IE.ShDocVw
    Public Class DWebBrowserEvents2_StatusTextChangeEvent
        Public text As String
        Public Sub New(ByVal text As String)
            Me.text = text
        End Sub
    End Class
    Public Class DWebBrowserEvents2_TitleChangeEvent
        Public text As String
        Public Sub New(ByVal text As String)
            Me.text = text
        End Sub
    End Class
    Public Class DWebBrowserEvents2_ProgressChangeEvent
        Public progress As Integer
        Public progressMax As Integer
        Public Sub New(ByVal progress As Integer, ByVal progressMax As Integer)
            Me.progress = progress : Me.progressMax = progressMax
        End Sub
    End Class
    Public Class DWebBrowserEvents2_CommandStateChangeEvent
        Public command As Integer
        Public enable As Boolean
        Public Sub New(ByVal command As Integer, ByVal enable As Boolean)
            Me.command = command : Me.enable = enable
        End Sub
    End Class
    Public Class DWebBrowserEvents2_NavigateComplete2Event
        Public pDisp As Object
        Public uRL As Object
        Public Sub New(ByVal pDisp As Object, ByVal uRL As Object)
            Me.pDisp = pDisp : Me.uRL = uRL
        End Sub
    End Class
    Public Class DWebBrowserEvents2_DocumentCompleteEvent
        Public pDisp As Object
        Public uRL As Object
        Public Sub New(ByVal pDisp As Object, ByVal uRL As Object)
            Me.pDisp = pDisp : Me.uRL = uRL
        End Sub
    End Class

    Public Class AxWebBrowser
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize
        Private mPages As Integer

        Public Event StatusTextChange(ByVal sender As Object, ByVal e As DWebBrowserEvents2_StatusTextChangeEvent)
        Public Event ProgressChange(ByVal sender As Object, ByVal e As DWebBrowserEvents2_ProgressChangeEvent)
        Public Event TitleChange(ByVal sender As Object, ByVal e As DWebBrowserEvents2_TitleChangeEvent)
        Public Event CommandStateChange(ByVal sender As Object, ByVal e As DWebBrowserEvents2_CommandStateChangeEvent)
        Public Event NavigateComplete2(ByVal sender As Object, ByVal e As DWebBrowserEvents2_NavigateComplete2Event)
        Public Event DocumentComplete(ByVal sender As Object, ByVal e As DWebBrowserEvents2_DocumentCompleteEvent)
        Public Event DownloadBegin As EventHandler
        Public Event DownloadComplete As EventHandler

        ''' <summary>The ActiveX state from the form's resources; the managed control keeps none.</summary>
        Public Property OcxState As System.Windows.Forms.AxHost.State
        Public ReadOnly Property StatusText As String = ""
        Public ReadOnly Property Document As mshtml.HTMLDocument

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        ''' <summary>
        ''' This gives the control itself, whereas AxHost's GetOcx gives the hosted ActiveX object.
        ''' </summary>
        Public Function GetOcx() As Object
            Return Me
        End Function

        ''' <summary>
        ''' The load here is synchronous, so every event below is raised before Navigate2 returns,
        ''' whereas Internet Explorer navigates asynchronously and raises these events later on its
        ''' message loop.
        ''' </summary>
        Public Sub Navigate2(ByVal URL As Object)
            Dim html As String
            RaiseEvent DownloadBegin(Me, EventArgs.Empty)
            Try
                Using client As New WebClient
                    html = client.DownloadString(CStr(URL))
                End Using
                _StatusText = "Done"
            Catch ex As WebException
                html = "<html><body>" & WebUtility.HtmlEncode(ex.Message) & "</body></html>"
                _StatusText = ex.Message
            End Try
            _Document = New mshtml.HTMLDocument
            _Document.write(html)
            mPages += 1
            ' Back becomes enabled once a second page has loaded and is never disabled again, and
            ' CSC_NAVIGATEFORWARD is never raised, whereas Internet Explorer raises both from its
            ' travel history.
            RaiseEvent CommandStateChange(Me, New DWebBrowserEvents2_CommandStateChangeEvent(Microsoft.PIA.IE.ShDocVw.CommandStateChangeConstants.CSC_NAVIGATEBACK, mPages > 1))
            RaiseEvent NavigateComplete2(Me, New DWebBrowserEvents2_NavigateComplete2Event(Me, URL))
            RaiseEvent ProgressChange(Me, New DWebBrowserEvents2_ProgressChangeEvent(100, 100))
            RaiseEvent StatusTextChange(Me, New DWebBrowserEvents2_StatusTextChangeEvent(StatusText))
            RaiseEvent TitleChange(Me, New DWebBrowserEvents2_TitleChangeEvent(WebUtility.HtmlDecode(Regex.Match(html, "<title>(.*?)</title>", RegexOptions.IgnoreCase Or RegexOptions.Singleline).Groups(1).Value)))
            RaiseEvent DocumentComplete(Me, New DWebBrowserEvents2_DocumentCompleteEvent(Me, URL))
            RaiseEvent DownloadComplete(Me, EventArgs.Empty)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            If Document IsNot Nothing AndAlso Document.body IsNot Nothing Then
                e.Graphics.DrawString(Document.body.innerText, Font, System.Drawing.SystemBrushes.WindowText, ClientRectangle)
            End If
        End Sub
    End Class
End Namespace

Namespace Interop.WBCustomizer
    ''' <summary>Holds the browser's context-menu and accelerator switches.</summary>
    Public Class WBCustomizerClass
        Public Property WebBrowser As Object
        Public Property EnableContextMenus As Boolean = True
        Public Property EnableAllAccelerators As Boolean = True
        Public ReadOnly Property DisabledAccelerators As New List(Of Integer)

        Public Sub EnableAccelerator(ByVal KeyCode As Short, ByVal Shift As Short, ByVal Enable As Boolean)
            Dim key As Integer = KeyCode Or (CInt(Shift) << 16)
            If Enable Then DisabledAccelerators.Remove(key) Else If Not DisabledAccelerators.Contains(key) Then DisabledAccelerators.Add(key)
        End Sub
    End Class
End Namespace
