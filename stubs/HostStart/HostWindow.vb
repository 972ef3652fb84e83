' Stands in for the host's browser pane: a plain window that shows the plug-in's page as its text
' blocks (each shown element with an id that holds no other one, e.g. the dashboard's panels) and
' passes a click on a block to the page as a click on that element.
Imports mshtml

Public Class HostWindow
    Inherits Form

    Private ReadOnly _doc As HTMLDocument
    Private ReadOnly _page As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}

    ''' <summary>Shows the page, or only the message when there is no page.</summary>
    Public Sub New(doc As HTMLDocument, caption As String)
        _doc = doc
        Text = If(doc Is Nothing, "RE7", caption)
        ClientSize = New Size(640, 480)
        Controls.Add(_page)
        If doc Is Nothing Then
            _page.Controls.Add(New Label With {.Text = caption, .AutoSize = True, .Padding = New Padding(8)})
        Else
            doc.body.style.width = ClientSize.Width & "px"
            doc.body.style.height = ClientSize.Height & "px"
            Render()
        End If
    End Sub

    Private Sub Render()
        _page.Controls.Clear()
        For Each element As IHTMLElement In Blocks(_doc)
            Dim target As IHTMLElement = element
            Dim block As New Label With {.Text = element.innerText, .AutoSize = True, .Padding = New Padding(8), .BorderStyle = BorderStyle.FixedSingle, .Cursor = Cursors.Hand, .Name = element.id}
            AddHandler block.Click, Sub()
                                        target.click()
                                        Render()
                                    End Sub
            _page.Controls.Add(block)
        Next
    End Sub

    ''' <summary>The page's shown elements with an id and text that hold no other such element.</summary>
    Public Shared Function Blocks(doc As HTMLDocument) As List(Of IHTMLElement)
        Dim shown As List(Of IHTMLElement) = doc.all.Where(Function(e) e.id <> "" AndAlso e.innerText <> "" AndAlso IsShown(e)).ToList()
        Return shown.Where(Function(e) Not shown.Any(Function(other) other IsNot e AndAlso IsInside(other, e))).ToList()
    End Function

    Private Shared Function IsShown(element As IHTMLElement) As Boolean
        Do While element IsNot Nothing
            If element.style.display = "none" Then Return False
            element = element.parentElement
        Loop
        Return True
    End Function

    Private Shared Function IsInside(element As IHTMLElement, container As IHTMLElement) As Boolean
        element = element.parentElement
        Do While element IsNot Nothing
            If element Is container Then Return True
            element = element.parentElement
        Loop
        Return False
    End Function
End Class
