' Contract for items that measure and render themselves inside a container and react to state
' changes, with events an item raises to request a repaint or a re-measure. The formatter variant
' also holds a value and serves as an IFormatProvider.
Namespace Controls

	Public Interface IBBOwnerDrawnItem
		Function StateChange(ByVal Container As Object, ByVal OldState As OwnerDrawState, ByVal NewState As OwnerDrawState) As Boolean
		Function Render(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As Boolean
		Function Measure(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As System.Drawing.SizeF

		Delegate Sub InvalidateEventHandler(ByVal sender As Object, ByVal args As EventArgs)
		Delegate Sub InvalidateSizeEventHandler(ByVal sender As Object, ByVal args As EventArgs)
		Event Invalidate As InvalidateEventHandler
		Event InvalidateSize As InvalidateSizeEventHandler
	End Interface

	Public Interface IBBOwnerDrawnFormatter
		Inherits IBBOwnerDrawnItem, System.IFormatProvider

		Property Value() As Object
	End Interface

End Namespace
