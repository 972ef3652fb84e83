' A radio button that paints through BBThemeMgr when the button theme class defines a radio part,
' and otherwise paints the standard way over a composed opaque background. Hover and pressed
' state, taken from the mouse and the space key, are tracked so the themed painter can show them.
' The theme is opened once the handle exists, reopened on a theme change and disposed before the
' handle is destroyed. The cached text and check rectangles are emptied whenever the text, font or
' theme changes.
Imports System.Drawing
Imports Eltelix.CoreUI.DrawingResources

Namespace Controls
	Public Class BBRadioButton
		Inherits System.Windows.Forms.RadioButton


		Private mobuttonTheme As BBThemeMgr

#Region " Class Variables"
		Private mTextRect As Rectangle
		Private mCheckboxRect As Rectangle
		Private mBackColor As Color

#End Region

		Public Sub New()
			MyBase.New()
			' FlatStyle is pinned to Standard, and the shadowing setter below ignores the value it
			' is given.
			MyBase.FlatStyle = Windows.Forms.FlatStyle.Standard
		End Sub

		Public Shadows Property FlatStyle() As System.Windows.Forms.FlatStyle
			Get
				Return MyBase.FlatStyle
			End Get
			Set(ByVal Value As System.Windows.Forms.FlatStyle)
				MyBase.FlatStyle = Windows.Forms.FlatStyle.Standard
			End Set
		End Property

		''' <summary>
		''' Empties the cached rectangles and disposes any old theme. It then opens a button theme
		''' for this window and keeps it only if the normal radio-button part is defined, otherwise
		''' disposing it and leaving the field Nothing.
		''' </summary>
		Private Sub getTheme()
			Me.TextRect = Rectangle.Empty
			Me.CheckBoxRect = Rectangle.Empty

			If Not mobuttonTheme Is Nothing Then mobuttonTheme.Dispose()
			mobuttonTheme = Nothing
			If mobuttonTheme Is Nothing Then
				Dim oTheme As New BBThemeMgr(Me.Handle, BBThemeMgr.EThemeClass.Button)
				If oTheme.IsPartDefined(BBThemeMgr.EThemePart.ButtonRadioButton, BBThemeMgr.EGenericThemePartStates.Normal) Then mobuttonTheme = oTheme.Self Else oTheme.Dispose()
				oTheme = Nothing
			End If
		End Sub

#Region " Theme UI  "
		Private Property TextRect() As Rectangle
			Get
				Return mTextRect
			End Get
			Set(ByVal Value As Rectangle)
				mTextRect = Value
			End Set
		End Property

		Private Property CheckBoxRect() As Rectangle
			Get
				Return mCheckboxRect
			End Get
			Set(ByVal Value As Rectangle)
				mCheckboxRect = Value
			End Set
		End Property
#End Region

#Region " Paint the control "

		Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)

			' When the themed painter returns True, it has drawn the control and nothing else
			' runs.
			If BBCheckBox.DoCheckRadioThemePaint(Me, Checked, mMouseOver, mMouseDown, mobuttonTheme, pevent, Me.mCheckboxRect, Me.mTextRect, CheckAlign, False) Then
				Return
			Else

				Dim origColor As Color = mBackColor

				' An empty or partly transparent stored color is made opaque for painting. It is
				' blended over the parent's back color, which is first blended over
				' SystemColors.Control, with the alpha values as weights.
				If (mBackColor.IsEmpty) OrElse (mBackColor.A < 255) Then
					If (Parent IsNot Nothing) Then
						mBackColor = DrawHelpers.BlendColors(DrawHelpers.BlendColors(System.Drawing.SystemColors.Control, Me.Parent.BackColor, Me.Parent.BackColor.A), mBackColor, mBackColor.A)
					Else
						mBackColor = DrawHelpers.BlendColors(System.Drawing.SystemColors.Control, mBackColor, mBackColor.A)
					End If
				End If

				' When the blend matches Control by ARGB, the system color itself is substituted.
				Dim OldColor As Integer = mBackColor.ToArgb
				If OldColor.Equals(System.Drawing.SystemColors.Control.ToArgb) Then
					mBackColor = System.Drawing.SystemColors.Control
				End If

				' Base painting reads BackColor, which returns mBackColor, so the temporary color
				' is what gets drawn. The stored color is put back right after.
				MyBase.OnPaint(pevent)
				mBackColor = origColor
			End If

		End Sub

		''' <summary>
		''' The getter returns the color as given, alpha included, while the base control always
		''' receives an opaque copy.
		''' </summary>
		Public Overrides Property BackColor() As System.Drawing.Color
			Get
				Return mBackColor
			End Get
			Set(ByVal Value As System.Drawing.Color)

				mBackColor = Value

				' Forces alpha to 255, so a translucent value reaches the base only as its opaque
				' RGB.
				Value = System.Drawing.Color.FromArgb(255, Value)
				MyBase.BackColor = Value

				' Transparent back color support is switched off so the base never paints a
				' see-through background.
				If GetStyle(ControlStyles.SupportsTransparentBackColor) Then
					SetStyle(ControlStyles.SupportsTransparentBackColor, False)
					UpdateStyles()
				End If

			End Set
		End Property

		Private mMouseOver As Boolean
		Private mMouseDown As Boolean


		Private Sub SetMouseState(ByVal MouseOver As Boolean, ByVal MouseDown As Boolean)

			' Repaints only when the hover or pressed flag actually changes.
			If (Not MouseOver = mMouseOver) OrElse (Not MouseDown = mMouseDown) Then
				mMouseDown = MouseDown
				mMouseOver = MouseOver
				MyBase.Invalidate()
			End If

		End Sub

		Protected Overrides Sub OnMouseEnter(ByVal eventargs As System.EventArgs)
			MyBase.OnMouseEnter(eventargs)
			' Hover counts when no button or only the left button is held, and pressed means the
			' left button is down.
			SetMouseState((Control.MouseButtons = Windows.Forms.MouseButtons.None) OrElse (Control.MouseButtons = Windows.Forms.MouseButtons.Left), (Control.MouseButtons = Windows.Forms.MouseButtons.Left))
		End Sub

		Protected Overrides Sub OnMouseLeave(ByVal eventargs As System.EventArgs)
			MyBase.OnMouseLeave(eventargs)
			SetMouseState(False, (Control.MouseButtons = Windows.Forms.MouseButtons.Left))
		End Sub

		Protected Overrides Sub OnMouseMove(ByVal mevent As System.Windows.Forms.MouseEventArgs)

			MyBase.OnMouseMove(mevent)

			If (ClientRectangle.Contains(mevent.X, mevent.Y)) Then
				SetMouseState((Control.MouseButtons = Windows.Forms.MouseButtons.None) OrElse (Control.MouseButtons = Windows.Forms.MouseButtons.Left), (Control.MouseButtons = Windows.Forms.MouseButtons.Left))
			Else
				SetMouseState(False, (Control.MouseButtons = Windows.Forms.MouseButtons.Left))
			End If

		End Sub

		Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)

			MyBase.OnMouseUp(mevent)

			If (ClientRectangle.Contains(mevent.X, mevent.Y)) Then
				' Releasing a button always clears pressed, while hover stays set only if the
				' pointer is inside.
				SetMouseState((Control.MouseButtons = Windows.Forms.MouseButtons.None) OrElse (Control.MouseButtons = Windows.Forms.MouseButtons.Left), False)
			Else
				SetMouseState(False, False)
			End If

		End Sub

		Protected Overrides Sub OnMouseDown(ByVal mevent As System.Windows.Forms.MouseEventArgs)

			MyBase.OnMouseDown(mevent)

			If (ClientRectangle.Contains(mevent.X, mevent.Y)) Then
				SetMouseState((Control.MouseButtons = Windows.Forms.MouseButtons.None) OrElse (Control.MouseButtons = Windows.Forms.MouseButtons.Left), (Control.MouseButtons = Windows.Forms.MouseButtons.Left))
			Else
				SetMouseState(False, (Control.MouseButtons = Windows.Forms.MouseButtons.Left))
			End If

		End Sub

		Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

			'WM_THEMECHANGED.
			If m.Msg = &H31A Then
				MyBase.WndProc(m)
				' When override mode is on, it is switched off only while the theme is reopened
				' and is restored even if getTheme throws.
				If (BBThemeMgr.OverrideXPThemes = True) Then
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
			' The emptied text rectangle is handed to the themed painter on the next paint.
			Me.TextRect = Rectangle.Empty
		End Sub

		Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
			MyBase.OnFontChanged(e)
			Me.TextRect = Rectangle.Empty
		End Sub

		Protected Overrides Sub CreateHandle()
			MyBase.CreateHandle()
			' The theme is opened against Handle, so it must come after the base creates the
			' handle.
			getTheme()
		End Sub

		Protected Overrides Sub DestroyHandle()
			' The theme is released while the handle it was opened against still exists.
			If Not mobuttonTheme Is Nothing Then mobuttonTheme.Dispose()
			mobuttonTheme = Nothing
			MyBase.DestroyHandle()
		End Sub

		Protected Overrides Sub OnKeyDown(ByVal kevent As System.Windows.Forms.KeyEventArgs)
			MyBase.OnKeyDown(kevent)

			' The space key shows the same pressed look as a held left mouse button, and releasing
			' it clears both flags.
			If (kevent.KeyCode = Keys.Space) Then
				SetMouseState(True, True)
			End If
		End Sub

		Protected Overrides Sub OnKeyUp(ByVal kevent As System.Windows.Forms.KeyEventArgs)
			MyBase.OnKeyUp(kevent)

			If (kevent.KeyCode = Keys.Space) Then
				SetMouseState(False, False)
			End If
		End Sub
#End Region

	End Class
End Namespace
