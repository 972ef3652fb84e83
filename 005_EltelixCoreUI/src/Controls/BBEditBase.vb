Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Eltelix.CoreUI.DrawingResources.DrawHelpers
Imports Eltelix.CoreUI.DrawingResources.BBThemeMgr
Imports Eltelix.CoreUI.DrawingResources.BBThemeMgr.EGenericThemePartStates

Namespace Controls
	''' -----------------------------------------------------------------------------
	''' Project	 : Eltelix.CoreUI
	''' Class	: Controls.BBEditBase
	''' 
	''' -----------------------------------------------------------------------------
	''' <summary>
	'''		base class for textboxes (insures theme consistancy)
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Class BBEditBase
		Inherits TextBox

		'keep margin for left ahd right side
		Private mLeftMargin As Integer
		Private mRightMargin As Integer

		''' <summary>
		''' this is the special edit area inside the theme
		''' </summary>
		''' <remarks></remarks>

		Private mThemeClient As Rectangle

		Private Const EC_LEFTMARGIN As Integer = &H1

		Private Const EC_RIGHTMARGIN As Integer = &H2

		Private Const EM_SETMARGINS As Integer = &HD3

		Private Function getMarginPtr() As IntPtr
			' EM_SETMARGINS takes both margins in one lParam, left margin in the low word and
			' right margin in the high word.
			Dim i As Int32 = BuildInt32(mLeftMargin, mRightMargin)
			Return New IntPtr(i)
		End Function

		Private Sub SetMargins()
			Dim msg As Message = Message.Create(Handle, EM_SETMARGINS, New IntPtr(EC_LEFTMARGIN Or EC_RIGHTMARGIN), getMarginPtr())
			MyBase.WndProc(msg)
		End Sub

		Public ReadOnly Property EditClientHeight() As Integer
			Get
				' mThemeClient holds four insets rather than a rectangle, so Y and Bottom are the
				' top and bottom insets. With the fallback of 2 on each side, a box 20 high leaves
				' 16.
				Return Height - (mThemeClient.Y + mThemeClient.Bottom)
			End Get
		End Property

		Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
			MyBase.OnLayout(levent)
			doLayout()
		End Sub

		Private Sub getThemeInfo()
			Dim g As Graphics

			'this may seem like a dumb thing to do at first, but I'm just protecting
			'for a time when I add the ability for skins to pick color for window line, 
			'background, focus rect, etc... the is the place to look for that 
			'info... the theme may also be the place I look for edit margins as
			'well.

			Try
				g = CreateGraphics()
				Dim client As Rectangle = New Rectangle(0, 0, Width, Height)
				With client
					Dim info As ThemePartWithState
					Dim t As DrawingResources.BBThemeMgr = New DrawingResources.BBThemeMgr(Handle, EThemeClass.[Edit])
					If t.IsPartDefined(EThemePart.[EditBorder], Normal) Then
						info = t(g, client, EThemePart.[EditBorder])
						Dim im As Rectangle = info.ClientRect
						' Each side stores the gap between the control edge and the theme content
						' area. A 100x20 box with content from (3,3) to (97,17) gives 3 on every
						' side.
						mThemeClient = Rectangle.FromLTRB(im.X, im.Y, client.Right - im.Right, client.Bottom - im.Bottom)
						info.Dispose()
						info = Nothing
					Else
						mThemeClient = Rectangle.FromLTRB(2, 2, 2, 2)
					End If
					t.Dispose()
					t = Nothing
				End With
			Catch e As Exception
			Finally
				' g stays Nothing when CreateGraphics fails. Any error keeps the previous insets,
				' and the layout below still runs.
				If Not (g Is Nothing) Then g.Dispose()
			End Try

			doLayout()

		End Sub

		''' <summary>
		''' re-layout contained controls for margin
		''' </summary>
		''' <remarks></remarks>

		Private Sub doLayout()

			' Margins cannot be sent before the handle exists. OnHandleCreated runs this layout
			' again.
			If Not IsHandleCreated Then Exit Sub

			'get child contols and space around them
			SuspendLayout()
			Dim client As New DrawingResources.BBThemeMgr.API_RECT_STRUCT(0, 0, Width, Height)
			Dim center As DrawingResources.BBThemeMgr.API_RECT_STRUCT = client
			client.Left += mThemeClient.Left
			client.Right -= mThemeClient.Right
			client.Top += mThemeClient.Top
			client.Bottom -= mThemeClient.Bottom

			'reserve room for buttons
			Dim b As Control
			Dim childBounds As Rectangle
			For Each b In Controls
				'has to be visible to reserve an area
				If b.Visible Then
					'get client area of edit control
					childBounds = b.Bounds
					'realign only horizontal docking
					Select Case b.Dock
						Case DockStyle.Right
							childBounds = Rectangle.FromLTRB(client.Right - childBounds.Width, client.Top, client.Right, client.Bottom)
							' The child is placed in client coordinates, but client was built from
							' the outer size, so shift it by half the border. 100 wide outside and
							' 96 inside moves it 2 left.
							childBounds.X = childBounds.X - (Bounds.Width - ClientRectangle.Width) / 2
							childBounds.Y = childBounds.Y - (Bounds.Height - ClientRectangle.Height) / 2
						Case DockStyle.Left
							childBounds = Rectangle.FromLTRB(client.Left, client.Top, client.Left + childBounds.Width, client.Bottom)
							childBounds.X = childBounds.X - (Bounds.Width - ClientRectangle.Width) / 2
							childBounds.Y = childBounds.Y - (Bounds.Height - ClientRectangle.Height) / 2
					End Select

					'some gets screwed up in the core bounds design issue... this could go away if that frixxing
					'bug was really fixed - as is this check will invisibly fail, but won't cause problems
					If Not childBounds.Equals(b.Bounds) Then
						Try
							b.Bounds = childBounds
						Catch e As Exception
						End Try
						' Read back the bounds actually applied, so the area shaved off below
						' matches where the child really sits.
						childBounds = b.Bounds
					End If

					'shave area off client area
					Select Case b.Dock
						Case DockStyle.Right
							client.Right = childBounds.X
						Case DockStyle.Left
							client.Left = childBounds.Right
						Case Else
							'let it go
					End Select
				End If
			Next

			'calculate internal margins for just text area
			mLeftMargin = client.Left - ClientRectangle.X
			mRightMargin = ClientRectangle.Right - client.Right

			'set margins, similar to property in .Net, not present in 1.0
			SetMargins()

			ResumeLayout()

		End Sub

		Protected Overrides Sub WndProc(ByRef m As Message)
			Const WM_STYLECHANGED As Int32 = &H31A
			' The base applies the new style first, and then the insets are read again because the
			' border may have changed.
			If m.Msg = WM_STYLECHANGED Then
				MyBase.WndProc(m)
				getThemeInfo()
			ElseIf m.Msg = EM_SETMARGINS Then
				' Whoever sends EM_SETMARGINS, the margins reserved for the docked buttons are
				' used; wParam passes through unchanged.
				m.LParam = getMarginPtr()
				MyBase.WndProc(m)
			Else
				MyBase.WndProc(m)
			End If
		End Sub

		Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
			getThemeInfo()
			MyBase.OnHandleCreated(e)
		End Sub

	End Class
End Namespace
