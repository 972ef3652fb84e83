' Event data carrying an optional text message, set only through the constructor and read through
' Message.
Imports System

Namespace Dialogs.MSSQL
	Public Class ServerComboFormEventArgs
		Inherits EventArgs

		Private _Message As String
		

		Public Sub New()
		End Sub

		Public Sub New(ByVal Message As String)
			_Message = Message
		End Sub

		Public ReadOnly Property [Message]() As String
			Get
				Return _Message
			End Get
		End Property
	End Class
End Namespace
