Namespace DrawingResources
Public Class BBCounter
	'---------------------------------------------------------------------
	' Date:  08/26/2003
	' Class BBCounter
	' Purpose:  This class implements a simple counter interface.
	'Arguments:  Int - Set a value, if known 
	' Functions:Int - Current Value
	'		   Int - Next Value
	'---------------------------------------------------------------------

	Private mValue As Integer

	Public Sub New()
		MyBase.New()

	End Sub

	Public Sub New(ByVal Value As Integer)
		MyBase.New()
		mValue = Value
	End Sub

	Public Property Value() As Integer
		Get
			Return mValue
		End Get
		Set(ByVal Value As Integer)
			mValue = Value
		End Set
	End Property

	Public Function NextValue() As Integer
		mValue += 1
		' This returns the value before the increment. For example, with Value 5 it returns 5 and
		' leaves 6. At Integer.MaxValue the increment throws OverflowException.
		NextValue = mValue - 1

	End Function
End Class
End Namespace
