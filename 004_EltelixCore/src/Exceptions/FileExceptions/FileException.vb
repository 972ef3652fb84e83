Option Explicit On
Option Strict On

Namespace Exceptions.FileExceptions
	''' <summary>
	''' Base type for the file and folder errors below. HandleError picks its response from the
	''' runtime subtype of the exception.
	''' </summary>
	Public Class FileException
		Inherits EltelixException

#Region "Class Constructors"
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
			MyBase.New(message, innerException)
		End Sub
#End Region

#Region "Class Public Methods"

		''' <summary>
		''' Returns True only when a missing folder was created. Every other case, including a
		''' refused or failed creation and any subtype not listed, returns False.
		''' </summary>
		Public Shared Function HandleError(ByVal ex As FileException, ByVal sPath As String, Optional ByVal sMsgTitle As String = "File Exception", Optional ByVal oControl As System.Windows.Forms.Control = Nothing) As Boolean
			' 
			' Usage:
			'
			' If not FileException.HandleError(ex, sPath, Me.Text, txtOutputFolder) Then
			'
			' End if ...
			'
			' Return Values:
			'		True: This error is fully recoverable. Caller may "try again" to complete the calculation/operation.
			'		False: This error is not treatable – caller should discontinue calculation/operation.
			'
			' Description:
			'		 - This functions takes the generic FileException and determines if an irregular 
			'		   folder or file is the cause, and if it is recoverable. For example, if the user
			'		   entered a valid file that does not currently exist, but SHOULD exist, we can 
			'		   create it for the user.
			'

			' defaults:
			Dim bCanTryAgain As Boolean
			' Focus goes back to the input control so the user can correct the path. It is skipped
			' only after a successful folder creation.
			Dim bSetFocusOnReturn As Boolean = True


			' check for our deepest, most recoverable error:
			If TypeOf ex Is FolderDoesNotExistException Then

				If MsgBox(ex.Message & vbCrLf & vbCrLf _
								& "Would you like to create it?", MsgBoxStyle.YesNo, sMsgTitle) = MsgBoxResult.Yes Then
					Try
						' Creates the folder part of sPath, not sPath itself. For example,
						' C:\out\a.txt creates C:\out, along with any missing parents.
						Call System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(sPath))
						bCanTryAgain = True
						bSetFocusOnReturn = False
					Catch ioex As Exception
						' The creation error is shown and bCanTryAgain stays False, so the caller
						' stops.
						Call MsgBox(ioex.Message, MsgBoxStyle.Information, sMsgTitle)
					End Try
				End If

			ElseIf TypeOf ex Is FolderIllegalCharactersException Then
				Call MsgBox(ex.Message, MsgBoxStyle.Information, sMsgTitle)
			ElseIf TypeOf ex Is FolderInvalidLengthException Then
				Call MsgBox(ex.Message, MsgBoxStyle.Information, sMsgTitle)

			ElseIf TypeOf ex Is FileDoesNotExistException Then
				Call MsgBox(ex.Message, MsgBoxStyle.Information, sMsgTitle)
			ElseIf TypeOf ex Is FileIllegalCharactersException Then
				Call MsgBox(ex.Message, MsgBoxStyle.Information, sMsgTitle)
			ElseIf TypeOf ex Is FileInvalidLengthException Then
				Call MsgBox(ex.Message, MsgBoxStyle.Information, sMsgTitle)

			End If

			' CanFocus is checked so a hidden or disabled control is not asked to take focus.
			If bSetFocusOnReturn AndAlso oControl IsNot Nothing AndAlso oControl.CanFocus Then
				Call oControl.Focus()
			End If

			Return bCanTryAgain

		End Function


#End Region

	End Class

	Public Class FolderIllegalCharactersException
		Inherits FileException
#Region "Class Constructors"
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
			MyBase.New(message, innerException)
		End Sub
#End Region
	End Class

	Public Class FolderDoesNotExistException
		Inherits FileException
#Region "Class Constructors"
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
			MyBase.New(message, innerException)
		End Sub
#End Region
	End Class

	Public Class FolderInvalidLengthException
		Inherits FileException
#Region "Class Constructors"
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
			MyBase.New(message, innerException)
		End Sub
#End Region
	End Class

	Public Class FileIllegalCharactersException
		Inherits FileException
#Region "Class Constructors"
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
			MyBase.New(message, innerException)
		End Sub
#End Region
	End Class


	Public Class FileDoesNotExistException
		Inherits FileException
#Region "Class Constructors"
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
			MyBase.New(message, innerException)
		End Sub
#End Region
	End Class

	Public Class FileInvalidLengthException
		Inherits FileException
#Region "Class Constructors"
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal message As String)
			MyBase.New(message)
		End Sub
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
			MyBase.New(message, innerException)
		End Sub
#End Region
	End Class

End Namespace
