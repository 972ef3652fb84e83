' Implements a themed panel with a caption strip that has an optional image, text and
' minimize/maximize buttons, and that can be minimized down to its caption. Property setters and
' SetBoundsCore call Recalc, which lays out the caption rectangles in CalcCaptionElements and
' turns the result into DockPadding, so child controls sit below the caption. OnPaint,
' OnPaintBackground and RenderBackground draw from those cached rectangles. Mouse handlers track
' hover and press states for the two buttons, and clicks go through the WindowState setter, which
' raises cancelable Before/After events and resizes the control. Serialization stores the caption,
' window state and image, then rebuilds the layout on load.
Imports System.ComponentModel
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.Serialization
Imports Eltelix.CoreUI.DrawingResources.BBThemeMgr
Imports System.Drawing.Drawing2D
Imports Eltelix.CoreUI.DrawingResources

Namespace Controls
	<Serializable()>
	Partial Public Class BBMinMaxFrame
		Inherits BBSizeGroup

#Region "Properties"
		''' <summary>
		''' Visual state of the left caption button (minimize, or restore when minimized), set by
		''' HandleMinMaxMouse and passed to DrawMinMaxRestoreButtons.
		''' </summary>
		<NonSerialized()>
		Private mFirstButtonState As EGenericThemePartStates
		''' <summary>
		''' Visual state of the right caption button (maximize, or restore when maximized).
		''' </summary>
		<NonSerialized()>
		Private mSecondButtonState As EGenericThemePartStates
		<NonSerialized()>
		Private mBGWithFocus As Boolean
		''' <summary>
		''' True between OnEnter and OnLeave; switches the caption text, background and image to
		''' their focused look.
		''' </summary>
		<NonSerialized()>
		Private mHasFocus As Boolean
		Private mCaptionImage As Image
		Private mCaptionBlendColor As Color
		Private mCaptionImageKey As String
		Private mCaptionFont As Font
		Private mWindowState As FormWindowState
		Private mNoMinMaxButtons As Boolean
		Private mHideBorders As Boolean
		Private mHideCaption As Boolean
		''' <summary>
		''' Size to return to on FormWindowState.Normal; SetBoundsCore records it only while the
		''' state is Normal and no state change is running.
		''' </summary>
		<NonSerialized()>
		Private mRestoredSize As System.Drawing.Size
		<NonSerialized()>
		Private mNoRender As Boolean
		''' <summary>
		''' Re-entrancy guard for the WindowState setter, also read by SetBoundsCore so that sizes
		''' applied during a change are not recorded as the restored size.
		''' </summary>
		<NonSerialized()>
		Private mInStateChange As Boolean

		''' <summary>
		''' Measured caption text size; with the image size it sets the caption height and the
		''' minimized width.
		''' </summary>
		<NonSerialized()>
		Private mCaptionTextSize As System.Drawing.Size
		<NonSerialized()>
		Private mImageSize As System.Drawing.Size
		<NonSerialized()>
		Private mImageRect As Rectangle
		''' <summary>
		''' Whole caption strip at the top of the control, full control width; the other caption
		''' rectangles are placed inside it.
		''' </summary>
		<NonSerialized()>
		Protected Friend mCaptionRect As Rectangle
		<NonSerialized()>
		Private mCaptionTextRect As Rectangle
		''' <summary>
		''' Area holding both caption buttons, split in half by MinBox and MaxBox; empty when the
		''' buttons or the caption are hidden.
		''' </summary>
		<NonSerialized()>
		Private mButtonsRect As Rectangle

		Private Const CURVATURE As Integer = 8
		Private Const BORDERCX As Integer = 3
		''' <summary>
		''' Smallest caption height used for a caption image: any image between 1 and 15 pixels high
		''' still sizes the caption as if it were 16 high.
		''' </summary>
		Private Const MIN_IMAGECY As Integer = 16
		Private Const GAP_BETWEEN_IMG_TEXT As Integer = 2
#End Region

#Region "Window State Events"
		''' <summary>
		''' Carries the old and requested window state; a BeforeWindowStateChange handler may set
		''' Cancel or change ToState, and the setter applies whatever ToState holds after the event.
		''' </summary>
		Public Class WindowStateChangingArgs
			Inherits System.EventArgs

			Private moFromState As FormWindowState
			Private moToState As FormWindowState
			Private mbCancel As Boolean
			Public Sub New(ByVal FromState As FormWindowState, ByVal ToState As FormWindowState)
				moFromState = FromState
				moToState = ToState
			End Sub
			Public ReadOnly Property FromState() As FormWindowState
				Get
					Return Me.moFromState
				End Get
			End Property
			Public Property ToState() As FormWindowState
				Get
					Return Me.moToState
				End Get
				Set(ByVal Value As FormWindowState)
					moToState = Value
				End Set
			End Property
			Public Property Cancel() As Boolean
				Get
					Return Me.mbCancel
				End Get
				Set(ByVal Value As Boolean)
					mbCancel = value
				End Set
			End Property
		End Class
		Delegate Sub BeforeWindowStateChangeEventHandler(ByVal sender As Object, ByVal args As WindowStateChangingArgs)
		Event BeforeWindowStateChange As BeforeWindowStateChangeEventHandler
		Delegate Sub AfterWindowStateChangeEventHandler(ByVal sender As Object, ByVal args As WindowStateChangingArgs)
		Event AfterWindowStateChange As AfterWindowStateChangeEventHandler
#End Region
	
#Region "ClientRect Reclac"
		''' <summary>
		''' Gets the area inside a control: for a ScrollableControl it subtracts DockPadding,
		''' otherwise it uses ClientSize. With bOffscreen the same size is returned placed to the
		''' left of the origin. Example: 200x150 with padding L3 T25 R3 B3 gives (3,25,194,122), and
		''' offscreen gives X = -194. Returns an empty rectangle for Nothing.
		''' </summary>
		Public Shared Function GetClientRect(ByVal Cntnr As Control, Optional ByVal bOffscreen As Boolean = False) As Rectangle
			If Not Cntnr Is Nothing AndAlso TypeOf (Cntnr) Is ScrollableControl Then
				With CType(Cntnr, ScrollableControl).DockPadding
					If bOffscreen Then
						Return New Rectangle(0 - (Cntnr.Width - (.Right + .Left)), .Top, Cntnr.Width - (.Right + .Left), Cntnr.Height - (.Top + .Bottom))
					Else
						Return New Rectangle(.Left, .Top, Cntnr.Width - (.Right + .Left), Cntnr.Height - (.Top + .Bottom))
					End If
				End With
			Else
				If Not Cntnr Is Nothing AndAlso TypeOf (Cntnr) Is Control Then
					If bOffscreen Then
						Return New Rectangle(0 - Cntnr.ClientSize.Width, 0, Cntnr.ClientSize.Width, Cntnr.ClientSize.Height)
					Else
						Return New Rectangle(0, 0, Cntnr.ClientSize.Width, Cntnr.ClientSize.Height)
					End If
				Else
					Return Nothing
				End If
			End If
		End Function
		''' <summary>
		''' Lays out the caption, applies its sizes as DockPadding, then returns the padded client
		''' area minus any extra caption band from AdditionalCaptionHeight. It must run after any
		''' change to the caption text size, image size, Width or hide flags.
		''' </summary>
		Public Function Recalc() As Rectangle
			Dim rPad As Rectangle 
			rPad = CalcCaptionElements()
			OnSetPadding(rPad)
			rPad = GetClientRect(Me)
			rPad.Y = rPad.Y + AdditionalCaptionHeight()
			rPad.Height = rPad.Height - AdditionalCaptionHeight()
			Return rPad
		End Function

#End Region

#Region "Get/Set"
		Public Overridable Property HideBorders() As Boolean
			Get
				Return Me.mHideBorders
			End Get
			Set(ByVal Value As Boolean)
				' The equality check prevents a relayout when the value does not change.
				If mHideBorders <> Value Then
					mHideBorders = Value
					Recalc()
					flushBrush()
				End If
			End Set
		End Property
		''' <summary>
		''' Reports the caption as shown whenever borders are visible and either the caption flag is
		''' off or the frame is minimized. A minimized frame with borders therefore always keeps its
		''' caption, even if the caption flag was set.
		''' </summary>
		Public Property HideCaption() As Boolean
			Get
				'IF MinBorders, then we won't let them hide the caption (i.e. it's always showing)
				If Not HideBorders AndAlso _
				(Not mHideCaption OrElse WindowState = FormWindowState.Minimized) Then
					Return False
				Else
					Return True
				End If
			End Get
			Set(ByVal Value As Boolean)
				If mHideCaption <> Value Then
					' Stores the raw flag, but the getter can still report the caption as shown;
					' see the getter.
					mHideCaption = value
					Recalc()
					flushBrush()
				End If
			End Set

		End Property
#End Region

#Region "Constructor"
		Public Sub New()
			MyBase.New()
			InitializeComponent()
			If Not Font Is Nothing Then
				' The clone gives the caption its own font object that is separate from the
				' control's Font.
				mCaptionFont = DirectCast(Font.Clone, Font)
			End If
			Recalc()

		End Sub
		''' <summary>
		''' Deserialization constructor; the real state is restored in the Deserialize override.
		''' </summary>
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub

#End Region

		Public Property Caption() As String
			Get
				Return Me.Text
			End Get
			Set(ByVal Value As String)
				' The new text is measured with CaptionFont, because the measured size drives the
				' caption height and the minimized width.
				Me.Text = Value
				Dim g As Graphics
				Try
					g = CreateGraphics()
					mCaptionTextSize = DrawHelpers.MeasureDisplayString(g, Me.Text, CaptionFont).ToSize()
					Recalc()
					' A minimized frame is sized to fit its caption, so new text has to resize it.
					If WindowState = FormWindowState.Minimized Then
						doExpandSize()
					End If
					Invalidate(mCaptionRect)
				Catch
				Finally
					If Not g Is Nothing Then
						g.Dispose()
					End If
				End Try
			End Set
		End Property

#Region "Caption"
		'''ALL The defining properties for our caption area
		Protected Overridable Sub OnSetPadding(ByVal r As Rectangle)
			' Layout is suspended so that the four padding edges are applied as one layout pass.
			Me.SuspendLayout()
			With Me.DockPadding
				' The rectangle is only a carrier for the four edges: Right and Bottom are read as
				' the right and bottom padding. CalcCaptionElements builds it with
				' Rectangle.FromLTRB(3, top, 3, 3), whose Right and Bottom read back as 3.
				.Left = r.Left
				.Top = r.Top
				.Right = r.Right
				.Bottom = r.Bottom
			End With
			Me.ResumeLayout()
		End Sub
		''' <summary>
		''' Computes mCaptionRect, mImageRect, mButtonsRect and mCaptionTextRect for the current
		''' Width and returns the padding edges (left, top, right, bottom) packed into a Rectangle.
		''' Example with Width 200, text height 13 and a 16x16 image: caption is 200x22, buttons are
		''' 33x16 at (164,3), text starts at X 21 and is 145 wide, and the padding returned is
		''' 3,22,3,3.
		''' </summary>
		Private Function CalcCaptionElements() As Rectangle
			Dim rEmptyCaption As Rectangle
			Dim rFullCaption As Rectangle
			Dim nExtra As Integer
			If Not HideCaption Then
				rFullCaption = New Rectangle(0, 0, 300, 50)
				rEmptyCaption = rFullCaption
				' The caption height is the larger of the text and image heights plus 6. Any image
				' shorter than MIN_IMAGECY is treated as MIN_IMAGECY high.
				If mImageSize.Height > 0 AndAlso MIN_IMAGECY > mImageSize.Height Then
					mCaptionRect = New Rectangle(0, 0, Width, (Math.Max(mCaptionTextSize.Height, MIN_IMAGECY)) + 6)
				Else
					mCaptionRect = New Rectangle(0, 0, Width, (Math.Max(mCaptionTextSize.Height, mImageSize.Height)) + 6)
				End If
				nExtra = rFullCaption.Height - rEmptyCaption.Height
				mCaptionRect.Height += nExtra
				mImageRect = New Rectangle(New Point(3, DrawHelpers.MidPt(0, mCaptionRect.Height - mImageSize.Height)), mImageSize)
				If Not HideMinMaxButtons Then
					mButtonsRect = mCaptionRect
					' The buttons sit 3 pixels inside the caption top and bottom, and their width
					' is two squares plus a 1-pixel gap (16 high gives 33 wide). They are
					' right-aligned 3 pixels from the caption's right edge.
					mButtonsRect.Inflate(0, -(3 + (nExtra / 2)))
					mButtonsRect.Width = (2 * mButtonsRect.Height) + 1
					mButtonsRect.X = mCaptionRect.Right - (mButtonsRect.Width + 3)
				Else
					mButtonsRect = Rectangle.Empty
				End If
				' The text width is what remains after the image, the buttons and 6 pixels of
				' margin. When there is an image, the text is moved right past it plus a 2-pixel
				' gap.
				mCaptionTextRect = New Rectangle(3, mCaptionRect.Top, mCaptionRect.Width - mImageRect.Width - mButtonsRect.Width - 6, mCaptionRect.Height)
				If mImageRect.Width > 0 Then
					mCaptionTextRect.X = mCaptionTextRect.X + (mImageRect.Width + 2)
				End If
				Return Rectangle.FromLTRB(3, mCaptionRect.Bottom, 3, 3)
			Else
				' Hidden caption: no caption elements are laid out. With borders visible, a
				' 1-pixel-high caption rect and 2-pixel padding keep room for the frame.
				mCaptionRect = New Rectangle(0, 0, Width, 0)
				mImageRect = Rectangle.Empty
				mButtonsRect = Rectangle.Empty
				mCaptionTextRect = Rectangle.Empty
				If HideBorders Then
					Return Rectangle.FromLTRB(0, 0, 0, 0)
				Else
					mCaptionRect = New Rectangle(0, 0, Width, 1)
					Return Rectangle.FromLTRB(2, 2, 2, 2)
				End If
		   End If
		End Function
#End Region

		Public Property WindowState() As FormWindowState
			Get
				Return mWindowState
			End Get
			Set(ByVal Value As FormWindowState)
				Dim eFrom As FormWindowState
				eFrom = mWindowState
				Dim evtargs As WindowStateChangingArgs
				' A set made from inside a Before/After handler only stores the value, with no
				' events and no resize. The outer call then applies evtargs.ToState after the
				' event returns.
				If mInStateChange Then
					mWindowState = Value
				ElseIf Value <> mWindowState Then
					evtargs = New WindowStateChangingArgs(mWindowState, Value)
					Try
						mInStateChange = True
						' Handlers may cancel the change or redirect it by changing ToState.
						RaiseEvent BeforeWindowStateChange(Me, evtargs)
						If Not evtargs.Cancel Then
							mWindowState = evtargs.ToState
							doExpandSize()
						End If
					Catch ex As Exception
						Throw ex
					Finally
						mInStateChange = False
						' After is raised in Finally, so handlers see it even when the change was
						' canceled or an exception was rethrown; args.Cancel tells them which
						' happened.
						RaiseEvent AfterWindowStateChange(Me, evtargs)
					End Try
				End If

				' The hook runs only when the stored state actually differs from the state on
				' entry, so a canceled change or a redirect back to the same state does not fire
				' it.
				If eFrom <> mWindowState Then
					OnWindowStateChange()
				End If
			End Set
		End Property
		''' <summary>
		''' Overridable hook called once the stored WindowState has changed.
		''' </summary>
		Protected Overridable Sub OnWindowStateChange()
                
		End Sub
#Region "ResizeOnMinimize"
		''' <summary>
		''' Applies the size for the current state. Normal restores RestoredSize. Minimized shrinks
		''' to the caption only: for example, text left 21, text width 80 and buttons 33 give
		''' 21+80+33+6 = 140 wide and caption-height tall. Maximized leaves the size alone.
		''' </summary>
		Private Sub doExpandSize()
			If mWindowState = FormWindowState.Normal Then
				Size = RestoredSize
			ElseIf mWindowState <> FormWindowState.Maximized Then
				Size = New Size(mCaptionTextRect.Left + mCaptionTextSize.Width + mButtonsRect.Width + 3 + 3, mCaptionRect.Height)
			End If
		End Sub
#End Region

#Region "Restore Size, manage Max/Min status"
		Public Property RestoredSize() As System.Drawing.Size
			Get
				' The restored height is kept above the caption height: a stored height of 20 with
				' a 22-pixel caption is raised to 32, so a restored frame always shows some body.
				If mRestoredSize.Height <= mCaptionRect.Height Then
					mRestoredSize.Height = mCaptionRect.Height + 10
				End If
				Return mRestoredSize
			End Get
			Set(ByVal Value As System.Drawing.Size)
				mRestoredSize = value
				' Setting the size applies it at once, but only when the state is Normal.
				doExpandSize()
			End Set
		End Property
		Public Property CaptionImage() As Image
			Get
				' A non-empty resource key takes priority over a directly assigned image.
				If Not CaptionImageKey Is Nothing AndAlso CaptionImageKey.Length > 0 Then
					Return ResourceImages.GetImage(CaptionImageKey, False)
				Else
					Return mCaptionImage
				End If
			End Get
			Set(ByVal Value As Image)
				If Not Value Is mCaptionImage Then
					' Images wider or taller than 100 pixels fall into the empty branch and are
					' not stored.
					If Not Value Is Nothing AndAlso (Value.Width > 100 OrElse Value.Height > 100) Then
					Else
						mCaptionImage = Value
						If Not mCaptionImage Is Nothing Then
							' A direct image replaces any resource key, and its size feeds the
							' caption layout.
							mCaptionImageKey = Nothing
							mImageSize = mCaptionImage.Size
							Recalc()
							Invalidate()
						Else
							' Assigning Nothing re-runs the key setter with the current key, which
							' clears mCaptionImage and resets mImageSize from the key lookup.
							CaptionImageKey = CaptionImageKey
						End If
					End If
				End If
			End Set
		End Property

#End Region

#Region "Caption Presentation Customizations (Image, background, colors)"

		''' <summary>
		''' Invalidates only when binvalidate is True, covering the whole control and also the extra
		''' caption band below mCaptionRect. The other callers pass nothing and get no repaint from
		''' here.
		''' </summary>
		Private Sub flushBrush(Optional ByVal binvalidate As Boolean = False)

			If binvalidate Then
				Invalidate()
				If AdditionalCaptionHeight() > 0 Then
					Dim r As Region
					Dim rr As New Rectangle(0, mCaptionRect.Bottom, mCaptionRect.Width, AdditionalCaptionHeight())
					r = New Region(rr)
					Invalidate(r, True)
					r.Dispose()
				End If
			End If
		End Sub
		Public Property CaptionImageKey() As String
			Get
				Return mCaptionImageKey
			End Get
			Set(ByVal Value As String)
				Dim i As Image
				' The image is looked up only to take its size; the getter looks it up again on
				' each read.
				i = ResourceImages.GetImage(value, False)
				mCaptionImage = Nothing
				mCaptionImageKey = value
				If Not i Is Nothing Then
					mImageSize = i.Size
				Else
					mImageSize = Size.Empty
				End If

				Recalc()
				Invalidate()
			End Set
		End Property
		Public Property CaptionFont() As Font
			Get
				Return mCaptionFont
			End Get
			Set(ByVal Value As Font)
				If Not Value Is mCaptionFont Then
					mCaptionFont = value
					' Writing the caption text back re-measures it with the new font and reruns
					' the layout.
					Caption = MyBase.Text
				End If
			End Set
		End Property
#End Region
	
#Region "Paint"
		''' <summary>
		''' Builds a closed rounded-rectangle path from four corner arcs of size cx. The bounds are
		''' inset by 1 and shrunk by one more pixel so a 1-pixel pen stays inside them.
		''' </summary>
		Private Function getpath(ByVal bounds as rectangle, ByVal cx as Integer) As graphicspath
			Dim gp As New Drawing2D.GraphicsPath()
			Dim r, rOpen As Rectangle, c As Integer
			r = bounds
			r.Inflate(-1, -1)
			r.Width = r.Width - 1
			r.Height = r.Height - 1
			c = cx
			rOpen = New Rectangle(r.Left, r.Top, cx, cx)
	
			gp.StartFigure()
			gp.AddArc(rOpen, 180, 90)
			rOpen.Offset(r.Width - rOpen.Width, 0)
			gp.AddArc(rOpen, 270, 90)
			rOpen.Offset(0, r.Height - rOpen.Height)
			gp.AddArc(rOpen, 0, 90)
			rOpen.Offset(-(r.Width - rOpen.Width), 0)
			gp.AddArc(rOpen, 90, 90)
			gp.CloseFigure()
			Return gp
		End Function

		Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
			If Not HideCaption Then
				Dim sf As StringFormat
				Dim rInner As Rectangle, rTmp As RectangleF
				rInner = e.ClipRectangle()
				' The text is drawn only when rendering is not frozen, there is text, and the
				' damaged area touches the text rectangle.
				If (Not RenderringFrozen) AndAlso (Not Caption Is Nothing AndAlso Caption.Length > 0) AndAlso rInner.IntersectsWith(mCaptionTextRect) Then
					sf = DrawHelpers.GenericStringFormat(StringFormatFlags.NoWrap, StringAlignment.Center, StringTrimming.EllipsisCharacter)
					' The text is drawn twice: first a translucent copy one pixel down and right,
					' then the real text offset back by one pixel, giving an embossed look. The
					' focused and unfocused looks use different colors.
					rTmp = DrawHelpers.ToRectF(New Rectangle(mCaptionTextRect.Left + 1, mCaptionTextRect.Top + 1, mCaptionTextRect.Width + 1, mCaptionTextRect.Height))
					If mHasFocus Then
						e.Graphics.DrawString(Caption, CaptionFont, DrawHelpers.BrushCache.GetSolidBrush(Color.FromArgb(150, SystemColors.ActiveCaption)), rTmp, sf)
						rTmp.Offset(-1, -1)
						e.Graphics.DrawString(Caption, CaptionFont, SystemBrushes.ActiveCaptionText, rTmp, sf)
					Else
						e.Graphics.DrawString(Caption, CaptionFont, DrawHelpers.BrushCache.GetSolidBrush(Color.FromArgb(200, SystemColors.ControlLightLight)), rTmp, sf)
						rTmp.Offset(-1, -1)
						e.Graphics.DrawString(Caption, CaptionFont, SystemBrushes.ControlText, rTmp, sf)
					End If
				End If

				rInner = e.ClipRectangle()
				If rInner.IntersectsWith(mButtonsRect) Then
					' Buttons are drawn with the hover and press states recorded by
					' HandleMinMaxMouse.
					DrawMinMaxRestoreButtons(e.Graphics, mFirstButtonState, mSecondButtonState)
				End If
			End If

		End Sub
#End Region

		Public Property CaptionBlendColor() As Color
			Get
				' An unset color reads as SystemColors.Control.
				If mCaptionBlendColor.IsEmpty Then
					Return SystemColors.Control
				End If
				Return mCaptionBlendColor
			End Get
			Set(ByVal Value As Color)

				If Not mCaptionBlendColor.Equals(value) Then
					mCaptionBlendColor = value
					flushBrush(True)
				End If
			End Set
		End Property
		''' <summary>
		''' Overridable hook with an empty body, taking a graphics surface, a path and a focus flag.
		''' </summary>
		Public Overridable Sub OnPaintBorder(ByVal gr As Graphics, ByVal pth As GraphicsPath, ByVal bHasFocus As Boolean)
		End Sub
		Public Overridable Sub OnPaintCaptionBG(ByVal gr As Graphics, ByVal pth As GraphicsPath, ByVal bHasFocus As Boolean)
		End Sub
#Region "MinMax Buttons"
		''' <summary>
		''' Left half of the button area. Example: a 33-wide area gives (33-1)/2 = 16.
		''' </summary>
		Private Function MinBox() As Rectangle
			MinBox = mButtonsRect
			MinBox.Width = (mButtonsRect.Width - 1) / 2
		End Function
		''' <summary>
		''' Right half, placed after the left half plus a 1-pixel gap. With the example above it
		''' ends exactly at the area's right edge.
		''' </summary>
		Private Function MaxBox() As Rectangle
			MaxBox = MinBox()
			MaxBox.Offset(MaxBox.Width + 1, 0)
		End Function

		Public Property HideMinMaxButtons() As Boolean
			Get
				Return mNoMinMaxButtons OrElse mHideBorders
			End Get
			Set(ByVal Value As Boolean)
				If Value <> mNoMinMaxButtons Then
					mNoMinMaxButtons = value
					Recalc()
					Invalidate()
				End If
			End Set
		End Property
		''' <summary>
		''' Maps a ButtonState to a number: 3 when disabled, 1 for Pushed, 2 for Normal or Inactive,
		''' and the Integer default 0 for any other state.
		''' </summary>
		Private Function TransState(ByVal btnState As ButtonState) As Integer
			If Not Enabled Then
				Return 3
			End If
			Select Case btnState
				Case ButtonState.Pushed
					Return 1
				Case ButtonState.Normal
					Return 2
				Case ButtonState.Inactive
					Return 2
			End Select
		End Function
		Private Function TransButton(ByVal btn As CaptionButton) As EThemePart
			Select Case btn
				Case CaptionButton.Close
					Return EThemePart.WindowCloseButton
				Case CaptionButton.Help
					Return EThemePart.WindowHelpButton
				Case CaptionButton.Maximize
					Return EThemePart.WindowMaximizeButton
				Case CaptionButton.Minimize
					Return EThemePart.WindowMinimizeButton
				Case CaptionButton.Restore
					Return EThemePart.WindowRestoreButton
			End Select
		End Function
		Private Sub DrawMinMaxRestoreButtons(ByVal gr As Graphics, ByVal firstButtonState As EGenericThemePartStates, ByVal secondButtonState As EGenericThemePartStates)

			If HideMinMaxButtons Then
				Return
			End If

			If mButtonsRect.Width < 2 Then
				Return
			End If
			If mButtonsRect.Height <= 0 Then
				Return
			End If
			Dim m As CaptionButton
			Dim x As CaptionButton
			Dim i As Image
			Dim t As BBThemeMgr
			Dim r As Rectangle

			r = MinBox()
			m = CaptionButton.Minimize
			x = CaptionButton.Maximize
			' The glyphs follow the window state: when maximized the right button shows Restore,
			' and when minimized the left button shows Restore, matching what OnClick does.
			If WindowState = FormWindowState.Maximized Then
				x = CaptionButton.Restore
			ElseIf WindowState = FormWindowState.Minimized Then
				m = CaptionButton.Restore
			End If
			t = New BBThemeMgr(Handle, EThemeClass.Window)
			' Tries the themed part first. When theming does not draw it, each glyph is drawn as a
			' mono image twice, a faint copy offset by one pixel and then the full-strength glyph,
			' using hot-track colors for any state other than Normal.
			If Not t(gr, r, TransButton(m), firstButtonState).FillBackground() Then

				i = DrawHelpers.GetCaptionGlyphImage(gr, r.Width, r.Height, m, ButtonState.Normal)
				DirectCast(i, Bitmap).MakeTransparent(SystemColors.Control)
				If (firstButtonState) <> EGenericThemePartStates.Normal Then
					r.Offset(1, 1)
					DrawHelpers.DrawMonoImage(gr, i, r, Color.White, 100)
					r.Offset(-1, -1)
					DrawHelpers.DrawMonoImage(gr, i, r, SystemColors.HotTrack, 255)
				Else
					r.Offset(1, 1)
					DrawHelpers.DrawMonoImage(gr, i, r, SystemColors.ActiveCaption, 100)
					r.Offset(-1, -1)
					DrawHelpers.DrawMonoImage(gr, i, r, SystemColors.ActiveCaptionText, 255)
				End If

				r = MaxBox()
		  
				i = DrawHelpers.GetCaptionGlyphImage(gr, r.Width, r.Height, x, ButtonState.Normal)
				DirectCast(i, Bitmap).MakeTransparent(SystemColors.Control)
				If (secondButtonState) <> EGenericThemePartStates.Normal Then
					r.Offset(1, 1)
					DrawHelpers.DrawMonoImage(gr, i, r, Color.White, 100)
					r.Offset(-1, -1)
					DrawHelpers.DrawMonoImage(gr, i, r, SystemColors.HotTrack, 255)
				Else
					r.Offset(1, 1)
					DrawHelpers.DrawMonoImage(gr, i, r, SystemColors.ActiveCaption, 100)
					r.Offset(-1, -1)
					DrawHelpers.DrawMonoImage(gr, i, r, SystemColors.ActiveCaptionText, 255)
				End If
			Else
			   t(gr, MaxBox, TransButton(x), secondButtonState).FillBackground()
			End If

			t.Dispose()

		End Sub


		''' <summary>
		''' Center point with odd sizes pushed one pixel right or down. The division is floating and
		''' rounds half to even on assignment: width 14 gives Left+7, and width 15 gives 7.5,
		''' rounded to 8, then +1, so Left+9.
		''' </summary>
		Private Function CenterPt(ByVal r As Rectangle) As Point
			Dim lRslt As New Point
			CenterPt = lRslt
			CenterPt.X = (r.Width / 2) + r.Left
			If (r.Width Mod 2) <> 0 Then
				CenterPt.X += 1
			End If
			CenterPt.Y = (r.Height / 2) + r.Top
			If (r.Height Mod 2) <> 0 Then
				CenterPt.Y += 1
			End If
		End Function
		Private Sub DrawOpenCloseUpChevrons(ByVal gr As Graphics, ByVal pn As Pen, ByVal r As Rectangle)
			Dim pt As Point
			Dim ext As Point
			Dim eLenX As Integer, eExt As Integer
			Dim ptL As Point, ptR As Point
			' The smoothing mode is saved so it can be restored after anti-aliased drawing.
			Dim eSmooth As SmoothingMode = gr.SmoothingMode
			eLenX = r.Width / 2 - pn.Width
			eExt = 3
			pt = CenterPt(r)
			pt.Y = pt.Y + eExt
			ptL = New Point(pt.X, pt.Y - pn.Width)
			ptR = New Point(pt.X, pt.Y + (2 * pn.Width))
			gr.SmoothingMode = SmoothingMode.AntiAlias
			DrawHelpers.DrawAngleLine(gr, pn, 45, eLenX, pt)
			DrawHelpers.DrawAngleLine(gr, pn, 135, eLenX, pt)
			gr.DrawEllipse(pn, r)
			gr.SmoothingMode = eSmooth
		End Sub


#End Region

		Protected Overrides Sub OnBackgroundImageChanged(ByVal e As System.EventArgs)
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
			' Called without arguments, so no repaint is requested here.
			flushBrush()
			MyBase.OnBackgroundImageChanged(e)
		End Sub
		Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
			flushBrush()
			MyBase.OnBackColorChanged(e)
		End Sub

#Region "Handle Min/Max"
		''' <summary>
		''' Recomputes both button states from a client point: Hot over a button, Pushed if the left
		''' mouse button is also down, Disabled when the control is disabled. Only a button whose
		''' state changed is invalidated.
		''' </summary>
		Private Sub HandleMinMaxMouse(ByVal pt As Point)	
			Dim b As EGenericThemePartStates
			Dim r As Rectangle

			' Nothing is tracked while the button area is too small to hold two halves.
			If mButtonsRect.Width < 2 Then
				Return
			End If

			If mButtonsRect.Height <= 0 Then
				Return
			End If
			'''minimize first
			b = EGenericThemePartStates.Normal
			r = MinBox()
			If r.Contains(pt) Then
				b = EGenericThemePartStates.Hot
				If Control.MouseButtons = MouseButtons.Left Then
					b = EGenericThemePartStates.Pushed
				End If
			End If
			If Not Enabled Then
				b = EGenericThemePartStates.Disabled
			End If

			If Not mFirstButtonState.Equals(b) Then
				mFirstButtonState = b
				Invalidate(r)
			End If

			'''maximize second
			r = MaxBox()
			b = EGenericThemePartStates.Normal
			If r.Contains(pt) Then
				b = EGenericThemePartStates.Hot
				If Control.MouseButtons = MouseButtons.Left Then
					b = EGenericThemePartStates.Pushed
				End If
			End If

			If Not Enabled Then
				b = EGenericThemePartStates.Disabled
			End If

			If Not mSecondButtonState.Equals(b) Then
				mSecondButtonState = b
				Invalidate(r)
			End If

		End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
            If Me.IsDisposed OrElse Me.Disposing Then
                Return
            End If
            ' Uses the live cursor position, which is normally outside the control, so both
            ' buttons drop back to Normal.
            HandleMinMaxMouse(PointToClient(Control.MousePosition))
            MyBase.OnMouseLeave(e)

        End Sub
		Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
		   HandleMinMaxMouse(New System.Drawing.Point(e.X, e.Y))
		   MyBase.OnMouseMove(e)
		End Sub
		Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
			MyBase.OnClick(e)
			Dim pt As Point
			' The click point comes from the current cursor, because Click carries no coordinates.
			pt = PointToClient(Control.MousePosition)
			Dim m As FormWindowState
			Dim x As FormWindowState

			m = FormWindowState.Minimized
			x = FormWindowState.Maximized
			' The same mapping as the drawn glyphs: the left button minimizes or restores from
			' minimized, and the right button maximizes or restores from maximized.
			If WindowState = FormWindowState.Maximized Then
				x = FormWindowState.Normal
			ElseIf WindowState = FormWindowState.Minimized Then
				m = FormWindowState.Normal
			End If
			If HideBorders OrElse HideMinMaxButtons Then
				Return
			End If

			If (MinBox().Contains(pt)) Then
				' Goes through the WindowState setter, so Before/After events fire and the size is
				' applied.
				WindowState = m
			ElseIf MaxBox().Contains(pt) Then
				WindowState = x
			End If
		End Sub


#End Region

#Region "Empty Overrides"
		Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
			' The focus flag is set before repainting so the caption is drawn in its focused
			' colors.
			mHasFocus = True
			MyBase.OnEnter(e)
			flushBrush(True)
		End Sub
		Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
			mHasFocus = False
			MyBase.OnLeave(e)
			flushBrush(True)
		End Sub
		Protected Overrides Sub OnSystemColorsChanged(ByVal e As System.EventArgs)
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
			MyBase.OnSystemColorsChanged(e)
			flushBrush(True)
		End Sub
#End Region

#Region "Serialization"
		Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
			' Keys are prefixed with the runtime type name, so each type writes under its own
			' names and Deserialize must read with the same prefix.
			info.AddValue(Me.GetType.Name & "Caption", Caption, GetType(String))

			info.AddValue(Me.GetType.Name & "WindowState", WindowState, GetType(FormWindowState))
			' Failures while storing the image key or image are swallowed; Caption and WindowState
			' are written before this block.
			Try
				info.AddValue(Me.GetType.Name & "CaptionImageKey", mCaptionImageKey, GetType(String))
				info.AddValue(Me.GetType.Name & "CaptionImage", mCaptionImage, GetType(Image))
			Catch
			End Try
		End Sub

		Protected Overrides Sub Deserialize(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			Dim g As Graphics
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
			MyBase.Deserialize(info, context)
			' Rebuilds the designer-created parts and the caption font clone, matching the normal
			' constructor.
			Me.InitializeComponent()
			If Not Font Is Nothing Then
				mCaptionFont = DirectCast(Font.Clone, Font)
			End If
			Try
				MyBase.Text = CType(info.GetValue(Me.GetType.Name & "Caption", GetType(String)), String)
				' The field is set directly, skipping the setter, so no events are raised and no
				' resize happens during loading.
				mWindowState = CType(info.GetValue(Me.GetType.Name & "WindowState", GetType(FormWindowState)), FormWindowState)
				mCaptionImage = CType(info.GetValue(Me.GetType.Name & "CaptionImage", GetType(Image)), Image)
				mCaptionImageKey = CType(info.GetValue(Me.GetType.Name & "CaptionImageKey", GetType(String)), String)

				Dim img As Image
				mImageSize = Size.Empty

				' The getter resolves the key first, so the image size matches what will actually
				' be painted.
				img = CaptionImage()
				If Not img Is Nothing Then
					mImageSize = img.Size
				End If

				g = CreateGraphics()

				Dim szf As SizeF
				szf = g.MeasureString(MyBase.Text(), CaptionFont)
				mCaptionTextSize = New Size(CInt(szf.Width), CInt(szf.Height))
				g.Dispose()
				g = Nothing

			Catch
				If Not g Is Nothing Then
					g.Dispose()
				End If
			End Try
			' The caption rectangles are rebuilt from the restored measurements before a minimized
			' frame is shrunk to its caption.
			CalcCaptionElements()
			If WindowState = FormWindowState.Minimized Then
				doExpandSize()
			End If
			Invalidate()
		End Sub
#End Region

		Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
			flushBrush()
			MyBase.OnParentChanged(e)
		End Sub
			
		Protected Friend Overrides Function HasSizeBasedBackGround() As Boolean
			Return True
		End Function
		''' <summary>
		''' Height of an extra band below the caption strip, 0 here. Recalc, flushBrush,
		''' RenderBackground and OnPaintBackground all add it to the caption area.
		''' </summary>
		Protected Overridable Function AdditionalCaptionHeight() As Integer
			Return 0
		End Function
		Protected Friend Overrides Sub RenderBackground(ByVal gr As Graphics, ByVal rClip As Rectangle, ByVal bCaching As Boolean)
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
			MyBase.RenderBackground(gr, rClip, bCaching)
			Dim r As Rectangle
			r = mCaptionRect
			' The painted caption band includes the extra band from AdditionalCaptionHeight.
			r.Height = r.Height + AdditionalCaptionHeight()
			If r.Height > 0 AndAlso r.Width > 0 AndAlso r.IntersectsWith(rClip) AndAlso r.Width > 0 AndAlso r.Height > 0 Then
				' Focused: a Control-colored 2-pixel rim around an ActiveCaption fill. Unfocused:
				' a plain Control fill.
				If mHasFocus Then
					gr.FillRectangle(SystemBrushes.Control, r)
					r.Inflate(-2, -2)
					If r.Width > 0 AndAlso r.Height > 0 Then
						gr.FillRectangle(SystemBrushes.ActiveCaption, r)
					End If
				Else
					gr.FillRectangle(SystemBrushes.Control, r)
				End If
			End If

		End Sub
		Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
			MyBase.OnPaintBackground(pevent)
			If HideBorders Then
				Return
			End If
			Dim r As Rectangle
			Dim cFrame As Color
			r = BGBrushRectangle

			If r.IntersectsWith(pevent.ClipRectangle) Then
				' When not minimized, the body below the caption band is filled with the Control
				' color.
				If WindowState <> FormWindowState.Minimized Then
					Dim inner As Rectangle
					inner = mCaptionRect
					inner.Height = inner.Height + AdditionalCaptionHeight()
					r.Y = inner.Bottom
					r.Height = r.Height - inner.Height

					If pevent.ClipRectangle.IntersectsWith(r) Then		
						pevent.Graphics.FillRectangle(SystemBrushes.Control, r)
					End If
				End If

				' The caption image is drawn raised when focused and normal otherwise, and greyed
				' out when the control is disabled.
				If pevent.ClipRectangle.IntersectsWith(mImageRect) AndAlso Not CaptionImage Is Nothing Then
					If mHasFocus Then
						DrawHelpers.DrawImage(pevent.Graphics, CaptionImage, mImageRect, DrawHelpers.BBItemStates.Raised, Enabled)
					Else
						DrawHelpers.DrawImage(pevent.Graphics, CaptionImage, mImageRect, DrawHelpers.BBItemStates.Normal, Enabled)
					End If
				End If

				If mHasFocus Then
					'control borders
				End If
				' The frame is a translucent dark border around the background rectangle.
				cFrame = Color.FromArgb(67, SystemColors.ControlDarkDark)
				ControlPaint.DrawBorder(pevent.Graphics, BGBrushRectangle, cFrame, ButtonBorderStyle.Solid)
			End If
			 
		End Sub

		Protected Overrides Sub SetBoundsCore(ByVal x As Int32, ByVal y As Int32, ByVal width As Int32, ByVal height As Int32, ByVal specified As System.Windows.Forms.BoundsSpecified)	
			If Me.IsDisposed OrElse Me.Disposing Then
				Return
			End If
			' Only a width change needs a relayout, because the caption rectangles span the full
			' Width.
			If width <> Me.Width Then
				MyBase.SetBoundsCore(x, y, width, height, specified)
				flushBrush()
				Recalc()
			Else
				MyBase.SetBoundsCore(x, y, width, height, specified)
			End If
			' The current size is remembered as the restore size only in Normal state and outside
			' a state change, so minimized or maximized sizes do not overwrite it.
			If mInStateChange OrElse WindowState <> FormWindowState.Normal Then
				Return
			End If
			mRestoredSize = Size	
		End Sub

	End Class

End Namespace
