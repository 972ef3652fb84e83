' A toolbar item bound to an ImplementedCommand that mirrors the command's state on the button.
' Assigning BBCommand subscribes to the command's StateChanged and OnDetach events and drops those
' of the previous command. Each state change runs SetState, which copies visibility, enabled
' state, tooltip, checked state, image and text, then picks the button style and drop menu. Clicks
' go to the command's InvokeClick, and with no command the item shows as a separator.
Imports Eltelix.Core.BBCommands
Imports Eltelix.CoreUI.Controls
Imports Eltelix.CoreUI.DrawingResources

Namespace BBComHandlers

	Public Class BBComTBItem
		Inherits BBToolbarItem

		Private _Cmd As ImplementedCommand
		Public Property BBCommand() As ImplementedCommand
			Get
				Return _Cmd
			End Get
			Set(ByVal Value As ImplementedCommand)
				' Commands are compared by reference. Assigning the current command again does not
				' subscribe twice and only refreshes state, and assigning Nothing when none is set
				' forces separator style.
				If Not (_Cmd Is Value) Then
					If Not _Cmd Is Nothing Then
						' The old command's handlers are removed first so it can no longer call
						' SetState on this item.
						RemoveHandler _Cmd.StateChanged, AddressOf HandleStateChange
						RemoveHandler _Cmd.OnDetach, AddressOf HandleDetach
					End If
					_Cmd = Value
					If Not _Cmd Is Nothing Then
						AddHandler _Cmd.StateChanged, AddressOf HandleStateChange
						AddHandler _Cmd.OnDetach, AddressOf HandleDetach
						SetState()
					Else
						Me.Style = BBToolbarItemStyles.Seperator
					End If
				Else
					If Value Is Nothing Then
						Style = BBToolbarItemStyles.Seperator
					ElseIf Not _Cmd Is Nothing Then
						SetState()
					End If
				End If
			End Set
		End Property

		''' <summary>
		''' Copies the command's state onto the item, returning early with no command or when the
		''' hosting BBComToolbar's default property returns True for this command.
		''' </summary>
		Friend Sub SetState()

			If _Cmd Is Nothing Then Return

			If (Parent IsNot Nothing) AndAlso (TypeOf Parent Is BBComToolbar) AndAlso (DirectCast(Parent, BBComToolbar)(_Cmd)) Then Return

			With _Cmd

				' Layout is deferred while the properties below change together and is released at
				' the end of the With block.
				DeferLayout = True
				' Visible and Checked are only cleared here, before the style work. They are set
				' back to True only after the style and drop menu are settled.
				If Not .Visible Then
					Visible = .Visible
				End If
				Enabled = .Enabled
				ToolTipText = .InfoText
				If .ImplementedCommands.Count = 0 Then
					DropMenu = Nothing
				End If
				If Not .Checked Then
					Checked = .Checked
				End If
				SetValue()

				' With child commands, a command that has a click handler becomes a split button,
				' and one without becomes a dropdown that shows the default.
				If .ImplementedCommands.Count > 0 Then       'Combined dropdown or context menu or both
					If Not .ClickHandler Is Nothing Then 'control click to drop menu
						Me.Style = BBToolbarItemStyles.ButtonWithDropdown
						'START ADDS 3/1/02
						If Not Me.Image Is Nothing Then    'don't show text on dropdowns with images.
							' The bitwise clear removes only ShowText, so ShowImage or ShowText
							' becomes ShowImage.
							Me.DisplayStyle = DisplayStyle And Not BBToolbarItemDisplayStyles.ShowText
						End If
						'END ADDS 3/1/02
					Else 'click on control causes default selection 
						DisplayStyle = BBToolbarItemDisplayStyles.ShowDefault
						Me.Style = BBToolbarItemStyles.DropdownButton
					End If
					If Me.DropMenu Is Nothing Then
						Me.DropMenu = New BBComContextMenu(.Provider, .ChildCategoryName)
					Else
						' An existing menu is reused by resetting its provider and category. If
						' the cast or the reset throws, a fresh BBComContextMenu replaces it.
						Try
							DirectCast(Me.DropMenu, BBComContextMenu).Handler.ResetInfo(.Provider, .ChildCategoryName)
						Catch
							Me.DropMenu = New BBComContextMenu(.Provider, .ChildCategoryName)
						End Try
					End If
				Else 'No direct children (will be getting right hand click only)
					If .Checked Then
						If Me.Image Is Nothing Then
							DisplayStyle = BBToolbarItemDisplayStyles.ShowText
						Else
							DisplayStyle = BBToolbarItemDisplayStyles.ShowImage
						End If
						Me.Style = BBToolbarItemStyles.ToggleButton
					Else
						If Me.Image Is Nothing Then
							DisplayStyle = BBToolbarItemDisplayStyles.ShowText
						Else
							DisplayStyle = BBToolbarItemDisplayStyles.ShowImage
						End If
						Me.Style = BBToolbarItemStyles.StanardButton
					End If
				End If
				If .Checked Then
					Me.Checked = .Checked
				End If
				If .Visible Then
					Me.Visible = .Visible
				End If
				' Runs after the style choice, so ShowText is added back even on dropdowns with
				' images.
				If mbalwaysshowtext Then
					Me.DisplayStyle = Me.DisplayStyle Or BBToolbarItemDisplayStyles.ShowText
				End If
				DeferLayout = False
			End With

		End Sub

		Protected Overridable Sub SetValue()
			If _Cmd Is Nothing Then Exit Sub
			With _Cmd
				' The image is looked up from the command's ImageKey and ID.
				Image = ResourceImages.GetFirstExistingImage(.ImageKey, .ID)
				Value = .ShortText
			End With
		End Sub

		Private Sub HandleDetach(ByVal sender As Object, ByVal args As BBCommandDetachArgs)
		End Sub


		''' <summary>
		''' Set only by the two-argument constructor and read at the end of SetState.
		''' </summary>
		Private mbalwaysshowtext As Boolean
		Private Sub HandleStateChange(ByVal sender As Object, ByVal args As BBCommandStateChangeArgs)
			SetState()
		End Sub

		Private _ImgListIndex As Integer = -1
		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal Cmd As ImplementedCommand)
			MyBase.New()

			BBCommand = Cmd
		End Sub

		Public Sub New(ByVal Cmd As ImplementedCommand, ByVal bAlwaysShowText As Boolean)
			MyBase.New()

			mbalwaysshowtext = bAlwaysShowText
			' With Nothing the setter is skipped, so the item keeps its base style instead of
			' becoming a separator.
			If Not Cmd Is Nothing Then
				BBCommand = Cmd
			End If
		End Sub


		Public Sub New(ByVal Text As String)
			MyBase.New()

			Value = Text
			' _Cmd is already Nothing, so the setter takes the equal-reference branch and makes
			' this a separator that carries the text.
			BBCommand = Nothing
		End Sub

		Private Sub BBCommandTBItem_ButtonClick(ByVal sender As Object, ByVal args As EventArgs) Handles MyBase.ButtonClick
			If Not _Cmd Is Nothing Then
				_Cmd.InvokeClick()
			End If
		End Sub

		Private Sub BBCommandTBItem_BeforeDropDown(ByVal sender As Object, ByVal args As EventArgs) Handles MyBase.BeforeDropDown
			'DO NOT REMOVE!!!! Will be "set to nothing" if removed
		End Sub

	End Class
End Namespace
