Imports Eltelix.CoreUI.DrawingResources

Namespace Controls


''' --------------------------------------------------------------------------------
''' <summary>
''' This class will work like a normal label. 
''' The autocsaing feature is not available in BBLabel.
''' However, this control differs from the standard in the fact that it 
''' paints its background with Samllfont.Parent.BackColor vs SystemColors.Control.
''' This allows the label to blend in seemlessly with the tab page as you change
''' the background color of the tab. Since the default (metro and modern ) theme tab 
''' background color is white (#fff), the label will blend in with the rest 
''' of the tab client area by default
''' </summary>
''' --------------------------------------------------------------------------------
Public Class BBLabel
	Inherits Label

	Private m_bShowToolTip As Boolean = False

	Public Sub New()

		MyBase.FlatStyle = Windows.Forms.FlatStyle.Standard

	End Sub

	Public Shadows Property FlatStyle() As FlatStyle
		Get
			Return MyBase.FlatStyle
		End Get
		Set(ByVal value As System.Windows.Forms.FlatStyle)
			' Any assigned value is ignored; the style stays Standard.
			MyBase.FlatStyle = Windows.Forms.FlatStyle.Standard  'always FlatStyle.Standard
		End Set
	End Property

	Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)

		BBCheckBox.DoIntrinsicBackground(Me, pevent)

	End Sub

	Public Enum BBLabelTrimStyle
		None = 0
		Character = 1
		Word = 2
		EllipsesCharacter = 3
		EllipsesWord = 4
		EllipsesPath = 5
	End Enum

	Private Function RightAlignedTextRectangle(ByVal g As Graphics, _
					 ByVal rBounds As Rectangle, _
					 ByVal sText As String, _
					 ByVal oFnt As Font, _
					 ByVal oFmt As StringFormat _
	  ) As Rectangle

		' Empty text or no Graphics returns the bounds unshifted and leaves the cached offset
		' untouched.
		If (g Is Nothing) OrElse (Len(sText) <= 0) Then
			Return rBounds
		End If

		Dim CharRanges(0) As CharacterRange
		CharRanges(0) = New CharacterRange(0, Len(sText))

		Dim rngs() As Region

		' One range over the whole string, so the first region returned bounds all of the drawn
		' text.
		oFmt.SetMeasurableCharacterRanges(CharRanges)

		'----------------------------------------------------------------
		' Font metrics may bleed into the left
		' that's why we use the calc pos stuff we use eh?
		'----------------------------------------------------------------
		If Not mbOffsetDone Then

			'----------------------------------------------------------------
			' Format right-aligned string -------------------------------
			' -- just set the control's alignment to Right
			'----------------------------------------------------------------
			ReDim rngs(CharRanges.Length)
			rngs = g.MeasureCharacterRanges(sText, oFnt, rBounds, oFmt)
			' Example: bounds ending at 100 and text measured to end at 103 give -3, so the
			' rectangle moves 3 pixels left and the text's right edge lands on the bounds.
			mOffsetX = CInt(rBounds.Right - rngs(0).GetBounds(g).Right) 'negative number 
		End If

		' The offset is measured once and reused on later paints until a change of text, font,
		' parent or alignment clears this flag.
		mbOffsetDone = True

		' Applied on every right-aligned paint, whether the offset was just measured or cached.
		rBounds.Offset(mOffsetX, 0)

		Return rBounds

	End Function

	Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

		If Len(Me.Text) > 0 Then
			Dim oSF As StringFormat = DrawHelpers.GenericStringFormat

			Dim bounds As Rectangle = Me.ClientRectangle

			With oSF
				.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show 'cause the ampersand to be 
				'rendered in exactly the same manner as the lable control
				'. instead of rendering the ampersand

				If m_oTrimStyle = BBLabelTrimStyle.None Then
					.FormatFlags = .FormatFlags
				Else
					' Any trim style other than None keeps the text on one line so the trimming
					' can take effect.
					.FormatFlags = .FormatFlags Or StringFormatFlags.NoWrap ' no wrap
				End If

				' The enum values 0 to 5 match StringTrimming's, so the trim style is assigned
				' directly.
				.Trimming = m_oTrimStyle

				Select Case MyBase.TextAlign
					Case ContentAlignment.BottomCenter
						.LineAlignment = StringAlignment.Far
						.Alignment = StringAlignment.Center
					Case ContentAlignment.BottomLeft
						.LineAlignment = StringAlignment.Far
						.Alignment = StringAlignment.Near
					Case ContentAlignment.BottomRight
						.LineAlignment = StringAlignment.Far
						.Alignment = StringAlignment.Far
						bounds = RightAlignedTextRectangle(e.Graphics, bounds, Me.Text, Me.Font, oSF)
					Case ContentAlignment.MiddleCenter
						.LineAlignment = StringAlignment.Center
						.Alignment = StringAlignment.Center
					Case ContentAlignment.MiddleLeft
						.LineAlignment = StringAlignment.Center
						.Alignment = StringAlignment.Near
					Case ContentAlignment.MiddleRight
						.LineAlignment = StringAlignment.Center
						.Alignment = StringAlignment.Far
						bounds = RightAlignedTextRectangle(e.Graphics, bounds, Me.Text, Me.Font, oSF)
					Case ContentAlignment.TopCenter
						.LineAlignment = StringAlignment.Near
						.Alignment = StringAlignment.Center
					Case ContentAlignment.TopLeft
						.LineAlignment = StringAlignment.Near
						.Alignment = StringAlignment.Near
					Case ContentAlignment.TopRight
						.LineAlignment = StringAlignment.Near
						.Alignment = StringAlignment.Far
						bounds = RightAlignedTextRectangle(e.Graphics, bounds, Me.Text, Me.Font, oSF)
				End Select
			End With

			' When disabled, the text is drawn in GrayText and ForeColor is ignored.
			e.Graphics.DrawString(Me.Text, _
															  Me.Font, _
															  IIf(Me.Enabled, _
															  Eltelix.CoreUI.DrawingResources.DrawHelpers.BrushCache.GetSolidBrush(Me.ForeColor), _
															  Eltelix.CoreUI.DrawingResources.DrawHelpers.BrushCache.GetSolidBrush(SystemColors.GrayText)), _
															  bounds, _
															  oSF)


			' The tooltip is updated only while painting non-empty text, so changing ShowToolTip
			' shows up at the next repaint.
			If m_bShowToolTip Then
				moToolTip.SetToolTip(Me, Me.Text)
			Else
				moToolTip.RemoveAll()
			End If

		Else
			MyBase.OnPaint(e)
		End If

	End Sub

	Private m_oTrimStyle As BBLabelTrimStyle = BBLabelTrimStyle.EllipsesCharacter

	Private moToolTip As New ToolTip
	Private mOffsetX As Integer
	Private mbOffsetDone As Boolean
	Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)

		' Cleared before the base call so any repaint it triggers measures the new text.
		mbOffsetDone = False
		MyBase.OnTextChanged(e)

		Invalidate()

	End Sub
	Public Property ShowToolTip() As Boolean
		Get
			Return m_bShowToolTip
		End Get
		Set(ByVal Value As Boolean)
			m_bShowToolTip = Value
		End Set
	End Property

	Public Property TrimStyle() As BBLabelTrimStyle
		Get
			Return m_oTrimStyle
		End Get
		Set(ByVal Value As BBLabelTrimStyle)
			m_oTrimStyle = Value
			Me.Invalidate()
		End Set
	End Property

	''' <summary>
	''' The tooltip belongs to this label and is disposed with it.
	''' </summary>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)

		If disposing AndAlso (moToolTip IsNot Nothing) Then
			moToolTip.Dispose()
		End If
		MyBase.Dispose(disposing)

	End Sub

#Region "SmallFont.Parent.BackColor"

	Private mBackColor As Color

	Public Overrides Property BackColor() As Color
		Get
			Return mBackColor
		End Get
		Set(ByVal Value As System.Drawing.Color)

			mBackColor = Value

			' VSTS 508745: MCL 7 2017 Metro Theme  - text needs to be adjusted, alpha values matter for label font settings
			' VSTS 868661: Metro: Dynamic data exchange server in Configuration Center has a gray background with white text
			Value = Color.FromArgb(255, Value)

			MyBase.BackColor = Value

			' Any assignment turns transparent back color support off, so the label always paints
			' a solid background.
			If (Me.GetStyle(ControlStyles.SupportsTransparentBackColor)) Then
				Me.SetStyle(ControlStyles.SupportsTransparentBackColor, False)
				Me.UpdateStyles()
			End If

		End Set
	End Property

#End Region

#Region "Font offset correction"

	' VSTS BD 725885

	Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)

		Me.mbOffsetDone = False

		MyBase.OnParentChanged(e)

	End Sub

	Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)

		Me.mbOffsetDone = False

		MyBase.OnFontChanged(e)

	End Sub

	Public Overrides Property TextAlign() As System.Drawing.ContentAlignment
		Get
			Return MyBase.TextAlign
		End Get
		Set(ByVal Value As System.Drawing.ContentAlignment)

			' Only a real change of alignment forces the offset to be measured again.
			If Not (Value.Equals(MyBase.TextAlign)) Then
				Me.mbOffsetDone = False
			End If

			MyBase.TextAlign = Value

		End Set
	End Property

#End Region

	End Class


End Namespace
