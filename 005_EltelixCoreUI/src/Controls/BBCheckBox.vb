' Draws a check box that can show a translucent background and the current visual-style check
' glyph, falling back to ControlPaint drawing or to the stock CheckBox painting. OnPaint hands the
' control's state to the shared DoCheckRadioThemePaint, which paints the background through
' DoIntrinsicBackground, places glyph and text with AlignRectangles, and maps pointer and check
' state through getCheckState or getCheckButtonState. Glyph and text sizes are measured once and
' cached in fields passed ByRef; text and font changes clear the text size, and a theme reload
' clears both. The theme is opened in CreateHandle, rebuilt on WM_THEMECHANGED and released in
' DestroyHandle, while the mouse and key handlers feed SetMouseState, which repaints only on
' change.
Imports Eltelix.CoreUI.DrawingResources

Namespace Controls

    Public Class BBCheckBox
        Inherits CheckBox

        ''' <summary>
        ''' Back color exactly as assigned, alpha included; the BackColor getter returns it, so
        ''' painting code sees translucency even though the base control only ever receives an
        ''' opaque copy.
        ''' </summary>
        Private mBackColor As Color

#Region "New Flat style"
        ''' <summary>
        ''' Starts in Standard flat style; the FlatStyle property below keeps it there.
        ''' </summary>
        Public Sub New()
            MyBase.FlatStyle = Windows.Forms.FlatStyle.Standard
        End Sub
        ''' <summary>
        ''' Hides the base FlatStyle: any assigned value is ignored and Standard is reapplied, so
        ''' the style cannot be changed through a reference of this type.
        ''' </summary>
        Public Overloads Property FlatStyle() As FlatStyle
            Get
                Return MyBase.FlatStyle
            End Get
            Set(ByVal value As FlatStyle)
                MyBase.FlatStyle = Windows.Forms.FlatStyle.Standard
            End Set
        End Property

        Public Overrides Property BackColor() As Color
            Get
                Return mBackColor
            End Get
            Set(ByVal value As Color)
                ' The original value is stored before alpha is discarded, so the getter can
                ' return, for example, a color with alpha 128 while the base paints the same RGB
                ' at alpha 255.
                mBackColor = value
                value = Color.FromArgb(255, value) ' strip the alpha channel
                MyBase.BackColor = value
                ' An opaque base color has no need for transparent support, so the style is
                ' cleared and UpdateStyles applies the change to the window.
                If GetStyle(ControlStyles.SupportsTransparentBackColor) Then
                    SetStyle(ControlStyles.SupportsTransparentBackColor, False)
                    UpdateStyles()
                End If
            End Set
        End Property

#End Region

#Region "Theme Info"
        ''' <summary>
        ''' Theme manager for the Button class, kept only when it defines the check-box part;
        ''' Nothing sends painting down the unthemed paths.
        ''' </summary>
        Private mobuttonTheme As BBThemeMgr
        ''' <summary>
        ''' Reopens the theme for this window. Cached rectangles are cleared first because part and
        ''' text sizes can differ under a new theme. Reading Handle needs a window, which
        ''' CreateHandle guarantees by calling this after the base has created it.
        ''' </summary>
        Private Sub getTheme()
            TextRect = Rectangle.Empty
            CheckBoxRect = Rectangle.Empty
            If (mobuttonTheme IsNot Nothing) Then
                mobuttonTheme.Dispose()
            End If
            mobuttonTheme = Nothing

            If mobuttonTheme Is Nothing Then
                Dim obtn As BBThemeMgr = New BBThemeMgr(Handle, BBThemeMgr.EThemeClass.Button)

                ' If the Normal state of the check-box part is not defined, the new manager is
                ' disposed and mobuttonTheme stays Nothing.
                If obtn.IsPartDefined(BBThemeMgr.EThemePart.ButtonCheckBox, BBThemeMgr.EGenericThemePartStates.Normal) Then
                    mobuttonTheme = obtn.Self
                Else
                    obtn.Dispose()

                End If
                obtn = Nothing
            End If
        End Sub
#End Region
#Region "Mouse state & Caching item size/pos"
        ''' <summary>
        ''' Cached text rectangle: its size is measured once per text, font or theme, and its
        ''' location is recomputed on every paint. Empty means measure again.
        ''' </summary>
        Private mTextRect As Rectangle
        ''' <summary>
        ''' Cached glyph rectangle, used the same way for the check part's size.
        ''' </summary>
        Private mCheckboxRect As Rectangle
        Private Property TextRect() As Rectangle
            Get
                Return mTextRect
            End Get
            Set(ByVal value As Rectangle)
                mTextRect = value
            End Set
        End Property
        Private Property CheckBoxRect() As Rectangle
            Get
                Return mCheckboxRect
            End Get
            Set(ByVal value As Rectangle)
                mCheckboxRect = value
            End Set
        End Property
        ''' <summary>
        ''' Pointer state used to pick the drawn glyph state; the Space key also sets it.
        ''' </summary>
        Private mMouseDown As Boolean
        Private mMouseOver As Boolean
        ''' <summary>
        ''' Invalidates only when either flag actually changes, so frequent mouse moves do not cause
        ''' repaints.
        ''' </summary>
        Private Sub SetMouseState(ByVal MouseOver As Boolean, ByVal MouseDown As Boolean)
            If MouseOver <> mMouseOver OrElse MouseDown <> mMouseDown Then
                mMouseDown = MouseDown
                mMouseOver = MouseOver
                Invalidate()
            End If
        End Sub
#End Region


        ''' <summary>
        ''' Places RectToAlign inside Container for the given alignment, then shrinks Container by
        ''' the space taken plus GAP so the next item lays out in what remains. Both are ByRef, so
        ''' callers get the placed rectangle and the reduced area back. Example: Container
        ''' (0,0,100,20), a 13x13 glyph, MiddleLeft, GAP 2 puts the glyph at X 0 and leaves
        ''' Container at X 15, width 85.
        ''' </summary>
        Friend Shared Sub AlignRectangles(ByRef Container As Rectangle, ByRef RectToAlign As Rectangle, ByVal Align As ContentAlignment, Optional ByVal GAP As Integer = 0)
            ' Starts at the container's top-left corner; each case changes only the coordinates it
            ' needs, so TopLeft moves nothing.
            RectToAlign.Location = Container.Location
            Select Case Align
                Case ContentAlignment.BottomCenter
                    ' Bottom cases keep the container's Y and take the rectangle's height plus GAP
                    ' off its bottom.
                    RectToAlign.Y = Container.Bottom - RectToAlign.Height
                    RectToAlign.X = DrawHelpers.MidPt(Container.Left, Container.Width - RectToAlign.Width)
                    Container.Height = Container.Height - (RectToAlign.Height + GAP)
                Case ContentAlignment.BottomLeft

                    RectToAlign.Y = Container.Bottom - RectToAlign.Height
                    Container.X = Container.X + (RectToAlign.Width + GAP)
                    Container.Width = Container.Width - (RectToAlign.Height + GAP)
                    Container.Height = Container.Height - (RectToAlign.Height + GAP)

                Case ContentAlignment.BottomRight
                    RectToAlign.X = Container.Right - RectToAlign.Width
                    RectToAlign.Y = Container.Bottom - RectToAlign.Height
                    Container.Height = Container.Height - (RectToAlign.Height + GAP)
                    Container.Width = Container.Width - (RectToAlign.Width + GAP)
                Case ContentAlignment.MiddleCenter
                    ' Centered both ways; the container is left unchanged, so following content
                    ' overlaps the aligned rectangle.
                    RectToAlign.X = DrawHelpers.MidPt(Container.Left, Container.Width - RectToAlign.Width)
                    RectToAlign.Y = DrawHelpers.MidPt(Container.Top, Container.Height - RectToAlign.Height)
                    ' No Adjustments
                Case ContentAlignment.MiddleLeft
                    RectToAlign.X = Container.X
                    RectToAlign.Y = DrawHelpers.MidPt(Container.Top, Container.Height - RectToAlign.Height)

                    Container.X = Container.X + (RectToAlign.Width + GAP)
                    Container.Width = Container.Width - (RectToAlign.Width + GAP)
                Case ContentAlignment.MiddleRight
                    RectToAlign.X = Container.Right - RectToAlign.Width
                    RectToAlign.Y = DrawHelpers.MidPt(Container.Top, Container.Height - RectToAlign.Height)
                    Container.Width = Container.Width - (RectToAlign.Width + GAP)
                Case ContentAlignment.TopCenter
                    RectToAlign.X = DrawHelpers.MidPt(Container.Left, Container.Width - RectToAlign.Width)
                    ' TopCenter keeps the initial Y and pushes the container down below the
                    ' aligned rectangle.
                    Container.Y = Container.Y + (RectToAlign.Height + GAP)
                    Container.Height = Container.Height - (RectToAlign.Height + GAP)
                Case ContentAlignment.TopLeft
                    Container.X = Container.X + (RectToAlign.Width + GAP)
                    Container.Width = Container.Width - (RectToAlign.Width + GAP)
                Case ContentAlignment.TopRight

                    RectToAlign.X = Container.Right - RectToAlign.Width
                    Container.Width = Container.Width - (RectToAlign.Width + GAP)
            End Select
        End Sub
        ''' <summary>
        ''' Fills the clip area with the control's background, handling a translucent BackColor by
        ''' compositing it over what lies behind.
        ''' </summary>
        Friend Shared Sub DoIntrinsicBackground(ByVal Ctl As Control, ByVal pevent As System.Windows.Forms.PaintEventArgs)
            With Ctl
                ' A fully opaque, non-empty color needs only a plain fill.
                If Not .BackColor.IsEmpty AndAlso .BackColor.A >= 255 Then
                    pevent.Graphics.FillRectangle(DrawHelpers.BrushCache.GetSolidBrush(.BackColor), pevent.ClipRectangle)
                ElseIf .Parent IsNot Nothing Then
                    ' A translucent parent paints its own background into this area: the clip
                    ' rectangle is shifted by minus the control's location, converted to screen
                    ' coordinates and passed along with that location.
                    If TypeOf .Parent Is BBTranslucentControlBase Then
                        Dim rect As Rectangle = pevent.ClipRectangle
                        rect.Offset(0 - .Location.X, 0 - .Location.Y) ' reverse control pos
                        DirectCast(.Parent, BBTranslucentControlBase).FillWithbackground(pevent.Graphics, .RectangleToScreen(rect), .Location)
                        ' The control's own color is then laid over it unless its alpha is 0.
                        If Not .BackColor.A <= 0 Then
                            pevent.Graphics.FillRectangle(DrawHelpers.BrushCache.GetSolidBrush(.BackColor), pevent.ClipRectangle)
                        End If

                    Else

                        ' For other parents, a single fill uses DrawHelpers.BlendColors of the
                        ' parent's BackColor and this color, weighted by this color's alpha.
                        pevent.Graphics.FillRectangle(DrawHelpers.BrushCache.GetSolidBrush(DrawHelpers.BlendColors(.Parent.BackColor, .BackColor, .BackColor.A)), pevent.ClipRectangle)
                    End If

                Else
                    ' With no parent, the system button face color stands in as the underlying
                    ' color.
                    pevent.Graphics.FillRectangle(DrawHelpers.BrushCache.GetSolidBrush(DrawHelpers.BlendColors(DrawHelpers.GetSysColor(DrawHelpers.GetSysColorConstants.COLOR_BTNFACE), .BackColor, .BackColor.A)), pevent.ClipRectangle)

                End If
            End With
        End Sub

        ''' <summary>
        ''' Maps enabled, checked and pointer state to a themed state by adding offsets to a base
        ''' state: +4 when checked, +1 for hover, +1 more for pressed while hovering, +2 for pressed
        ''' while outside. Example: enabled, checked, hovered and pressed gives PushButton_Normal +
        ''' 6; disabled and checked gives PushButton_Disabled + 4. The result relies on the enum
        ''' values being laid out in those steps.
        ''' </summary>
        Friend Shared Function getCheckState(ByVal Ctl As ButtonBase, ByVal Checked As Boolean, ByVal MouseOver As Boolean, ByVal MouseDown As Boolean) As BBThemeMgr.EThemeButtonStates
            Dim myCheckState As BBThemeMgr.EThemeButtonStates = BBThemeMgr.EThemeButtonStates.PushButton_Normal
            With Ctl
                If Not .Enabled Then
                    myCheckState = BBThemeMgr.EThemeButtonStates.PushButton_Disabled
                    If Checked Then myCheckState += 4
                Else
                    If Checked Then myCheckState += 4
                    If MouseOver Then
                        myCheckState += 1
                        If MouseDown Then
                            myCheckState += 1
                        End If
                    ElseIf MouseDown Then
                        myCheckState += 2

                    End If
                End If
            End With
            Return myCheckState
        End Function
        ''' <summary>
        ''' Builds ControlPaint flags for the unthemed glyph, starting from zero, which is
        ''' ButtonState.Normal. Pushed is set for a held button whether or not the pointer is over
        ''' the control, and Checked is added regardless of the enabled state.
        ''' </summary>
        Friend Shared Function getCheckButtonState(ByVal Ctl As ButtonBase, ByVal Checked As Boolean, ByVal MouseOver As Boolean, ByVal MouseDown As Boolean) As ButtonState
            Dim myCheckState As ButtonState
            With Ctl
                If Not .Enabled Then
                    myCheckState = myCheckState Or ButtonState.Inactive
                Else
                    If MouseOver Then
                        If MouseDown Then myCheckState = myCheckState Or ButtonState.Pushed
                    ElseIf MouseDown Then

                        myCheckState = myCheckState Or ButtonState.Pushed
                    End If

                End If
            End With
            If Checked Then myCheckState = myCheckState Or ButtonState.Checked
            Return myCheckState
        End Function

        ''' <summary>
        ''' Shared painter for check and radio buttons. It returns False, having drawn only the
        ''' background, when no theme is loaded and BackColor is opaque, so the caller can let the
        ''' base control paint. ThemePartRect and TextRect are the caller's cached fields: empty
        ''' sizes are measured here and stored back, and their locations are rewritten on every
        ''' call. bCheckbox picks the glyph only on the unthemed path; the themed path picks the
        ''' part from the control's type.
        ''' </summary>
        Friend Shared Function DoCheckRadioThemePaint(ByVal Ctl As ButtonBase, ByVal Checked As Boolean, ByVal MouseOver As Boolean, ByVal MouseDown As Boolean, ByVal oTheme As BBThemeMgr, ByVal pevent As System.Windows.Forms.PaintEventArgs, ByRef ThemePartRect As Rectangle, ByRef TextRect As Rectangle, ByVal CheckAlign As ContentAlignment, Optional ByVal bCheckbox As Boolean = True) As Boolean
            Dim myCheckPartToPaint As BBThemeMgr.EThemePart = BBThemeMgr.EThemePart.ButtonCheckBox
            If TypeOf Ctl Is BBRadioButton Then myCheckPartToPaint = BBThemeMgr.EThemePart.ButtonRadioButton
            With Ctl
                Dim rect As Rectangle
                Dim rect2 As Rectangle
                DoIntrinsicBackground(Ctl, pevent)
                ' rect starts as the whole client area and is shrunk by AlignRectangles as the
                ' glyph takes its share, leaving the text area.
                rect = .ClientRectangle
                If Not oTheme Is Nothing Then
                    If ThemePartRect.IsEmpty Then
                        ' The part size is read once per cache, using a temporary theme drawing
                        ' object that is disposed right away.
                        With oTheme(pevent.Graphics, rect, myCheckPartToPaint)
                            ThemePartRect.Size = .ThemePartSize(BBThemeMgr.EThemeSize.TrueSz)
                            .Dispose()
                        End With
                    End If
                    rect2 = ThemePartRect
                    ' The glyph is placed by CheckAlign with a 2-pixel gap before the text area.
                    AlignRectangles(rect, rect2, CheckAlign, 2)
                    With oTheme(pevent.Graphics, rect2, myCheckPartToPaint, getCheckState(Ctl, Checked, MouseOver, MouseDown), .ClientRectangle)
                        .FillBackground()
                        If Len(Ctl.Text) > 0 Then
                            .Font = Ctl.Font
                            .ForeColor = Ctl.ForeColor
                            ' The text area is inset by one pixel on each side.
                            rect.Inflate(0 - 1, 0 - 1)
                            Dim myStringFormat As System.Drawing.StringFormat = DrawHelpers.GenericStringFormat(StringFormatFlags.NoClip, Ctl.TextAlign)
                            ' Measuring needs Bounds set to the available area; the measured
                            ' extent is then cached in the caller's field.
                            If TextRect.IsEmpty Then
                                .Bounds = rect
                                TextRect = .ThemeTextExtent(Ctl.Text, myStringFormat)
                            End If


                            ' Only the location changes here; the cached size is reused.
                            AlignRectangles(rect, TextRect, Ctl.TextAlign)
                            .Bounds = TextRect
                            .DrawText(Ctl.Text, myStringFormat)
                            ' The theme drawing object is released in both branches before focus
                            ' cues are drawn straight onto pevent.Graphics.
                            .Dispose()
                            If Ctl.Focused Then
                                rect = TextRect
                                rect.Inflate(2, 2)
                                ' The focus cue surrounds the text, grown by 2 pixels and clipped
                                ' to the client area.
                                ControlPaint.DrawFocusRectangle(pevent.Graphics, Rectangle.Intersect(Ctl.ClientRectangle, rect), Ctl.ForeColor, Ctl.BackColor)

                            End If

                        Else
                            .Dispose()
                            If Ctl.Focused Then
                                ' Without text, the focus cue surrounds the glyph instead.
                                rect = rect2
                                rect.Inflate(2, 2)
                                ControlPaint.DrawFocusRectangle(pevent.Graphics, Rectangle.Intersect(Ctl.ClientRectangle, rect), Ctl.ForeColor, Ctl.BackColor)

                            End If

                        End If
                    End With

                Else
                    ' Unthemed custom drawing happens only for a translucent BackColor, which the
                    ' base control cannot show because it only gets an opaque copy; an opaque
                    ' color returns False below.
                    If .BackColor.A < 255 Then
                        If ThemePartRect.IsEmpty Then

                            ' A fixed 13x13 glyph size is used when no theme supplies one.
                            ThemePartRect.Size = New Size(13, 13)
                        End If
                        rect2 = ThemePartRect
                        AlignRectangles(rect, rect2, CheckAlign, 2)
                        If bCheckbox Then
                            ControlPaint.DrawCheckBox(pevent.Graphics, rect2, getCheckButtonState(Ctl, Checked, MouseOver, MouseDown))
                        Else
                            ControlPaint.DrawRadioButton(pevent.Graphics, rect2, getCheckButtonState(Ctl, Checked, MouseOver, MouseDown))
                        End If

                        If Len(.Text) > 0 Then
                            rect.Inflate(0 - 1, 0 - 1)
                            If TextRect.IsEmpty Then
                                ' The text size is measured against the remaining area with the
                                ' same format flags as the themed path.
                                TextRect = New Rectangle(Point.Empty, DrawHelpers.MeasureDisplayString(pevent.Graphics, Ctl.Text, Ctl.Font, New SizeF(rect.Width, rect.Height), DrawHelpers.GenericStringFormat(StringFormatFlags.NoClip, .TextAlign)).ToSize())
                            End If
                            AlignRectangles(rect, TextRect, .TextAlign)
                            ' DrawText receives Enabled so it can render the text of a disabled
                            ' control accordingly.
                            DrawHelpers.DrawText(pevent.Graphics, Ctl.Text, Ctl.Font, Ctl.ForeColor, TextRect, DrawHelpers.BBItemStates.Normal, Ctl.Enabled)
                            If .Focused Then
                                rect = TextRect
                                rect.Inflate(2, 2)
                                ControlPaint.DrawFocusRectangle(pevent.Graphics, Rectangle.Intersect(.ClientRectangle, rect), Ctl.ForeColor, Ctl.BackColor)
                            End If

                        ElseIf .Focused Then
                            rect = rect2
                            rect.Inflate(2, 2)
                            ControlPaint.DrawFocusRectangle(pevent.Graphics, Rectangle.Intersect(.ClientRectangle, rect), Ctl.ForeColor, Ctl.BackColor)

                        End If
                    Else
                        Return False
                    End If
                End If


            End With
            Return True
        End Function

        ''' <summary>
        ''' Tries the shared painter first; the fallback below runs only when it returns False.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)

            If Not DoCheckRadioThemePaint(Me, MyBase.Checked, mMouseOver, mMouseDown, mobuttonTheme, pevent, mCheckboxRect, mTextRect, MyBase.CheckAlign) Then
                ' The stored color is swapped temporarily because the BackColor getter, which the
                ' base painting reads, returns mBackColor; it is restored once base painting is
                ' done.
                Dim myback As Color = mBackColor
                ' An empty or translucent color is flattened over the parent's color, itself
                ' blended over SystemColors.Control, or over SystemColors.Control alone when there
                ' is no parent.
                If mBackColor.IsEmpty OrElse mBackColor.A < 255 Then
                    If Not Parent Is Nothing Then
                        mBackColor = DrawHelpers.BlendColors(DrawHelpers.BlendColors(SystemColors.Control, Parent.BackColor, Parent.BackColor.A), mBackColor, mBackColor.A)
                    Else
                        mBackColor = DrawHelpers.BlendColors(SystemColors.Control, mBackColor, mBackColor.A)
                    End If
                End If
                ' An ARGB match is replaced by the named system color, since Color equality tells
                ' a known system color apart from a literal color with the same ARGB value.
                If mBackColor.ToArgb.Equals(SystemColors.Control.ToArgb) Then mBackColor = SystemColors.Control
                MyBase.OnPaint(pevent)
                mBackColor = myback
            End If


        End Sub

#Region "Event handler"

        Protected Overrides Sub onMouseEnter(ByVal eventargs As System.EventArgs)


            MyBase.OnMouseEnter(eventargs)
            ' Hover counts only with no button or the left button held; pressed counts only with
            ' the left button.
            SetMouseState(Control.MouseButtons = MouseButtons.None OrElse Control.MouseButtons = MouseButtons.Left, Control.MouseButtons = MouseButtons.Left)
        End Sub
        Protected Overrides Sub onMouseLeave(ByVal eventargs As System.EventArgs)
            MyBase.OnMouseLeave(eventargs)
            ' Leaving keeps the pressed flag while the left button is held, so getCheckState shows
            ' the pressed-outside state (+2).
            SetMouseState(False, Control.MouseButtons = MouseButtons.Left)
        End Sub
        Protected Overrides Sub onMouseMove(ByVal mevent As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseMove(mevent)
            ' Moves outside the client area, seen while a button is held, are treated like
            ' leaving.
            If ClientRectangle.Contains(mevent.X, mevent.Y) Then
                SetMouseState(Control.MouseButtons = MouseButtons.None OrElse Control.MouseButtons = MouseButtons.Left, Control.MouseButtons = MouseButtons.Left)
            Else
                SetMouseState(False, Control.MouseButtons = MouseButtons.Left)

            End If
        End Sub
        Protected Overrides Sub onMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseUp(mevent)
            ' Releasing clears pressed; hover stays on while the pointer is still inside.
            If ClientRectangle.Contains(mevent.X, mevent.Y) Then
                SetMouseState(Control.MouseButtons = MouseButtons.None OrElse Control.MouseButtons = MouseButtons.Left, False)
            Else
                SetMouseState(False, False)
            End If
        End Sub

        Protected Overrides Sub onMouseDown(ByVal mevent As System.Windows.Forms.MouseEventArgs)
            MyBase.OnMouseDown(mevent)
            If ClientRectangle.Contains(mevent.X, mevent.Y) Then
                SetMouseState(Control.MouseButtons = MouseButtons.None OrElse Control.MouseButtons = MouseButtons.Left, Control.MouseButtons = MouseButtons.Left)
            Else
                SetMouseState(False, Control.MouseButtons = MouseButtons.Left)

            End If

        End Sub
        ''' <summary>
        ''' On a theme change the base handles the message first, then the theme is reloaded and the
        ''' control is repainted.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

            If m.Msg = &H31A Then ' WM_THEMECHANGED
                MyBase.WndProc(m)
                ' When the shared OverrideXPThemes flag is set, it is cleared for the reload and
                ' restored in Finally, even if getTheme throws.
                If BBThemeMgr.OverrideXPThemes Then
                    BBThemeMgr.OverrideXPThemes = False
                    Try
                        getTheme()
                    Finally
                        BBThemeMgr.OverrideXPThemes = True
                    End Try
                Else
                    getTheme()
                End If
                Invalidate()
            Else
                MyBase.WndProc(m)
            End If

        End Sub


        Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
            MyBase.OnTextChanged(e)
            ' Text changes invalidate the cached text size, so the next paint measures again.
            TextRect = Rectangle.Empty
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
            MyBase.OnFontChanged(e)
            ' Font changes alter the text size as well.
            TextRect = Rectangle.Empty
        End Sub

        ''' <summary>
        ''' The theme manager is opened on the window handle, so it is loaded right after the handle
        ''' exists and again whenever the handle is recreated.
        ''' </summary>
        Protected Overrides Sub CreateHandle()
            MyBase.CreateHandle()
            getTheme()
        End Sub

        Protected Overrides Sub DestroyHandle()
            ' The theme is released before the base destroys the window it was opened on.
            If (mobuttonTheme IsNot Nothing) Then
                mobuttonTheme.Dispose()
            End If
            mobuttonTheme = Nothing
            MyBase.DestroyHandle()
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal kevent As System.Windows.Forms.KeyEventArgs)
            ' overrides base
            MyBase.OnKeyDown(kevent)
            ' Space shows the pressed look, as if the control were clicked with the pointer over
            ' it; OnKeyUp clears it again.
            If kevent.KeyCode = Keys.Space Then
                SetMouseState(True, True)
            End If
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal kevent As System.Windows.Forms.KeyEventArgs)
            ' overrides base
            MyBase.OnKeyUp(kevent)
            If kevent.KeyCode = Keys.Space Then
                SetMouseState(False, False)
            End If
        End Sub
#End Region
    End Class


End Namespace
