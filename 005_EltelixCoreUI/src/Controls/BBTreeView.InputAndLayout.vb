Imports Eltelix.CoreUI.DrawingResources

Namespace Controls
    Partial Public Class BBTreeView
        Inherits BBTranslucentControlBase

#Region " Private Methods and Members "

        ''' <summary>
        ''' Returns the largest right edge in the subtree and sets oMaxItem to the node that
        ''' produced it. Children are measured only when expandstate is expanded. A Nothing node
        ''' returns 0 and leaves oMaxItem unchanged.
        ''' </summary>
        Private Function getMaxCX(ByVal oNode As BBTreeNode, _
                                   ByVal expandstate As BBTreeNode.BBTreeNodeExpandState, _
                                   ByRef oMaxItem As BBTreeNode) As Integer
            If oNode Is Nothing Then Return 0

            Dim cx As Integer
            Dim ochildnode As BBTreeNode
            Dim omaxchild As BBTreeNode
            Dim cxChild As Integer
            Dim r As Rectangle

            getRects(oNode, oNode.Level, 0, 18, Nothing, Nothing, Nothing, r, 0, False)
            cx = r.Right
            oMaxItem = oNode

            If expandstate = BBTreeNode.BBTreeNodeExpandState.expanded Then

                ochildnode = oNode.FirstNode
                omaxchild = Nothing

                Do While Not ochildnode Is Nothing
                    cxChild = getMaxCX(ochildnode, ochildnode.ExpandState, omaxchild)
                    ' Strictly greater, so on a tie the parent, or the earlier sibling, stays as
                    ' oMaxItem.
                    If cxChild > cx Then
                        cx = cxChild
                        oMaxItem = omaxchild
                    End If
                    ochildnode = ochildnode.NextNode
                Loop
            End If
            Return cx
        End Function

        ''' <summary>
        ''' When AutoRedraw is False the cached size is cleared and AutoScrollMinSize is left as it
        ''' was. bInvalidate and rInvRgn are then ignored, so a passed region is not disposed on
        ''' that path.
        ''' </summary>
        Protected Friend Sub doSizeChange(Optional ByVal bInvalidate As Boolean = False, Optional ByVal rInvRgn As Region = Nothing)

            If mRoot Is Nothing Then Return

            If AutoRedraw = False Then
                mCalcdSize = Size.Empty
            Else
                mCalcdSize = New Size(mRoot.ClientCX, mRoot.ClientCY)
                If Columns.Count > 0 Then
                    mCalcdSize.Width = Columns.Width
                Else
                    ' Without root lines the root indent is not drawn, so one and a half line
                    ' offsets are trimmed using integer division. For example, an offset of 9
                    ' removes 9 + 4 = 13.
                    If ShowRootLines = False Then mCalcdSize.Width -= LINEVERTOFFSET + (LINEVERTOFFSET \ 2)
                End If

                ' Nodes are drawn below the column headings (see NodeOrigin), so the scrollable
                ' height must include them.
                mCalcdSize.Height += Columns.TotalHeadingHeight

                'size scrollable portion of window
                Me.AutoScrollMinSize = mCalcdSize
                If bInvalidate Then
                    ' doInvalidate(Region) disposes the region it is given, so a caller must not
                    ' use rInvRgn after this call.
                    If rInvRgn Is Nothing Then doInvalidate() Else doInvalidate(rInvRgn)
                End If
            End If
        End Sub

        ''' <summary>
        ''' True only for an undefined state, or for a collapsed node that has a first child. An
        ''' expanded node, or a collapsed node with no children, is refused.
        ''' </summary>
        Private Function OkToExpand(ByVal o As BBTreeNode) As Boolean
            If o Is Nothing Then Return False
            If o.ExpandState <> BBTreeNode.BBTreeNodeExpandState.undefined AndAlso _
                (o.ExpandState <> BBTreeNode.BBTreeNodeExpandState.collapsed OrElse o.FirstNode Is Nothing) Then Return False
            Return True
        End Function


#End Region

#Region " Friend Methods "


        ''' <summary>
        ''' Both the height and width invalidators clear the whole cached size, so either one forces
        ''' a full recalculation.
        ''' </summary>
        Protected Friend Sub InvalidateClientHeight()
            mCalcdSize = Size.Empty
        End Sub

        Protected Friend Sub InvalidateClientWidth()
            mCalcdSize = Size.Empty
        End Sub

        Protected Friend Sub HandleHeirarchyChange(ByVal o As BBTreeNode)
            If Not o Is Nothing Then
                If o.IsOffspringOf(mRoot) = False AndAlso _
                    SelectedNodes.NodeIsSelected(o) Then            'theoretically this shouldnt happen
                    SelectedNodes.SetSelected(o, False, False)
                End If
            End If

            ' Drops the widest-node reference if that node is no longer under the root, so it is
            ' never measured or kept alive after removal.
            If Not mMaxRight Is Nothing Then
                'make sure that the max right saveing mechanism has not lost it's node (theoretically should not happen)
                If mMaxRight.IsOffspringOf(mRoot) = False Then mMaxRight = Nothing
            End If

            ' The cached scroll target must not outlive the node's place in the tree.
            If o Is mCacheScroll Then mCacheScroll = Nothing

            'resize
            doSizeChange(True)
        End Sub

        ''' <summary>
        ''' Unlike HandleHeirarchyChange, this neither checks mMaxRight nor resizes.
        ''' </summary>
        Protected Friend Sub HandleRemoveItem(ByVal o As BBTreeNode)
            If Not o Is Nothing Then
                If o.IsOffspringOf(mRoot) = False AndAlso _
                    SelectedNodes.NodeIsSelected(o) Then            'theoretically this shouldnt happen
                    SelectedNodes.SetSelected(o, False, False)
                End If
            End If

            If o Is mCacheScroll Then mCacheScroll = Nothing

        End Sub

        ''' <summary>
        ''' dy and dx are ignored. The whole size is recalculated every time.
        ''' </summary>
        Protected Friend Sub HandleAdjustHeight(ByVal dy As Integer, Optional ByVal dx As Integer = 0)
            doSizeChange(True)
        End Sub


        Protected Friend Sub HandleCheck(ByVal onode As BBTreeNode, ByVal bCheck As Boolean)
            If onode Is Nothing Then Return
            Dim ocancel As New BBTreeViewCancelEventArgs(onode)
            Dim oargs As New BBTreeViewEventArgs(onode)
            Dim oCurSibling As BBTreeNode

            If bCheck Then
                RaiseEvent BeforeCheck(Me, ocancel)
                If ocancel.Cancel Then Return

                'unselect anything in conflict
                If onode.CheckBoxStyle = BBTreeNode.BBTreeNodeCheckStyle.OptionButton Then

                    ' Option-button checks are exclusive among siblings, so every other sibling is
                    ' cleared in both directions. mChecked is written directly, so no
                    ' BeforeUnCheck or AfterUnCheck is raised for them.
                    oCurSibling = onode.PrevNode
                    Do While Not oCurSibling Is Nothing
                        If oCurSibling.mChecked Then
                            oCurSibling.mChecked = False
                            oCurSibling.Invalidate()
                        End If
                        oCurSibling = oCurSibling.PrevNode
                    Loop

                    oCurSibling = onode.NextNode
                    Do While Not oCurSibling Is Nothing
                        If oCurSibling.mChecked Then
                            oCurSibling.mChecked = False
                            oCurSibling.Invalidate()
                        End If
                        oCurSibling = oCurSibling.NextNode
                    Loop

                End If

                onode.mChecked = bCheck
                onode.Invalidate()

                RaiseEvent AfterCheck(Me, oargs)

                ' Only the first value is offered the state change. The old state is built by
                ' negating Checked. An extra repaint happens only when StateChange returns True.
                Dim v As Object = onode.Value(0)
                If ((Not v Is Nothing) AndAlso _
                    (TypeOf v Is IBBOwnerDrawnItem) AndAlso _
                    (CType(v, IBBOwnerDrawnItem).StateChange(Me, _
                    New OwnerDrawFlyOverState(Enabled, onode.Selected, Not onode.Checked, onode Is MouseOverNode), _
                    New OwnerDrawFlyOverState(Enabled, onode.Selected, onode.Checked, onode Is MouseOverNode)))) Then
                    onode.Invalidate()
                End If

            Else
                RaiseEvent BeforeUnCheck(Me, ocancel)
                If ocancel.Cancel Then Return
                onode.mChecked = bCheck
                onode.Invalidate()
                RaiseEvent AfterUnCheck(Me, oargs)

                Dim v As Object = onode.Value(0)
                If ((Not v Is Nothing) AndAlso _
                    (TypeOf v Is IBBOwnerDrawnItem) AndAlso _
                    (CType(v, IBBOwnerDrawnItem).StateChange(Me, _
                    New OwnerDrawFlyOverState(Enabled, onode.Selected, Not onode.Checked, onode Is MouseOverNode), _
                    New OwnerDrawFlyOverState(Enabled, onode.Selected, onode.Checked, onode Is MouseOverNode)))) Then
                    onode.Invalidate()
                End If
            End If
        End Sub

        Protected Friend Sub EnsureVisible(ByVal o As BBTreeNode)
            If o Is Nothing Then Return
            Dim ochild As BBTreeNode = o
            Dim oparent As BBTreeNode = o.Parent

            'make sure that all parents are expanded (this will render this node visible)
            Do While Not oparent Is Nothing
                If oparent.IsRoot Then Exit Do
                If ochild.IsHidden Then
                    oparent.ExpandState = BBTreeNode.BBTreeNodeExpandState.expanded
                End If
                oparent = oparent.Parent
            Loop

            ScrollNodeIntoView(o)
        End Sub

        ''' <summary>
        ''' Returns False only when a BeforeSelect handler sets Skip on an unforced call. A
        ''' cancelled select still returns True. OnKeyDown relies on this: False makes it try the
        ''' next visible node in the direction of travel. A forced call ignores both Skip and
        ''' Cancel.
        ''' </summary>
        Protected Friend Function HandleSelect(ByVal o As BBTreeNode, _
                                            ByVal bSelect As Boolean, _
                                            Optional ByVal bforceevent As Boolean = False, Optional ByVal bEnsureVisible As Boolean = False) As Boolean
            'if you attach a blank event to the select and unselect events then clicking on items will yield a double redraw
            'by checking for another condition I can eliminate the blank event condition and save the redraw time
            'the other condition is that bSelect=TRUE thats where the if condition came from

            If bEnsureVisible Then EnsureVisible(o)

            'see if the selected item changes
            If bforceevent OrElse SelectedNodes.causesAnchorChange(o, bSelect) Then

                Dim oPrevNode As BBTreeNode
                Dim ocancel As BBTreeViewCancelEventArgs
                Dim oargs As BBTreeViewEventArgs

                oPrevNode = SelectedNode
                ocancel = New BBTreeViewCancelEventArgs(o)
                oargs = New BBTreeViewEventArgs(o)

                'ALWAYS call before event (even though we are trying to set it the same as it is.
                'this allows an opportunity to set skip to true and avoid simplex grid row selection

                'fire event
                RaiseEvent BeforeSelect(Me, ocancel)

                'IF WERE SKIPPING THIS THEN IT DOESNT MATTER WHAT HAPPENED BEFORE, RETURN FALSE
                If ocancel.Skip AndAlso Not bforceevent Then Return False

                'fire "set" only if event is not cancelled
                If (Not ocancel.Cancel) OrElse bforceevent Then

                    SelectedNodes.SetSelected(o, bSelect, True)

                    RaiseEvent AfterSelect(Me, oargs)
                    RaiseEvent SelectionChanged(Me, New EventArgs)
                End If

            Else
                ' Without an anchor change no Before/After events fire. SelectionChanged is raised
                ' only when SetSelected reports a change.
                If SelectedNodes.SetSelected(o, bSelect, True) Then RaiseEvent SelectionChanged(Me, New EventArgs)
            End If

            ' Accessibility clients are notified on every path except a skipped select.
            If Not maccess Is Nothing Then maccess.NotifyClients(AccessibleEvents.Selection)

            Return True

        End Function


        Protected Friend Sub HandleExpand(ByVal o As BBTreeNode, _
                                        ByVal NewState As BBTreeNode.BBTreeNodeExpandState)
            If o Is Nothing Then Return
            If NewState = o.ExpandState Then Return


            Dim ocancel As New BBTreeViewCancelEventArgs(o)
            Dim oargs As New BBTreeViewEventArgs(o)
            Dim bHidden As Boolean = o.IsHidden
            ' Captured before mExpand changes. It records whether the children were shown, so it
            ' can be compared with whether they will be shown under NewState.
            Dim bHasKids As Boolean = (o.ExpandState = BBTreeNode.BBTreeNodeExpandState.expanded AndAlso Not o.FirstNode Is Nothing)

            If NewState = BBTreeNode.BBTreeNodeExpandState.expanded Then
                RaiseEvent BeforeExpand(Me, ocancel)
            ElseIf NewState = BBTreeNode.BBTreeNodeExpandState.collapsed Then
                RaiseEvent BeforeCollapse(Me, ocancel)
            Else
                ' Any state other than expanded or collapsed is cancelled before an event is
                ' raised, so the After branch below only ever sees those two.
                ocancel.Cancel = True
            End If

            'continue after handled
            If ocancel.Cancel Then Return

            Dim bNeedResize As Boolean

            Try
                If Not o.IsHidden Then
                    ' Only when child visibility actually flips does the client area change size.
                    ' Otherwise, for example collapsing a node with no children, repainting the
                    ' node alone is enough.
                    If bHasKids <> (NewState = BBTreeNode.BBTreeNodeExpandState.expanded AndAlso Not o.FirstNode Is Nothing) Then
                        'not just invalidating from here down
                        If bHasKids Then
                            o.mExpand = NewState
                            'InvalidateClient sends value of "bInvFromVisParent"
                            'InvalidateClient(FALSE) sends value of "bInvFromCollapsed"
                            'original was InvalidateClient(FALSE) but audit of InvalidateClient showed
                            'that it was "logically suited" to InvalidateClient(TRUE)
                            o.InvalidateClient(True)            'collapsed
                        Else
                            o.mExpand = NewState
                            'InvalidateClient sends value of "bInvFromVisParent"
                            'InvalidateClient(TRUE) sends value of "bInvFromCollapsed"
                            'original was InvalidateClient(TRUE) but audit of InvalidateClient showed
                            'that it was "logically suited" to InvalidateClient(FALSE)
                            o.InvalidateClient(False)           'expanded
                        End If
                        doSizeChange(True)
                    Else
                        o.mExpand = NewState
                        o.Invalidate()
                    End If
                Else
                    ' A hidden node only stores its new state. Nothing is redrawn or resized, but
                    ' the After event is still raised below.
                    o.mExpand = NewState
                End If

            Finally

            End Try

            If NewState = BBTreeNode.BBTreeNodeExpandState.expanded Then
                RaiseEvent AfterExpand(Me, oargs)
            Else
                RaiseEvent AfterCollapse(Me, oargs)
            End If


        End Sub

        Private Sub HandleFocusChange()
            ' Runs on gain and loss of focus alike. An empty selection is filled with the first
            ' node. This assumes mRoot is set.
            If SelectedNode Is Nothing AndAlso Not mRoot.FirstNode Is Nothing Then
                mRoot.FirstNode.Selected = True
            Else
                ' Setting Selected can run handlers that remove the node, so SelectedNode is read
                ' again rather than reused.
                If Not SelectedNode Is Nothing Then
                    'test for null because after setting selected (true), onselect event can remove this node (model has been modified in this event)
                    SelectedNode.Invalidate()
                Else
                    'invalidate whole tree because we have selection, but nothing is selected
                    doInvalidate(New Rectangle(0, 0, ClientSize.Width, 18))
                End If
            End If
        End Sub

#End Region

#Region " Protected Methods "

        Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Return
            MyBase.OnGotFocus(e)
            HandleFocusChange()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Return
            MyBase.OnLostFocus(e)
            HandleFocusChange()
        End Sub

        Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Return
            MyBase.OnEnter(e)
            HandleFocusChange()
        End Sub

        Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Return
            MyBase.OnLeave(e)
            HandleFocusChange()
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            If IsDisposedControl(Me) Then Return
            ' A pending idle handler from an earlier press is unhooked so it cannot run for this
            ' press. The ignore flag is reset for the new gesture.
            RemoveHandler Application.Idle, AddressOf Me.MouseIdleHandler
            mbIgnoreMouseEvents = False
            Dim oPt As Point = New Point(e.X, e.Y)

            Try

                If e.Button = MouseButtons.Left Then
                    SetMouseDownNode(NodeFromPt(oPt))
                Else
                    SetMouseDownNode(Nothing)
                End If

                'now handle expand operation
                ' Asked once: a right click in the heading opens the column menu in this call.
                Dim bHeaderHandled As Boolean = Columns.HandleTVMouseDown(e)
                If Not bHeaderHandled AndAlso e.Button = MouseButtons.Left Then

                    ' Exit Try continues after the Finally block, so the base MouseDown is still
                    ' raised.
                    If MouseDownNode Is Nothing Then Exit Try

                    If getExpandRect(MouseDownNode).Contains(oPt) Then
                        MouseDownNode.ToggleExpand()
                    ElseIf (e.Button = MouseButtons.Left) AndAlso FullRowSelect Then
                        If Not MouseDownNode Is Nothing Then
                            HandleSelect(MouseDownNode, True)
                            'if clicked on selected node VSDN seems to ensure that it scrolled into view
                            If SelectedNode Is MouseDownNode Then Me.ScrollNodeIntoView(MouseDownNode, True)
                        End If
                        ' Selection happens on mouse down only with FullRowSelect. Otherwise mouse
                        ' up just moves the anchor and toggles the check box.
                        AddHandler Application.Idle, AddressOf Me.MouseIdleHandler
                    End If

                Else
                    ' Set when the column headers consumed the press. It stays set until the next
                    ' mouse down, so the matching mouse up and double click are ignored.
                    mbIgnoreMouseEvents = True
                    'WE WERE NOTIFIED ABOUT A POSSIBLE RIGHT HANDLED HEADER 
                    'EVENT HOWEVER NO SORT OCCURED RATHER A RIGHT CLICK OCCURED OVER REGULAR BELOW HEADER
                    'SPACE THEREFORE MAKE A CALL TO MY BASE TO FIRE MOUSE DOWN EVENT
                    If e.Button = MouseButtons.Right AndAlso _
                            Not bHeaderHandled Then
                        MyBase.OnMouseDown(e)
                    End If

                End If
            Finally
                'mMouseDownNode should be cleared in OnMouseUp().
            End Try


            If mbIgnoreMouseEvents Then Return

            MyBase.OnMouseDown(e)

            'so the isActive property can be fixed
            'make sure that you correct the highlight now if nessessary
            SetMouseOverNode()

        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            If IsDisposedControl(Me) Then Return

            RemoveHandler Application.Idle, AddressOf Me.MouseIdleHandler

            Try

                'let output window handle
                If Not Columns.HandleTVMouseUP(e) AndAlso Not mbIgnoreMouseEvents Then

                    If e.Button <> MouseButtons.Left Then Exit Try

                    Dim oPt As Point = New Point(e.X, e.Y)
                    Dim oNode As BBTreeNode
                    Dim oexpandrect As Rectangle

                    'GET a New point here because you have fired some events (Click,DblClick, etc)
                    'that can actually expand the tree
                    oNode = NodeFromPt(oPt)

                    ' Acts only when the button is released over the same node it was pressed on.
                    ' The node is looked up again because handlers may have expanded the tree.
                    If Not oNode Is Nothing And oNode Is MouseDownNode Then


                        oexpandrect = getExpandRect(MouseDownNode)
                        'if you dont care about it then handle mouse up
                        If Not oexpandrect.Contains(oPt) Then
                            'possibly implement selection here yourself.  
                            SelectedNodes.AnchorItem = oNode
                            If SelectedNode Is oNode Then Me.ScrollNodeIntoView(oNode, True)

                            Dim oCheckRect As Rectangle = getCheckRect(MouseDownNode)
                            ' A check toggles on release inside the check rectangle of the pressed
                            ' node.
                            If (oCheckRect.Contains(oPt)) Then
                                MouseDownNode.Checked = Not MouseDownNode.Checked
                            End If

                        End If
                    End If


                Else

                    'WE WERE NOTIFIED ABOUT A POSSIBLE RIGHT HANDLED HEADER 
                    'EVENT HOWEVER NO SORT OCCURED RATHER A RIGHT CLICK OCCURED OVER REGULAR BELOW HEADER
                    'SPACE THEREFORE MAKE A CALL TO MY BASE TO FIRE MOUSE UP EVENT
                    mbIgnoreMouseEvents = True
                End If
            Finally
                ' Always cleared, including when the headers handled the release or the button was
                ' not Left.
                SetMouseDownNode(Nothing)
            End Try


            If mbIgnoreMouseEvents Then Return

            'make sure that you correct the highlight now if nessessary
            MyBase.OnMouseUp(e)
            SetMouseOverNode()

        End Sub

        Protected Overrides Sub OnInvalidated(ByVal e As System.Windows.Forms.InvalidateEventArgs)
            If IsDisposedControl(Me) Then Return
            If AutoRedraw = True Then
                MyBase.OnInvalidated(e)
            Else
                doInvalidate(e.InvalidRect)
            End If
        End Sub

        Private Sub doInvalidate()
            doInvalidate(ClientRectangle)
        End Sub

        Private Sub doInvalidate(ByVal r As Rectangle)
            If r.IsEmpty Then Return

            If AutoRedraw = True Then
                Invalidate(r)
            Else
                ' With AutoRedraw off, invalidations are accumulated into mInvRgn instead of being
                ' sent to the window.
                If mInvRgn Is Nothing Then
                    mInvRgn = New Region(r)
                Else
                    'append invalidation to force repaint later...\
                    mInvRgn.Union(r)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Takes ownership of rgn and always disposes it. It is cloned when stored because the
        ''' original does not survive this call.
        ''' </summary>
        Private Sub doInvalidate(ByVal rgn As Region)
            If rgn Is Nothing Then Return

            If AutoRedraw = True Then
                Invalidate(rgn)
            Else
                If mInvRgn Is Nothing Then
                    mInvRgn = rgn.Clone
                Else
                    'append invalidation to force repaint later...\
                    mInvRgn.Union(rgn)
                End If
            End If
            rgn.Dispose()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            If IsDisposedControl(Me) Then Return
            HandleRender(e.Graphics, e.ClipRectangle, ClientRectangle, NodeOffset(), NodeOrigin())
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Return
            MyBase.OnSizeChanged(e)
            doSizeChange()
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Return
            RemoveHandler Application.Idle, AddressOf Me.MouseIdleHandler

            Try
                'let output window handle
                If Not Columns.HandleTVDblClick(e) AndAlso Not mbIgnoreMouseEvents Then

                    'only fire this if ctrl not pressed
                    If LastKeyDownArgs Is Nothing OrElse (False = LastKeyDownArgs.Control AndAlso _
                                False = LastKeyDownArgs.Shift AndAlso _
                                False = LastKeyDownArgs.Alt) Then

                        'if we are here then 
                        'clicked on a row not a column
                        Dim oPt As Point = PointToClient(Control.MousePosition)
                        Dim oNode As BBTreeNode
                        Dim ownerdrawrect As Rectangle

                        'get a New point here because you have fired some events (Click,DblClick, etc)
                        'that can actually expand the tree
                        oNode = NodeFromPt(oPt)
                        If Not oNode Is Nothing Then
                            'if you dont care about it then handle mouse up
                            If getExpandRect(oNode).Contains(oPt) = False Then
                                ownerdrawrect = getCheckRect(oNode)
                                ' Double clicks on the expand box or check box are already handled
                                ' by the single clicks. They neither toggle again nor raise the
                                ' base event.
                                If ownerdrawrect.Contains(oPt) = False Then
                                    oNode.Selected = True
                                    If SelectedNode Is oNode Then Me.ScrollNodeIntoView(oNode, True)

                                    oNode.ToggleExpand()
                                    MyBase.OnDoubleClick(e)
                                End If
                            End If
                        Else
                            MyBase.OnDoubleClick(e)
                        End If
                    End If

                    ' Returning here skips setting the ignore flag, which is only for clicks
                    ' handled by the headers.
                    Return
                End If

                'WE WERE NOTIFIED ABOUT A POSSIBLE RIGHT HANDLED HEADER 
                'EVENT HOWEVER NO SORT OCCURED RATHER A RIGHT CLICK OCCURED OVER REGULAR BELOW HEADER
                'SPACE THEREFORE MAKE A CALL TO MY BASE TO FIRE DBL CLK EVENT
                mbIgnoreMouseEvents = True
            Finally
            End Try

        End Sub

        ''' <summary>
        ''' Sign-extends the low 16 bits. For example, &amp;H12348000 gives -32768 and
        ''' &amp;H00017FFF gives 32767.
        ''' </summary>
        Private Function LoWord(ByVal dw As Integer) As Short
            If ((dw And &H8000&) <> 0) Then
                LoWord = dw Or &HFFFF0000
            Else
                LoWord = dw And &HFFFF&
            End If
            Return LoWord
        End Function

        ''' <summary>
        ''' Signed high 16 bits. For example, &amp;H00050000 gives 5 and &amp;HFFFE0000 gives -2.
        ''' </summary>
        Private Function HiWord(ByVal dw As Integer) As Short
            Return (dw And &HFFFF0000) \ &H10000
        End Function
        ''' <summary>
        ''' A one-shot idle handler. It unhooks itself and clears the flag so a later request can
        ''' schedule it again.
        ''' </summary>
        Private Sub HandleDelayedInv(ByVal sender As Object, ByVal args As EventArgs)
            RemoveHandler Application.Idle, AddressOf Me.HandleDelayedInv
            mbDelayedInvalidate = False
            'fire an invalidation to get redraw
            'running only the BG is more efficient here
            doInvalidate()
        End Sub
        Protected Overrides Function OnBeforeScrollBG(ByVal m As System.Windows.Forms.Message) As Boolean
            If IsDisposedControl(Me) Then Return False

            Select Case BackgroundScrollMode
                Case EBackgroundScrollMode.ScrollBGInBothDirections

                    'BG is scrollable both vertically and horiz
                    If Columns.TotalHeadingHeight > 0 Then
                        ' With headings, the heading strip is repainted after scrolling.
                        doInvalidate(New Rectangle(0, 0, ClientSize.Width, Columns.TotalHeadingHeight))
                    Else

                        'Mouse Moving Repaint whats needed for trails solution
                        If FullRowSelect AndAlso Focused AndAlso Not SelectedNode Is Nothing Then
                            SelectedNode.Invalidate()
                            Return False
                        End If


                    End If

            End Select
            'all other situations allow native background scrolling impl
            Return MyBase.OnBeforeScrollBG(m)

        End Function

        Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Return
            ' The cached size is cleared before repainting so the new font's metrics are measured.
            InvalidateClientHeight()
            InvalidateClientWidth()
            doInvalidate()
            MyBase.OnFontChanged(e)
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            If IsDisposedControl(Me) Then Return
            Dim oNode As BBTreeNode = SelectedNode
            Dim binc As Boolean
            Dim bdec As Boolean

            Select Case e.KeyCode
                Case Keys.Space
                    'check not select
                    If HasCheckRect(oNode) Then
                        oNode.Checked = Not oNode.Checked
                    End If
                Case Keys.Subtract
                    If Not oNode Is Nothing Then
                        If Not oNode.FirstNode Is Nothing AndAlso _
                            oNode.ExpandState = BBTreeNode.BBTreeNodeExpandState.expanded Then
                            oNode.ToggleExpand()
                        End If
                    End If
                Case Keys.Add
                    If Not oNode Is Nothing Then
                        If oNode.ExpandState <> BBTreeNode.BBTreeNodeExpandState.expanded Then
                            oNode.ToggleExpand()
                        End If
                    End If
                Case Keys.Left
                    ' Ctrl with an arrow key scrolls 5 pixels without moving the selection. The
                    ' base KeyDown is not raised.
                    If e.Control Then AdjustScrollPos(New Size(-5, 0)) : e.Handled = True : Return
                    If Not oNode Is Nothing Then
                        If Not oNode.FirstNode Is Nothing AndAlso _
                             oNode.ExpandState = BBTreeNode.BBTreeNodeExpandState.expanded Then
                            oNode.ToggleExpand()
                        ElseIf oNode.IsRoot = False AndAlso Not oNode.Parent Is Nothing AndAlso _
                               oNode.Parent.IsRoot = False Then
                            ' Moves to the parent, but never onto the root, which is not displayed
                            ' as a node.
                            oNode = oNode.Parent
                        End If
                    End If

                Case Keys.Right
                    If e.Control Then AdjustScrollPos(New Size(5, 0)) : e.Handled = True : Return
                    If Not oNode Is Nothing Then
                        If Not oNode.FirstNode Is Nothing AndAlso _
                            oNode.ExpandState = BBTreeNode.BBTreeNodeExpandState.expanded Then
                            ' On an expanded node Right moves to its first visible child instead
                            ' of toggling.
                            oNode = oNode.NextVisibleNode
                        Else
                            If OkToExpand(oNode) Then oNode.ToggleExpand()
                        End If
                    End If
                Case Keys.Down
                    binc = True
                    If e.Control Then AdjustScrollPos(New Size(0, 5)) : e.Handled = True : Return
                    If Not oNode Is Nothing Then
                        oNode = oNode.NextVisibleNode
                        If oNode Is Nothing Then
                            ' At the bottom the selection stays on the last visible node instead
                            ' of wrapping.
                            oNode = BBVisTreeNodeColl.getLastVisible(mRoot)
                        End If
                    End If
                    If oNode Is Nothing Then oNode = mRoot.FirstNode
                Case Keys.Up
                    bdec = True
                    If e.Control Then AdjustScrollPos(New Size(0, -5)) : e.Handled = True : Return
                    If Not oNode Is Nothing Then
                        oNode = oNode.PrevVisibleNode
                    End If
                    If oNode Is Nothing Then oNode = mRoot.FirstNode
                Case Keys.Return
                    If Not oNode Is Nothing Then
                        oNode.ToggleExpand()
                    End If
                Case Keys.PageDown
                    binc = True
                    If e.Control Then AdjustScrollPos(New Size(0, ClientSize.Height)) : e.Handled = True : Return
                    If Not oNode Is Nothing Then
                        Dim orect As Rectangle = GetNodeRect(oNode)
                        ' Probes one client height below the middle of the current row. If no node
                        ' is there, the last visible node is used.
                        oNode = NodeFromPt(New Point(orect.Left, DrawHelpers.MidPt(orect.Top, orect.Height) + ClientSize.Height))
                    End If
                    If oNode Is Nothing Then oNode = BBVisTreeNodeColl.getLastVisible(mRoot)
                Case Keys.PageUp
                    bdec = True
                    If e.Control Then AdjustScrollPos(New Size(0, -ClientSize.Height)) : e.Handled = True : Return
                    If Not oNode Is Nothing Then
                        Dim orect As Rectangle = GetNodeRect(oNode)
                        oNode = NodeFromPt(New Point(orect.Left, DrawHelpers.MidPt(orect.Top, orect.Height) - ClientSize.Height))
                    End If
                    If oNode Is Nothing Then oNode = mRoot.FirstNode
                Case Keys.Home
                    binc = True
                    ' AutoScrollPosition.Y is zero or negative when scrolled, so passing it
                    ' scrolls back to the top.
                    If e.Control Then AdjustScrollPos(New Size(0, AutoScrollPosition.Y)) : e.Handled = True : Return
                    oNode = mRoot.FirstNode
                Case Keys.End
                    bdec = True
                    If e.Control Then AdjustScrollPos(New Size(0, AutoScrollMinSize.Height - ClientSize.Height)) : e.Handled = True : Return
                    oNode = BBVisTreeNodeColl.getLastVisible(mRoot)
                Case Else
                    MyBase.OnKeyDown(e)
                    Return
            End Select

            'we have eaten the event and our code will handle it
            e.Handled = True

            ' Walks past nodes whose selection was skipped, moving down for Down/PageDown/Home and
            ' up for Up/PageUp/End. For any other key the first attempt ends the loop whatever
            ' HandleSelect returned.
            While (Not oNode Is Nothing)
                If HandleSelect(oNode, True) Then Exit While
                If binc Then
                    oNode = oNode.NextVisibleNode
                ElseIf bdec Then
                    oNode = oNode.PrevVisibleNode
                Else : Exit While
                End If
            End While
            If Not oNode Is Nothing AndAlso oNode Is SelectedNode Then Me.ScrollNodeIntoView(oNode, True)

            MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
            If IsDisposedControl(Me) Then Return False
            ' These keys are claimed as input keys so Windows Forms delivers them to OnKeyDown
            ' rather than using them for dialog navigation.
            Select Case keyData
                Case Keys.Subtract, Keys.Add, Keys.Shift Or Keys.Subtract, Keys.Shift Or Keys.Add
                    Return True
                Case Keys.Control Or Keys.Down, Keys.Control Or Keys.Up
                    Return True
                Case Keys.Control Or Keys.Left, Keys.Control Or Keys.Right
                    Return True
                Case Keys.Control Or Keys.PageUp, Keys.Control Or Keys.PageDown
                    Return True
                Case Keys.Control Or Keys.Home, Keys.Control Or Keys.End
                    Return True
                Case Keys.Down, Keys.Up, Keys.Enter, Keys.PageDown, Keys.PageUp, Keys.Home, Keys.End, Keys.Left, Keys.Right
                    Return True
                Case Else
                    Return MyBase.IsInputKey(keyData)
            End Select
        End Function

        Protected Overrides Sub OnSystemColorsChanged(ByVal e As EventArgs)
            If IsDisposedControl(Me) Then Return
            'Color coming back
            If Not mExpandBox Is Nothing Then mExpandBox.Dispose()
            mExpandBox = Nothing
            MyBase.OnSystemColorsChanged(e)
        End Sub

        Protected Overrides ReadOnly Property BGBrushRectangle() As System.Drawing.Rectangle
            Get
                If IsDisposedControl(Me) Then Return Nothing
                ' Each scroll mode offsets the background by the node offset only along the axis
                ' it scrolls. The size never drops below the client size.
                If Me.BackgroundScrollMode = EBackgroundScrollMode.DontScrollBG Then
                    Return New Rectangle(0, 0, Size.Width, Size.Height)
                ElseIf Me.BackgroundScrollMode = EBackgroundScrollMode.ScrollBGHorizontally Then
                    'scroll background horizontally with tree and do not tile
                    Return New Rectangle(NodeOffset.X, _
                                         0, _
                                         Math.Max(Size.Width, AutoScrollMinSize.Width), _
                                         Size.Height)
                ElseIf Me.BackgroundScrollMode = EBackgroundScrollMode.ScrollBGVertically Then
                    'scroll background vertically with tree and do not tile
                    Return New Rectangle(0, _
                                        NodeOffset.Y, _
                                        Size.Width, _
                                        Math.Max(Size.Height, AutoScrollMinSize.Height))
                ElseIf BackgroundImage Is Nothing Then
                    'no background image, dont bother drawing
                    Return New Rectangle(NodeOffset.X, NodeOffset.Y, _
                        Math.Max(Size.Width, AutoScrollMinSize.Width), _
                        Math.Max(Size.Height, AutoScrollMinSize.Height))
                Else
                    Return MyBase.BGBrushRectangle
                End If
            End Get
        End Property

        ''' <summary>
        ''' AutoScrollPosition is negative when scrolled. For example, 40 pixels down with 20-pixel
        ''' headings gives Y = -40 + 20 = -20.
        ''' </summary>
        Protected Friend Function NodeOffset() As Point
            'return scroll points + indent offset
            Return New Point(AutoScrollPosition.X + NodeOrigin.X, AutoScrollPosition.Y + NodeOrigin.Y)
        End Function

        ''' <summary>
        ''' The origin sits just below the column headings and ignores scrolling.
        ''' </summary>
        Protected Friend Function NodeOrigin() As Point
            'return scroll points + indent offset
            Return New Point(0, Columns.TotalHeadingHeight)
        End Function

        Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
            If IsDisposedControl(Me) Then Return
            ' While rendering is frozen nothing is drawn, not even the headings.
            If RenderringFrozen Then Return

            MyBase.OnPaintBackground(pevent)
            ' Headings are drawn after the base background so they paint over it.
            Columns.DrawHeaders(pevent.Graphics, pevent.ClipRectangle, moHdrTheme)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            If IsDisposedControl(Me) Then Return
            If Columns.HandleTVMouse(e) Then Return

            'handles resize icons if on line
            MyBase.OnMouseMove(e)

            ' During a left-button drag the mouse-over node is not re-evaluated. OnMouseUp
            ' corrects it.
            If e.Button <> MouseButtons.Left Then
                'if we are rendering due to left mouse button cursor drag then DO NOT stress MouseOverItem
                'Therefore if a left mouse button is involved then DO NOT re-evaluate MouseOverItem other
                'then at OnMouseUp where it will be checked once more and if incorrect corrected
                SetMouseOverNode()
            Else
                If Not mbIgnoreMouseEvents Then
                    Me.MouseIdleHandler(Me, System.EventArgs.Empty)
                End If
            End If

        End Sub

        Private Sub SetMouseDownNode(ByVal Value As BBTreeNode)
            ' Reassigning the same node is a no-op, so the check highlight is not recalculated.
            If mMouseDownNode Is Value Then Return

            mMouseDownNode = Value
            Dim check As Rectangle = Nothing

            If Not mMouseDownNode Is Nothing Then
                check = getCheckRect(mMouseDownNode)
            End If

            ' With no node the rectangle is empty, so Contains is False and the highlight is
            ' cleared.
            If check.Contains(PointToClient(Control.MousePosition)) Then
                ' Clearing mActiveCheck first makes the ActiveCheckRect setter treat an identical
                ' rectangle as a change, so it repaints.
                If check.Equals(mActiveCheck) Then
                    'so that the active check rect invalidates
                    mActiveCheck = Rectangle.Empty
                End If

                ActiveCheckRect = check
            Else
                ActiveCheckRect = Rectangle.Empty
            End If
        End Sub

#End Region

    End Class

End Namespace
