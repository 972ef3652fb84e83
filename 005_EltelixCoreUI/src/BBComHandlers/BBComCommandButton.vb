' Binds a WinForms button to one command from a BBCommandProvider and mirrors the command's text,
' enabled state, visible state and image. Init hooks the provider's content and detach events, and
' SetCmd looks up the command and hooks its state and detach events, so each provider refresh
' re-binds the button. When the provider or the command detaches, the handlers are removed and the
' button is disabled and hidden. A click either runs the command or, if the command has child
' commands, opens a context menu of them under the button.
Imports Eltelix.Core.BBCommands
Imports Eltelix.CoreUI.DrawingResources

Namespace BBComHandlers

	Public Class BBComCommandButton
		Inherits Button

		Private _Provider As BBCommandProvider
		Private _Cmd As ImplementedCommand
		Private _ID As String
		Private _CategoryName As String
		Private _Menu As BBComContextMenu

		Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' A button made with New() stays unbound until Init is called.
		''' </summary>
		Sub New(ByVal Provider As BBCommandProvider, ByVal ID As String, ByVal CategoryName As String)
			Init(Provider, ID, CategoryName)
		End Sub

		Sub Init(ByVal Provider As BBCommandProvider, ByVal ID As String, ByVal CategoryName As String)
			' This unhooks the provider already held. On first use _Provider
			' is Nothing and nothing happens.
			HandleDetach(_Provider, New EventArgs)
			_Provider = Provider
			_ID = ID
			_CategoryName = CategoryName
			' The provider handlers are added only after the fields are set, because SetCmd reads
			' _Provider, _ID and _CategoryName.
			AddHandler _Provider.OnNewContent, AddressOf HandleNewContent
			AddHandler _Provider.OnDetach, AddressOf HandleDetach
			SetCmd()
		End Sub

		Private Sub HandleNewContent(ByVal sender As Object, ByVal args As EventArgs)
			SetCmd()
		End Sub

		Private Sub HandleDetach(ByVal sender As Object, ByVal args As EventArgs)
			' The sender check ignores detach events from any provider other than the current one,
			' and it lets Init pass the held provider as sender to unhook it.
			If sender Is _Provider AndAlso Not _Provider Is Nothing Then
				RemoveHandler _Provider.OnNewContent, AddressOf HandleNewContent
				RemoveHandler _Provider.OnDetach, AddressOf HandleDetach
				HandleCmdDetach(_Cmd, Nothing)
				_Provider = Nothing
			End If
		End Sub

		Private Sub HandleCmdState(ByVal sender As Object, ByVal args As BBCommandStateChangeArgs)
			If args.ChangesMade Then
				' Text is reassigned only when the command's text actually changed, while the
				' other properties are refreshed on every change.
				If Not args.OldValues.Text.Equals(args.NewValues.Text) Then Me.Text = _Cmd.Text
				Me.Enabled = _Cmd.Enabled
				Me.Visible = _Cmd.Visible
				Me.Image = ResourceImages.GetImage(_Cmd.ImageKey, False)
				' Falls back to an image keyed by the command ID when ImageKey yields none.
				If Me.Image Is Nothing Then Me.Image = ResourceImages.GetImage(_Cmd.ID, False)
			End If
		End Sub
		Private Sub HandleCmdDetach(ByVal sender As Object, ByVal args As BBCommandDetachArgs)
			If Not _Cmd Is Nothing Then
				RemoveHandler _Cmd.OnDetach, AddressOf HandleCmdDetach
				RemoveHandler _Cmd.StateChanged, AddressOf HandleCmdState
			End If
			_Cmd = Nothing
			' With no command, the button is disabled and hidden so it does not show stale state.
			Me.Enabled = False
			Me.Visible = False
		End Sub

		Private Sub SetCmd()
			' Notifications stay suspended while the old command is unhooked and the new one is
			' looked up and copied, and they are resumed at the end.
			_Provider.SuspendNotifications = True
			If Not _Cmd Is Nothing Then
				RemoveHandler _Cmd.OnDetach, AddressOf HandleCmdDetach
				RemoveHandler _Cmd.StateChanged, AddressOf HandleCmdState
			End If
			_Cmd = _Provider.ImplementedCommand(BBComHelper.BuildCategory(_CategoryName, _ID))
			AddHandler _Cmd.OnDetach, AddressOf HandleCmdDetach
			AddHandler _Cmd.StateChanged, AddressOf HandleCmdState
			Me.Text = _Cmd.Text
			Me.Enabled = _Cmd.Enabled
			Me.Visible = _Cmd.Visible
			Me.Image = ResourceImages.GetImage(_Cmd.ImageKey, False)
			If Me.Image Is Nothing Then Me.Image = ResourceImages.GetImage(_Cmd.ID, False)
			_Provider.SuspendNotifications = False
		End Sub

		Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
			MyBase.OnClick(e)
			If Not _Cmd Is Nothing Then
				' A command with children acts as a drop-down: the previous menu is disposed, and
				' a new menu for the child category is shown at the button's bottom-left corner
				' (0, Height).
				If _Cmd.ImplementedCommands.Count > 0 Then
					If Not _Menu Is Nothing Then _Menu.Dispose()
					Dim mnu As BBComContextMenu = New BBComContextMenu(_Provider, _Cmd.ChildCategoryName)
					_Menu = mnu
					mnu.Show(Me, New Point(0, Me.Size.Height))
					mnu = Nothing
				Else
					_Cmd.InvokeClick()
				End If
			End If
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			' The button owns the last context menu it showed and disposes it along with itself.
			If disposing AndAlso Not _Menu Is Nothing Then
				_Menu.Dispose()
				_Menu = Nothing
			End If
			MyBase.Dispose(disposing)
		End Sub

	End Class

End Namespace
