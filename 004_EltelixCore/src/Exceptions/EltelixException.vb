' Defines a serializable base exception type whose constructors each pass their arguments straight
' to the base class.
Option Explicit On
Option Strict On

Namespace Exceptions
	<Serializable()> _
	Public Class EltelixException
		Inherits Serialization.BBSerializableException

		Public Sub New()
			Mybase.New()
		End Sub

		Public Sub New(ByVal message As String)
			Mybase.New(message)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
			Mybase.New(message, innerException)
		End Sub

		''' <summary>
		''' Rebuilds the exception from stored serialization data during deserialization.
		''' </summary>
		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			Mybase.New(info, context)
		End Sub

	End Class

End Namespace
