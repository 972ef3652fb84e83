Imports System.Drawing.Drawing2D
Imports Eltelix.CoreUI.DrawingResources

Namespace Controls

    ''' <summary>
    ''' Strip of tabs that is also a read-only ICollection of its BBTabItem objects. Tab rectangles
    ''' are stored unscrolled, starting at X = 2, and ScrollPos.X (zero or negative) is added only
    ''' when painting and subtracted when hit-testing.
    ''' </summary>
    Public Class BBTabBar
        Inherits BBTranslucentControlBase
        Implements System.Collections.ICollection

#Region "Tab Item requirements"

        ''' <summary>
        ''' A booiler plate class for tab items.
        ''' </summary>
        ''' <remarks>a better tab bar should somehow enable turning the flat effect on/off and allow you to derive from BBTabItem to get more interesting
        ''' tab items with close buttons and images and that kind of thing. That should be done in the combo that derived the specifics.</remarks>
        Public Class BBTabItem
            Private mTag As Object
            Private mValue As Object
            Private mControl As Control
            Private mbar As BBTabBar
            Private mSize As Size
            Private mVisible As Boolean = True
            Private mEnabled As Boolean = True
            Private mTip As String
            Private mRect As Rectangle

            Public Sub New()

            End Sub

            Public Sub New(ByVal sText As String)
                mValue = sText
            End Sub

            Public Property Tag() As Object
                Get
                    Return mTag
                End Get
                Set(ByVal Value As Object)
                    mTag = Value
                End Set
            End Property

            ''' <summary>
            ''' The control which gets activated when the tab gets selected.
            ''' </summary>
            ''' <remarks>tab bars, if they exist ,are generally to facilitate control swapping within some parent control. However, note that
            ''' the activation of the control does not make this control some type of UI mediator pattern.</remarks>
            Public Property Control() As Control
                Get
                    Return mControl
                End Get
                Set(ByVal value As Control)
                    mControl = value
                End Set
            End Property

            Friend Property Parent() As BBTabBar
                Get
                    Return mbar
                End Get
                Set(ByVal value As BBTabBar)
                    mbar = value
                End Set
            End Property

            ''' <summary>
            ''' The size is calculated based on the current font and the tab value if it is not set.
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks>If you need the TabBar or a derived TabBar to create different sized tabs with different kinds of shapes, then you 
            ''' should set the size.</remarks>
            Friend Property Size() As Size
                Get
                    ''This takes care of the default font currently
                    If mSize.IsEmpty AndAlso Parent IsNot Nothing AndAlso Parent.IsHandleCreated Then
                        'Calculate the size and cache it
                        Dim f As Font
                        ' Measuring happens only when no size is cached and the bar's handle
                        ' exists. Before that the empty size is returned without caching, so the
                        ' next read tries again.
                        If Selected Then
                            f = Parent.Font
                        ElseIf Parent IsNot Nothing Then
                            f = Parent.Font
                        End If
                        Dim g As Graphics
                        Try
                            g = Parent.CreateGraphics()
                            Dim sf As StringFormat = DrawHelpers.GenericStringFormat(StringFormatFlags.NoWrap)
                            ' The access-key marker takes no width when measuring. Drawing uses
                            ' Show, which only underlines the key character, so both agree on the
                            ' text width.
                            sf.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Hide
                            Me.mSize = DrawHelpers.MeasureObject(g, Value, f, New SizeF(10000, 10000), sf, Parent, Nothing, Nothing).ToSize()
                        Catch ex As Exception
                        Finally
                            ' A failed measurement is swallowed. The padding alone (12 x 4) is
                            ' then cached and is kept until Value is set or a remeasure is forced.
                            If g IsNot Nothing Then g.Dispose()
                        End Try

                        'Make room for the 3d border
                        Me.mSize.Width += 12
                        ' Padding leaves room for the tab border. For example, text measured at 50
                        ' x 13 gives a cached size of 62 x 17.
                        Me.mSize.Height += 4
                    End If
                    Return mSize
                End Get
                Set(ByVal value As Size)
                    mSize = value
                End Set
            End Property

            ''' <summary>
            ''' Allows the tab to be hidden without completely strippoing it.
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Property Visible() As Boolean
                Get
                    Return mVisible
                End Get
                Set(ByVal value As Boolean)
                    'This property should cause the autoscroll information to be invalidated
                    If Not mVisible.Equals(value) Then
                        mVisible = value
                        ' Only a real change triggers a relayout, and that relayout also repaints.
                        If Parent IsNot Nothing Then
                            Parent.CalcTabs(True)
                        End If
                    End If
                End Set
            End Property
            Public Property Enabled() As Boolean
                Get
                    Return mEnabled
                End Get
                Set(ByVal value As Boolean)
                    mEnabled = value
                End Set
            End Property
            Public Property Selected() As Boolean
                Get
                    If Parent IsNot Nothing Then
                        ' Selection is held only by the bar, so a tab with no parent never reports
                        ' itself as selected.
                        Return Parent.SelectedItem Is Me
                    End If
                    Return False
                End Get
                Set(ByVal value As Boolean)
                    If Parent IsNot Nothing Then
                        ' True goes through SelectedItem, so a BeforeTabSelected handler can still
                        ' refuse it. False clears the selection only when this tab is the selected
                        ' one.
                        If value Then
                            Parent.SelectedItem = Me
                        ElseIf Selected Then
                            Parent.SelectedItem = Nothing
                        End If
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Usually a string or some other object.  The value is what is rendered in the tab
            ''' </summary>
            ''' <remarks></remarks>
            Public Property Value() As Object
                Get
                    Return mValue
                End Get
                Set(ByVal value As Object)
                    mValue = value
                    'When the size is empty and the size is needed it will be calculated.
                    mSize = System.Drawing.Size.Empty

                    ' The cached size was just emptied, so this relayout measures the new value
                    ' again.
                    If Parent IsNot Nothing Then
                        Parent.CalcTabs(True)
                    End If
                End Set
            End Property

            Public Property ToolTipText() As String
                Get
                    Return mTip
                End Get
                Set(ByVal value As String)
                    mTip = value
                End Set
            End Property

            Private mState As BBThemeMgr.EGenericThemePartStates
            Public Enum ETabEdges
                Left = 1
                Right = 2
                Both = 3
            End Enum


            ''' <summary>
            ''' This will be called with the right themedata. It should draw the best it cand use the provided data. The Render will see
            ''' if it is necessary to do something other than render normally.
            ''' </summary>
            ''' <param name="gr">The graphics object</param>
            ''' <param name="r">The rectangle to be painted in</param>
            ''' <param name="Edges">What kind of edges to render</param>
            ''' <remarks>If adventurous you could try to see if the caller can pass by reference but this shouldn't be called by users.
            ''' This should be overridden. To draw the tab skin. (Draw the lower edge to so it will play nicely with other skins.)
            ''' Overidden Render should always call this in the end, but it should see if there is a skin first.</remarks>
            Friend Sub Render(ByVal gr As Graphics, ByVal r As Rectangle, ByVal otheme As BBThemeMgr, ByVal Edges As ETabEdges)
                ' OnRender is the overridable step. Render only forwards to it.
                OnRender(gr, r, otheme, Edges)
            End Sub
            Public Function Rect() As Rectangle
                Return mRect
            End Function
            Public Function Rect(ByVal Offset As Point) As Rectangle
                ' Rectangle is a structure, so offsetting the copy leaves the stored mRect
                ' unscrolled.
                Rect = mRect
                Rect.Offset(Offset)
            End Function
            Friend Sub SetRect(ByVal r As Rectangle)
                mRect = r
            End Sub
            Protected Overridable Sub OnRender(ByVal gr As Graphics, ByVal r As Rectangle, ByVal otheme As BBThemeMgr, ByVal Edges As ETabEdges)
                Dim tabFont As Font
                Dim sf As StringFormat = DrawHelpers.GenericStringFormat(StringFormatFlags.NoWrap, StringAlignment.Center, StringAlignment.Center)
                sf.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show


                If Parent IsNot Nothing Then
                    tabFont = Parent.Font
                    If Not Selected Then
                        ' An unselected tab is lowered by 2 pixels and shortened by 3. The
                        ' selected tab is kept 1 pixel taller, so it stands above its neighbours
                        ' and over the pane's top line.
                        r.Height -= 3
                        r.Y += 2
                    Else
                        r.Height += 1
                    End If
                End If
                Dim bUseThemes As Boolean = (otheme IsNot Nothing)
                If bUseThemes Then
                    'Do the theme thing
                    Dim part As BBThemeMgr.EThemePart
                    part = BBThemeMgr.EThemePart.TabItem
                    If Selected Then
                        part = CType(BBThemeMgr.EThemePart.TabTopItem, BBThemeMgr.EThemePart)
                    End If

                    ' ETabEdges (0, Left 1, Right 2, Both 3) is added to the part value. The edge
                    ' variants are therefore picked by enum offset from TabItem or TabTopItem, and
                    ' renumbering ETabEdges changes which part is drawn.
                    part += CType(Edges, BBThemeMgr.EThemePart)
                    Using pko As BBThemeMgr.ThemePartWithState = otheme.Item(gr, r, part, Me.State)
                        pko.FillBackground()
                        ' Text is placed inside the part's client area, not across the full tab
                        ' bounds.
                        pko.Bounds = pko.ClientRect

                        pko.Font = tabFont
                        pko.DrawText(DrawHelpers.FormatValue(Value), sf)
                    End Using

                ElseIf Selected Then


                    gr.FillRectangle(DrawHelpers.BrushCache.GetSolidBrush(Parent.BackColor), r)
                    Dim Line As Color
                    Line = DrawHelpers.BlendColors(SystemColors.Control, SystemColors.ControlDarkDark, 67)


                    ' DrawRectangle covers Width + 1 pixels, so the width is reduced by one to
                    ' keep the right border inside the tab.
                    r.Width -= 1
                    gr.DrawRectangle(DrawHelpers.BrushCache.GetPen(Line), r)
                    ' This restores the full width for the text rectangle below.
                    r.Width += 1 'Why do we do this?

                    'Leave two pixels along the left / right edgee to we get a clean separation
                    r.Height -= 2
                    DrawHelpers.RenderObject(Value, Parent, New OwnerDrawTextParams(gr, r, tabFont, sf, SystemBrushes.ControlText))
                Else

                    ' This cancels the earlier downward shift of 2 while keeping the 3-pixel
                    ' shorter height.
                    r.Y -= 2
                    DrawHelpers.RenderObject(Value, Parent, New OwnerDrawTextParams(gr, r, tabFont, sf, DrawHelpers.BrushCache.GetSolidBrush(SystemColors.ControlDark)))
                    ' The separator is drawn on the tab's right edge and inset 2 pixels from the
                    ' top and 5 from the bottom.
                    gr.DrawLine(DrawHelpers.BrushCache.GetPen(SystemColors.ControlDark), r.Right - 1, r.Y + 2, r.Right - 1, r.Bottom - 5)

                End If
            End Sub

            'If the renderer needs to have access to the current state of the tab then this will
            'take care of it.

            Friend Property State() As BBThemeMgr.EGenericThemePartStates
                Get
                    Return mState
                End Get
                Set(ByVal value As BBThemeMgr.EGenericThemePartStates)
                    mState = value
                End Set
            End Property

        End Class
#End Region

#Region "Tab Event args"
        Public Class BBTabBarEventArgs
            Inherits EventArgs
            Private mNode As BBTabItem
            Public ReadOnly Property TabItem() As BBTabItem
                Get
                    Return mNode
                End Get
            End Property
            Public Sub New(ByVal oTab As BBTabItem)
                mNode = oTab
            End Sub
        End Class
        Public Class BBTabBarCancelEventArgs
            Inherits BBTabBarEventArgs
            Private mCancel As Boolean
            Private mSkip As Boolean
            Public Property Cancel() As Boolean
                Get
                    Return mCancel
                End Get
                Set(ByVal value As Boolean)
                    'Should this only be allowed to be one way
                    If mCancel = False Then
                        ' This works as a one-way latch. Once a handler sets Cancel to True, later
                        ' handlers cannot set it back to False.
                        mCancel = value
                    End If
                End Set
            End Property
            Public Property Skip() As Boolean
                Get
                    Return mSkip
                End Get
                Set(ByVal value As Boolean)
                    'Should this only be allowed to be one way
                    If mSkip = False Then
                        ' Like Cancel, this latches at True.
                        mSkip = value
                    End If
                End Set
            End Property

            Public Sub New(ByVal oTab As BBTabItem)
                MyBase.New(oTab)
            End Sub

        End Class
#End Region

#Region "Events"
        ''' <summary>
        ''' Raised by the SelectedItem setter before anything changes. The TabItem may be Nothing
        ''' when the selection is being cleared, and SelectedItem still returns the old tab here.
        ''' </summary>
        Public Event BeforeTabSelected(ByVal sender As Object, ByVal args As BBTabBarCancelEventArgs)
        ''' <summary>
        ''' Raised only when the change was not cancelled. SelectedItem already returns the new tab.
        ''' </summary>
        Public Event AfterTabSelected(ByVal sender As Object, ByVal args As BBTabBarEventArgs)
#End Region

        Private WithEvents mSpin As BBSpin



        ''' <summary>
        ''' Access item by index into the collection
        ''' </summary>
        ''' <param name="Index"></param>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Item(ByVal Index As Integer) As BBTabItem
            ' An out-of-range index returns Nothing rather than throwing.
            If Index >= 0 AndAlso Index < Count Then Return CType(mItems(Index), BBTabItem)
        End Function

        Public Function IndexOf(ByVal oTab As BBTabItem) As Integer
            Return mItems.IndexOf(oTab)
        End Function

        Public Sub RemoveAt(ByVal Index As Integer)
            If Index >= 0 AndAlso Index < Count Then
                Dim oTab As BBTabItem = Item(Index)
                ' Focus, hover and selection references are cleared first, so painting and
                ' keyboard handling never reach a removed tab.
                If mFocusTab Is oTab Then
                    mFocusTab = Nothing
                End If
                If mMouseItem Is oTab Then
                    mMouseItem = Nothing
                End If

                ' Removing the selected tab clears the selection directly, and no selection events
                ' are raised.
                If mSelected Is oTab Then
                    mSelected = Nothing
                End If
                mItems.RemoveAt(Index)
                CalcTabs()
            End If
        End Sub

        Private mScrollSize As Size
        Private mScrollPos As Point

        Private Property ScrollSize() As Size
            Get
                Return mScrollSize
            End Get
            Set(ByVal value As Size)
                ' Repaints only when the required width really changes.
                If Not mScrollSize.Equals(value) Then
                    mScrollSize = value
                    Invalidate()
                End If
            End Set
        End Property

        Private Property ScrollPos() As Point
            Get
                'Check to see if scrollpos is valid and if not adjust the value
                Dim pt As Point = mScrollPos
                ' The stored offset is clamped on every read into the range from (ClientSize -
                ' ScrollSize) up to 0. For example, 500 wide content in a 300 wide client gives an
                ' X between -200 and 0, and content narrower than the client always gives 0.
                If ScrollSize.Width + pt.X < ClientSize.Width Then
                    pt.X = ClientSize.Width - ScrollSize.Width
                End If
                If pt.X > 0 OrElse ScrollSize.Width < ClientSize.Width Then pt.X = 0

                If ScrollSize.Height + pt.Y < ClientSize.Height Then
                    pt.Y = ClientSize.Height - ScrollSize.Height
                End If
                If pt.Y > 0 OrElse ScrollSize.Height < ClientSize.Height Then pt.Y = 0
                Return pt
            End Get
            Set(ByVal value As Point)
                ' The raw value is stored unclamped. Readers only ever see the clamped value from
                ' the getter.
                If Not mScrollPos.Equals(value) Then
                    mScrollPos = value
                    Invalidate()
                End If
            End Set
        End Property


        Private mFocusTab As BBTabItem
        Private mSelected As BBTabItem
        Private mItems As ArrayList


        ''' <summary>
        ''' Returns the usable tab (visible and enabled) reached from startTab in direction dir.
        ''' With dir = 0 and a usable start, the start itself is returned. If startTab is Nothing,
        ''' the search begins from the selected tab. If nothing usable is found, startTab is
        ''' returned unchanged, which may be Nothing or unusable.
        ''' </summary>
        Private Function FindFocusTab(ByVal startTab As BBTabItem, ByVal dir As Integer) As BBTabItem
            If startTab Is Nothing Then startTab = mSelected
            'If identical then we need to start from the current
            'Try to get the next/prev based on the dir
            If (dir <> 0) OrElse (startTab Is Nothing) OrElse (startTab.Visible = False) OrElse (startTab.Enabled = False) Then

                'Get the current object index. (-1 if no selection)
                Dim st As Integer = -1
                If startTab IsNot Nothing Then
                    st = mItems.IndexOf(startTab)
                End If
                Dim i As Integer
                ' dir = 0 searches forward first and then falls through to the backward pass
                ' below. An unusable start therefore moves to the next usable tab, or failing that
                ' to the previous one.
                If dir >= 0 Then 'Search for greater indexes
                    'page down
                    For i = st + 1 To mItems.Count - 1
                        Dim o As BBTabItem = CType(mItems(i), BBTabItem)
                        If o.Visible AndAlso o.Enabled Then
                            startTab = o
                            Return startTab
                        End If
                    Next i
                Else 'Search for smaller indexes
                    'page up
                    If st <= 0 Then st = mItems.Count
                    ' From index 0, or from no start at all, the backward search begins at the
                    ' last item. Left on the first tab therefore wraps to the last one.
                    For i = st - 1 To 0 Step -1
                        Dim o As BBTabItem = CType(mItems(i), BBTabItem)
                        If o.Visible AndAlso o.Enabled Then
                            startTab = o
                            Return startTab
                        End If
                    Next i
                End If

                'There wasn't a 'prev' focus (probably first, but maybe just hidden)
                'so try to go to the 'end' based on dir
                If dir <= 0 Then                 'Get the last item
                    ' For dir < 0 this scans from the last index down to the item after the start,
                    ' so a backward move wraps. For dir = 0 it scans the items before the start.
                    Dim hi As Integer = st - 1
                    Dim lo As Integer = 0
                    If dir < 0 Then
                        hi = mItems.Count - 1
                        lo = st + 1
                    End If
                    For i = hi To lo Step -1 'Try from the last index
                        Dim o As BBTabItem = CType(mItems(i), BBTabItem)
                        If o.Visible AndAlso o.Enabled Then
                            startTab = o
                            Return startTab
                        End If
                    Next i
                Else 'Get the first item
                    ' A forward search that ran off the end wraps to the items before the start.
                    For i = 0 To st - 1 'try from the first (to the previous)
                        Dim o As BBTabItem = CType(mItems(i), BBTabItem)
                        If o.Visible AndAlso o.Enabled Then
                            startTab = o
                            Return startTab
                        End If
                    Next i
                End If
                'At this point nothing else is available and we want to leave the selection as it is, so don't touch it.
            End If
            ' This is reached with the original start when every other tab is hidden or disabled.
            Return startTab

        End Function


        Private mMouseItem As BBTabItem
        Private Property TabWithFocus() As BBTabItem
            Get
                Return mFocusTab
            End Get
            Set(ByVal value As BBTabItem)
                ' A hidden or disabled tab is ignored and the previous focus is kept. Only Nothing
                ' clears the focus.
                If value IsNot Nothing Then
                    If value.Enabled AndAlso value.Visible AndAlso Not mFocusTab Is value Then
                        mFocusTab = value
                        Invalidate()
                    End If
                ElseIf mFocusTab IsNot Nothing Then
                    mFocusTab = Nothing
                    Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the tab tiem at the point
        ''' </summary>
        ''' <param name="pt">The point to test. This variable is clientrelative in the call. Parent client coords are calculated and tested against.</param>
        ''' <returns>A BBTabItem if found or Nothing</returns>
        ''' <remarks></remarks>
        Public Function HitTest(ByVal pt As Point) As BBTabItem
            ' Converts the client point to unscrolled tab coordinates. For example, with
            ' ScrollPos.X = -100, a click at X = 50 tests X = 150. Hidden tabs are skipped, and
            ' Nothing is returned if no tab contains the point.
            pt.Offset(-ScrollPos.X, 0)
            For Each o As BBTabItem In Me
                If o.Visible Then
                    If o.Rect.Contains(pt) Then
                        Return o
                    End If
                End If
            Next
        End Function

        Public Property SelectedItem() As BBTabItem
            Get
                Return mSelected
            End Get
            Set(ByVal value As BBTabItem)
                ' This amounts to "value differs from the current selection", so setting the same
                ' tab again raises no events.
                If (value Is Nothing AndAlso mSelected IsNot Nothing) OrElse value IsNot mSelected Then
                    Dim ee As New BBTabBarCancelEventArgs(value)
                    RaiseEvent BeforeTabSelected(Me, ee)
                    If Not ee.Cancel Then
                        CalcTabs()
                        Invalidate()
                        ' Assigned only after the Before event, so a cancel leaves the selection
                        ' and the display untouched.
                        mSelected = value
                        RaiseEvent AfterTabSelected(Me, New BBTabBarEventArgs(mSelected))
                    End If
                End If
            End Set
        End Property

        Public Sub Clear()
            ' Resets state in place. No selection events are raised, and the items' Parent
            ' references are not reset.
            mScrollSize = Size.Empty
            mFocusTab = Nothing
            mMouseItem = Nothing
            mSelected = Nothing
            mItems.Clear()
            CalcTabs(True)
        End Sub

        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            mItems.CopyTo(array, index)
        End Sub

        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                Return mItems.Count
            End Get
        End Property

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.ICollection.GetEnumerator
            Return mItems.GetEnumerator
        End Function

        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Return mItems.IsSynchronized
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return mItems.SyncRoot
            End Get
        End Property

        Public Function AddTab(ByVal oTab As BBTabItem) As BBTabItem
            mItems.Add(oTab)
            ' Parent must be set before the relayout, because a tab can measure its size only
            ' through its bar.
            oTab.Parent = Me
            CalcTabs(True)
            Return oTab
        End Function

        Public Function AddTab(ByVal sText As String) As BBTabItem
            Return AddTab(New BBTabItem(sText))
        End Function

        Public Sub New()
            Init()
        End Sub

        Private Sub Init()
            mItems = New ArrayList()
            mSpin = New BBSpin
            mSpin.LookLikeScrollButtons = True
            mSpin.Orientation = Orientation.Horizontal
            ' Room for two arrow buttons, each as wide as a horizontal scroll bar is high. The
            ' buttons stay hidden until UpdateScrollEnabled decides otherwise.
            mSpin.Width = SystemInformation.HorizontalScrollBarHeight * 2
            mSpin.Visible = False
            Controls.Add(mSpin)
        End Sub

        Private Function TabClientRect() As Rectangle
            Return New Rectangle(0, 0, ClientSize.Width, ClientSize.Height)
        End Function


        ''' <summary>
        ''' Synchronizes the rectangle elements with the datasource.
        ''' </summary>
        ''' <remarks>Don't pass boolean values please. Call the function and then invalidate/redraw/update whatever is called for.
        ''' This case is only an exception because that function is basically a private call.</remarks>
        Private Sub CalcTabs(Optional ByVal bInvalidate As Boolean = False, Optional ByVal bremeasure As Boolean = False)

            ' Guards calls that arrive before Init has created the list.
            If mItems Is Nothing Then Return

            'do the calcs.
            Dim r As Rectangle, tr As Integer
            r = TabClientRect()
            'Autosize, top justified.
            'calc all of the 'auto' sizes and scroll sizes.
            r.X = 1
            ' Starting with X = 1 and Width = 1 puts the first tab at X = 2.
            r.Width = 1

            For Each o As BBTabItem In Me
                If o.Visible Then
                    ' Visible tabs are packed edge to edge. For example, widths 40 and 60 give X
                    ' ranges 2-42 and 42-102, so the required width is 102. A hidden tab keeps its
                    ' old rectangle, but it is skipped by hit-testing and painting.
                    r.X = r.Right
                    If bremeasure Then
                        ' Emptying the cached size makes the Size getter measure the tab again.
                        o.Size = Size.Empty
                    End If
                    r.Width = o.Size.Width
                    o.SetRect(r)
                    tr = r.Right
                End If
            Next
            ' Scrolling is done here through ScrollPos, not by the base control's automatic
            ' scrolling.
            AutoScroll = False
            'TR gives us our required space....
            If Not IsDisposedControl(mSpin) Then
                ' The spin width is added so the last tab can scroll clear of the arrow buttons.
                ' With no visible tabs the required width is the spin width alone.
                tr = tr + mSpin.Width
            End If

            ScrollSize = New Size(tr, 0)
            UpdateScrollEnabled()
            If bInvalidate Then Invalidate()
        End Sub
        Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
            If RenderringFrozen Then
                Return
            End If
            MyBase.OnPaintBackground(pevent)
            Dim sunkenBackColor As New HSLColor(BackColor)
            Dim raisedBackColor As New HSLColor(ControlPaint.LightLight(BackColor))

            'Troop through the colleciton and make sure we get all of the visible items in the right place
            'Don't take the scrollposition into account when determining the heights, but be sure to
            'add it when determining the rendering points.

            Dim HotBack As HSLColor = sunkenBackColor
            HotBack.S *= (HotBack.L * 3) '= raisedBackColor.S
            HotBack.L += (raisedBackColor.L - HotBack.L) / 2
            Dim r As Rectangle 'For holding temp rect for ensureing edge allignment in the tab item drawing
            Dim selr As Rectangle 'For cacheing the selected tab location
            Dim selectedEdges As BBTabItem.ETabEdges

            'Ensure that subsequent item renders can keep from overdrawing to the 'hot'  item
            Dim moh As BBTabItem = MouseOverItem
            Dim st As Point = ScrollPos

            If SelectedItem IsNot Nothing Then
                selr = Rectangle.Inflate(SelectedItem.Rect, 2, 0)
                selr.Offset(st)
            End If
            DrawHelpers.GenericStringFormat()
            Dim bUseThemes As Boolean = (moTheme IsNot Nothing)

            r = ClientRectangle
            If Not Parent Is Nothing Then
                ' The pane band is aligned with the parent's left edge and spans the parent's
                ' width. It starts on the control's last row, so only its top edge is painted
                ' along the bottom of the strip.
                r.X -= Me.Bounds.X
                r.Width = Me.Parent.Width
                r.Height = 20
                r.Y = ClientRectangle.Bottom - 1
            End If
            If bUseThemes Then
                Using pko As BBThemeMgr.ThemePartWithState = moTheme.Item(pevent.Graphics, r, BBThemeMgr.EThemePart.TabPane)
                    pko.FillBackground()
                End Using
            Else
                pevent.Graphics.FillRectangle(DrawHelpers.BrushCache.GetSolidBrush(sunkenBackColor.Color), ClientRectangle)
                ControlPaint.DrawBorder(pevent.Graphics, ClientRectangle, SystemColors.Control, 0, ButtonBorderStyle.None, _
                    SystemColors.Control, 0, ButtonBorderStyle.None, _
                    SystemColors.Control, 0, ButtonBorderStyle.None, _
                    DrawHelpers.BlendColors(SystemColors.Control, SystemColors.ControlDarkDark, 67), 1, ButtonBorderStyle.Solid)
            End If

            Dim cnt As Integer
            ' Edges are assigned by position among visible tabs only, so hidden tabs do not count
            ' as first or last.
            Dim oo As System.Collections.ArrayList = New Collections.ArrayList(Count)

            For Each ooo As BBTabItem In Me
                If ooo.Visible Then
                    oo.Add(ooo)
                End If
            Next
            For Each o As BBTabItem In oo
                cnt += 1
                Dim edges As BBTabItem.ETabEdges = Nothing

                ' A lone tab gets both edges, the first of several gets the left edge and the last
                ' of several gets the right edge. All other tabs get 0.
                If cnt = oo.Count Then
                    If cnt <= 1 Then
                        edges = BBTabItem.ETabEdges.Both
                    Else
                        edges = BBTabItem.ETabEdges.Right
                    End If
                ElseIf cnt = 1 Then
                    edges = BBTabItem.ETabEdges.Left
                End If

                ' The selected tab is painted after the loop, so it can overlap its neighbours.
                If o Is SelectedItem Then
                    selr = o.Rect
                    selr.Offset(st)
                    selectedEdges = edges
                Else

                    If o Is moh Then
                        o.State = BBThemeMgr.EGenericThemePartStates.Hot
                    Else
                        o.State = BBThemeMgr.EGenericThemePartStates.Normal
                    End If
                    r = o.Rect(st)
                    ' Tabs outside the invalidated region are not drawn.
                    If pevent.Graphics.IsVisible(r) Then
                        o.Render(pevent.Graphics, r, moTheme, edges)
                    End If
                End If

            Next

            ' Painted last and widened by 2 pixels on each side, so it covers the separators of
            ' adjacent tabs.
            If SelectedItem IsNot Nothing AndAlso SelectedItem.Visible Then
                SelectedItem.State = BBThemeMgr.EGenericThemePartStates.Pushed
                SelectedItem.Render(pevent.Graphics, Rectangle.Inflate(SelectedItem.Rect(st), 2, 0), moTheme, selectedEdges)
            End If
            ' The focus rectangle is drawn after the selection, so it stays visible on the
            ' selected tab.
            If (TabWithFocus IsNot Nothing) AndAlso Focused Then 'ONly draw focus if we have focus
                selr = Rectangle.Inflate(TabWithFocus.Rect(st), -2, -2)
                selr.Height -= 1
                ControlPaint.DrawFocusRectangle(pevent.Graphics, selr)
            End If
            pevent.Graphics.ResetClip()
        End Sub

        'Why do we bother with this ?
        Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)
            If IsDisposedControl(Me) Then Exit Sub
            Dim sz As Size = Size
            MyBase.SetBoundsCore(x, y, width, height, specified)

            If Not sz.Equals(Size) Then
                CalcTabs(True)
                'If the control has grown then the behavior will be to adjust the scroll position up so we can see more of the scrollable area.
                'detect growth here and make that happen.
                If ClientSize.Width - ScrollSize.Width >= 0 Then
                    ' Once all content fits, the offset is returned to 0 so no tab stays scrolled
                    ' out of view.
                    AdjustScrollPos(New Size(0 - ScrollPos.X, 0))
                ElseIf ClientSize.Width - ScrollSize.Width >= ScrollPos.X Then
                    AdjustScrollPos(New Size(Math.Abs(ScrollPos.X) - Math.Abs(ClientSize.Width - ScrollSize.Width), 0))
                End If
            End If
        End Sub


        'What happens when it is clicked ? We select that tab and forcus it.
        Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Exit Sub
            MyBase.OnClick(e)
            ' The current cursor position is read here, not the position carried by a mouse event.
            Dim pt As Point = PointToClient(MousePosition)
            SetActiveTab(HitTest(pt))
        End Sub

        'Updates the scroll spin ability. Call only when you need to update the enabled states of the spin buttons.
        Private Sub UpdateScrollEnabled()
            If Not IsDisposedControl(mSpin) Then
                Dim showing As Boolean = False
                ' A negative offset means tabs are hidden on the left, which enables the left
                ' arrow.
                If ScrollPos.X < 0 Then
                    mSpin.UpEnabled = True
                    showing = True
                Else
                    mSpin.UpEnabled = False
                End If
                ' The right arrow is enabled while the scrolled end of the tabs, excluding the
                ' spin width, still reaches past the arrow buttons' left edge.
                If ScrollPos.X + (ScrollSize.Width - mSpin.Width) > mSpin.Left Then
                    mSpin.DownEnabled = True
                    showing = True
                Else
                    mSpin.DownEnabled = False
                End If

                Select Case ScrollStyle
                    Case ETabBarScrollStyle.AlwaysShow
                        mSpin.Visible = True
                    Case ETabBarScrollStyle.NeverShow
                        mSpin.Visible = False
                    Case ETabBarScrollStyle.AutoShow
                        mSpin.Visible = showing
                End Select
            End If
        End Sub

#Region "Scrolling Properties"
        Public Enum ETabBarScrollStyle
            AutoShow
            AlwaysShow
            NeverShow
        End Enum

        Private mScrollStyle As ETabBarScrollStyle
        Public Property ScrollStyle() As ETabBarScrollStyle
            Get
                Return mScrollStyle
            End Get
            Set(ByVal value As ETabBarScrollStyle)
                If Not value.Equals(mScrollStyle) Then
                    mScrollStyle = value
                    UpdateScrollEnabled()
                End If
            End Set
        End Property

        Private Sub HandleMouseScrollArrows(ByVal bleftArrow As Boolean)
            If Not IsDisposedControl(mSpin) Then
                UpdateScrollEnabled()
                Dim scrollWidth As Integer = 50
                If Count > 0 Then
                    ' One step is the average slot width over all items, hidden ones included. For
                    ' example, a 600 wide ScrollSize with 6 tabs scrolls 100 pixels per click, and
                    ' an empty bar steps 50.
                    scrollWidth = CInt(ScrollSize.Width / Count)
                End If

                ' A step is taken only when that arrow is enabled. Afterwards the enabled states
                ' are recomputed from the clamped offset.
                If bleftArrow AndAlso mSpin.UpEnabled Then 'Negative scroll
                    AdjustScrollPos(New Size(0 - scrollWidth, 0))
                    Invalidate()
                    UpdateScrollEnabled()
                ElseIf mSpin.DownEnabled Then 'Positive scroll
                    AdjustScrollPos(New Size(scrollWidth, 0))
                    Invalidate()
                    UpdateScrollEnabled()
                End If
            End If
        End Sub

        'Moves the specified tab into view if possible, by scrolling to show it at the appropriate edge of the tab bar
        Private Sub MoveIntoView(ByVal oTab As BBTabItem) 'Keeping this sub here to remind me to use it when I need it.
            If oTab Is Nothing Then Exit Sub

        End Sub

#End Region
        Public Sub SetActiveTab(ByVal oTab As BBTabItem)
            ' Only a visible, enabled tab that belongs to this bar can become active.
            If oTab IsNot Nothing AndAlso oTab.Visible AndAlso oTab.Enabled AndAlso Not oTab.Parent Is Nothing Then
                'Make sure the control is not disposed/cwhatever
                If oTab.Parent IsNot Me Then Exit Sub
                MoveIntoView(oTab) 'Move the tab into view
                TabWithFocus = oTab
                ' Focus moves even if a BeforeTabSelected handler cancels the selection.
                oTab.Selected = True
            End If
        End Sub


#Region "Wndproc Traps"
        Protected Overloads Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Exit Sub
            ' Once the handle exists, tabs can be measured, so every cached size is discarded and
            ' measured again.
            MyBase.OnHandleCreated(e)
            'Do all of the size stuff
            CalcTabs(True, True)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Exit Sub
            MyBase.OnGotFocus(e)
            ' On entering the control, focus goes to the current focus tab, or to the selected
            ' tab, or to the nearest usable tab.
            TabWithFocus = FindFocusTab(TabWithFocus, 0)
            Invalidate()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Exit Sub
            MyBase.OnLostFocus(e)
            Invalidate() 'I just want the color to change which indicates that the control had the focus
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
            If Not IsDisposedControl(Me) Then
                ' Claiming these keys keeps the form from using them for dialog navigation, so
                ' they reach OnKeyDown.
                Select Case keyData
                    Case Keys.Right, Keys.Left, Keys.Return, Keys.Up, Keys.Down, Keys.Home, Keys.End
                        Return True
                    Case Else
                        Return MyBase.IsInputKey(keyData)
                End Select
            End If
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            If IsDisposedControl(Me) Then Exit Sub

            Dim targTab As BBTabItem
            Select Case e.KeyCode
                Case Keys.Right, Keys.Down
                    ' Arrow keys move only the focus rectangle. The selection changes on Enter, a
                    ' click or an access key.
                    targTab = FindFocusTab(TabWithFocus, 1)
                Case Keys.Left, Keys.Up
                    targTab = FindFocusTab(TabWithFocus, -1)
                Case Keys.Enter
                    SetActiveTab(FindFocusTab(TabWithFocus, 0))
                    e.Handled = True
                    MyBase.OnKeyDown(e)
                    Exit Sub
                Case Keys.Home
                    If Count > 0 Then
                        ' Lands on the first usable tab, searching forward from index 0.
                        targTab = FindFocusTab(CType(mItems(0), BBTabItem), 0)
                    End If
                Case Keys.End
                    ' dir = -1 from index 0 starts at the last item, so End lands on the last
                    ' usable tab.
                    If Count > 0 Then
                        'Page down to the first good one
                        targTab = FindFocusTab(CType(mItems(0), BBTabItem), -1)
                    End If
                Case Else
                    MyBase.OnKeyDown(e)
                    Exit Sub
            End Select
            ' With an empty bar, Home and End leave targTab as Nothing, which clears the focus.
            e.Handled = True
            TabWithFocus = targTab
            MyBase.OnKeyDown(e)
        End Sub

#End Region

        Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
            If IsDisposedControl(Me) Then Return False
            'If the user presses the mnemonic key then if that tab already has the focus then select it (call chane selection funciton)
            'else set the focus.
            If Enabled AndAlso (ModifierKeys And Keys.Alt) = Keys.Alt Then
                ' Access keys work only with Alt held. The search starts after the focused tab and
                ' wraps around to include it. For example, with tabs "&Alpha" and "&Apple",
                ' repeated Alt+A presses alternate between them.
                Dim ofocusTab As BBTabItem = FindFocusTab(TabWithFocus, 0)
                If ofocusTab IsNot Nothing Then    'There exists a focus

                    Dim fi As Integer = mItems.IndexOf(ofocusTab)
                    For i As Integer = fi + 1 To mItems.Count - 1
                        Dim oit As BBTabItem = CType(mItems.Item(i), BBTabItem)
                        If oit IsNot Nothing Then
                            If oit.Visible AndAlso oit.Enabled Then
                                Dim sText As String = DrawHelpers.FormatValue(oit.Value)
                                If Len(sText) > 0 Then
                                    If IsMnemonic(charCode, sText) = True Then
                                        SetActiveTab(oit)
                                        ' Focus is pulled to the bar so the keyboard keeps working
                                        ' on the tab just chosen.
                                        If Not Focused AndAlso CanSelect Then [Select]()
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    Next

                    'Do half the loop
                    For i As Integer = 0 To fi
                        Dim oit As BBTabItem = CType(mItems.Item(i), BBTabItem)
                        If oit IsNot Nothing Then
                            If oit.Visible AndAlso oit.Enabled Then

                                Dim sText As String = DrawHelpers.FormatValue(oit.Value)
                                If Len(sText) > 0 Then
                                    If IsMnemonic(charCode, sText) = True Then
                                        SetActiveTab(oit)
                                        If Not Focused AndAlso CanSelect Then [Select]()
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    Next

                End If
            End If
            Return False
        End Function


        Protected Overrides Sub AdjustScrollPos(ByVal RelativeAmount As System.Drawing.Size)
            ' A positive width moves the offset further negative, which reveals tabs on the right.
            ' The result is clamped when ScrollPos is next read.
            ScrollPos = New Point(ScrollPos.X - RelativeAmount.Width, ScrollPos.Y - RelativeAmount.Height)
        End Sub

#Region "Coolthings - Mouse over stuff "
        'Mouse Stuff 
        Private Property MouseOverItem() As BBTabItem
            Get
                Return mMouseItem
            End Get
            Set(ByVal value As BBTabItem)

                ' Only the previous and the new hover rectangles are repainted, in scrolled
                ' coordinates.
                If Not (mMouseItem Is value) Then
                    If mMouseItem IsNot Nothing Then
                        Invalidate(mMouseItem.Rect(ScrollPos))
                    End If
                    mMouseItem = value
                    If mMouseItem IsNot Nothing Then
                        Invalidate(mMouseItem.Rect(ScrollPos))
                    End If
                End If
            End Set
        End Property

        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            'return okay with this class being not able to show mouseover effects.
            MyBase.OnMouseMove(e)
            Dim pt As New Point(e.X, e.Y)
            MouseOverItem = HitTest(pt)
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
            'Force the mousenode to invalidate
            MyBase.OnMouseLeave(e)
            MouseOverItem = Nothing

        End Sub
#End Region

        Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
            If Not IsDisposedControl(mSpin) Then
                ' The wheel is passed to the arrow buttons even when they are hidden.
                mSpin.HandleMouseWheel(e)
            End If
            MyBase.OnMouseWheel(e)
        End Sub


        'Theme Stuff
        Private moTheme As BBThemeMgr
        Protected Overrides Sub OnThemesChanged(ByVal e As System.Windows.Forms.PaintEventArgs)
            ' The previous theme is released before a new one is opened, so at most one is held.
            If moTheme IsNot Nothing Then moTheme.Dispose()
            moTheme = Nothing
            'check for our skin data
            Dim otheme As New BBThemeMgr(Handle, BBThemeMgr.EThemeClass.Tab)

            ' The theme is kept only when the tab pane part is defined. Otherwise moTheme stays
            ' Nothing and the non-theme drawing is used.
            If (otheme.IsPartDefined(BBThemeMgr.EThemePart.TabPane, BBThemeMgr.EGenericThemePartStates.Normal)) Then
                moTheme = otheme.Self
            Else
                otheme.Dispose()
            End If

            otheme = Nothing 'That does not dispose and release the object.

            If Not IsDisposedControl(mSpin) Then
                ' Scroll bar metrics can change with the theme, so the arrow width is taken again.
                mSpin.Width = SystemInformation.HorizontalScrollBarHeight * 2
            End If
        End Sub

        Protected Overrides Sub OnReleaseThemes(ByVal e As System.EventArgs)
            If moTheme IsNot Nothing Then moTheme.Dispose()
            moTheme = Nothing
        End Sub

        Private Sub mSpin_UpClicked(ByVal sender As Object, ByVal args As System.EventArgs) Handles mSpin.UpClicked
            HandleMouseScrollArrows(True)
        End Sub
        Private Sub mSpin_DownClicked(ByVal sender As Object, ByVal args As System.EventArgs) Handles mSpin.DownClicked
            HandleMouseScrollArrows(False)
        End Sub
        Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)
            If Not IsDisposedControl(mSpin) Then
                ' The arrow buttons are pinned to the right edge and centred vertically. CalcTabs
                ' counts their width as part of the scroll size.
                mSpin.Bounds = New Rectangle(ClientRectangle.Right - mSpin.Width, DrawHelpers.MidPt(0, Height - mSpin.Height), mSpin.Width, mSpin.Height)
            End If
        End Sub

    End Class
End Namespace
