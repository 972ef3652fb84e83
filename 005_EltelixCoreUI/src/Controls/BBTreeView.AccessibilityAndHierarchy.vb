Imports System.Windows.Forms.Design
Imports Eltelix.CoreUI.EventArgs
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Runtime.InteropServices
Imports Eltelix.CoreUI.Theming
Imports Microsoft.Win32
Imports Eltelix.CoreUI.DrawingResources
Imports Eltelix.CoreUI.Controls.BBColorUtils
Namespace Controls
    Partial Public Class BBTreeView
        Inherits BBTranslucentControlBase

#Region " variables "

#End Region


#Region " overrides "


#Region " Textbox "
        ''' <summary>
        ''' This runs on Application.Idle while the left button is held with full row select on. It
        ''' selects the row under the mouse and unhooks itself once the button is released.
        ''' </summary>
        Private Sub MouseIdleHandler(ByVal sender As Object, ByVal args As System.EventArgs)
            If FullRowSelect = False Then Exit Sub
            If Form.MouseButtons = MouseButtons.Left Then
                Dim Node As BBTreeNode = NodeFromPt(PointToClient(MousePosition))
                If Node IsNot Nothing Then
                    ' Dragging onto a different row than the one pressed clears the mouse-down
                    ' node.
                    If Node Is MouseDownNode = False Then SetMouseDownNode(Nothing)
                    SelectedNode = Node

                    ' If the node became selected, scroll it into view
                    If SelectedNode Is Node Then
                        ScrollNodeIntoView(Node, True)
                    End If
                End If
            Else
                RemoveHandler Application.Idle, AddressOf MouseIdleHandler
            End If
        End Sub


#End Region


#End Region


#Region " events "
#Region " overridden "
        ''' We just don't want to process clicks when we should be initializing or disposing
        Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Exit Sub

            ' Any idle drag selection still running stops at the click. OnMouseLeave unhooks it
            ' the same way.
            RemoveHandler Application.Idle, AddressOf MouseIdleHandler


            ' The ignore flag is consumed by a single click: it is reset whether or not the click
            ' was processed. When Columns.HandleTVClick returns True, the base Click event is not
            ' raised.
            If mbIgnoreMouseEvents = False Then
                If Not Columns.HandleTVClick(e) Then MyBase.OnClick(e)
            End If
            mbIgnoreMouseEvents = False
        End Sub

        ' It needs to invalidate its headers when the width of its client area is changed
        Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As BoundsSpecified)
            If IsDisposedControl(Me) Then Exit Sub
            ' The width is read before the base call because the base call changes ClientSize.
            Dim OldClientWidth As Integer = Me.ClientSize.Width

            MyBase.SetBoundsCore(x, y, width, height, specified)

            ' Only the caption strip is repainted on a width change. For example, a width change
            ' to 250 with a caption height of 20 invalidates the rectangle (0, 0, 250, 20).
            If Me.ClientSize.Width <> OldClientWidth AndAlso Columns.CaptionHeight > 0 Then

                Me.doInvalidate(New Rectangle(Me.ClientRectangle.X, Me.ClientRectangle.Y, Me.ClientRectangle.Width, Columns.CaptionHeight))

            End If
        End Sub

        Protected Overrides Sub OnAfterScrollBG(ByVal m As Message)
            If IsDisposedControl(Me) Then Exit Sub
            Me.EndDelayedClearAndUpdate()
        End Sub

        ''' Should forcefully remove any mouseover highlights (occures during scrolling).
        Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Exit Sub

            RemoveHandler Application.Idle, AddressOf MouseIdleHandler

            ' A synthetic move with no buttons at the current mouse point lets the column headers
            ' drop their hover state.
            Dim pt As Point = PointToClient(MousePosition)
            Columns.HandleTVMouse(New MouseEventArgs(System.Windows.Forms.MouseButtons.None, 0, pt.X, pt.Y, 0))
            MyBase.OnMouseLeave(e)
            SetMouseOverNode()
        End Sub

#Region "Find node starting with specific text"
        ''' <summary>
        ''' Locates and returns next node from given node oStart wh starts with char sValue
        ''' </summary>
        ''' <param name="sValue">Text to seach nodes for</param>
        ''' <param name="oStart">Starting point of the search, can be null</param>
        ''' <returns>Next node starting with sValue or null if not found</returns>
        ''' <remarks></remarks>
        Protected Friend Overridable Function LocateNextValue(ByVal sValue As String, ByVal oStart As BBTreeView.BBTreeNode, ByVal Column As Integer) As BBTreeView.BBTreeNode
            ' no string means no node
            Dim iLen As Integer = Len(sValue)
            Dim sMatch As String
            Dim oNode As BBTreeNode
            ' Only one-character searches with a start node run. Any other length, or a Nothing
            ' start, returns Nothing. Matching ignores case. For example, typing "b" while "Beta"
            ' is selected finds the next visible node whose text in Column starts with "b" or "B",
            ' then wraps to the top.
            Dim oStartNode As BBTreeNode = oStart

            ' currently we only allow char searching
            If (oStartNode IsNot Nothing AndAlso iLen = 1) Then

                ' start with next node, skip this one
                oNode = oStartNode.NextVisibleNode
                Do While oNode IsNot Nothing
                    sMatch = oNode.FormattedText(Column)
                    ' if node matches then return it
                    If (Len(sMatch) >= iLen AndAlso String.Compare(sValue, sMatch.Substring(0, iLen), True) = 0) Then
                        Return oNode
                    End If
                    ' keep looking
                    oNode = oNode.NextVisibleNode
                Loop

                ' if no node after start matches
                ' then try the beginning of the list
                oNode = mRoot.FirstNode
                ' The wrap-around pass starts at the first top-level node and stops at the start
                ' node. The start node itself is never returned, so if only the selected node
                ' matches, the result is Nothing.
                Do While oNode IsNot Nothing AndAlso oNode IsNot oStartNode
                    sMatch = oNode.FormattedText(Column)
                    ' if node matches then return it
                    If (Len(sMatch) >= iLen AndAlso String.Compare(sValue, sMatch.Substring(0, iLen), True) = 0) Then
                        Return oNode
                    End If
                    ' keep looking
                    oNode = oNode.NextVisibleNode
                Loop
            End If

            Return Nothing
        End Function

        Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
            ' Control characters such as backspace and enter are passed straight to the base
            ' handler.
            If Not e.Handled AndAlso Not Char.IsControl(e.KeyChar) Then
                Dim oNode As BBTreeView.BBTreeNode
                ' The search uses the last sorted column if there is one, otherwise column 0.
                If Columns.LastSortedColumn IsNot Nothing Then
                    oNode = LocateNextValue(e.KeyChar.ToString, SelectedNode, Columns.LastSortedColumn.Index)
                Else
                    oNode = LocateNextValue(e.KeyChar.ToString, SelectedNode, 0)
                End If

                ' A match is made visible and the key is marked handled, so the base handler never
                ' sees it. When there is no match, including when nothing is selected, the key
                ' falls through to the base handler.
                If oNode IsNot Nothing Then
                    oNode.EnsureVisible(True)
                    e.Handled = True
                    Exit Sub
                End If
            End If

            MyBase.OnKeyPress(e)
        End Sub
#End Region
#End Region

#Region "save and restore scroll position"
        Protected Overrides Sub OnRenderringUnfrozen()
            ' we do this because some code may just set redraw true for a small area
            ' in these cases, there's no reason to do a full re-measure just to scroll. and it can
            ' spread through the whole thing.  We keep track of the redraw==true messsages in OnParentChanged
            ' and other places.  If there are any, we are going to do a full redraw anyway
            ' and it's no problem to re-measure in that case (in fact it's needed)
            mboverrideredraw = True
            ' An empty calculated size means a full re-measure is due. The pending invalidation
            ' region is discarded first, and the size change is applied before any cached scroll
            ' so the scroll works on fresh sizes.
            If mCalcdSize.IsEmpty Then
                If mInvRgn IsNot Nothing Then mInvRgn.Dispose()
                mInvRgn = Nothing

                doSizeChange(True, Nothing)
            End If
            ' The cache is cleared before scrolling, so the pending scroll request is consumed
            ' exactly once even if ScrollNodeIntoView leads back here.
            Dim oCache As BBTreeView.BBTreeNode = mCacheScroll
            mCacheScroll = Nothing
            If oCache IsNot Nothing Then
                ScrollNodeIntoView(oCache, mCacheScrollVOnly)
            End If
            If mInvRgn IsNot Nothing Then
                Invalidate(mInvRgn)
                mInvRgn.Dispose()
                mInvRgn = Nothing
            End If
            mboverrideredraw = False
        End Sub
#End Region


#Region " properties "


#Region " Columns "


        Public Overrides Property Font() As System.Drawing.Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal value As System.Drawing.Font)
                ' The change test runs before the base font is replaced, because comparing
                ' afterwards would always find the fonts equal. A switch between Nothing and a
                ' font also counts as a change.
                Dim bchange As Boolean

                If value Is Nothing Then
                    If MyBase.Font IsNot Nothing Then bchange = True
                Else
                    If value.Equals(MyBase.Font) = False Then bchange = True
                End If

                MyBase.Font = value

                If bchange Then
                    If RootNode IsNot Nothing AndAlso RootNode.FirstNode IsNot Nothing Then
                        RootNode.FirstNode.InvalidateTextSize()
                    End If
                    doSizeChange(True, Nothing)
                End If
            End Set
        End Property

#Region " themes "
        Protected Overrides Sub OnThemesChanged(ByVal e As PaintEventArgs)
            CreatePensAndBrushes()
        End Sub

        Protected Overrides Sub OnReleaseThemes(ByVal e As System.EventArgs)
            DestroyPensAndBrushes()
        End Sub
#End Region

        Protected Overrides Function CreateAccessibilityInstance() As AccessibleObject
            ' One accessibility object is created and reused for the life of the control.
            If maccess Is Nothing Then
                maccess = New BBTreeView.BBTreeAccessibilityObject(Me)
            End If
            Return maccess
        End Function

#End Region

        Private Property ActiveCheckRect() As Rectangle
            Get
                Return mActiveCheck
            End Get
            Set(ByVal value As Rectangle)
                ' Both the old and the new rectangle are invalidated, so the old highlight is
                ' erased and the new one drawn. Empty rectangles are skipped.
                If mActiveCheck.Equals(value) = False Then

                    If mActiveCheck.IsEmpty = False Then Invalidate(mActiveCheck)
                    mActiveCheck = value
                    If mActiveCheck.IsEmpty = False Then Invalidate(mActiveCheck)
                End If
            End Set
        End Property

#Region " Node Checked Info "

        ''' Called whenever the mouse hovers over a different node.  This tracks the node under the mouse at all times.
        Private Sub SetMouseOverNode()
            Dim Over As BBTreeView.BBTreeNode = GetNodeAt(PointToClient(MousePosition)), OldCheckRect As Rectangle

            If Over IsNot mOverNode Then
                ' OnMouseOverChange runs before mOverNode is updated, so an override sees the old
                ' node both in Existing and in MouseOverNode.
                OnMouseOverChange(mOverNode, Over)


                ' The node being left gets a hover true-to-false transition. It is repainted only
                ' when its column 0 value is an IBBOwnerDrawnItem whose StateChange returns True.
                If mOverNode IsNot Nothing Then
                    Dim Value As Object = mOverNode.Value(0)
                    Dim sel As Boolean = mOverNode.Selected
                    If Value IsNot Nothing AndAlso TypeOf (Value) Is IBBOwnerDrawnItem AndAlso CType(Value, IBBOwnerDrawnItem).StateChange(Me, New OwnerDrawFlyOverState(Enabled, sel, mOverNode.Checked, True), New OwnerDrawFlyOverState(Enabled, sel, mOverNode.Checked, False)) Then mOverNode.Invalidate()
                End If
                ' The node being entered gets the opposite false-to-true transition. The same rule
                ' applies: it is repainted only if StateChange asks for it.
                If Over IsNot Nothing Then
                    Dim Value As Object = Over.Value(0)
                    Dim sel As Boolean = Over.Selected
                    If Value IsNot Nothing AndAlso TypeOf (Value) Is IBBOwnerDrawnItem AndAlso CType(Value, IBBOwnerDrawnItem).StateChange(Me, New OwnerDrawFlyOverState(Enabled, sel, Over.Checked, False), New OwnerDrawFlyOverState(Enabled, sel, Over.Checked, True)) Then Over.Invalidate()
                End If
                mOverNode = Over
            End If

            ' The check box rectangle is kept only while the mouse is inside it. ActiveCheckRect
            ' is assigned on every call, so moving off the box clears the highlight even when the
            ' node under the mouse stays the same.
            If mOverNode IsNot Nothing Then
                OldCheckRect = getCheckRect(mOverNode)
                If OldCheckRect.Contains(PointToClient(MousePosition)) = False Then OldCheckRect = Rectangle.Empty
            End If

            ActiveCheckRect = OldCheckRect
        End Sub


        ''' Tracks what the last node was before we lost track of it.  This should be a node with the mouse over it.
        Protected Overridable Sub OnMouseOverChange(ByVal Existing As BBTreeView.BBTreeNode, ByVal NewNode As BBTreeView.BBTreeNode)
        End Sub

        ''' Tracks the node the mouse is currently over (or nothing)
        Public ReadOnly Property MouseOverNode() As BBTreeView.BBTreeNode
            Get
                Return mOverNode
            End Get
        End Property
#End Region

#End Region

#End Region



#Region "Public Class BBTreeAccessibilityObject - Inheritance of IAccessible for the BBTreeView (Nodes)"

        ''' <summary>
        ''' One accessible object stands for whichever node is selected, or for the root when
        ''' nothing is selected. Per-item members therefore return Me instead of separate child
        ''' objects.
        ''' </summary>
        Friend Class BBTreeAccessibilityObject
            Inherits Control.ControlAccessibleObject


            Public Sub New(ByVal tv As BBTreeView)
                MyBase.New(tv)
            End Sub


#Region "Shared Functionality"

            '------------------------------------------------------------------------------------------------------
            '   Name:       TreeView()
            '   Purpose:    Retrieve a strongly typed copy of the Owner property.
            '------------------------------------------------------------------------------------------------------
            Private Function TreeView() As BBTreeView
                Return DirectCast(Me.Owner, BBTreeView)
            End Function

            '------------------------------------------------------------------------------------------------------
            '   Name:       ActiveItem()
            '   Purpose:    Retrieve the selected node, or the root node when nothing is selected.
            '------------------------------------------------------------------------------------------------------
            Private Function ActiveItem() As BBTreeView.BBTreeNode
                ' When no node is selected, the root node answers for the whole list.
                If TreeView.SelectedNode IsNot Nothing Then
                    Return TreeView.SelectedNode()
                Else
                    Return TreeView.RootNode
                End If
            End Function
#End Region

#Region "Overrides"


            '------------------------------------------------------------------------------------------------------
            'Meta-data:
            '  Displayed - No [it's useless]
            '  Friendly  - "Bounds"
            '  Notes     - In pixels, not points.  And this includes the outside border
            '  Category  - "Location"
            '------------------------------------------------------------------------------------------------------
            Public Overrides ReadOnly Property Bounds() As Rectangle
                Get
                    ' The root reports the bounds of the whole control. Any other node reports its
                    ' own rectangle.
                    If IsNothing(ActiveItem()) = True OrElse ActiveItem.IsRoot() Then
                        Return TreeView.Bounds
                    Else
                        Return ActiveItem.getBounds()
                    End If
                End Get
            End Property

            '------------------------------------------------------------------------------------------------------
            'Meta-data:
            '  Displayed - No [This is handled by status bar]
            '  Friendly  - "Description"
            '  Category  - "Behavior"
            '      Returns a string describing an object. The description is typically used to provide visually 
            '      impaired users with an audio cue as to an object's function. For example, a button that 
            '      displays a control panel might have a description such as "Click this button to display the 
            '      Control Panel."
            '------------------------------------------------------------------------------------------------------
            Public Overrides ReadOnly Property Description() As String
                Get


                    Dim bhasnexts As Boolean = (Not ActiveItem.NextVisibleNode Is Nothing)
                    Dim bhasprevs As Boolean = (Not ActiveItem.PrevVisibleNode Is Nothing)
                    Dim bhaschildren As Boolean = (Not ActiveItem.FirstNode Is Nothing)
                    Dim bhasparent As Boolean = (Not ActiveItem.Parent Is Nothing)
                    Dim bHasEx As Boolean = (bhaschildren AndAlso ActiveItem.ExpandState = BBTreeNode.BBTreeNodeExpandState.expanded)
                    ' The expand hint is offered for collapsed nodes with children, and also for
                    ' any node whose expand state is undefined, even one with no children.
                    Dim bHasCo As Boolean = ((bhaschildren Or ActiveItem.ExpandState = BBTreeNode.BBTreeNodeExpandState.undefined) AndAlso ActiveItem.ExpandState <> BBTreeNode.BBTreeNodeExpandState.expanded)

                    ' The description starts as Nothing. Concatenation onto Nothing yields the
                    ' appended text, and Nothing is returned when no hint applies.
                    Dim ItemDescription As String

                    If bhasprevs Then
                        ItemDescription += ("Use the up arrow to move to the previous item.  ")
                    End If

                    If bhasnexts Then
                        ItemDescription += ("Use the down arrow to move to the next item.  ")
                    End If

                    If bhasparent Then
                        ItemDescription += ("Use the left arrow to move to this item's parent item.  ")
                    End If

                    If bhaschildren Then
                        ItemDescription += ("Use the right arrow to move to this item's first child item.  ")
                    End If

                    If ActiveItem.TreeView.ShowPlusMinus Then
                        If bHasEx Then
                            ItemDescription += ("Click the minus to collapse this item.  ")
                        End If
                        If bHasCo Then
                            ItemDescription += ("Click the plus to expand this item.  ")
                        End If
                    End If

                    Return ItemDescription
                End Get
            End Property

            '------------------------------------------------------------------------------------------------------
            'Meta-data:
            '  Displayed - No [This is handled by the Toolbar]
            '  Friendly  - None
            '  Category  - None
            '      Returns the child object that has the keyboard focus.
            '------------------------------------------------------------------------------------------------------
            Public Overrides Function GetFocused() As AccessibleObject
                ' Outside the control the unassigned local is returned, which is Nothing.
                If TreeView.ContainsFocus Then
                    Return Me
                Else
                    Dim a As AccessibleObject
                    Return a
                End If
            End Function

            '------------------------------------------------------------------------------------------------------
            'Meta-data:
            '  Displayed - No [This is handled by Status Bar and Toolbar]
            '  Friendly  - None
            '  Category  - None
            '      Returns the selected child control(s).
            '------------------------------------------------------------------------------------------------------
            Public Overrides Function GetSelected() As AccessibleObject
                If IsNothing(ActiveItem()) = False Then
                    Return Me
                Else
                    Dim a As AccessibleObject
                    Return a
                End If
            End Function

            '------------------------------------------------------------------------------------------------------
            'Meta-data:
            '  Displayed - No
            '  Friendly  - None
            '  Category  - None
            '      Returns the child object at the specified location.
            '------------------------------------------------------------------------------------------------------
            Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As AccessibleObject
                Dim a As AccessibleObject
                Dim tree As BBTreeView = TreeView
                Dim node As BBTreeNode = tree.GetNodeAt(New Point(x, y))
                ' A node at the point returns this object; otherwise Nothing is returned.
                If node IsNot Nothing Then
                    Return Me
                Else
                    Return a
                End If
            End Function

            '------------------------------------------------------------------------------------------------------
            'Meta-data:
            '  Displayed -Yes- [This is handled by Toolbar]
            '  Friendly  - None
            '  Category  - None
            '      Returns or sets an object's name. An object's Name property is a term that identifies the 
            '      object to the user. Typically, an object's visible caption is used for the name, such as 
            '      "Cancel" for a button labelled Cancel.
            '------------------------------------------------------------------------------------------------------
            Public Overrides Property Name() As String
                Get
                    'if sub item 
                    If ActiveItem.IsRoot() Then
                        ' For the root, the name comes first from the column caption, then from
                        ' the name of a sole column, and otherwise from the base name.
                        If Len(TreeView.Columns.Caption) > 0 Then
                            Return TreeView.Columns.Caption
                        ElseIf (TreeView.Columns.Count = 1) AndAlso Len(TreeView.Columns.Item(0).Name) > 0 Then
                            Return TreeView.Columns.Item(0).Name
                        End If
                    Else
                        Return "Tree List Item"
                    End If
                    Return MyBase.Name()
                End Get
                Set(ByVal Value As String)
                    MyBase.Name = Value
                End Set
            End Property

            '------------------------------------------------------------------------------------------------------
            'Meta-data:
            '  Displayed - No [Handled by Toolbar and Property Grid]
            '  Friendly  - None
            '  Category  - None
            '      Navigates to another object. This method lets you change the focus to a different object or
            '      to move the focus within an object's children.
            '------------------------------------------------------------------------------------------------------
            Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
                If Not IsNothing(ActiveItem()) Then
                    Dim target As BBTreeView.BBTreeNode
                    ' Right and FirstChild both go to the first child, and Left goes to the
                    ' parent.
                    Select Case navdir
                        Case AccessibleNavigation.Down 'down
                            target = ActiveItem.NextVisibleNode
                        Case AccessibleNavigation.FirstChild 'expand first
                            target = ActiveItem.FirstNode
                        Case AccessibleNavigation.LastChild 'goto last child
                            target = ActiveItem.LastNode
                        Case AccessibleNavigation.Left 'goto parent item
                            target = ActiveItem.Parent
                        Case AccessibleNavigation.Next 'goto next sibling
                            target = ActiveItem.NextNode
                        Case AccessibleNavigation.Previous 'goto previous sibling
                            target = ActiveItem.PrevNode
                        Case AccessibleNavigation.Right 'goto first child
                            target = ActiveItem.FirstNode
                        Case AccessibleNavigation.Up 'up
                            target = ActiveItem.PrevVisibleNode
                    End Select

                    ' The target is made visible and this object is returned. With no target the
                    ' function returns Nothing by default.
                    If Not target Is Nothing Then
                        target.EnsureVisible(True)
                        Return Me
                    End If
                Else
                    Dim a As AccessibleObject
                    Return a
                End If
            End Function

            '------------------------------------------------------------------------------------------------------
            'Meta-data:
            '  Displayed - No [Redundant]
            '  Friendly  - None
            '  Category  - None
            '      Returns the Role of an object, defined by the MSAA Defined Constants.
            '------------------------------------------------------------------------------------------------------
            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    If ActiveItem.IsRoot Then
                        Return AccessibleRole.List
                    Else
                        Return AccessibleRole.ListItem
                    End If
                End Get
            End Property

            '------------------------------------------------------------------------------------------------------
            'Meta-data:
            '  Displayed - No [Handled by Toolbar and Property Grid]
            '  Friendly  - None
            '  Category  - None
            '      Modifies the selection or moves the keyboard focus of the child object. This method allows 
            '      you to select, deselect, or extend the selection of a Control's child objects, or move the 
            '      focus to an object's child.
            '------------------------------------------------------------------------------------------------------
            Public Overrides Sub [Select](ByVal flags As AccessibleSelection)
                ' When both add and remove are requested, add wins.
                If (flags And AccessibleSelection.AddSelection) = AccessibleSelection.AddSelection Then
                    ActiveItem.Selected = True
                ElseIf (flags And AccessibleSelection.RemoveSelection) = AccessibleSelection.RemoveSelection Then
                    'data grid doesn't allow this
                    ActiveItem.Selected = False
                End If

                If (flags And AccessibleSelection.TakeSelection) = AccessibleSelection.TakeSelection Then
                    ActiveItem.Selected = True
                End If
                If (flags And AccessibleSelection.TakeFocus) = AccessibleSelection.TakeFocus Then
                    ActiveItem.Selected = True
                    ' A failure to focus is ignored so that the selection change still stands.
                    Try
                        If TreeView.CanFocus Then TreeView.Focus()
                    Catch ex As Exception
                    End Try
                End If
            End Sub

            '------------------------------------------------------------------------------------------------------
            'Meta-data:
            '  Displayed - No [Handled by Toolbar and Property Grid]
            '  Friendly  - None
            '  Category  - None
            '      Returns the State of the specified object as a bitmask. For a list of state values, see 
            '      "oleacc.h" and Object Model Constants.
            '------------------------------------------------------------------------------------------------------
            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    Dim TreeIt As BBTreeView.BBTreeNode = ActiveItem
                    Dim xState As AccessibleStates = MyBase.State

                    '-- The states it can take
                    If TreeView.CanSelect Then
                        If TreeIt.IsHidden = False Then
                            xState = xState Or AccessibleStates.Selectable
                        End If
                    End If
                    If TreeView.CanFocus Then
                        If TreeIt.IsHidden = False Then
                            xState = xState Or AccessibleStates.Focusable
                        End If
                    End If

                    '-- The states it can have

                    If TreeIt.Checked Then
                        xState = xState Or AccessibleStates.Checked
                    End If

                    ' Every state other than expanded, including undefined, is reported as
                    ' Collapsed.
                    If TreeIt.ExpandState = BBTreeView.BBTreeNode.BBTreeNodeExpandState.expanded Then
                        xState = xState Or AccessibleStates.Expanded
                    Else
                        xState = xState Or AccessibleStates.Collapsed
                    End If

                    If TreeIt.Selected Then
                        xState = xState Or AccessibleStates.Selected

                        ' Focused is reported only for a selected node while focus is inside the
                        ' control.
                        If TreeView.ContainsFocus Then
                            xState = xState Or AccessibleStates.Focused
                        End If
                    End If
                    Return xState
                End Get
            End Property

            '------------------------------------------------------------------------------------------------------
            'Meta-data:
            '  Displayed - Yes [Although CheckBox handles this ok without it]
            '  Friendly  - "Value"
            '  Category  - "Behavior"
            '      Returns or sets the value of an object. An object's Value property defines the object's 
            '      value. For example, the value of a button that displays the current font style is "Bold," or
            '      the value of a scroll bar on a slider indicates what percentage of the slider is currently 
            '      selected.
            '------------------------------------------------------------------------------------------------------
            Public Overrides Property Value() As String
                Get
                    Dim Result As String
                    ' Each visible column adds "name, tab, text, full stop". For example, columns
                    ' Name and Size give "Name<tab>Readme.  Size<tab>4 KB.  ". If no column is
                    ' visible, the node text is used instead.
                    If TreeView.Columns.Count > 0 Then
                        Dim ibbtc As BBTreeColumn
                        For Each ibbtc In TreeView.Columns
                            If ibbtc.Visible Then
                                Result += (ibbtc.Name & vbTab & ActiveItem.FormattedText(ibbtc.Index) & ".  ")
                            End If
                        Next
                        If Len(Result) <= 0 Then Result = ActiveItem.Text
                        Return Result
                    Else
                        ' Without columns, the value is the node's text prefixed by its ancestors'
                        ' texts, with the root skipped. For example, Readme under Work under Docs
                        ' gives "Docs Work Readme".
                        Dim xNode As BBTreeView.BBTreeNode
                        xNode = ActiveItem()
                        While Not xNode Is Nothing
                            If xNode.IsRoot() = False Then
                                If Len(Result) > 0 Then
                                    Result = xNode.Text & " " & Result
                                Else
                                    Result = (xNode.Text)
                                End If
                            End If
                            xNode = xNode.Parent
                        End While
                        Return Result
                    End If
                End Get
                Set(ByVal Value As String)
                    MyBase.Value = Value
                End Set
            End Property


            '------------------------------------------------------------------------------------------------------
            'Meta-data:
            '  Displayed - No [Handled by Toolbar and Property Grid]
            '  Friendly  - "DefaultAction"
            '  Category  - "Behavior"
            '      Returns a string that describes an object's default action. The default action describes 
            '      what happens when an action occurs. For example, the default action of a button might be a 
            '      "Press" action, or the default action of a check box might be a "Check" toggle.
            '------------------------------------------------------------------------------------------------------
            Public Overrides ReadOnly Property DefaultAction() As String
                Get
                    'list view also returns Description as default action
                    Return Me.Description
                End Get
            End Property
#End Region


        End Class
#End Region

#Region " BBTreeNode"
        <Serializable()> Partial Public Class BBTreeNode
            Implements IDisposable

#Region " handles "



            ' the values for this node
            Private WithEvents mDataSection As DataSection

            'makers of the structure
            Protected Friend mParent, mFirst, mLast, mPrev, mNext As BBTreeView.BBTreeNode
            Private mTag As Object, mBackColor As Color, mFormat() As String, mFormatProvider() As IFormatProvider
            Private mImageKey As String '  this contains the name of an image as stored in the image object
            Private mCheckDisabled As Boolean
            Private mCheckStyle As BBTreeNodeCheckStyle

            'key for reconnection between delegates
            Private mID As Object

            Protected Friend mChecked As Boolean

            Protected Friend mExpand As BBTreeNodeExpandState

            ' cache the size of the text only (formatted with the font used by the treeview)
            <NonSerialized()> Private mTextSize As Size
            <NonSerialized()> Private mImageSize As Size

            ' the treeview that this node belongs to (or references in case of root)
            <NonSerialized()> Private mTreeview As BBTreeView

            ' operates like an observable collection
            <NonSerialized()> Private mNodes As BBTreeView.BBTreeNodeCollection

            ' if nodes are invisible, then the actual reltops maynot be valid (they will not be up to date anyway)
            ' in this case, RelTop will remember what it's supposed to be at for when the node comes back into 
            ' existance
            <NonSerialized()> Private mRelTop As Int32

            <NonSerialized()> Private mImg As Image

            <NonSerialized()> Protected Friend mClientCY As Int32
            <NonSerialized()> Protected Friend mClientCX As Int32

            <NonSerialized()> Private mFont As Font
            ' cache the maximum height of the highest value in the node
            Private mMaxTextHeight As Int32

            '     * Function recursively counts the number of offspring for a node.
            Public Function OffspringCount() As Int32
                Dim xNode As BBTreeNode
                Dim Count As Int32

                xNode = Me.mFirst

                While xNode IsNot Nothing
                    ' Each child counts once plus all of its descendants. For example, two
                    ' children where the first has three children gives 1 + 3 + 1 + 0 = 5.
                    Count += 1 + xNode.OffspringCount
                    xNode = xNode.NextNode
                End While
                Return Count
            End Function

            '     * Function returns a 32 bit integer representing the relative position of the top
            '     * of this node.
            Protected Friend Overridable Property RelTop() As Int32
                Get
                    ' The stored value is kept even while the node is invisible, so it still holds
                    ' the intended position when the node comes back.
                    Return mRelTop
                End Get
                Set(ByVal value As Int32)
                    mRelTop = value
                End Set
            End Property

            Public ReadOnly Property Level() As Int32
                Get
                    ' do not count the top of the tree
                    If mParent IsNot Nothing AndAlso mParent.IsRoot = False Then
                        ' Children of the root are level 0. The getter has no explicit return on
                        ' that path, so top-level nodes and the root get the default 0.
                        Return mParent.Level() + 1
                    End If
                End Get
            End Property

            Protected Friend Overridable Sub Cleanup()
                ' cleanup detaches all of it's offspring recursively (starting with the end leaves)
                Dim nextsib As BBTreeView.BBTreeNode, xNode As BBTreeView.BBTreeNode

                xNode = mLast
                While xNode IsNot Nothing
                    ' The previous sibling is saved before recursing because Cleanup clears the
                    ' child's own mPrev, so reading it afterwards would end the walk after one
                    ' child. The walk runs from the last child backwards and detaches every
                    ' descendant before this node's own links are cleared.
                    nextsib = xNode.mPrev
                    xNode.Cleanup()
                    xNode = nextsib
                End While
                mLast = Nothing
                mFirst = Nothing
                mNext = Nothing
                mPrev = Nothing
                mParent = Nothing

                ' The cached sizes are cleared so that a reattached node is measured again.
                mTextSize = Size.Empty

                mRelTop = 0
                mClientCX = 0
                mClientCY = 0
            End Sub

            ' just remove this node from the parent
            Private Sub SelfDetach(Optional ByVal bJustSiblings As Boolean = False)
                ' make sure the parent doesn't point to us anymore
                If mParent IsNot Nothing Then
                    ' The parent's first and last pointers are moved off this node before the
                    ' sibling links are joined. After detaching, this node's previous and next
                    ' siblings point at each other.
                    If mParent.mFirst Is Me Then
                        mParent.mFirst = Me.mNext
                    End If
                    If mParent.mLast Is Me Then
                        mParent.mLast = Me.mPrev
                    End If
                End If
                ' next, if our sibling nodes are dependent on us right now, then change that
                If mPrev IsNot Nothing Then
                    mPrev.mNext = Me.mNext
                End If
                If mNext IsNot Nothing Then
                    mNext.mPrev = Me.mPrev
                End If
                ' now remove all traces of ever having had a previous sibling or a next sibling.
                mNext = Nothing
                mPrev = Nothing
                ' With bJustSiblings the parent link is kept, so the PrevNode and NextNode setters
                ' can reinsert the node at the front or end of the same parent.
                If Not bJustSiblings Then
                    mParent = Nothing
                End If
            End Sub

            Public Function IsOffspringOf(ByVal o As BBTreeNode) As Boolean
                ' Function returns TRUE if this node is an offspring of o.
                If o Is Nothing Then Return False
                Dim xNode As BBTreeNode
                ' go through this node's parents and compare... until we find the root
                ' parent and if we don't get a hit, then we know we aren't offspring
                ' of o, otherwise, we exit the function returning TRUE
                xNode = Me
                ' The first pass compares the node itself, so a node counts as an offspring of
                ' itself. When the parent chain runs out without a hit, the function returns the
                ' default False.
                Do
                    If xNode Is o Then
                        Return True
                    End If
                    xNode = xNode.Parent
                Loop While xNode IsNot Nothing

            End Function

            Public Function IsOffspring(ByVal o As BBTreeNode) As Boolean
                ' Function returns TRUE if Node o is an offspring of this node.
                ' or if the node o is Me
                If o Is Nothing Then Return False
                ' This check is what the Parent, PrevNode and NextNode setters rely on to reject
                ' attaching a node to itself or to one of its own descendants.
                If o Is Me Then Return True
                Return o.IsOffspringOf(Me)
            End Function

            Public Overridable ReadOnly Property FirstNode() As BBTreeView.BBTreeNode
                Get
                    Return mFirst
                End Get
            End Property

            Public Overridable ReadOnly Property LastNode() As BBTreeView.BBTreeNode
                Get
                    Return Me.mLast
                End Get
            End Property

            Friend Function SubTreeCY() As Int32
                ' default var is already zero...
                Dim xNode As BBTreeNode
                ' A collapsed node contributes 0. For example, an expanded node with two children
                ' 18 pixels high, where the second is expanded with one 18-pixel child, gives 18 +
                ' 0 + 18 + 18 = 54.
                If Me.ExpandState = BBTreeNodeExpandState.expanded Then
                    xNode = FirstNode
                    While xNode IsNot Nothing
                        SubTreeCY += xNode.MinSize.Height()
                        SubTreeCY += xNode.SubTreeCY
                        xNode = xNode.NextNode
                    End While
                End If
            End Function

            Public ReadOnly Property [Self]() As BBTreeView.BBTreeNode
                Get
                    Return Me
                End Get
            End Property

            ' returns the parent node
            Public Overridable Property Parent() As BBTreeView.BBTreeNode
                Get
                    ' node if null == root
                    Return Me.mParent
                End Get
                Set(ByVal value As BBTreeView.BBTreeNode)
                    ' prevent circular references and attachment to nodes already attached
                    If value Is Me.mParent OrElse IsOffspring(value) Then Exit Property
                    ' The old tree is captured before the node moves, because afterwards the node
                    ' may report a different tree or none at all.
                    Dim TreeView As BBTreeView = Me.TreeView
                    ' The hidden-or-unattached state is recorded before the move. Heights are
                    ' adjusted only if the node is visible before or after the move.
                    Dim h As Boolean = (mParent Is Nothing OrElse IsHidden)


                    ' The old position is invalidated while the node is still linked there. The
                    ' new position is invalidated after relinking.
                    InvalidateClient(False, False, False, False)
                    Me.SelfDetach(False)
                    Me.mParent = value
                    If mParent IsNot Nothing Then
                        ' A node given a new parent is always appended as that parent's last
                        ' child.
                        mPrev = mParent.mLast
                        If mPrev IsNot Nothing Then
                            mPrev.mNext = Me
                        End If
                        mParent.mLast = Me
                        If mParent.mFirst Is Nothing Then
                            mParent.mFirst = Me
                        End If
                    End If
                    Me.InvalidateClient(True, True, True, False)

                    Dim txv As BBTreeView = Me.TreeView
                    If h = False OrElse IsHidden = False Then
                        ' If the tree is the same before and after, one height adjustment is
                        ' enough. Otherwise the old tree drops the item and both trees re-adjust.
                        If TreeView Is txv And TreeView IsNot Nothing Then
                            TreeView.HandleAdjustHeight(0, 0)
                        Else
                            If TreeView IsNot Nothing Then
                                TreeView.HandleRemoveItem(Me)
                                TreeView.HandleAdjustHeight(0, 0)
                            End If

                            If txv IsNot Nothing Then
                                txv.HandleAdjustHeight(0, 0)

                            End If
                        End If
                    End If
                End Set
            End Property

            Protected Friend Sub CallHandleAdjustHeight()

                If Me.TreeView IsNot Nothing Then Me.TreeView.HandleAdjustHeight(0, 0)
            End Sub


            '     * Property returns the next node up a level, if it is a partially expanded tree
            '     * it will return the next visible node.
            Public ReadOnly Property PrevVisibleNode() As BBTreeView.BBTreeNode
                Get
                    Return BBVisTreeNodeColl.getPrevVisible(Me)
                End Get
            End Property

            '     * Property returns the next node down the tree, if it is partially expanded
            '     * it will return the next  visible node.
            Public ReadOnly Property NextVisibleNode() As BBTreeView.BBTreeNode
                Get

                    Return BBVisTreeNodeColl.getNextVisible(Me)

                End Get
            End Property

            Public Overridable Property PrevNode() As BBTreeView.BBTreeNode
                Get
                    ' Function returns the previous node in a sibling relationship with
                    ' this node.  Thus if the nodes next node is node e then Me = e.nextnode
                    Return mPrev
                End Get
                Set(ByVal value As BBTreeView.BBTreeNode)
                    ' prevent circular references and attachment to nodes already attached
                    If value Is Me.mPrev OrElse IsOffspring(value) Then Exit Property

                    Dim h As Boolean = (mParent Is Nothing OrElse IsHidden)
                    Dim TreeView As BBTreeView = Me.TreeView
                    ' Setting Nothing moves this node to the front of its current parent. Any
                    ' other value places this node directly after value, under value's parent.
                    If value Is Nothing Then
                        InvalidateClient(False, False, False, False)
                        Me.SelfDetach(True)
                        If Me.mParent IsNot Nothing Then
                            If Me.mParent.mFirst IsNot Nothing Then
                                Me.mParent.mFirst.mPrev = Me
                                Me.mNext = Me.mParent.mFirst
                            End If
                            Me.mParent.mFirst = Me
                            If Me.Parent.mLast Is Nothing Then
                                Me.mParent.mLast = Me
                            End If
                        End If
                        mPrev = Nothing
                    Else
                        InvalidateClient(Not mParent Is value.Parent, False, False, False)
                        Me.SelfDetach(False)
                        Me.mParent = value.mParent
                        Me.mNext = value.mNext
                        If mNext IsNot Nothing Then
                            mNext.mPrev = Me
                        End If
                        value.mNext = Me
                        mPrev = value
                        If mParent IsNot Nothing Then
                            ' When inserting after the parent's last child, this node becomes the
                            ' new last child.
                            If mParent.mLast Is value Then
                                mParent.mLast = Me
                            End If
                        End If
                    End If
                    Dim txv As BBTreeView = Me.TreeView
                    InvalidateClient(True, True, True, False)
                    If IsHidden = False OrElse h = False Then
                        If TreeView Is txv And TreeView IsNot Nothing Then
                            TreeView.HandleAdjustHeight(0, 0)
                        Else

                            If TreeView IsNot Nothing Then
                                TreeView.HandleRemoveItem(Me)
                                TreeView.HandleAdjustHeight(0, 0)
                            End If
                            If txv IsNot Nothing Then
                                txv.HandleAdjustHeight(0, 0)

                            End If
                        End If
                    End If
                End Set
            End Property

            Protected Friend Overridable Sub OnRemove()
                ' A node without a parent is left untouched. Removal goes through the parent's
                ' Nodes collection rather than unlinking directly.
                If Parent IsNot Nothing Then
                    Parent.Nodes.Remove(Me)
                End If
            End Sub

            Public Sub Remove()
                OnRemove()
            End Sub


            Public Overridable Property NextNode() As BBTreeView.BBTreeNode

                Get
                    Return Me.mNext
                End Get
                Set(ByVal value As BBTreeView.BBTreeNode)
                    ' prevent circular references and attachment to nodes already attached
                    If value Is Me.mNext OrElse IsOffspring(value) Then Exit Property

                    Dim h As Boolean = (mParent Is Nothing OrElse IsHidden)
                    Dim TreeView As BBTreeView = Me.TreeView

                    InvalidateClient(False, False, False, False)

                    ' Setting Nothing moves this node to the end of its current parent. Any other
                    ' value places this node directly before value, under value's parent.
                    If value Is Nothing Then
                        Me.SelfDetach(True)
                        If Me.mParent IsNot Nothing Then
                            If Me.mParent.mLast IsNot Nothing Then
                                Me.mParent.mLast.mNext = Me
                                Me.mPrev = Me.mParent.mLast
                            End If
                            Me.mParent.mLast = Me
                            If Me.mParent.mFirst Is Nothing Then
                                mParent.mFirst = Me
                            End If
                        End If
                        mNext = Nothing
                    Else

                        Me.SelfDetach(False)
                        Me.mParent = value.mParent
                        Me.mPrev = value.mPrev
                        If Me.mPrev IsNot Nothing Then
                            mPrev.mNext = Me
                        End If
                        value.mPrev = Me
                        mNext = value
                        If mParent IsNot Nothing Then
                            ' When inserting before the parent's first child, this node becomes
                            ' the new first child.
                            If mParent.mFirst Is value Then
                                mParent.mFirst = Me
                            End If
                        End If
                    End If
                    Dim txv As BBTreeView = Me.TreeView
                    InvalidateClient(True, True, True, False)
                    If IsHidden = False OrElse h = False Then
                        If TreeView Is txv And TreeView IsNot Nothing Then
                            TreeView.HandleAdjustHeight(0, 0)
                        Else

                            If TreeView IsNot Nothing Then
                                TreeView.HandleRemoveItem(Me)
                                TreeView.HandleAdjustHeight(0, 0)
                            End If
                            If txv IsNot Nothing Then
                                txv.HandleAdjustHeight(0, 0)

                            End If
                        End If
                    End If
                End Set
            End Property


            '     * Property returns a collection of the current values stored (or referenced)
            '     * by this node
            Public Property DataValues() As DataSection
                Get
                    ' Created on first access, so this getter never returns Nothing.
                    If mDataSection Is Nothing Then
                        mDataSection = New DataSection
                    End If
                    Return mDataSection
                End Get
                Set(ByVal value As DataSection)
                    ' Replacing the values invalidates the cached text size, so the node is
                    ' re-measured with the new text.
                    mDataSection = value
                    ' if the data section is changed by a BL or by serialization,
                    ' then the text cache should be invalidated
                    InvalidateTextSize()


                End Set
            End Property


            Public Sub New()
            End Sub

            Public Sub New(ByVal Text As Object)
                ' A single value becomes a one-element value array with no image.
                Me.New(New Object() {Text}, Nothing)
            End Sub

            Public Sub New(ByVal Text As Object, ByVal ImageKey As String)
                Me.New(New Object() {Text}, ImageKey)
            End Sub


            Public Sub New(ByVal Values() As Object, ByVal ImageKey As String)

                DataValues.SetValueArray(Values)
                mImageKey = ImageKey

                ' The image is looked up only when an image key is given.
                If mImageKey IsNot Nothing Then mImg = ResourceImages.GetImage(mImageKey, False)

            End Sub


            Friend Sub New(ByVal TreeControl As BBTreeView)

                mTreeview = TreeControl
                ' A node built with a tree control starts expanded. One built with Nothing keeps
                ' the default expand state.
                If mTreeview IsNot Nothing Then mExpand = BBTreeNodeExpandState.expanded
            End Sub

            Public Function getBounds() As Rectangle
                ' Returns the absolute Node coordinate in screen referance, of
                ' this object.

                If Me.TreeView IsNot Nothing Then
                    ' Outside a tree the function falls through and returns an empty rectangle.
                    Return Me.TreeView.GetNodeRect(Me)
                End If
                ' returning an empty rectangle
            End Function


            Public Sub SortOffspring(ByVal bAscending As Boolean)
                ' This overload sorts deep, on column 0.
                SortOffspring(True, bAscending, 0)
            End Sub


            Public Sub SortOffspring(ByVal bDeep As Boolean, ByVal bAscending As Boolean)
                SortOffspring(bDeep, bAscending, 0)
            End Sub

#End Region

        End Class
#End Region


    End Class


End Namespace
