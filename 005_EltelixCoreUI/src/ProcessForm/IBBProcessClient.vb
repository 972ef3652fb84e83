' Contract for an object whose processing is begun by one call.
Namespace ProcessForm

	Public Interface IBBProcessClient
		Sub StartProcessing()
	End Interface

End Namespace
