' Owner-drawn progress indicator that stores a fraction from 0 to 1 and paints it as a horizontal
' bar or as a pie, with an optional percentage label. The bar can be themed chunks, plain chunks
' or a solid fill. Progress comes from the Value setter, StatusInfo, HandleStatusUpdate or the
' formatter Value. Numeric input ends in UpdateStatus, which keeps min, max and value in mInfo,
' recomputes the whole percent and raises Invalidate when the drawing would change. Hosts call
' Measure and then Render into Params.Bounds. When the formatter Value receives a non-numeric
' object, both methods draw that object as plain text instead.
Option Strict On
Option Explicit On 

Imports Eltelix.CoreUI.DrawingResources
Imports Eltelix.Core.Status
Namespace Controls
	Public Class BBProgBar
		Implements IBBOwnerDrawnFormatter, IComparable
		Public Event Invalidate As IBBOwnerDrawnItem.InvalidateEventHandler Implements IBBOwnerDrawnItem.Invalidate
		Public Event InvalidateSize As IBBOwnerDrawnItem.InvalidateSizeEventHandler Implements IBBOwnerDrawnItem.InvalidateSize
		''' <summary>
		''' Last stored min, max and value. UpdateStatus or the StatusInfo getter creates it on
		''' first use with -1 placeholders.
		''' </summary>
		Dim mInfo As StatusUpdateWithProgressArgs
		''' <summary>
		''' Fraction used for drawing and ToString. The Value setter stores it directly, and
		''' progress updates derive it from min, max and value.
		''' </summary>
		Dim mActualPct As Single
		''' <summary>
		''' Whole percent, the fraction times 100 rounded. It is compared to decide on repaints and
		''' used to count filled chunks.
		''' </summary>
		Dim mPct As Integer
		''' <summary>
		''' True while min and max differ. It only matters when AutoHide is on.
		''' </summary>
		Dim mProgVisible As Boolean
		Dim mAutoHide As Boolean
		Dim mDrawBorder As Boolean
		Dim mUseSolidBar As Boolean
		Dim mAllowThemes As Boolean = True
		Dim mDisplayValue As Boolean
		''' <summary>
		''' Empty means unset, and the BarColor getter then supplies the highlight color.
		''' </summary>
		Dim mBarColor As Color

		Dim mbPie As Boolean
		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Sets every drawing option at once. The other constructors leave AllowThemes at its
		''' default of True.
		''' </summary>
		Public Sub New(ByVal DrawBorder As Boolean, ByVal AllowThemes As Boolean, ByVal DisplayValue As Boolean, ByVal UseSolidBar As Boolean, ByVal bPieView As Boolean)
			MyBase.New()
			mbPie = bPieView
			mDrawBorder = DrawBorder
			mAllowThemes = AllowThemes
			mDisplayValue = DisplayValue
			mUseSolidBar = UseSolidBar
		End Sub
		Public Property BarColor() As Color
			Get
				' Render compares against SystemColors.Highlight to switch to HighlightText on
				' selected rows, so an unset color also gets that contrast handling.
				If mBarColor.IsEmpty Then Return SystemColors.Highlight
				Return mBarColor
			End Get
			Set(ByVal Value As Color)
				If Not Value.Equals(mBarColor) Then
					mBarColor = Value
					RaiseEvent Invalidate(Me, EventArgs.Empty)
				Else
					mBarColor = Value
				End If
			End Set
		End Property
		Public Sub New(ByVal DrawBorder As Boolean)
			MyBase.New()
			mDrawBorder = DrawBorder
		End Sub
		''' <summary>
		''' Value is a fraction here, so 0.5 draws the indicator half full.
		''' </summary>
		Public Sub New(ByVal DrawBorder As Boolean, ByVal Value As Single)
			Me.New(DrawBorder)
			Me.Value = Value
		End Sub

		Public Sub New(ByVal DrawBorder As Boolean, ByVal Value As Integer)
			' The integer is converted as it is to the fraction, so 1 draws it full, not at 1
			' percent.
			Me.New(DrawBorder, CSng(Value))
		End Sub

		Public Property AutoHide() As Boolean
			Get
				Return mAutoHide
			End Get
			Set(ByVal Value As Boolean)
				If mAutoHide <> Value Then
					mAutoHide = Value
					RaiseEvent Invalidate(Me, EventArgs.Empty)
				End If
			End Set
		End Property

		Public Property AllowThemes() As Boolean
			Get
				Return mAllowThemes
			End Get
			Set(ByVal Value As Boolean)
				If mAllowThemes <> Value Then
					mAllowThemes = Value
					RaiseEvent Invalidate(Me, EventArgs.Empty)
				End If
			End Set
		End Property

		Public Property DisplayValue() As Boolean
			Get
				Return mDisplayValue
			End Get
			Set(ByVal Value As Boolean)
				If mDisplayValue <> Value Then
					mDisplayValue = Value
					' The label changes the measured width, so hosts are told to re-measure before
					' they repaint.
					RaiseEvent InvalidateSize(Me, EventArgs.Empty)
					RaiseEvent Invalidate(Me, EventArgs.Empty)
				End If
			End Set
		End Property

		Public Property DrawBorder() As Boolean
			Get
				Return mDrawBorder
			End Get
			Set(ByVal Value As Boolean)
				If Value <> mDrawBorder Then
					mDrawBorder = Value
					RaiseEvent Invalidate(Me, New EventArgs())
				End If
			End Set
		End Property
		Public Shadows Function ToString() As String
			' Formats the fraction as a percent, so 0.25 shows as twenty-five percent with the
			' culture's "p" layout.
			Return mActualPct.ToString("p")
		End Function
		Public ReadOnly Property ProgressVisible() As Boolean
			Get
				' A hidden state only arises with AutoHide on and an empty range, where min equals
				' max.
				If mAutoHide AndAlso Not mProgVisible Then Return False
				Return True
			End Get
		End Property
		''' <summary>
		''' A -1 field in info counts as unset and becomes 0. Min, max and value are stored together
		''' when any of them differs. The fraction is (value - min) / (max - min) only for a
		''' positive range and 0 otherwise; for example min 10, max 50, value 20 gives 0.25 and mPct
		''' 25. The Value setter passes False because it has already stored its own fraction.
		''' </summary>
		Private Sub UpdateStatus(ByVal info As StatusUpdateWithProgressArgs, ByVal bUpdateActualPct As Boolean)
			Dim bInval As Boolean
			Dim pct As Single
			' The -1 placeholders make the first real update always differ from the stored values,
			' so it is always stored.
			If mInfo Is Nothing Then mInfo = New StatusUpdateWithProgressArgs("", False, -1, -1, -1)
			Try
				Dim max As Integer
				Dim min As Integer
				Dim progValue As Integer

				If info.ProgressMax <> -1 Then max = info.ProgressMax
				If info.ProgressMin <> -1 Then min = info.ProgressMin
				If info.ProgressValue <> -1 Then progValue = info.ProgressValue

				If progValue <> mInfo.ProgressValue OrElse max <> mInfo.ProgressMax OrElse min <> mInfo.ProgressMin Then
					mInfo.ProgressMin = min
					mInfo.ProgressMax = max
					mInfo.ProgressValue = progValue
				End If

			Catch
			Finally
				' This runs even when reading info throws, for example when info is Nothing. It
				' raises Invalidate when the empty-range state matches ProgressVisible. With
				' AutoHide off, ProgressVisible is always True, so every update with an empty
				' range repaints.
				If (mInfo.ProgressMin = mInfo.ProgressMax) = ProgressVisible Then
					mProgVisible = (mInfo.ProgressMin <> mInfo.ProgressMax)
					bInval = True
				End If
			End Try
			If mInfo.ProgressMax - mInfo.ProgressMin > 0 Then
				pct = CSng(mInfo.ProgressValue - mInfo.ProgressMin) / CSng(mInfo.ProgressMax - mInfo.ProgressMin)
			End If
			' Only a change in whole percent repaints, so a move from 0.501 to 0.504 keeps mPct at
			' 50 and draws nothing new.
			If CInt(pct * 100) <> mPct Then
				mPct = CInt(pct * 100)
				bInval = True
			End If

			If bUpdateActualPct Then mActualPct = pct
			If bInval Then RaiseEvent Invalidate(Me, New EventArgs())
		End Sub
		Public Sub HandleStatusUpdate(ByVal sender As Object, ByVal args As StatusUpdateArgs)
			' The signature fits a status event handler, so this method can be attached directly.
			' The args are routed through the StatusInfo setter.
			StatusInfo = args
		End Sub
		Public Property Value() As Single
			Get
				Return mActualPct
			End Get
			Set(ByVal Value As Single)
				mActualPct = Value
				UpdateStatus(New StatusUpdateWithProgressArgs("", Value), False)
			End Set
		End Property
		Public Property StatusInfo() As StatusUpdateArgs
			Get
				If mInfo Is Nothing Then mInfo = New StatusUpdateWithProgressArgs("", False, -1, -1, -1)
				Return mInfo
			End Get
			Set(ByVal Value As StatusUpdateArgs)
				' Nothing resets the fraction to 0. Args without progress fields are ignored and
				' change nothing.
				If Value Is Nothing Then
					Me.Value = 0
				Else

					If TypeOf Value Is StatusUpdateWithProgressArgs Then UpdateStatus(CType(Value, StatusUpdateWithProgressArgs), True)
				End If
			End Set
		End Property
#Region "Drawing"

		''' <summary>
		''' The base size is 43 by 16 for a bar or 16 by 16 for a pie. Inside a tree view, 2 px are
		''' added for the 1 px inset that Render applies. The label is measured on 100 percent, the
		''' widest value, so the size stays fixed as progress moves.
		''' </summary>
		Public Overloads Function Measure(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As System.Drawing.SizeF Implements IBBOwnerDrawnItem.Measure
			If mbUseRawValue Then
				Dim GS As New BBGraphicalString(CStr(mRawValue))
				Return GS.Measure(Container, Params)
			End If
			Dim retSz As New SizeF(43.0F, 16.0F)
			If PieView Then retSz.Width = 16.0F
			If Container IsNot Nothing AndAlso TypeOf Container Is BBTreeView Then
				retSz.Width += 2
			End If
			If DisplayValue Then
				Dim bbs As New BBGraphicalString(CSng(1.0F).ToString("p"))
				Dim sp As SizeF = bbs.Measure(Container, Params)
				If sp.Height > retSz.Height Then retSz.Height = sp.Height
				retSz.Width += sp.Width
				retSz.Width += 2
			End If
			Return retSz
		End Function

		''' <summary>
		''' Theme drawing needs a window handle. This returns IntPtr.Zero when the container is not
		''' a control or has no handle yet.
		''' </summary>
		Private Function ContainerHandle(ByVal Container As Object) As System.IntPtr
			If Container IsNot Nothing Then
				If TypeOf Container Is Control Then
					Dim ctrl As Control = CType(Container, Control)
					If ctrl.IsHandleCreated Then Return ctrl.Handle
					ctrl = Nothing
				ElseIf TypeOf Container Is Form Then
					Dim f As Form = CType(Container, Form)
					If f.IsHandleCreated Then Return f.Handle
					f = Nothing
				End If
			End If
			Return IntPtr.Zero
		End Function

		Public Property UseSolidBar() As Boolean
			Get
				Return mUseSolidBar
			End Get
			Set(ByVal Value As Boolean)
				' No Invalidate is raised here, so the change only shows at the next repaint
				' triggered by something else.
				mUseSolidBar = Value
			End Set
		End Property

		Public Property PieView() As Boolean
			Get
				Return mbPie
			End Get
			Set(ByVal Value As Boolean)
				If Value <> mbPie Then
					mbPie = Value
					RaiseEvent InvalidateSize(Me, EventArgs.Empty)
					RaiseEvent Invalidate(Me, EventArgs.Empty)
				End If
			End Set
		End Property

		''' <summary>
		''' Lays out the optional label first, then draws the pie or bar in the space left in
		''' Params.Bounds. In raw-text mode it returns the string's own result; otherwise it returns
		''' True.
		''' </summary>
		Public Overloads Function Render(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As Boolean Implements IBBOwnerDrawnItem.Render
			Dim bInval As Boolean
			If mbUseRawValue Then
				Dim GS As New BBGraphicalString(CStr(mRawValue))
				Return GS.Render(Container, Params)
			End If
			Dim r As Rectangle = Params.Bounds
			' Matches the 2 px that Measure adds for tree views.
			If Container IsNot Nothing AndAlso TypeOf Container Is BBTreeView Then r.Inflate(-1, -1)
			Dim FilledRect As Rectangle = r
			Dim bSolid As Boolean
			Dim nChunkSize As Integer
			Dim nChunkSpace As Integer
			Dim partBar As BBThemeMgr

			'Render Value at Right if set
			If r.Width > 0 Then
				Dim drawColor As Color = BarColor
				If Params.State.Selected AndAlso drawColor.Equals(SystemColors.Highlight) Then drawColor = SystemColors.HighlightText

				If ProgressVisible AndAlso mInfo IsNot Nothing Then
					Dim labelRect As Rectangle = r

					If DisplayValue Then
						' The label area is sized from the widest text, 100 percent. The large
						' measuring box keeps that measurement from wrapping or clipping.
						Dim bbs As New BBGraphicalString(CSng(1.0F).ToString("p"))
						Dim x As StringFormat
						Dim OTP As OwnerDrawTextParams
						If TypeOf Params Is OwnerDrawTextParams Then
							Dim tp As OwnerDrawTextParams = CType(Params, OwnerDrawTextParams)
							x = tp.TextFormat
							OTP = New OwnerDrawTextParams(tp.Graphics, New Rectangle(0, 0, 10000, 10000), tp.Font, Nothing, tp.ForeGroundBrush, tp.FormatString, tp.FormatProvider)
							tp = Nothing
						Else
							x = DrawHelpers.GenericStringFormat(StringFormatFlags.NoWrap, ContentAlignment.MiddleLeft)
							OTP = New OwnerDrawTextParams(Params.Graphics, New Rectangle(0, 0, 10000, 10000), Nothing, Nothing)
						End If
						Dim strSz As SizeF = bbs.Measure(Container, OTP)

						labelRect.Width = CInt(strSz.Width)
						labelRect.Width += 4

						If PieView Then
							' A pie that fits as a row-height square beside the label is pinned at
							' the right, and the label takes the rest. For bounds 100 by 16 and a
							' 40 px label, 59 is greater than 16, so the pie is 16 wide at
							' Right-16 and the label becomes 83 wide.
							If r.Width - (labelRect.Width + 1) > r.Height Then
								r.X = r.Right - r.Height
								r.Width = r.Height
								labelRect.Width = r.X - labelRect.X - 1
							Else
								r.X += labelRect.Width + 1
								r.Width -= labelRect.Width + 1
							End If
						Else
							' The label sits at the right, and the bar shrinks by the label width
							' plus a 1 px gap.
							labelRect.X = r.Right - labelRect.Width
							r.Width -= labelRect.Width + 1
						End If
						' Clips the label to the original bounds in case the measured text is
						' wider than the item.
						labelRect = Rectangle.Intersect(Params.Bounds, labelRect)

						bbs.Value = ToString()
						If TypeOf Params Is OwnerDrawTextParams Then
							Dim tp As OwnerDrawTextParams = CType(Params, OwnerDrawTextParams)
							OTP = New OwnerDrawTextParams(tp.Graphics, labelRect, tp.Font, tp.TextFormat, tp.ForeGroundBrush, tp.FormatString, tp.FormatProvider)
							tp = Nothing
						Else
							OTP = New OwnerDrawTextParams(Params.Graphics, labelRect, Nothing, x)
						End If

						bbs.Render(Container, OTP)
						FilledRect = r
					End If
					
					If Not PieView Then
						' When the theme defines a progress bar, it supplies chunk size, spacing
						' and the inner fill rectangle. Otherwise the code uses a 2 px inset,
						' chunks of (width - 19) / 20 and 1 px gaps; for example a width of 119
						' gives chunks of 5.
						If AllowThemes Then
							Dim tm As New DrawingResources.BBThemeMgr(ContainerHandle(Container), DrawingResources.BBThemeMgr.EThemeClass.Progress)
							If tm.IsPartDefined(DrawingResources.BBThemeMgr.EThemePart.ProgressBar, BBThemeMgr.EGenericThemePartStates.Normal) Then
								' partBar is kept for the border and chunk painting below and
								' disposed at the end of Render.
								partBar = tm.Self()
								bSolid = True
								nChunkSpace = tm.ThemeIntValue(BBThemeMgr.EThemePart.ProgressBarChunk, BBThemeMgr.EThemeIntIDs.PROGRESSSPACESIZE, BBThemeMgr.EGenericThemePartStates.Normal)
								nChunkSize = tm.ThemeIntValue(BBThemeMgr.EThemePart.ProgressBarChunk, BBThemeMgr.EThemeIntIDs.PROGRESSCHUNKSIZE, BBThemeMgr.EGenericThemePartStates.Normal)

								Dim themeRegion As DrawingResources.BBThemeMgr.ThemePartWithState = tm(Params.Graphics, r, BBThemeMgr.EThemePart.ProgressBar)
								FilledRect = themeRegion.ClientRect()
								themeRegion.Dispose()
								themeRegion = Nothing
							Else
								FilledRect.Inflate(-2, -2)
								tm.Dispose()
								nChunkSize = CInt((r.Width - 19) / 20)
								nChunkSpace = 1
							End If
							tm = Nothing
						Else
							bSolid = False
							FilledRect.Inflate(-2, -2)
							nChunkSize = CInt((r.Width - 19) / 20)
							nChunkSpace = 1
						End If
						If bInval Then
							If DrawBorder Then
								Params.Graphics.FillRectangle(DrawHelpers.BrushCache.GetSolidBrush(Params.Graphics, Color.FromArgb(127, SystemColors.Window)), FilledRect)
							Else
								Params.Graphics.FillRectangle(DrawHelpers.BrushCache.GetSolidBrush(Params.Graphics, Color.FromArgb(127, SystemColors.Window)), r)
							End If
						End If

						If DrawBorder Then
							If bSolid Then
								Dim themeRegion As DrawingResources.BBThemeMgr.ThemePartWithState = partBar(Params.Graphics, r, BBThemeMgr.EThemePart.ProgressBar)
								themeRegion.FillBackground()
								themeRegion.Dispose()
								themeRegion = Nothing
							Else
								Params.Graphics.DrawRectangle(System.Drawing.SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1)
							End If
						End If
						'Draw Tick Border

						Dim pctValue As Integer = mPct

						' The minimum width for chunked drawing. With a theme chunk size it is
						' five chunks plus four gaps; otherwise the default 39 applies.
						Dim chunkWidth As Integer = 39
						If bSolid AndAlso nChunkSize > 0 Then
							chunkWidth = (5 * nChunkSize) + (4 * nChunkSpace)
						End If

						' A solid fill is as wide as the fraction, so 0.4 of a 50 px area fills 20
						' px.
						If UseSolidBar OrElse r.Width < chunkWidth OrElse nChunkSize <= 0 Then
							FilledRect = New Rectangle(FilledRect.X, FilledRect.Y, CInt(FilledRect.Width * mActualPct), FilledRect.Height)
							If bSolid Then
								Dim themeRegion As DrawingResources.BBThemeMgr.ThemePartWithState = partBar(Params.Graphics, FilledRect, BBThemeMgr.EThemePart.ProgressBarChunk)
								themeRegion.FillBackground()
								themeRegion.Dispose()
								themeRegion = Nothing
							Else
								Params.Graphics.FillRectangle(DrawHelpers.BrushCache.GetSolidBrush(drawColor), FilledRect)
							End If
						Else
							' calculate chunk count
							Dim nChunks As Integer = CInt((FilledRect.Width + nChunkSpace) / (nChunkSize + nChunkSpace))
							Dim nStep As Integer = nChunkSpace
							Dim nTotalSpace As Integer = (nChunks - 1) * nStep
							' calculate chunk with

							Dim nChunkWidth As Integer = CInt((FilledRect.Width - nTotalSpace) / nChunks)
							Dim nChunkWidthRem As Integer = (FilledRect.Width - (nChunkWidth * nChunks + nTotalSpace))
							' Rounding up can overshoot the width. Narrowing each chunk by one
							' pixel and recomputing keeps the remainder at zero or above.
							If nChunkWidthRem < 0 Then
								nChunkWidth -= 1
								nChunkWidthRem = (FilledRect.Width - (nChunkWidth * nChunks + nTotalSpace))
							End If
							' calculate number of chunks to fill
							Dim nFill As Integer = CInt((pctValue * nChunks) / 100)
							' A rounded-down fill count is bumped so any part of a chunk shows. At
							' 25 percent of 10 chunks, CInt(2.5) rounds to 2, 20 is less than 25,
							' so 3 chunks fill.
							If CInt(nFill * 100.0F / nChunks) < pctValue Then
								nFill += 1
							End If


							Dim r2 As Rectangle = FilledRect
							' iterate through chunks, filling
							Dim back As Color = Color.FromArgb(45, System.Drawing.SystemColors.ControlDark)
							Dim i As Integer

							Dim themeRegion As BBThemeMgr.ThemePartWithState
							If bSolid Then themeRegion = partBar(Params.Graphics, FilledRect, BBThemeMgr.EThemePart.ProgressBarChunk)
							r2.Width = nChunkWidth
							For i = 1 To nChunks
								' The last chunk stretches to the right edge and absorbs any
								' leftover pixels.
								If i = nChunks Then r2.Width = (FilledRect.Right - r2.Left)
								If bSolid Then
									' Themed mode paints only the filled chunks and leaves the
									' rest to the themed background.
									If i > nFill Then Exit For
									Dim tr As BBThemeMgr.ThemePartWithState = themeRegion
									tr.Bounds = r2
									tr.FillBackground()
									tr = Nothing
								Else
									Dim fillColor As Color = back
									If i <= nFill Then
										fillColor = drawColor
										Params.Graphics.FillRectangle(DrawHelpers.BrushCache.GetSolidBrush(fillColor), r2)
									Else
										Params.Graphics.FillRectangle(DrawHelpers.BrushCache.GetSolidBrush(fillColor), r2)
									End If
									' While remainder pixels are left, each chunk gets a
									' half-alpha 1 px column after it, and the next chunk starts a
									' pixel later. This spreads the remainder over the first
									' chunks.
									If nChunkWidthRem > 0 Then Params.Graphics.FillRectangle(DrawHelpers.BrushCache.GetSolidBrush(Color.FromArgb(CInt(fillColor.A / 2), fillColor)), r2.Right, r2.Y, 1, r2.Height)
								End If

								If nChunkWidthRem > 0 Then
									If nStep > 0 Then
										r2.X = r2.Right + nStep + 1
										r2.Width = nChunkWidth
									Else
										r2.X = r2.Right
										r2.Width = nChunkWidth + 1
									End If
									nChunkWidthRem -= 1
								Else
									r2.X = r2.Right + nStep
									r2.Width = nChunkWidth
								End If
							Next i
							If themeRegion IsNot Nothing Then themeRegion.Dispose()
						End If
					Else
						'Pie view
						If FilledRect.Width > FilledRect.Height Then
							' Squares the area to its shorter side, so the pie is drawn round.
							FilledRect.X = DrawHelpers.MidPt(FilledRect.X, FilledRect.Width - FilledRect.Height)
							FilledRect.Width = FilledRect.Height
						ElseIf FilledRect.Height > FilledRect.Width Then
							FilledRect.Y = DrawHelpers.MidPt(FilledRect.Y, FilledRect.Height - FilledRect.Width)
							FilledRect.Height = FilledRect.Width
						End If
						If FilledRect.Width > 0 AndAlso FilledRect.Height > 0 Then
							Dim om As Drawing2D.SmoothingMode = Params.Graphics.SmoothingMode
							' A full or empty value is drawn as a whole circle. A partial value
							' starts at 270 degrees, the top, and sweeps clockwise by 360 times
							' the fraction, so 0.25 covers top to right.
							If mActualPct >= 1 Then
								Params.Graphics.FillPie(DrawHelpers.BrushCache.GetSolidBrush(drawColor), FilledRect, 0, 360)
								Params.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
								Params.Graphics.DrawArc(System.Drawing.SystemPens.ControlDarkDark, FilledRect, 0, 360)
							ElseIf mActualPct <= 0 Then
								Params.Graphics.FillPie(DrawHelpers.BrushCache.GetSolidBrush(Color.FromArgb(127, SystemColors.ControlLight)), FilledRect, 0, 360)
								Params.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
								Params.Graphics.DrawArc(System.Drawing.SystemPens.ControlDark, FilledRect, 0, 360)
							Else
								Dim degree As Single = 360 * mActualPct
								Params.Graphics.FillEllipse(DrawHelpers.BrushCache.GetSolidBrush(Color.FromArgb(127, SystemColors.ControlLight)), FilledRect)
								Params.Graphics.FillPie(DrawHelpers.BrushCache.GetSolidBrush(drawColor), FilledRect, 270.0F, degree)
								Params.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
								Params.Graphics.DrawArc(System.Drawing.SystemPens.ControlDark, FilledRect, 0.0F, 360)
								Params.Graphics.DrawPie(System.Drawing.SystemPens.ControlDarkDark, FilledRect, 270.0F, degree)
							End If
							' Restores the caller's smoothing mode, which is changed only for the
							' outlines.
							Params.Graphics.SmoothingMode = om
						End If
					End If
				End If
				If partBar IsNot Nothing Then partBar.Dispose()
			End If
			Return True
		End Function

		Public Overridable Function StateChange(ByVal Container As Object, ByVal OldState As OwnerDrawState, ByVal NewState As OwnerDrawState) As Boolean Implements IBBOwnerDrawnItem.StateChange
			' No state change needs a redraw of its own.
			Return False
		End Function
#End Region

#Region "IFormattable"
		Public Function GetFormat(ByVal formatType As System.Type) As Object Implements IFormatProvider.GetFormat
			' The NumberFormatInfo is created on first request and reused after that.
			If numFmt Is Nothing Then numFmt = New System.Globalization.NumberFormatInfo()
			Return numFmt.GetFormat(formatType)
		End Function
		Dim numFmt As System.Globalization.NumberFormatInfo
		Dim mRawValue As Object
		Dim mbUseRawValue As Boolean
		''' <summary>
		''' A numeric object becomes the fraction. Anything else, Nothing included, switches Measure
		''' and Render to draw it as text and sets the fraction to 0. Conversion errors are
		''' swallowed after raw mode has been cleared.
		''' </summary>
		Private Property IBBOwnerDrawnFormatter_Value() As Object Implements IBBOwnerDrawnFormatter.Value
			Get
				Return Value
			End Get
			Set(ByVal Value As Object)
				Try
					mRawValue = Nothing
					mbUseRawValue = False

					If Value IsNot Nothing AndAlso IsNumeric(Value) Then
						Me.Value = CSng(Value)
					Else
						mbUseRawValue = True
						mRawValue = Value
						Me.Value = 0
					End If
				Catch
				End Try
			End Set
		End Property
#End Region

#Region "IComparable"
		Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
			' obj must be a Single, a BBProgBar or Nothing. Another BBProgBar is compared by its
			' Value, because Single.CompareTo throws for any other type.
			If TypeOf obj Is BBProgBar Then obj = CType(obj, BBProgBar).Value
			Return Value.CompareTo(obj)
		End Function
#End Region
	End Class
End Namespace
