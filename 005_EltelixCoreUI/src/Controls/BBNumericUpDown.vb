Imports System
Imports System.Windows.Forms 'for events, etc
Imports System.ComponentModel 'for properties
Imports System.Drawing
Imports Eltelix.CoreUI.DrawingResources.DrawHelpers
Imports System.Runtime.InteropServices

Namespace Controls
	''' -----------------------------------------------------------------------------
	''' Project	 : Eltelix.CoreUI
	''' Class	: Controls.BBNumericUpDown
	''' 
	''' -----------------------------------------------------------------------------
	''' <summary>
	''' 	bb version of our NumericUpdown control
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Class BBNumericUpDown
		Inherits BBEditBase

		Public Event ValueChanged(ByVal sender As Object, ByVal args As System.EventArgs)

		Private WithEvents mSpin As BBSpin
		Private mIncrement As Decimal
		Private mMax As Decimal
		Private mMin As Decimal
		Private mVal As Decimal
		''' <summary>
		''' Set while the text is written from the value, so that write does not mark the text
		''' dirty.
		''' </summary>
		Private mbInternalChange As Boolean
		Private mDecDigits As Integer

		'When users would enter a value in the numeric up dowm
		'and then press the spinner up/down button, the value would not update
		'until after the use pressed tab
		'so I am trying to indicate if there are any text changes so I can deal
		'with the problem when the mouse clicks and updates the spinner

		Private mbdirty As Boolean

		Protected Overridable Sub OnValueChange(ByVal NewValue As Decimal)
			mbInternalChange = True
			' Fixed-point format: "f2" shows 3 as "3.00". Setting Text parses it again through
			' OnValueFromText, and that stops because the parsed text equals mVal.
			Text = FormatValue(NewValue, "f" & CStr(DecimalDigits), Nothing)
			mbInternalChange = False
			RaiseEvent ValueChanged(Me, EventArgs.Empty)
		End Sub

		Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)

			If Not BBControlBase.IsDisposedControl(mSpin) Then mSpin.HandleMouseWheel(e)
			MyBase.OnMouseWheel(e)

		End Sub

		''' <summary>
		''' override is on the text property to force update of value from any text setting method
		''' </summary>
		'''
		'''	<value>the text of the box is the number to be parsed and set to the value of this link</value>
		''' <remarks></remarks>

		Public Overrides Property Text() As String
			Get
				Return MyBase.Text
			End Get
			Set(ByVal Value As String)
				' Every text assignment is parsed. Text that is not a number, or is out of range,
				' leaves Value as it was.
				MyBase.Text = Value
				'got to be updated when the user is fiddling with it
				OnValueFromText(Value)
			End Set
		End Property

		Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
			If Not BBControlBase.IsDisposedControl(Me) Then
				Select Case keyData
					Case Keys.Up, Keys.Down
						Return True
					Case Else
						Return MyBase.IsInputKey(keyData)
				End Select
			End If
		End Function

		Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
			If BBControlBase.IsDisposedControl(Me) Then Return
			Select Case e.KeyCode
				Case Keys.Up, Keys.Down
					' Handled so the caret does not move. The spin button stays pressed until
					' KeyUp releases it.
					e.Handled = True
					If Not BBControlBase.IsDisposedControl(mSpin) Then mSpin.DepressButton((e.KeyCode = Keys.Up))
				Case Else
					MyBase.OnKeyDown(e)
			End Select
		End Sub

		Public Sub New()
			MyBase.New()

			SuspendLayout()

			mIncrement = 1
			mDecDigits = 0
			mMin = 0
			mMax = Int32.MaxValue
			mVal = 0

			'text is right aligned and does not wrap
			With Me
				.WordWrap = False
				.TextAlign = HorizontalAlignment.Right
			End With

			'create spin control
			mSpin = New BBSpin
			With mSpin
				.Orientation = Orientation.Vertical
				' Docked right, so BBEditBase reserves its width and the text margin keeps clear
				' of it.
				.Dock = DockStyle.Right
				.BackColor = Color.Transparent
				.Width = SystemInformation.VerticalScrollBarWidth
			End With

			'add to page
			Controls.Add(mSpin)

			ResumeLayout(True)

		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Increment value property
		''' </summary>
		''' <value></value>
		''' <remarks>
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Overridable Property Increment() As Decimal
			Get
				Return mIncrement
			End Get
			Set(ByVal Value As Decimal)
				If Double.IsInfinity(Value) Or Double.IsNaN(Value) Then
					Throw New ArgumentOutOfRangeException("Increment", "Argument must be a finite numeric value.")
				End If
				If Value <> mIncrement Then
					mIncrement = Value
				End If
			End Set
		End Property

		''' <summary>
		''' set and get the content of the control as a number
		''' </summary>
		''' <value></value>
		''' <remarks>the value is validated and formatted on set only</remarks>
		Public Overridable Property Value() As Decimal
			Get
				' Typed text not yet parsed is applied first, so a spin click right after typing
				' starts from the typed number.
				If mbdirty Then OnValueFromText(Text)
				Return mVal
			End Get
			Set(ByVal Value As Decimal)
				If mbdirty Then OnValueFromText(Text)
				mbdirty = False
				Value = ValidateNumber(Value)
				' The text is rewritten even for an unchanged value when it is empty or not a
				' valid number in range.
				If Value <> mVal OrElse Len(Text) <= 0 OrElse Not TextIsValidNumber() Then
					mVal = Value
					OnValueChange(mVal)
				End If
			End Set
		End Property

		Public Function TextIsValidNumber() As Boolean

			Try
				If IsValidNumber(Convert.ToDecimal(Text)) Then Return True
			Catch e As Exception
			End Try

		End Function

		Public Sub ReFormatValue()
			' Passes the value through the setter again, which clamps it to the current range and
			' digits. The text is rewritten only if that changes the value or the text is empty or
			' invalid.
			Value = Value
		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Maximum value property
		''' </summary>
		''' <value>Maximum value</value>
		''' -----------------------------------------------------------------------------
		Public Overridable Property Maximum() As Decimal
			Get
				Return mMax
			End Get
			Set(ByVal Value As Decimal)
				If Value <> mMax Then
					' Changing the range does not clamp the current value; ReFormatValue does.
					mMax = Value
				End If
			End Set
		End Property

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Minimum value property
		''' </summary>
		''' <value>Minimum value</value>
		''' -----------------------------------------------------------------------------
		Public Overridable Property Minimum() As Decimal
			Get
				Return mMin
			End Get
			Set(ByVal Value As Decimal)
				If Value <> mMin Then
					mMin = Value
				End If
			End Set
		End Property

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' DecimalDigits
		''' </summary>
		''' <value></value>
		''' <remarks>
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Property DecimalDigits() As Integer
			Get
				Return mDecDigits
			End Get
			Set(ByVal Value As Integer)
				Value = Math.Min(Math.Max(Value, 0), 28)
				If Value <> mDecDigits Then
					mDecDigits = Value
				End If
			End Set
		End Property

		'can override these to add restrictions
		Protected Overridable Function IsValidNumber(ByVal Value As Decimal) As Boolean
			' Compared after banker's rounding to DecimalDigits. With 2 digits and Maximum 10,
			' 10.004 is valid, and 2.345 counts as 2.34.
			Value = Math.Round(Value, DecimalDigits)
			If Value > Maximum Then Return False
			If Value < Minimum Then Return False
			Return True
		End Function
		Protected Overridable Function ValidateNumber(ByVal Value As Decimal) As Decimal
			Value = Math.Round(Value, DecimalDigits)
			' Out-of-range values are clamped to the nearest bound, not rejected.
			If Value > Maximum Then Value = Math.Round(Maximum, DecimalDigits)
			If Value < Minimum Then Value = Math.Round(Minimum, DecimalDigits)
			Return Value
		End Function

		Private Sub mSpin_UpClicked(ByVal sender As Object, ByVal args As EventArgs) Handles mSpin.UpClicked
			' With Shift, the magnitude is added in the increment's direction. With Increment 1, 5
			' becomes 10 and -5 becomes 0.
			If (Control.ModifierKeys And Keys.Shift) = Keys.Shift AndAlso Math.Abs(Value) > 1 Then
				Value += Math.Abs(Value) * Math.Sign(Increment)
			Else
				Value += Increment
			End If
		End Sub

		Private Sub mSpin_DownClicked(ByVal sender As Object, ByVal args As EventArgs) Handles mSpin.DownClicked
			If (Control.ModifierKeys And Keys.Shift) = Keys.Shift AndAlso Math.Abs(Value) > 1 Then
				' With Shift, half the magnitude is taken off, so 10 becomes 5 and -10 becomes
				' -15.
				Value -= (Math.Abs(Value) / 2) * Math.Sign(Increment)
			Else
				Value -= Increment
			End If
		End Sub

		Protected Overridable Sub OnValueFromText(ByVal sText As String)
			Dim d As Decimal

			' Cleared before parsing, so text that fails is not retried until it is edited again.
			mbdirty = False

			Try
				d = Convert.ToDecimal(sText)
				' Out-of-range text is dropped, not clamped, and stays on screen as typed.
				If Not IsValidNumber(d) Then Return
			Catch e As Exception
				'just ignore invalid numbers
				Return
			End Try
			Value = d

		End Sub

		Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)

			'this forces the formatting to occur
			OnValueFromText(Text)
			MyBase.OnLeave(e)

		End Sub

		Private Sub BBNumericUpDown_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
			If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
				If Not BBControlBase.IsDisposedControl(mSpin) Then
					mSpin.ReleaseButton()
				End If
			End If
		End Sub

		Private Sub BBNumericUpDown_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
			' Only user edits mark the text dirty; writes from OnValueChange are excluded.
			If Not mbInternalChange Then mbdirty = True
		End Sub

		Protected Overrides Sub OnSystemColorsChanged(ByVal e As System.EventArgs)
			If Not BBControlBase.IsDisposedControl(mSpin) Then
				mSpin.Width = SystemInformation.VerticalScrollBarWidth
			End If
			MyBase.OnSystemColorsChanged(e)
		End Sub
	End Class
End Namespace
