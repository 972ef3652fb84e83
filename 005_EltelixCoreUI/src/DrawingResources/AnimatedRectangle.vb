' Animates a thick frame across the screen from one rectangle to another, using reversible
' (XOR-style) frames that erase themselves when they are drawn a second time. A WinForms Timer
' drives mTimer_Tick, which interpolates the frame from mFrom towards mTo, erases the previous
' frame and draws the next one. When progress reaches 1, the object disposes itself. When a
' control is given, mTo follows that control's screen bounds on every tick.
Imports System.Drawing
Imports System.Windows.Forms

Namespace DrawingResources

	Public Class AnimatedRectangle : Implements IDisposable

		Private WithEvents mTimer As Timer
		Private mFrom As Rectangle
		Private mTo As Rectangle
		Private mLast As Rectangle
		Private mColor As Color
		Private mPct As Double
		Private mCtl As Control
		Private mStart As Date

		''' <summary>
		''' This is the minimum progress per tick, so the animation finishes within ten ticks even
		''' if the clock barely moves.
		''' </summary>
		Private Const dSTEP As Double = 0.1

		Public Sub New(ByVal Ctl As Control, ByVal BackColor As Color)
			mCtl = Ctl
			' From and To both start as the control's own screen bounds, and mTo is refreshed from
			' mCtl on every tick.
			mFrom = Ctl.RectangleToScreen(New Rectangle(0, 0, mCtl.Width, mCtl.Height))
			mTo = mFrom
			mColor = BackColor
			mPct = 0
			mTimer = New Timer
			mTimer.Interval = 10
			mStart = Now
			mTimer.Enabled = True
		End Sub

		Public Sub New(ByVal Ctl As Control, ByVal rTo As Rectangle, ByVal BackColor As Color)
			mFrom = Ctl.RectangleToScreen(New Rectangle(0, 0, Ctl.Width, Ctl.Height))
			mTo = rTo
			mColor = BackColor
			mPct = 0
			mTimer = New Timer
			mTimer.Interval = 10
			mStart = Now
			mTimer.Enabled = True
		End Sub

		Public Sub New(ByVal rFrom As Rectangle, ByVal rTo As Rectangle, ByVal BackColor As Color)
			mCtl = Nothing
			mFrom = rFrom
			mTo = rTo
			mColor = BackColor
			mPct = 0
			mTimer = New Timer
			mTimer.Interval = 1
			mStart = Now
			mTimer.Enabled = True
		End Sub

		Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mTimer.Tick
			Dim s As TimeSpan
			If Not mCtl Is Nothing Then
				Try
					' If the control's bounds can no longer be read, the animation stops and the
					' frame is erased at once.
					mTo = mCtl.RectangleToScreen(New Rectangle(0, 0, mCtl.Width, mCtl.Height))
				Catch
					Me.Dispose()
					Exit Sub
				End Try
			End If

			s = Now.Subtract(mStart)
			' Progress takes the larger of elapsed time over 500 ms and the previous value plus
			' 0.1. For example, at 250 ms with mPct at 0.3 it becomes 0.5, so a Left moving from
			' 100 to 300 is drawn at 200.
			mPct = Math.Max(s.TotalMilliseconds / 500, mPct + dSTEP)

			'figure out new rectangle
			If Not mFrom.Equals(mTo) Then
				If mPct >= 1 Then
					DrawFrame(mTo)
				Else
					DrawFrame(New Rectangle(CInt(mFrom.Left + (mPct * (mTo.Left - mFrom.Left))), _
						 CInt(mFrom.Top + (mPct * (mTo.Top - mFrom.Top))), _
						CInt(mFrom.Width + (mPct * (mTo.Width - mFrom.Width))), _
						CInt(mFrom.Height + (mPct * (mTo.Height - mFrom.Height))) _
					))
				End If
			Else
				ClearFrame()
			End If

			'clean up
			If mPct >= 1 Then Me.Dispose()
		End Sub

		Private Sub ClearFrame()
			' Drawing the same reversible frames a second time, at the outer rectangle and again 3
			' pixels inset, restores the screen pixels underneath.
			If Not mLast.IsEmpty Then
				ControlPaint.DrawReversibleFrame(mLast, mColor, FrameStyle.Thick)
				mLast.Inflate(-3, -3)
				ControlPaint.DrawReversibleFrame(mLast, mColor, FrameStyle.Thick)
			End If
			mLast = Rectangle.Empty
		End Sub

		Private Sub DrawFrame(ByVal r As Rectangle)
			ClearFrame()
			If Not r.IsEmpty Then
				mLast = r
				ControlPaint.DrawReversibleFrame(r, mColor, FrameStyle.Thick)
				r.Inflate(-3, -3)
				ControlPaint.DrawReversibleFrame(r, mColor, FrameStyle.Thick)
			End If
		End Sub

		''' <summary>
		''' The frame is cleared before the timer stops, so no XOR residue is left on screen.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			mCtl = Nothing
			ClearFrame()
			If Not mTimer Is Nothing Then
				mTimer.Enabled = False
				mTimer.Dispose()
				mTimer = Nothing
			End If
		End Sub

	End Class

End Namespace
