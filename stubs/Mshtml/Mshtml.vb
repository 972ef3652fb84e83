' Stands in for mshtml (the browser's HTML document object model that the host hands to the
' plug-in): a small DOM over HtmlAgilityPack with the members the code calls, including the
' click event that bubbles from the clicked element to its parents and the document.
Imports System.Text
Imports HtmlAgilityPack

Namespace mshtml

    ''' <summary>
    ''' This is a Sub here, so an onclick handler cannot return False to cancel the click. In mshtml
    ''' these onclick delegates are functions that return a Boolean.
    ''' </summary>
    Public Delegate Sub HTMLDocumentEvents_onclickEventHandler()
    Public Delegate Sub HTMLTextContainerEvents_onclickEventHandler()

    Public Interface IHTMLElement
        Property id As String
        Property className As String
        Property innerHTML As String
        Property innerText As String
        ReadOnly Property outerHTML As String
        ReadOnly Property style As HTMLStyle
        ReadOnly Property parentElement As IHTMLElement
        ReadOnly Property offsetWidth As Integer
        ReadOnly Property offsetHeight As Integer
        Property onmouseover As Object
        Property onmousedown As Object
        Property onmouseup As Object
        Property onmouseout As Object
        Function getAttribute(strAttributeName As String, Optional lFlags As Integer = 0) As Object
        Sub setAttribute(strAttributeName As String, AttributeValue As Object, Optional lFlags As Integer = 1)
        ''' <summary>Fires the click event on this element and bubbles it to its parents and the document.</summary>
        Sub click()
    End Interface

    Public Interface DispHTMLDivElement
        Inherits IHTMLElement
    End Interface

    Public Interface HTMLDivElement
        Inherits DispHTMLDivElement
        Event onclick As HTMLTextContainerEvents_onclickEventHandler
        Function appendChild(newChild As IHTMLElement) As IHTMLElement
    End Interface

    Public Interface HTMLBody
        Inherits IHTMLElement
        Property scrollTop As Integer
        Property scrollLeft As Integer
    End Interface

    Public Interface IHTMLEventObj
        ReadOnly Property srcElement As IHTMLElement
    End Interface

    Public Interface IHTMLWindow2
        ReadOnly Property [event] As IHTMLEventObj
    End Interface

    ''' <summary>The document: parsed from the page the host loads (write), one wrapper per node.</summary>
    Public Class HTMLDocument
        Implements IHTMLWindow2

        Public Event onclick As HTMLDocumentEvents_onclickEventHandler

        Friend ReadOnly Html As New HtmlAgilityPack.HtmlDocument()
        Private ReadOnly _elements As New Dictionary(Of HtmlNode, HTMLElementNode)
        Private _event As IHTMLEventObj

        Public Sub write(ParamArray psarray() As Object)
            Html.LoadHtml(String.Concat(psarray))
            _elements.Clear()
        End Sub

        Public Function getElementById(elementId As String) As IHTMLElement
            Dim node As HtmlNode = Html.DocumentNode.Descendants().FirstOrDefault(Function(n) n.NodeType = HtmlNodeType.Element AndAlso n.GetAttributeValue("id", "") = elementId)
            Return If(node Is Nothing, Nothing, Wrap(node))
        End Function

        Public Function createElement(eTag As String) As IHTMLElement
            Return Wrap(Html.CreateElement(eTag))
        End Function

        Public ReadOnly Property body As IHTMLElement
            Get
                Dim node As HtmlNode = Html.DocumentNode.SelectSingleNode("//body")
                Return If(node Is Nothing, Nothing, Wrap(node))
            End Get
        End Property

        ''' <summary>Every element of the page in document order.</summary>
        Public ReadOnly Property all As List(Of IHTMLElement)
            Get
                ' Each read builds a new List snapshot, so later changes to the page don't show in
                ' it. In mshtml, document.all is a live collection.
                Return Html.DocumentNode.Descendants().Where(Function(n) n.NodeType = HtmlNodeType.Element).Select(Function(n) CType(Wrap(n), IHTMLElement)).ToList()
            End Get
        End Property

        Public ReadOnly Property parentWindow As IHTMLWindow2
            Get
                ' The document itself stands in for the window and offers only event. mshtml
                ' returns a separate window object here.
                Return Me
            End Get
        End Property

        Private ReadOnly Property [event] As IHTMLEventObj Implements IHTMLWindow2.[event]
            Get
                Return _event
            End Get
        End Property

        Friend Function Wrap(node As HtmlNode) As HTMLElementNode
            Dim element As HTMLElementNode = Nothing
            If Not _elements.TryGetValue(node, element) Then
                element = New HTMLElementNode(Me, node)
                _elements(node) = element
            End If
            Return element
        End Function

        Friend Sub FireClick(source As HTMLElementNode)
            _event = New EventObj(source)
            Try
                Dim node As HtmlNode = source.Node
                ' Bubbling here always reaches every ancestor and then the document. The event
                ' object has no cancelBubble or returnValue to stop or cancel it, unlike mshtml's.
                Do While node IsNot Nothing AndAlso node.NodeType = HtmlNodeType.Element
                    Dim element As HTMLElementNode = Nothing
                    If _elements.TryGetValue(node, element) Then element.RaiseClick()
                    node = node.ParentNode
                Loop
                RaiseEvent onclick()
            Finally
                _event = Nothing
            End Try
        End Sub

        Private Class EventObj
            Implements IHTMLEventObj
            Private ReadOnly _source As IHTMLElement
            Public Sub New(source As IHTMLElement)
                _source = source
            End Sub
            Public ReadOnly Property srcElement As IHTMLElement Implements IHTMLEventObj.srcElement
                Get
                    Return _source
                End Get
            End Property
        End Class
    End Class

    ''' <summary>An element of the document (div, body and the rest share this one class).</summary>
    Public Class HTMLElementNode
        Implements HTMLDivElement, HTMLBody

        Public Event onclick As HTMLTextContainerEvents_onclickEventHandler Implements HTMLDivElement.onclick

        Private ReadOnly _doc As HTMLDocument
        Friend ReadOnly Node As HtmlNode

        Friend Sub New(doc As HTMLDocument, node As HtmlNode)
            _doc = doc
            Me.Node = node
        End Sub

        Friend Sub RaiseClick()
            RaiseEvent onclick()
        End Sub

        Public Sub click() Implements IHTMLElement.click
            _doc.FireClick(Me)
        End Sub

        Public Property id As String Implements IHTMLElement.id
            Get
                Return Node.GetAttributeValue("id", "")
            End Get
            Set(value As String)
                Node.SetAttributeValue("id", value)
            End Set
        End Property

        Public Property className As String Implements IHTMLElement.className
            Get
                Return Node.GetAttributeValue("class", "")
            End Get
            Set(value As String)
                Node.SetAttributeValue("class", value)
            End Set
        End Property

        Public Property innerHTML As String Implements IHTMLElement.innerHTML
            Get
                Return Node.InnerHtml
            End Get
            Set(value As String)
                Node.InnerHtml = value
            End Set
        End Property

        ''' <summary>The text as the browser shows it: block elements start on their own line.</summary>
        Public Property innerText As String Implements IHTMLElement.innerText
            Get
                Dim sb As New StringBuilder()
                AppendText(Node, sb)
                Return sb.ToString().Trim()
            End Get
            Set(value As String)
                Node.InnerHtml = HtmlEntity.Entitize(If(value, ""), True, True)
            End Set
        End Property

        Private Shared Sub AppendText(node As HtmlNode, sb As StringBuilder)
            For Each child As HtmlNode In node.ChildNodes
                If child.NodeType = HtmlNodeType.Text Then
                    sb.Append(HtmlEntity.DeEntitize(child.InnerText))
                ElseIf child.NodeType = HtmlNodeType.Element AndAlso child.Name <> "script" AndAlso child.Name <> "style" Then
                    ' Only div, p, br and two-letter names starting with h (so hr too) break lines
                    ' here. li, table rows and other block elements run on, whereas a browser
                    ' breaks lines around every block element.
                    Dim block As Boolean = child.Name = "div" OrElse child.Name = "p" OrElse child.Name = "br" OrElse child.Name.Length = 2 AndAlso child.Name(0) = "h"c
                    If block AndAlso sb.Length > 0 AndAlso sb(sb.Length - 1) <> vbLf Then sb.AppendLine()
                    AppendText(child, sb)
                    If block AndAlso sb.Length > 0 AndAlso sb(sb.Length - 1) <> vbLf Then sb.AppendLine()
                End If
            Next
        End Sub

        Public ReadOnly Property outerHTML As String Implements IHTMLElement.outerHTML
            Get
                Return Node.OuterHtml
            End Get
        End Property

        Public ReadOnly Property style As HTMLStyle Implements IHTMLElement.style
            Get
                Return New HTMLStyle(Node)
            End Get
        End Property

        Public ReadOnly Property parentElement As IHTMLElement Implements IHTMLElement.parentElement
            Get
                If Node.ParentNode Is Nothing OrElse Node.ParentNode.NodeType <> HtmlNodeType.Element Then Return Nothing
                Return _doc.Wrap(Node.ParentNode)
            End Get
        End Property

        Public ReadOnly Property offsetWidth As Integer Implements IHTMLElement.offsetWidth
            Get
                ' Reads the inline style width with Val, so "120px" gives 120 and no width gives
                ' 0. mshtml reports the laid-out size instead.
                Return CInt(Val(style.width))
            End Get
        End Property

        Public ReadOnly Property offsetHeight As Integer Implements IHTMLElement.offsetHeight
            Get
                Return CInt(Val(style.height))
            End Get
        End Property

        ''' <summary>
        ''' These are plain stored values here: setting them scrolls nothing and the value is not
        ''' clamped, unlike the browser's body.
        ''' </summary>
        Public Property scrollTop As Integer Implements HTMLBody.scrollTop
        Public Property scrollLeft As Integer Implements HTMLBody.scrollLeft

        Public Property onmouseover As Object Implements IHTMLElement.onmouseover
            Get
                Return getAttribute("onmouseover")
            End Get
            Set(value As Object)
                setAttribute("onmouseover", value)
            End Set
        End Property

        Public Property onmousedown As Object Implements IHTMLElement.onmousedown
            Get
                Return getAttribute("onmousedown")
            End Get
            Set(value As Object)
                setAttribute("onmousedown", value)
            End Set
        End Property

        Public Property onmouseup As Object Implements IHTMLElement.onmouseup
            Get
                Return getAttribute("onmouseup")
            End Get
            Set(value As Object)
                setAttribute("onmouseup", value)
            End Set
        End Property

        Public Property onmouseout As Object Implements IHTMLElement.onmouseout
            Get
                Return getAttribute("onmouseout")
            End Get
            Set(value As Object)
                setAttribute("onmouseout", value)
            End Set
        End Property

        Public Function getAttribute(strAttributeName As String, Optional lFlags As Integer = 0) As Object Implements IHTMLElement.getAttribute
            ' lFlags is ignored here, and in setAttribute too. In mshtml it selects, among other
            ' options, case-sensitive matching of the attribute name.
            Dim attribute As HtmlAttribute = Node.Attributes(strAttributeName)
            Return If(attribute Is Nothing, Nothing, HtmlEntity.DeEntitize(attribute.Value))
        End Function

        Public Sub setAttribute(strAttributeName As String, AttributeValue As Object, Optional lFlags As Integer = 1) Implements IHTMLElement.setAttribute
            Node.SetAttributeValue(strAttributeName, HtmlEntity.Entitize(CStr(AttributeValue), True, True))
        End Sub

        Public Function appendChild(newChild As IHTMLElement) As IHTMLElement Implements HTMLDivElement.appendChild
            Node.AppendChild(CType(newChild, HTMLElementNode).Node)
            Return newChild
        End Function
    End Class

    ''' <summary>The element's inline style (its style attribute), one property per CSS name used.</summary>
    Public Class HTMLStyle
        Private ReadOnly _node As HtmlNode

        Friend Sub New(node As HtmlNode)
            _node = node
        End Sub

        Public Property display As String
            Get
                Return GetValue("display")
            End Get
            Set(value As String)
                SetValue("display", value)
            End Set
        End Property

        Public Property fontWeight As String
            Get
                Return GetValue("font-weight")
            End Get
            Set(value As String)
                SetValue("font-weight", value)
            End Set
        End Property

        Public Property top As String
            Get
                Return GetValue("top")
            End Get
            Set(value As String)
                SetValue("top", value)
            End Set
        End Property

        Public Property left As String
            Get
                Return GetValue("left")
            End Get
            Set(value As String)
                SetValue("left", value)
            End Set
        End Property

        Public Property width As String
            Get
                Return GetValue("width")
            End Get
            Set(value As String)
                SetValue("width", value)
            End Set
        End Property

        Public Property height As String
            Get
                Return GetValue("height")
            End Get
            Set(value As String)
                SetValue("height", value)
            End Set
        End Property

        Public Property backgroundImage As String
            Get
                Return GetValue("background-image")
            End Get
            Set(value As String)
                SetValue("background-image", value)
            End Set
        End Property

        Private Function Declarations() As List(Of KeyValuePair(Of String, String))
            Dim result As New List(Of KeyValuePair(Of String, String))
            For Each part As String In HtmlEntity.DeEntitize(_node.GetAttributeValue("style", "")).Split(";"c)
                Dim colon As Integer = part.IndexOf(":"c)
                If colon > 0 Then result.Add(New KeyValuePair(Of String, String)(part.Substring(0, colon).Trim().ToLowerInvariant(), part.Substring(colon + 1).Trim()))
            Next
            Return result
        End Function

        Private Function GetValue(name As String) As String
            Return Declarations().Where(Function(d) d.Key = name).Select(Function(d) d.Value).DefaultIfEmpty("").Last()
        End Function

        Private Sub SetValue(name As String, value As String)
            Dim result As List(Of KeyValuePair(Of String, String)) = Declarations().Where(Function(d) d.Key <> name).ToList()
            If Not String.IsNullOrEmpty(value) Then result.Add(New KeyValuePair(Of String, String)(name, value))
            _node.SetAttributeValue("style", HtmlEntity.Entitize(String.Join("; ", result.Select(Function(d) d.Key & ": " & d.Value)), True, True))
        End Sub
    End Class
End Namespace
