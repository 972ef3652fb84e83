Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Collections.Generic
Imports Eltelix.CoreUI.DrawingResources

Namespace Controls

    <Serializable()> Partial Public Class BBTreeView
        Inherits BBTranslucentControlBase
        'BBDOMEnable --> do not delete this comment

#Region "delegates"
        'BBDOMEnable --> do not delete this comment
        Public Event AfterUnCheck As AfterUnCheckEventHandler
        Public Event BeforeUnCheck As BeforeUnCheckEventHandler
        Public Event AfterCheck As AfterCheckEventHandler
        Public Event BeforeCheck As BeforeCheckEventHandler
        Public Event AfterCollapse As AfterCollapseEventHandler
        Public Event BeforeCollapse As BeforeCollapseEventHandler
        Public Event AfterExpand As AfterExpandEventHandler
        Public Event BeforeExpand As BeforeExpandEventHandler
        Public Event SelectionChanged As SelectionChangedEventHandler
        Public Event BeforeSelect As BeforeSelectEventHandler
        Public Event AfterSelect As AfterSelectEventHandler
#End Region

#Region "Uncheck all"
        'BBDOMEnable --> do not delete this comment
        'BBDOMEnable --> do not delete this comment
        Public Sub InitializeSelection()
            ' Passes the first top-level node, which is Nothing when the tree is empty.
            HandleSelect(RootNode.FirstNode, True, True, True)
        End Sub

#End Region

#Region "properties"

        Private mHideColumnMenu As Boolean
        'BBDOMEnable --> do not delete this comment
        ' This flags if a context menu should be displayed when the user clicks on column header
        ' BBDOMEnable --> do not delete this comment
        Public Property HideColumnMenu() As Boolean
            Get
                Return mHideColumnMenu
            End Get
            Set(ByVal value As Boolean)
                mHideColumnMenu = value
            End Set
        End Property
#End Region

#Region "constructor"
        'BBDOMEnable --> do not delete this comment
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' mRoot is NonSerialized and not created here, so it is Nothing after this constructor
            ' runs. NodeFromPt checks for that.
            MyBase.New(info, context)
        End Sub

        'BBDOMEnable --> do not delete this comment
        'BBDOMEnable --> do not delete this comment
        Public Sub New()
            MyBase.New()
            ' The root is made here, so a tree built by this constructor always starts with a root
            ' node.
            mRoot = New BBTreeNode(Me)
            Me.AutoScroll = True
        End Sub

#End Region

#Region "cleanup"
        'BBDOMEnable --> do not delete this comment
        'BBDOMEnable --> do not delete this comment
        Protected Friend Overridable Sub Cleanup()
            ' Drops cached node references. Reading SelectedNodes creates the collection if it did
            ' not exist.
            SelectedNodes.Clear()
            mMouseDownNode = Nothing
            mMaxRight = Nothing
            mCacheScroll = Nothing
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Square sizes in pixels. getExpandImage draws a 9x9 bitmap to match EXPANDBOXCX.
        ''' </summary>
        Private Const CHECKBOXCX As Integer = 15
        Private Const EXPANDBOXCX As Integer = 9
        Private Const LINEVERTOFFSET As Integer = 9

        Private mCalcdSize As Size
        <NonSerialized()> Private mMaxRight As BBTreeNode
        <NonSerialized()> Private mCacheScroll As BBTreeNode
        <NonSerialized()> Private mCacheScrollVOnly As Boolean
        <NonSerialized()> Private mInvRgn As Region
        <NonSerialized()> Private mbIgnoreMouseEvents As Boolean
        <NonSerialized()> Private mbDelayedInvalidate As Boolean
        Private mActiveCheck As Rectangle
        <NonSerialized()> Private mOverNode As BBTreeNode
        Private maccess As BBTreeAccessibilityObject

        Private mBGScrollMode As EBackgroundScrollMode
        'BBDOMEnable --> do not delete this comment
        ' The scroll mode that controls how the background image (if any) will scroll with the control.
        ' BBDOMEnable --> do not delete this comment
        Public Property BackgroundScrollMode() As EBackgroundScrollMode
            Get
                ' Reports DontScrollBG while the back color or the image is translucent, but
                ' leaves mBGScrollMode untouched. The stored mode comes back once both are opaque.
                If MyBase.BackColor.A < 255 OrElse Me.BackgroundImageOpacity < 255 Then Return EBackgroundScrollMode.DontScrollBG ' Can't scroll translucent back-colors or translucent images - it makes everything weird.
                Return mBGScrollMode
            End Get
            Set(ByVal value As EBackgroundScrollMode)
                mBGScrollMode = value
            End Set
        End Property


        ' Gap between tree lines and expandBox
        Private Const GAP As Integer = 2

        Private mGridColor As Color
        ' The color of the little dots that appear between each node
        ' BBDOMEnable --> do not delete this comment
        Public Property GridColor() As Color
            Get
                ' An empty color means the system default, so assigning Color.Empty brings the
                ' default back.
                If mGridColor.IsEmpty = True Then
                    Return SystemColors.ControlDark
                Else
                    Return mGridColor
                End If
            End Get
            Set(ByVal Value As Color)
                If Not Value.Equals(mGridColor) Then
                    mGridColor = Value
                    ' The grid color is repainted only when row or column lines are shown.
                    If ShowRowGridLines OrElse Columns.ShowColumnLines Then
                        doInvalidate()
                    End If
                Else
                    mGridColor = Value
                End If
            End Set
        End Property

        Private mColumns As BBTreeColumnCollection
        'BBDOMEnable --> do not delete this comment
        ' Access to the list of columns in use by the tree.
        ' BBDOMEnable --> do not delete this comment
        Public ReadOnly Property Columns() As BBTreeColumnCollection
            Get
                ' Created on first access.
                If mColumns Is Nothing Then
                    mColumns = New BBTreeColumnCollection(Me)
                End If
                Return mColumns
            End Get
        End Property

        Private mSelectMode As ESelectionMode
        'BBDOMEnable --> do not delete this comment
        ' How many nodes can be selected at once?
        ' BBDOMEnable --> do not delete this comment
        Public Property SelectionMode() As ESelectionMode
            Get
                Return mSelectMode
            End Get
            Set(ByVal value As ESelectionMode)
                ' A MultiSelect request is stored as SingleSelect, so this property never returns
                ' MultiSelect.
                If value = ESelectionMode.MultiSelect Then value = ESelectionMode.SingleSelect
                mSelectMode = value
                ' The lazily created collection takes mSelectMode when it is built, so only an
                ' existing one needs the mode pushed here.
                If Not mSelectedNodes Is Nothing Then mSelectedNodes.mMode = value
            End Set
        End Property

        Private mMinRowCY As Integer
        'BBDOMEnable --> do not delete this comment
        ' Allows the min row size for all items to be forced to a minimum
        ' setting. Useful for low-fontsize trees that have a graphic that's
        ' bigger than the font.
        ' BBDOMEnable --> do not delete this comment
        Public Property MinItemHeight() As Integer
            Get
                Return mMinRowCY
            End Get
            Set(ByVal Value As Integer)
                If Not Value = mMinRowCY Then
                    mMinRowCY = Value
                    ' This is a layout change, so sizes are recalculated rather than just
                    ' repainted.
                    doSizeChange(True, Nothing)
                End If
            End Set
        End Property

        Private mMinTextIndent As Integer
        'BBDOMEnable --> do not delete this comment
        ' Allows the text to be forced to a particular indent regardless of
        ' node level. useful for outlook style treeviews.
        ' BBDOMEnable --> do not delete this comment
        Public Property MinTextIndent() As Integer
            Get
                Return mMinTextIndent

            End Get
            Set(ByVal Value As Integer)
                If Not Value = mMinTextIndent Then
                    mMinTextIndent = Value
                    doSizeChange(True, Nothing)
                End If
            End Set
        End Property

        Private mRowGridLines As Boolean
        'BBDOMEnable --> do not delete this comment
        ' If TRUE, each row is separated by a gridline
        ' BBDOMEnable --> do not delete this comment
        Public Property ShowRowGridLines() As Boolean
            Get
                Return mRowGridLines
            End Get
            Set(ByVal Value As Boolean)
                If Not mRowGridLines = Value Then
                    mRowGridLines = Value
                    doInvalidate()
                End If
            End Set
        End Property


        Private mHideLines As Boolean
        'BBDOMEnable --> do not delete this comment
        ' If TRUE, lines between tree levels are displayed.
        ' BBDOMEnable --> do not delete this comment
        Public Property ShowLines() As Boolean
            Get
                Return Not mHideLines
            End Get
            Set(ByVal Value As Boolean)
                ' The field stores the opposite of the property, so the default False shows lines.
                ' Equality here means the value really changes.
                If mHideLines = Value Then
                    mHideLines = Not Value
                    doInvalidate()
                End If
            End Set
        End Property

        Private mHidePlusMinus As Boolean
        'BBDOMEnable --> do not delete this comment
        ' If TRUE, we display +- buttons by the expandable nodes, just like the Windows explorer's directory pane.
        ' BBDOMEnable --> do not delete this comment
        Public Property ShowPlusMinus() As Boolean
            Get
                Return Not mHidePlusMinus
            End Get
            Set(ByVal Value As Boolean)
                If mHidePlusMinus = Value Then
                    mHidePlusMinus = Not Value
                    ' The theme is refreshed only when the buttons are turned on.
                    If Me.ShowPlusMinus = True Then
                        InvokeThemeChanged()
                    End If
                    doInvalidate()
                End If
            End Set
        End Property

        Private mHideRootLines As Boolean
        'BBDOMEnable --> do not delete this comment
        ' If TRUE, children of root-level items get lines. If FALSE, they do not.
        ' BBDOMEnable --> do not delete this comment
        Public Property ShowRootLines() As Boolean
            Get
                Return Not mHideRootLines
            End Get
            Set(ByVal Value As Boolean)
                If mHideRootLines = Value Then
                    mHideRootLines = Not Value
                    doInvalidate()
                End If
            End Set
        End Property

        Private mHideSelection As Boolean
        'BBDOMEnable --> do not delete this comment
        ' If TRUE, the current selection is removed when the node loses focus.
        ' BBDOMEnable --> do not delete this comment
        Public Property HideSelection() As Boolean
            Get
                Return mHideSelection
            End Get
            Set(ByVal Value As Boolean)
                mHideSelection = Value
            End Set
        End Property

        Private mTreelineColor As Color
        'BBDOMEnable --> do not delete this comment
        ' The color to draw the treelines in.
        ' BBDOMEnable --> do not delete this comment
        Public Property TreeLineColor() As Color
            Get
                If mTreelineColor.IsEmpty = True Then
                    Return SystemColors.ControlDark
                Else
                    Return mTreelineColor
                End If
            End Get
            Set(ByVal Value As Color)
                If Not mTreelineColor.Equals(Value) Then
                    mTreelineColor = Value
                    doInvalidate()
                End If
                mTreelineColor = Value
            End Set
        End Property

        Private mFullRowSelect As Boolean
        'BBDOMEnable --> do not delete this comment
        ' Makes selection of all columns in a row when this flag is set.
        ' BBDOMEnable --> do not delete this comment
        Public Property FullRowSelect() As Boolean
            Get
                Return mFullRowSelect
            End Get
            Set(ByVal Value As Boolean)
                If Not mFullRowSelect = Value Then
                    mFullRowSelect = Value
                    ' Only the selected node is repainted.
                    If Not SelectedNode Is Nothing Then SelectedNode.Invalidate()
                End If
            End Set
        End Property

        'BBDOMEnable --> do not delete this comment
        ' You add roots and the treeview automatically configures itself
        ' BBDOMEnable --> do not delete this comment
        Public ReadOnly Property Nodes() As BBTreeNodeCollection
            Get
                'BBDOMEnable --> do not delete this comment
                Return mRoot.Nodes
            End Get
        End Property

        Private mSelectionColor As Color
        'BBDOMEnable --> do not delete this comment
        ' Background color of selected items.
        ' BBDOMEnable --> do not delete this comment
        Public Property SelectionColor() As Color
            Get
                If mSelectionColor.IsEmpty = True Then
                    Return SystemColors.Highlight
                Else
                    Return mSelectionColor
                End If
            End Get
            Set(ByVal Value As Color)
                If Not mSelectionColor.Equals(Value) Then
                    mSelectionColor = Value
                    doInvalidate()
                End If
                mSelectionColor = Value
            End Set
        End Property

        Private mSelectionForeColor As Color
        'BBDOMEnable --> do not delete this comment
        ' Text color of selected items.
        ' BBDOMEnable --> do not delete this comment
        Public Property SelectionForeColor() As Color
            Get
                If mSelectionForeColor.IsEmpty = True Then
                    Return SystemColors.HighlightText
                Else
                    Return mSelectionForeColor
                End If
            End Get
            Set(ByVal Value As Color)
                If Not mSelectionForeColor.Equals(Value) Then
                    mSelectionForeColor = Value
                    doInvalidate()
                End If
                mSelectionForeColor = Value
            End Set
        End Property

#Region "UpdateMode"
        Private mboverrideredraw As Boolean
        'BBDOMEnable --> do not delete this comment
        ' UpdateMode lets you disable screen updates during mass operations.
        ' BBDOMEnable --> do not delete this comment
        Public Property AutoRedraw() As Boolean
            'BBDOMEnable --> do not delete this comment
            Get
                If mboverrideredraw = False AndAlso RenderringFrozen = True Then
                    Return False
                End If
                Return True ' base on renderringfrozen
            End Get
            'BBDOMEnable --> do not delete this comment
            Set(ByVal Value As Boolean)
                RenderringFrozen = Not Value
            End Set
        End Property
#End Region

        Private motreeTheme As BBThemeMgr
        Private mobuttonTheme As BBThemeMgr
        Private moHdrTheme As BBThemeMgr
        Private mTreeIndent As Integer = 16
        'BBDOMEnable --> do not delete this comment
        ' This is the indent amount that the tree control uses - customizable, there may be three levels
        ' of customization.
        ' BBDOMEnable --> do not delete this comment
        Public Property TreeIndent() As Integer
            Get
                Return mTreeIndent
            End Get
            Set(ByVal Value As Integer)
                If Value <> mTreeIndent Then
                    mTreeIndent = Value
                    doSizeChange(True, Nothing)
                End If
            End Set
        End Property

        <NonSerialized()> Private mSelectedNodes As BBSelectedTreeNodeColl
        Public ReadOnly Property SelectedNodes() As BBSelectedTreeNodeColl
            Get
                ' Created on first access with the current selection mode.
                If mSelectedNodes Is Nothing Then mSelectedNodes = New BBSelectedTreeNodeColl(mSelectMode)
                Return mSelectedNodes
            End Get
        End Property
        'BBDOMEnable --> do not delete this comment
        ' SelectedNode is just a handy wrapper for the SelectedNodes collection. If
        ' selectedNodes is empty, it returns NULL. Setting selectednode is just a wrapper
        ' for clear followed by select.
        ' BBDOMEnable --> do not delete this comment
        Public Property SelectedNode() As BBTreeNode
            'BBDOMEnable --> do not delete this comment
            Get
                ' Any exception while reading the anchor is swallowed, and the getter returns
                ' Nothing.
                Try
                    Dim o As BBTreeNode = SelectedNodes.AnchorItem
                    ' to check that the selected node is actually in this tree
                    If Not o Is Nothing Then
                        If Not o.IsOffspringOf(RootNode) Then o = Nothing
                    End If
                    Return o
                Catch
                End Try
                Return Nothing
            End Get
            'BBDOMEnable --> do not delete this comment
            Set(ByVal value As BBTreeNode)
                SelectedNodes.AnchorItem = value
            End Set
        End Property

        <NonSerialized()> Private mMouseDownNode As BBTreeNode
        'BBDOMEnable --> do not delete this comment
        ' Which node got clicked last?
        ' BBDOMEnable --> do not delete this comment
        Public ReadOnly Property MouseDownNode() As BBTreeNode
            Get
                Return mMouseDownNode
            End Get
        End Property

        <NonSerialized()> Private mRoot As BBTreeNode
        'BBDOMEnable --> do not delete this comment
        ' The root node - contains all the rest of the nodes.
        ' BBDOMEnable --> do not delete this comment
        Public Property RootNode() As BBTreeNode
            Get
                Return mRoot
            End Get
            Set(ByVal Value As BBTreeNode)
                ' Validate the Value parameter.
                ' The value cannot be null or have the same value as mRoot, 
                ' and it cannot be a child of mRoot.
                If mRoot IsNot Value AndAlso Value IsNot Nothing AndAlso _
                   Not Value.IsOffspringOf(mRoot) Then
                    ' Remove this tree's link to the old root node.
                    mRoot.SetTreeView(Nothing)
                    ' Change the root node.
                    mRoot = Value
                    ' Make sure the new root node is expanded.
                    Dim N As BBTreeNode = mRoot ' Expand mRoot and all its ancestors
                    Do Until N Is Nothing
                        N.ExpandState = BBTreeView.BBTreeNode.BBTreeNodeExpandState.expanded
                        N = N.Parent
                    Loop
                    mRoot.SetTreeView(Me)
                    ' Refresh the display.
                    doSizeChange(True, Nothing)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Holds the positional keys from CacheExpandState. It is not serialized and is set to
        ''' Nothing after each restore.
        ''' </summary>
        <NonSerialized()> Private mExpandCache As Hashtable

        ''' <summary>
        ''' Updates do not nest: one EndUpdate re-enables drawing however many BeginUpdate calls
        ''' came before.
        ''' </summary>
        Public Sub EndUpdate()
            AutoRedraw = True
        End Sub


#End Region


#Region "load Save"

#Region "expandcache"
        'BBDOMEnable --> do not delete this comment
        'BBDOMEnable --> do not delete this comment
        Public Sub CacheExpandState(ByVal RelativeToNode As BBTreeNode, Optional ByVal bCacheSelectionAlso As Boolean = True)
            ' A new table is made on each call, so an earlier cache that was never restored is
            ' dropped.
            mExpandCache = New Hashtable
            CacheExpandState(RelativeToNode, mExpandCache, "0", bCacheSelectionAlso)
        End Sub

        'BBDOMEnable --> do not delete this comment
        Private Sub CacheExpandState(ByVal o As BBTreeNode, ByVal cache As System.Collections.Hashtable, ByVal key As String, ByVal bCacheSelectionAlso As Boolean)
            If cache Is Nothing Then Return
            If o Is Nothing Then Return
            ' Keys are positions, not identities. The start node is "0", its children are "0.0"
            ' and "0.1", and the second child's third child is "0.1.2". A restore lands on the
            ' right nodes only if the subtree still has the same shape.
            If o.ExpandState = BBTreeNode.BBTreeNodeExpandState.expanded Then cache.Add(key, Nothing)
            If bCacheSelectionAlso Then
                ' The key of the selected node is stored under the fixed name "SELECTED",
                ' alongside the expanded keys.
                If o.Selected = True Then cache.Add("SELECTED", key)
            End If
            Dim oo As BBTreeNode = o.FirstNode
            Dim len As Integer
            ' The dot keeps levels apart. Child 1 of "0.1" is "0.1.1", which cannot collide with
            ' child 11 of "0", which is "0.11".
            key &= "." 'make a sub index
            Do Until oo Is Nothing
                CacheExpandState(oo, cache, key & len.ToString, bCacheSelectionAlso)
                len += 1
                oo = oo.NextNode
            Loop
        End Sub

        'BBDOMEnable --> do not delete this comment
        'BBDOMEnable --> do not delete this comment
        Public Sub RestoreExpandState(ByVal RelativeToNode As BBTreeNode)
            Dim SelNode As BBTreeNode
            Dim sSelNodeKey As String
            ' mExpandCache is only set by CacheExpandState and is cleared below. Without a
            ' preceding cache call there is nothing to restore.
            If mExpandCache Is Nothing Then Return
            If mExpandCache.ContainsKey("SELECTED") = True Then
                sSelNodeKey = CStr(mExpandCache.Item("SELECTED"))
            End If
            ' Starts from "0" to match the key CacheExpandState gave its start node.
            ' RelativeToNode should be that same node, or one with the same shape.
            RestoreExpandState(RelativeToNode, mExpandCache, "0", SelNode, sSelNodeKey)
            ' The cache is used up by a single restore.
            mExpandCache = Nothing
            If Not SelNode Is Nothing Then
                ' Selection is applied after the walk, so all expansion is done first. The scroll
                ' below runs only if the node actually became the selected node.
                SelNode.Selected = True
                'BBDOMEnable --> do not delete this comment
                If SelectedNode Is SelNode Then ScrollNodeIntoView(SelNode, True)
            End If
        End Sub

        Private Sub RestoreExpandState(ByVal o As BBTreeNode, ByVal cache As System.Collections.Hashtable, ByVal key As String, ByRef osel As BBTreeNode, ByVal sSelectedKey As String)
            If cache Is Nothing Then Return
            If o Is Nothing Then Return
            ' Matched keys are removed below, so the walk stops early once every expanded key has
            ' been used. A cached "SELECTED" entry is never removed, so when a selection was
            ' cached the whole subtree is walked.
            If cache.Count <= 0 Then Return
            Dim index As Integer
            If cache.ContainsKey(key) = True Then
                ' Removing the key is what lets the count check above end the walk.
                cache.Remove(key)
                o.ExpandState = BBTreeNode.BBTreeNodeExpandState.expanded
            End If
            Dim oo As BBTreeNode = o.FirstNode
            Dim sk As String = key & "."
            Do Until oo Is Nothing
                RestoreExpandState(oo, cache, sk & index.ToString, osel, sSelectedKey)
                index += 1
                oo = oo.NextNode
            Loop
            ' Once a deeper node has claimed the selection, its ancestors leave it alone, so the
            ' deepest surviving match wins.
            If osel Is Nothing Then
                ' With no cached selection, sSelectedKey is Nothing and Len returns 0, so no node
                ' is picked. A key longer than the selected key can neither equal it nor be its
                ' ancestor.
                If Len(sSelectedKey) >= Len(key) Then
                    If sSelectedKey = key Then
                        osel = o
                    ElseIf sSelectedKey.StartsWith(sk, StringComparison.Ordinal) Then
                        ' Children were visited first, so reaching here means the selected key
                        ' lies under this node but no child at that position exists any more. The
                        ' code falls back to the last child, or to this node when it has none.
                        ' Example: a selected key of "0.2.5", with node "0.2" now holding three
                        ' children, picks child "0.2.2".
                        osel = o.LastNode
                        If osel Is Nothing Then osel = o
                    End If
                End If
            End If
        End Sub

#End Region

        'BBDOMEnable --> do not delete this comment
        ' If you disable update mode and make changes to the treeview, call Begin-update again to re-enable
        ' rendering. When you're done, call EndUpdate.
        ' BBDOMEnable --> do not delete this comment
        Public Sub BeginUpdate()
            ' Each call simply freezes rendering; no count is kept.
            AutoRedraw = False
        End Sub


#End Region

#Region "selection"

        'BBDOMEnable --> do not delete this comment
        Public Function GetNodeAt(ByVal Pt As Point) As BBTreeNode
            Return NodeFromPt(Pt)
        End Function

        'BBDOMEnable --> do not delete this comment
        Public Function GetNodeAt(ByVal x As Integer, ByVal y As Integer) As BBTreeNode
            Return NodeFromPt(New Point(x, y))
        End Function

        'BBDOMEnable --> do not delete this comment
        Public Overridable Function NodeFromPt(ByVal Pt As System.Drawing.Point) As BBTreeNode
            ' Convert from treeview screen coordinates to row index.
            If mRoot Is Nothing OrElse mRoot.FirstNode Is Nothing Then Return Nothing
            ' See if this coordinate is visible
            Dim o As BBTreeNode
            Dim oo As BBTreeNode = mRoot.FirstNode ' Start at the 1st node
            Dim off As Point = NodeOffset()
            ' The hit area spans the full content: at least the client width, and the whole
            ' scrollable height, shifted by NodeOffset.
            Dim rBounds As Rectangle = New Rectangle(off.X, off.Y, Math.Max(Me.ClientRectangle.Width, AutoScrollMinSize.Width), AutoScrollMinSize.Height)
            If Pt.Y > rBounds.Bottom OrElse Pt.Y < rBounds.Top Then Return Nothing
            If Pt.X > rBounds.Right OrElse Pt.X < rBounds.Left Then Return Nothing

            ' The search starts from whichever end of the tree is nearer to the point, so a hit
            ' walks at most about half the visible rows.
            If Pt.Y > rBounds.Top + (rBounds.Height / 2) Then
                ' do the search starting from the last visible node walking backwards
                oo = BBVisTreeNodeColl.getLastVisible(mRoot)
                rBounds.Y = oo.AbsoluteTop + NodeOffset.Y
                rBounds.Height = oo.MinSize.Height
                While oo IsNot Nothing
                    ' Walking upward, once a row ends above the point, no earlier row can contain
                    ' it.
                    If rBounds.Bottom < Pt.Y Then Return Nothing
                    If rBounds.Contains(Pt) = True Then Return oo
                    oo = oo.PrevVisibleNode
                    If oo IsNot Nothing Then
                        ' The row above starts exactly its own height higher. The offset therefore
                        ' uses the new node's height before that height is taken as the row
                        ' height.
                        rBounds.Offset(0, -oo.MinSize.Height)
                        rBounds.Height = oo.MinSize.Height
                    End If
                End While
            Else
                rBounds.Y = oo.AbsoluteTop + NodeOffset.Y
                rBounds.Height = oo.MinSize.Height
                Do While oo IsNot Nothing
                    ' Walking downward, once a row starts below the point, no later row can
                    ' contain it.
                    If rBounds.Y > Pt.Y Then Return Nothing
                    If rBounds.Contains(Pt) = True Then Return oo
                    oo = oo.NextVisibleNode
                    If oo IsNot Nothing Then
                        ' The next row starts where this one ends. The offset therefore uses the
                        ' current height before switching to the next node's height.
                        rBounds.Offset(0, rBounds.Height)
                        rBounds.Height = oo.MinSize.Height
                    End If
                Loop
            End If
            Return o
        End Function

#End Region

#Region "public functions found in audit tree"
        'BBDOMEnable --> do not delete this comment
        Public Sub InvalidateNode(ByVal o As BBTreeNode)
            ' A Nothing node is ignored.
            If o Is Nothing Then Return
            Dim r As Rectangle = GetNodeRect(o)
            doInvalidate(r)
        End Sub

        'BBDOMEnable --> do not delete this comment
        Public Sub ScrollNodeIntoView(ByVal o As BBTreeNode)
            ScrollNodeIntoView(o, True)
        End Sub


#Region "scroll node into view"
        'BBDOMEnable --> do not delete this comment
        'BBDOMEnable --> do not delete this comment
        Public Sub ScrollNodeIntoView(ByVal o As BBTreeNode, ByVal bOnlyVertically As Boolean)
            If o Is Nothing OrElse o.IsHidden = True Then Return ' determine if the node is even visible
            ' While redraw is off, only the latest request is kept. Each call overwrites the
            ' previous node and flag.
            If AutoRedraw = False Then
                mCacheScroll = o
                mCacheScrollVOnly = bOnlyVertically
                Return
            End If
            Dim report As Rectangle = GetNodeRect(o)
            Dim correction As New Size ' contains the amount we need to modify the scroll origins by to show the entire node. if one or more values is 0, we don't correct in that dimension.
            Dim RExp, RCheck, RImage, RText As Rectangle
            ' Horizontal correction is worked out only when bOnlyVertically is False. The vertical
            ' check below always runs.
            If bOnlyVertically = False Then
                getRects(o, o.Level, report.Top, report.Height, RExp, RCheck, RImage, RText, report.Left)
                If RText.Left < NodeOrigin.X Then ' horiz scroll required.
                    ' the text is too far to the left - we have to scroll left (decr the scroll value)
                    correction.Width = RText.Left - NodeOrigin.X
                Else ' the text is too far to the right.
                    If RText.Right > Me.ClientRectangle.Right Then
                        ' do we need scroll right? if the width of the control can show this node alone, then
                        ' the answer is no.
                        If RText.Width < Me.ClientSize.Width Then
                            ' yep, the node is narrower than the control.
                            ' the text is too far to the right.
                            correction.Width = RText.Right - Me.ClientRectangle.Right
                        Else
                            ' The text is wider than the client area, so the view scrolls by its
                            ' left edge to show its start rather than its end.
                            correction.Width = RText.Left - NodeOrigin.X
                        End If
                    End If
                End If
            End If
            If report.Top < NodeOrigin.Y Then ' vert scroll required.
                ' Example: a node top of 40 with NodeOrigin.Y at 60 gives a correction of -20.
                correction.Height = report.Top - NodeOrigin.Y
            Else ' the node is too far down.
                If report.Bottom > Me.ClientRectangle.Bottom Then
                    ' Example: a node bottom of 320 in a client area ending at 300 gives a
                    ' correction of 20.
                    correction.Height = report.Bottom - Me.ClientRectangle.Bottom
                End If
            End If
            AdjustScrollPos(correction)
        End Sub
#End Region
#End Region

#Region "Private methods"
#Region "create/destroy pens and sthsprite"
        Private Sub DestroyPensAndBrushes()
            If moHdrTheme IsNot Nothing Then moHdrTheme.Dispose()
            moHdrTheme = Nothing
            If motreeTheme IsNot Nothing Then motreeTheme.Dispose()
            motreeTheme = Nothing
            If mobuttonTheme IsNot Nothing Then mobuttonTheme.Dispose()
            mobuttonTheme = Nothing
            If mTreelinePen IsNot Nothing Then mTreelinePen.Dispose()
            mTreelinePen = Nothing
            If mExpandBox IsNot Nothing Then mExpandBox.Dispose()
            mExpandBox = Nothing
        End Sub

        <NonSerialized()> Private mTreelinePen As Pen
        <NonSerialized()> Private mExpandBox As Bitmap

        Private Sub CreatePensAndBrushes()
            ' The previous themes, pen and expand bitmap are disposed first, so calling this again
            ' does not leave them undisposed.
            DestroyPensAndBrushes()
            Dim brTree As Brush
            ' A 50 percent hatch on a transparent background makes the tree lines dotted.
            brTree = New HatchBrush(HatchStyle.Percent50, TreeLineColor, Color.FromArgb(0, 0, 0, 0))
            Dim th As New BBThemeMgr([Handle], BBThemeMgr.EThemeClass.TreeView)
            ' A theme is kept only when its part is defined; otherwise its field stays Nothing.
            If th.IsPartDefined(BBThemeMgr.EThemePart.TreeViewGlyph, BBThemeMgr.EGenericThemePartStates.Normal) = True Then
                motreeTheme = th.Self()
            Else
                th.Dispose()
            End If
            th = Nothing

            th = New BBThemeMgr([Handle], BBThemeMgr.EThemeClass.Button)
            If th.IsPartDefined(BBThemeMgr.EThemePart.ButtonCheckBox, BBThemeMgr.EGenericThemePartStates.Normal) = True Then
                mobuttonTheme = th.Self()
            Else
                th.Dispose()
            End If
            th = Nothing

            th = New BBThemeMgr([Handle], BBThemeMgr.EThemeClass.Header)
            If th.IsPartDefined(BBThemeMgr.EThemePart.HeaderBorder, BBThemeMgr.EGenericThemePartStates.Normal) = True Then
                moHdrTheme = th.Self()
            Else
                th.Dispose()
            End If
            th = Nothing

            mTreelinePen = New Pen(brTree, 1)
            brTree.Dispose()
        End Sub

        Private Function getExpandImage() As Bitmap
            ' The image is built once on first use and cached until DestroyPensAndBrushes disposes
            ' it. Its 9x9 size matches EXPANDBOXCX.
            If mExpandBox Is Nothing Then
                mExpandBox = New Bitmap(9, 9)
                Dim gr As Graphics = Graphics.FromImage(mExpandBox)
                Dim rr As New Rectangle(0, 0, 9, 9)
                gr.FillRectangle(SystemBrushes.ControlDark, rr)
                rr.Inflate(-1, -1)
                Dim Lb As LinearGradientBrush
                Lb = New LinearGradientBrush(New Point(rr.Left, rr.Top), New Point(rr.Right, rr.Bottom), Color.White, DrawHelpers.GetFancyColor(DrawHelpers.BBFancyColors.Control))
                gr.FillRectangle(Lb, rr)
                Lb.Dispose()
                rr.Inflate(-1, -1)
                ' After two inflates, rr is (2, 2, 5, 5), so the bar runs along y = 4 from x = 2
                ' to x = 6, the middle row of the 9x9 image.
                gr.DrawLine(SystemPens.ControlDarkDark, rr.Left, rr.Top + 2, rr.Right - 1, rr.Top + 2)
                gr.Dispose()
            End If
            Return mExpandBox
        End Function

#End Region

#Region "getRects"
        'BBDOMEnable --> do not delete this comment
        'BBDOMEnable --> do not delete this comment
        Private Function ExpandBox(ByVal Level As Integer, ByVal Top As Integer, ByVal Height As Integer, ByVal OffsetX As Integer) As Rectangle
            If Me.ShowRootLines = False Then OffsetX -= 11 ' 11 = shift to the left by GAP + the expand box width.
            Return New Rectangle(Level * Me.TreeIndent + GAP + OffsetX, DrawHelpers.MidPt(Top, Height - EXPANDBOXCX), EXPANDBOXCX, EXPANDBOXCX)
        End Function

        'BBDOMEnable --> do not delete this comment
        'BBDOMEnable --> do not delete this comment
        Private Sub getRects(ByVal o As BBTreeNode, ByVal lvl As Integer, ByVal Top As Integer, ByVal Height As Integer, ByRef rExpand As Rectangle, ByRef rCheckbox As Rectangle, ByRef rImage As Rectangle, ByRef rText As Rectangle, ByVal OffsetX As Integer, Optional ByVal bIgnoreOffset As Boolean = False)
            If o Is Nothing Then Return
            ' Reads mColumns directly rather than Columns, so laying out a row never creates an
            ' empty column collection.
            If Me.mColumns IsNot Nothing AndAlso Me.mColumns.Count > 0 AndAlso bIgnoreOffset = False Then
                Dim r As Rectangle = Me.mColumns.ColumnBounds(Me.mColumns.Item(0), False)
                ' AutoScrollPosition.X is zero or negative in Windows Forms, so subtracting it
                ' adds the horizontal scroll distance back.
                OffsetX += (r.X - Me.AutoScrollPosition.X) ' offset the origin to account for autoscroll.
            End If
            ' bIgnoreOffset drops the caller's OffsetX as well, giving a layout that starts at x =
            ' 0.
            If bIgnoreOffset = True Then OffsetX = 0
            Dim ExpandLeft As Integer
            ' Example with the defaults (TreeIndent 16, GAP 2, no offset, root lines shown) at
            ' level 1: the box spans 18 to 27, so ExpandLeft is 29. A checkbox then takes 29 to
            ' 44, a 16-wide image takes 46 to 62, and the text starts at 64.
            rExpand = ExpandBox(lvl, Top, Height, OffsetX)
            ExpandLeft = rExpand.Right + GAP
            Dim MostLeftOfText As Integer
            ' MinTextIndent counts from just past the expand box, not from past the checkbox.
            MostLeftOfText = ExpandLeft + MinTextIndent
            If o.CheckBoxStyle = BBTreeNode.BBTreeNodeCheckStyle.Checkbox OrElse o.CheckBoxStyle = BBTreeNode.BBTreeNodeCheckStyle.OptionButton Then
                rCheckbox = New Rectangle(ExpandLeft, DrawHelpers.MidPt(Top, Height - CHECKBOXCX), CHECKBOXCX, CHECKBOXCX)
                ExpandLeft = rCheckbox.Right + GAP
            Else
                ' Nothing assigned to a Rectangle gives Rectangle.Empty, so callers see a
                ' zero-size rectangle when the node has no checkbox or radio.
                rCheckbox = Nothing
            End If
            If o.ImageSize.Width > 0 Then
                ' When the image fits before MostLeftOfText, it sits in that space and the text
                ' starts exactly at MostLeftOfText, which lines text up across levels. Otherwise
                ' the text follows the image.
                If ExpandLeft + o.ImageSize.Width + GAP < MostLeftOfText Then
                    rImage = New Rectangle(DrawHelpers.MidPt(ExpandLeft, MostLeftOfText - GAP - ExpandLeft - o.ImageSize.Width), DrawHelpers.MidPt(Top, Height - o.ImageSize.Height), o.ImageSize.Width, o.ImageSize.Height)
                    ExpandLeft = MostLeftOfText
                Else
                    rImage = New Rectangle(ExpandLeft, DrawHelpers.MidPt(Top, Height - o.ImageSize.Height), o.ImageSize.Width, o.ImageSize.Height)
                    ExpandLeft = rImage.Right + GAP
                End If
            Else
                rImage = Nothing
                ' Without an image, the text is still held at MostLeftOfText.
                If ExpandLeft < MostLeftOfText Then ExpandLeft = MostLeftOfText
            End If
            rText = New Rectangle(ExpandLeft, DrawHelpers.MidPt(Top, Height - o.TextSize.Height), o.TextSize.Width, o.TextSize.Height)
        End Sub
#End Region

#Region "Scrolling Code 2004Upd"
        'BBDOMEnable --> do not delete this comment
        Private Declare Function InvalidateRgn Lib "user32" (ByVal hwnd As IntPtr, ByVal hRgn As IntPtr, ByVal bErase As Integer) As Integer
        Private Declare Function ValidateRgn Lib "user32" (ByVal hwnd As IntPtr, ByVal hRgn As IntPtr) As Integer
#End Region
#End Region

    End Class

End Namespace
