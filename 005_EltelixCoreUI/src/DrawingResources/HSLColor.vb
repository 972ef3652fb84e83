Imports System.Drawing

Namespace DrawingResources

	''' <summary>
	''' Hue, saturation and lightness are all kept as fractions from 0 to 1, not degrees or
	''' percentages.
	''' </summary>
	Public Class HSLColor

		Private mClr As Color
		Private mh, ms, ml As Single
		Private mRecalc As Boolean

		#Region "Constructors"

		Public Sub New()
		End Sub

		Public Sub New(ByVal Clr As Color)
			Color = Clr
		End Sub

		Public Sub New(ByVal h As Single, ByVal s As Single, ByVal l As Single)
			setcolor(DrawHelpers.ColorFromHSL(255, h, s, l))
		End Sub

		Public Sub New(ByVal alpha As Integer, ByVal h As Single, ByVal s As Single, ByVal l As Single)
			setcolor(DrawHelpers.ColorFromHSL(alpha, h, s, l))
		End Sub

		#End Region

		#Region "Public Properties"

		Private Sub setcolor(ByVal clr As Color)
			mRecalc = False
			mClr = clr
			' GetHue returns degrees from 0 to 360, so dividing puts H on the same 0-1 scale as S
			' and L. For example, 180 becomes 0.5.
			mh = mClr.GetHue / 360
			ms = mClr.GetSaturation
			ml = mClr.GetBrightness
		End Sub

		'this object simply "wraps" a standard .NET color
		'class and adds 3 additional properties for
		'hue, saturation, and lightness
		Public Property Color() As Color
			Get
				' Setting H, S or L only marks the colour as stale. It is rebuilt here on the next
				' read and keeps the old alpha.
				If mRecalc Then setcolor(DrawHelpers.ColorFromHSL(mClr.A, H, S, L))
				Return mClr
			End Get
			Set(ByVal Value As Color)
				setcolor(Value)
			End Set
		End Property

		Public Property H() As Single
			Get
				Return mh
			End Get
			Set(ByVal Value As Single)
				'ensure that it is always between 0 and 1
				Value = Math.Max(0!, Math.Min(Value, 1!))
				' An unchanged value leaves mRecalc alone, so no rebuild is forced.
				If Value <> mh Then
					mh = Value
					mRecalc = True
				End If
			End Set
		End Property

		Public Property S() As Single
			Get
				Return ms
			End Get
			Set(ByVal Value As Single)
				'ensure that it is always between 0 and 1
				Value = Math.Max(0!, Math.Min(Value, 1!))
				If Value <> ms Then
					ms = Value
					mRecalc = True
				End If
			End Set
		End Property

		Public Property L() As Single
			Get
				Return ml
			End Get
			Set(ByVal Value As Single)
				'ensure that it is always between 0 and 1
				Value = Math.Max(0!, Math.Min(Value, 1!))
				If Value <> ml Then
					ml = Value
					mRecalc = True
				End If
			End Set
		End Property

		#End Region

	End Class 'HSLColor

End Namespace
