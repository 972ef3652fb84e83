' Provides a two-button spin control whose buttons raise UpClicked and DownClicked, with
' auto-repeat while a button is held. LayoutRectangles splits the area into two buttons stored in
' mArrowBounds, HitTest maps a point to a button, and MouseOverItem and MouseDownItem track hover
' and press, invalidating only the affected buttons. Setting MouseDownItem to a button fires one
' click and starts a timer whose Elapsed handler keeps clicking at a shrinking interval until the
' press is cleared. Painting uses a Spin or ScrollBar theme from BBThemeMgr when available,
' otherwise ControlPaint scroll buttons.
Imports Eltelix.CoreUI.DrawingResources
Imports System.Drawing.Drawing2D
Imports System.drawing
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports System.Math
Imports System.Timers

Namespace Controls
    Public Class BBSpin
        Inherits BBTranslucentControlBase

        Public Event UpClicked(ByVal sender As Object, ByVal args As EventArgs)
        Public Event DownClicked(ByVal sender As Object, ByVal args As EventArgs)
        ''' <summary>
        ''' Repeat timer; it exists only while a button is pressed and is recreated on each press.
        ''' </summary>
        Private WithEvents mTimer As System.Timers.Timer
        Public Event OrientationChanged(ByVal sender As Object, ByVal args As EventArgs)

        Private mOrient As Orientation
        ''' <summary>
        ''' Delay in milliseconds before the first repeat click; Init sets it to 400.
        ''' </summary>
        Private mInitDelay As Int16
        Private mDelay As Int16
        ''' <summary>
        ''' Index 1 holds the up (or left) button bounds and index 2 the down (or right) one;
        ''' HitTest, InvalidateItem and OnPaint read the same indices.
        ''' </summary>
        Private mArrowBounds(2) As Rectangle

        Friend Enum EMouseOverItem
            None
            UpArrow
            DownArrow
        End Enum

        Private mMouseOver As EMouseOverItem
        Private mbScrollButtons As Boolean
        Private mbUpEnabled As Boolean
        Private mbDownEnabled As Boolean
        ''' <summary>
        ''' Hover and press are tracked separately; a button shows pressed only when both name it.
        ''' </summary>
        Private mMouseDown As EMouseOverItem

        Private moTheme As BBThemeMgr

        Public Property UpEnabled() As Boolean
            Get
                Return mbUpEnabled
            End Get
            Set(ByVal value As Boolean)
                If Not mbUpEnabled.Equals(value) Then
                    mbUpEnabled = value
                    InvalidateItem(EMouseOverItem.UpArrow)
                End If
            End Set
        End Property
        Public Property DownEnabled() As Boolean
            Get
                Return mbDownEnabled
            End Get
            Set(ByVal value As Boolean)
                If Not mbDownEnabled.Equals(value) Then
                    mbDownEnabled = value
                    InvalidateItem(EMouseOverItem.DownArrow)
                End If
            End Set
        End Property
        Public Property LookLikeScrollButtons() As Boolean
            Get
                Return mbScrollButtons
            End Get
            Set(ByVal value As Boolean)
                ' The theme class depends on this flag (ScrollBar versus Spin), so a held theme is
                ' rebuilt for the new class; when no theme is held, none is created here.
                If Not mbScrollButtons.Equals(value) Then
                    mbScrollButtons = value
                    If moTheme IsNot Nothing Then
                        moTheme.Dispose()
                        moTheme = Nothing
                        Dim oNewTheme As BBThemeMgr = New BBThemeMgr(Handle, ThemeClass)
                        If oNewTheme.ThemeAvailable Then
                            moTheme = oNewTheme.[Self]
                        Else
                            oNewTheme.Dispose()
                        End If
                    End If
                    LayoutRectangles()
                End If
            End Set
        End Property

        Private Function ThemeClass() As BBThemeMgr.EThemeClass
            If LookLikeScrollButtons Then
                Return BBThemeMgr.EThemeClass.ScrollBar
            Else
                Return BBThemeMgr.EThemeClass.Spin
            End If
        End Function

        ''' <summary>
        ''' The first button takes DrawHelpers.MidPt(0, size) along the orientation and the second
        ''' takes the remainder from the first's far edge, so together they cover the whole area
        ''' even for odd sizes. Hover is recomputed because the buttons may have moved under the
        ''' cursor.
        ''' </summary>
        Private Sub LayoutRectangles()
            ' Guards against calls made before the array field is initialised.
            If mArrowBounds Is Nothing Then Return

            Dim rScroll As Rectangle = BGBrushRectangle
            mArrowBounds(1) = rScroll
            mArrowBounds(2) = rScroll
            If Orientation = Windows.Forms.Orientation.Vertical Then
                mArrowBounds(1).Height = DrawHelpers.MidPt(0, mArrowBounds(1).Height)
                mArrowBounds(2).Height = rScroll.Height - mArrowBounds(1).Height
                mArrowBounds(2).Y = mArrowBounds(1).Bottom
            Else
                mArrowBounds(1).Width = DrawHelpers.MidPt(0, mArrowBounds(1).Width)
                mArrowBounds(2).Width = rScroll.Width - mArrowBounds(1).Width
                mArrowBounds(2).X = mArrowBounds(1).Right
            End If
            MouseOverItem = HitTest(PointToClient(MousePosition))
            Invalidate()
        End Sub

        Public Overridable Property Orientation() As Orientation
            Get
                Return mOrient
            End Get
            Set(ByVal value As Orientation)
                ' Switching orientation also snaps the thin dimension to the system scroll bar
                ' size: width for vertical, height for horizontal.
                If Not value.Equals(mOrient) Then
                    mOrient = value
                    If Orientation = Windows.Forms.Orientation.Vertical Then
                        Me.Width = SystemInformation.VerticalScrollBarWidth
                    Else
                        Me.Height = SystemInformation.HorizontalScrollBarHeight
                    End If

                    RaiseEvent OrientationChanged(Me, EventArgs.Empty)
                    LayoutRectangles()
                End If
            End Set
        End Property

        Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
            Cursor.Current = Cursors.Default ' Force the cursor because the VS dev wants a global entry in solution explorer that is shared among all developers for that project.  Why do they care?
            MouseOverItem = HitTest(New Point(e.X, e.Y))
            MyBase.OnMouseMove(e)
        End Sub

        Private Sub InvalidateItem(ByVal eWhat As EMouseOverItem)
            Select Case eWhat
                Case EMouseOverItem.DownArrow
                    Invalidate(mArrowBounds(2))
                Case EMouseOverItem.UpArrow
                    Invalidate(mArrowBounds(1))
            End Select
        End Sub

        ''' <summary>
        ''' A point over a disabled button counts as None, so disabled buttons never become hot or
        ''' pressed.
        ''' </summary>
        Private Function HitTest(ByVal Pt As Point) As EMouseOverItem
            If mArrowBounds(1).Contains(Pt) AndAlso UpEnabled Then Return EMouseOverItem.UpArrow
            If mArrowBounds(2).Contains(Pt) AndAlso DownEnabled Then Return EMouseOverItem.DownArrow
            Return EMouseOverItem.None
        End Function

        Private Property MouseOverItem() As EMouseOverItem
            Get
                Return mMouseOver
            End Get
            Set(ByVal value As EMouseOverItem)
                ' Both the old and new button are invalidated, so the highlight moves without
                ' repainting the whole control.
                If Not mMouseOver.Equals(value) Then
                    InvalidateItem(mMouseOver)
                    mMouseOver = value

                    InvalidateItem(mMouseOver)
                End If
            End Set
        End Property
        Private Property MouseDownItem() As EMouseOverItem
            Get
                Return mMouseDown
            End Get
            Set(ByVal value As EMouseOverItem)
                ' Any running timer is stopped and disposed before the new value is set, so
                ' releasing or switching buttons ends auto-repeat. A new press fires one click at
                ' once and starts a fresh timer at the initial delay; SynchronizingObject = Me
                ' makes Elapsed run on the control's thread.
                If Not mMouseDown.Equals(value) Then
                    InvalidateItem(mMouseDown)

                    If Not mTimer Is Nothing Then
                        mTimer.Stop()
                        mTimer.Dispose()
                        mTimer = Nothing
                    End If

                    mMouseDown = value

                    InvalidateItem(mMouseDown)

                    If mMouseDown <> EMouseOverItem.None Then
                        PerformClick()

                        mTimer = New Timers.Timer(mInitDelay)
                        mTimer.SynchronizingObject = Me
                        mTimer.Start()
                    End If
                End If
            End Set
        End Property

        Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
            MouseOverItem = EMouseOverItem.None
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
            MouseOverItem = HitTest(PointToClient(MousePosition))
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
            Cursor.Current = Cursors.Default ' Force the cursor because the VS dev wants a global entry in solution explorer that is shared among all developers for that project.  Why do they care?
            ' The press is set before hover, so the immediate click in the MouseDownItem setter
            ' fires only if the hover item already matches the hit button.
            MouseDownItem = HitTest(New Point(e.X, e.Y))
            MouseOverItem = MouseDownItem
            MyBase.OnMouseDown(e)
        End Sub

        Public Sub New()
            MyBase.New()
            Init()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Init()
        End Sub

        ''' <summary>
        ''' Fields are set directly rather than through the properties, so no resize, invalidation
        ''' or event occurs during construction.
        ''' </summary>
        Private Sub Init()
            ControlCanBeSelected = False
            mbUpEnabled = True
            mbDownEnabled = True
            mInitDelay = 400
            mOrient = Orientation.Vertical
        End Sub

        ''' <summary>
        ''' A click is raised only while the pressed button is still under the mouse, the control is
        ''' enabled and that button is enabled; dragging off a held button pauses repeat clicks
        ''' without stopping the timer.
        ''' </summary>
        Private Sub PerformClick()
            If MouseOverItem = MouseDownItem AndAlso MouseOverItem <> EMouseOverItem.None AndAlso Enabled Then
                If MouseOverItem = EMouseOverItem.DownArrow Then
                    If DownEnabled Then RaiseEvent DownClicked(Me, EventArgs.Empty)
                Else
                    If UpEnabled Then RaiseEvent UpClicked(Me, EventArgs.Empty)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Hover is set before the press so PerformClick's hover-equals-press check passes and the
        ''' click fires at once; auto-repeat then runs until ReleaseButton.
        ''' </summary>
        Public Sub DepressButton(ByVal bUpButton As Boolean)
            If Enabled Then
                If bUpButton AndAlso UpEnabled OrElse Not bUpButton AndAlso DownEnabled Then
                    Dim eItem As EMouseOverItem = EMouseOverItem.DownArrow
                    If bUpButton Then eItem = EMouseOverItem.UpArrow
                    MouseOverItem = eItem
                    MouseDownItem = eItem
                End If
            End If
        End Sub
        Public Sub ReleaseButton()
            MouseDownItem = EMouseOverItem.None
            MouseOverItem = HitTest(PointToClient(MousePosition))
        End Sub
        ''' <summary>
        ''' Gives one click: the press fires it and the release stops the timer before its first
        ''' interval elapses.
        ''' </summary>
        Public Sub InvokeClick(ByVal bUpButton As Boolean)
            DepressButton(bUpButton)
            ReleaseButton()
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
            MouseDownItem = EMouseOverItem.None
            MouseOverItem = HitTest(PointToClient(MousePosition))
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnThemesChanged(ByVal e As System.Windows.Forms.PaintEventArgs)
            If moTheme IsNot Nothing Then moTheme.Dispose()
            moTheme = Nothing

            Dim rect As Rectangle = BGBrushRectangle
            Dim MoSpinTheme As BBThemeMgr = New BBThemeMgr(Handle, ThemeClass)
            If MoSpinTheme.ThemeAvailable Then
                moTheme = MoSpinTheme.[Self]
            Else
                MoSpinTheme.Dispose()
            End If
            MoSpinTheme = Nothing

            LayoutRectangles()

            MyBase.OnThemesChanged(e)
        End Sub

        Private Function PartID(ByVal eWhat As EMouseOverItem) As BBThemeMgr.EThemePart
            If LookLikeScrollButtons Then
                Return BBThemeMgr.EThemePart.ScrollBarArrowButton
            End If

            If Orientation = Windows.Forms.Orientation.Vertical Then
                If eWhat = EMouseOverItem.UpArrow Then
                    Return BBThemeMgr.EThemePart.SpinUp
                Else
                    Return BBThemeMgr.EThemePart.SpinDown
                End If
            Else
                If eWhat = EMouseOverItem.UpArrow Then
                    Return BBThemeMgr.EThemePart.SpinUpHorizontal
                Else
                    Return BBThemeMgr.EThemePart.SpinDownHorizontal
                End If
            End If
        End Function
        ''' <summary>
        ''' Disabled when the control or that button is disabled, pressed when the button is both
        ''' pressed and hovered, hot when hovered with nothing pressed, else normal. In the
        ''' scroll-button look with a theme, the value is offset by 8 for horizontal and 4 for the
        ''' down button, so one part yields distinct states; e.g. a hot down button in horizontal
        ''' layout is Hot plus 12.
        ''' </summary>
        Private Function StateID(ByVal eWhat As EMouseOverItem) As BBThemeMgr.EThemeButtonStates
            Dim nState As BBThemeMgr.EThemeButtonStates = BBThemeMgr.EThemeButtonStates.PushButton_Normal
            If Not Enabled Then
                nState = BBThemeMgr.EThemeButtonStates.PushButton_Disabled
            ElseIf eWhat = EMouseOverItem.UpArrow AndAlso Not UpEnabled Then
                nState = BBThemeMgr.EThemeButtonStates.PushButton_Disabled
            ElseIf eWhat = EMouseOverItem.DownArrow AndAlso Not DownEnabled Then
                nState = BBThemeMgr.EThemeButtonStates.PushButton_Disabled
            ElseIf Not eWhat = EMouseOverItem.None Then
                If eWhat = MouseDownItem AndAlso eWhat = MouseOverItem Then
                    nState = BBThemeMgr.EThemeButtonStates.PushButton_Pressed
                ElseIf eWhat = MouseOverItem AndAlso MouseDownItem = EMouseOverItem.None Then
                    nState = BBThemeMgr.EThemeButtonStates.PushButton_Hot
                End If
            End If

            If LookLikeScrollButtons AndAlso moTheme IsNot Nothing Then
                If Orientation = Windows.Forms.Orientation.Horizontal Then nState += 8
                If eWhat = EMouseOverItem.DownArrow Then nState += 4
            End If
            Return nState
        End Function

        ''' <summary>
        ''' With a theme, each button is drawn as its part and state, clipped to the paint
        ''' rectangle; without one, ControlPaint scroll buttons point up/down or left/right by
        ''' orientation.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            If Not RenderringFrozen Then
                MyBase.OnPaint(e)

                If moTheme IsNot Nothing Then
                    Dim moSpinTheme As BBThemeMgr.ThemePartWithState
                    moSpinTheme = moTheme(e.Graphics, mArrowBounds(1), PartID(EMouseOverItem.UpArrow), CType(StateID(EMouseOverItem.UpArrow), BBThemeMgr.EGenericThemePartStates), e.ClipRectangle)
                    moSpinTheme.FillBackground()
                    moSpinTheme.Dispose()
                    moSpinTheme = Nothing

                    moSpinTheme = moTheme(e.Graphics, mArrowBounds(2), PartID(EMouseOverItem.DownArrow), CType(StateID(EMouseOverItem.DownArrow), BBThemeMgr.EGenericThemePartStates), e.ClipRectangle)
                    moSpinTheme.FillBackground()
                    moSpinTheme.Dispose()
                    moSpinTheme = Nothing
                ElseIf Orientation = Windows.Forms.Orientation.Vertical Then
                    ControlPaint.DrawScrollButton(e.Graphics, mArrowBounds(1), ScrollButton.Up, BBThemeMgr.EThemeButtonStateToButtonState(StateID(EMouseOverItem.UpArrow)))
                    ControlPaint.DrawScrollButton(e.Graphics, mArrowBounds(2), ScrollButton.Down, BBThemeMgr.EThemeButtonStateToButtonState(StateID(EMouseOverItem.DownArrow)))
                Else
                    ControlPaint.DrawScrollButton(e.Graphics, mArrowBounds(1), ScrollButton.Left, BBThemeMgr.EThemeButtonStateToButtonState(StateID(EMouseOverItem.UpArrow)))
                    ControlPaint.DrawScrollButton(e.Graphics, mArrowBounds(2), ScrollButton.Right, BBThemeMgr.EThemeButtonStateToButtonState(StateID(EMouseOverItem.DownArrow)))
                End If
            End If
        End Sub

        Protected Overrides Sub OnReleaseThemes(ByVal e As System.EventArgs)
            If moTheme IsNot Nothing Then
                moTheme.Dispose()
            End If
            moTheme = Nothing
        End Sub

        ''' <summary>
        ''' Events from a timer that has already been replaced are ignored. Each tick clicks and
        ''' cuts the interval to two thirds while it is above 50 ms: 400, about 267, 178, 119, 79,
        ''' 53, then about 35, where it stays.
        ''' </summary>
        Private Sub mTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mTimer.Elapsed
            If sender IsNot mTimer Then Return
            PerformClick()
            If mTimer.Interval > 50 Then mTimer.Interval = (mTimer.Interval * 2) / 3
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Stops the repeat timer so no further Elapsed calls reach a disposed control.
            If disposing AndAlso Not mTimer Is Nothing Then
                mTimer.Stop()
                mTimer.Dispose()
                mTimer = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
            MyBase.OnSizeChanged(e)
            LayoutRectangles()
        End Sub

        Public Sub HandleMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
            If Not IsDisposedControl(Me) Then
                ' One click per 120 units of wheel delta, rounded by CInt; a nonzero delta that
                ' rounds to zero still gives one click in its direction. E.g. 240 gives two up
                ' clicks and -30 gives one down click; positive deltas press the up button.
                Dim nClicks As Integer = CInt(e.Delta / 120)
                If nClicks = 0 AndAlso e.Delta <> 0 Then
                    nClicks = 1 * Sign(e.Delta)
                End If

                Dim nIndex As Integer
                For nIndex = 1 To Math.Abs(nClicks)
                    InvokeClick(nClicks > 0)
                Next
            End If
        End Sub
        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            HandleMouseWheel(e)
            MyBase.OnMouseWheel(e)
        End Sub
    End Class
End Namespace
