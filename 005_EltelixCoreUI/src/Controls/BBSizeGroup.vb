' A container that lays out its child controls by their Dock settings and lets the user drag the
' edge of a docked child to resize it. On each layout, GatherSizeInfo orders the children and
' places each one in a shrinking free rectangle. It records a thin strip beside each resizable
' docked child and gives the Fill child what is left. Mouse moves and presses hit-test those
' strips to pick a control and axis, and SetMousePtr sets the cursor and draws an inverted drag
' bar while the left button is held. Mouse-up applies the new size. Derived classes can adjust or
' skip each child through OnGetSizeInfo.
Imports Eltelix.CoreUI.DrawingResources
Imports System.Runtime.Serialization

Namespace Controls

	<Serializable()> _
	Public Class BBSizeGroup
		Inherits BBTranslucentControlBase

#Region "Private and protected members"

		'Const Values
		Private Const SIZEBUFFER As Integer = 3

		'Needs to be serialized for designer
		Private mGapChildren As Integer

		'Not serialized
		<NonSerialized()> Private mSizeX As Boolean
		<NonSerialized()> Private mSizeY As Boolean
		<NonSerialized()> Private mSizeCtrl As Control
		<NonSerialized()> Private mLastSizeRect As Rectangle
		''' <summary>
		''' Strip of the control under the mouse, in client coordinates; shown as the bar when no
		''' button is down.
		''' </summary>
		<NonSerialized()> Private mSizingRect As Rectangle
		''' <summary>
		''' Strips built by GatherSizeInfo; Nothing before the first layout and after Dispose, which
		''' getSizeControl checks before hit-testing.
		''' </summary>
		<NonSerialized()> Private mSizeInfo As ArrayList
		<NonSerialized()> Private mSizeBar As Rectangle
		''' <summary>
		''' Screen rectangle of the frame now drawn; it must be drawn again at the same place to
		''' erase it.
		''' </summary>
		<NonSerialized()> Private mLastSizeBar As Rectangle

		'Serialized
		Private mClientRect As Rectangle

#End Region

#Region "Constructors"

		Public Sub New()
			MyBase.New()
		End Sub

		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Pairs a docked child with its splitter strip, SIZEBUFFER pixels thick, beside the edge
		''' that faces the free area.
		''' </summary>
		Private Class SizingInfo
			Public ControlToSize As Control
			Public SizeRect As Rectangle

			Public Sub New(ByVal ctl As Control, ByVal r As Rectangle)
				Me.ControlToSize = ctl
				Me.SizeRect = r
			End Sub
		End Class

#End Region

#Region "Public Properties"

		'Properties
		Public Property ChildGap() As Integer
			Get
				Return mGapChildren
			End Get
			Set(ByVal Value As Integer)
				' Only a real change reruns layout, which goes through OnLayout into
				' GatherSizeInfo.
				If Value <> mGapChildren Then
					mGapChildren = Value
					Me.PerformLayout()
				End If
			End Set
		End Property

#End Region

#Region "Private and Protected Methods"

		''' <summary>
		''' Passing Nothing clears both axes, so the final branch also drops mSizeCtrl. While
		''' dragging, the bar follows the mouse on one axis: mouse X 120 on a Left child with Top 10
		''' and Height 200 gives a bar at (118,10,3,200).
		''' </summary>
		Private Sub SetMousePtr(ByVal sizectrl As Control, ByVal sizex As Boolean, ByVal sizey As Boolean)
			Dim r As Rectangle
			Dim m As Point

			If sizectrl Is Nothing Then
				mSizeX = False
				mSizeY = False
			Else
				mSizeCtrl = sizectrl
				mSizeX = sizex
				mSizeY = sizey
			End If

			r = mLastSizeRect
			m = Me.PointToClient(Control.MousePosition)

			If mSizeX AndAlso mSizeY Then
				Cursor.Current = Cursors.SizeNWSE
				mLastSizeRect = Rectangle.Empty

			ElseIf mSizeX Then
				Cursor.Current = Cursors.VSplit
				If Control.MouseButtons = MouseButtons.None Then
					mLastSizeRect = mSizingRect
				Else
					mLastSizeRect = New Rectangle(m.X - 2, mSizeCtrl.Top, SIZEBUFFER, mSizeCtrl.Height)
				End If

			ElseIf mSizeY Then
				Cursor.Current = Cursors.HSplit
				If Control.MouseButtons = MouseButtons.None Then
					mLastSizeRect = mSizingRect
				Else
					mLastSizeRect = New Rectangle(mSizeCtrl.Left, m.Y - 2, mSizeCtrl.Width, SIZEBUFFER)
				End If

			Else
				mSizeCtrl = Nothing
				mLastSizeRect = Rectangle.Empty
				Cursor.Current = Cursors.Default
			End If

			' The bar is drawn only while the left button is held; if converting to screen
			' coordinates fails, any old bar is erased instead.
			If Not mLastSizeRect.IsEmpty AndAlso Control.MouseButtons = MouseButtons.Left Then
				Try
					ShowSizeBar(Me.RectangleToScreen(mLastSizeRect))
				Catch
					HideSizeBar()
				End Try
			Else
				HideSizeBar()
			End If

		End Sub

		''' <summary>
		''' Erases the previous bar first, and draws the new one only if it overlaps this control on
		''' screen.
		''' </summary>
		Private Sub ShowSizeBar(ByVal r As Rectangle)
			HideSizeBar()
			If Me.RectangleToScreen(Me.ClientRectangle).IntersectsWith(r) Then
				mLastSizeBar = r
				DrawBar(mLastSizeBar)
			End If
		End Sub

		Private Sub HideSizeBar()

			If Not mLastSizeBar.IsEmpty Then
				DrawBar(mLastSizeBar)
				mLastSizeBar = Rectangle.Empty
			End If
		End Sub

		Private Sub DrawBar(ByVal r As Rectangle)
			' A reversible frame inverts the pixels, so drawing the same rectangle twice restores
			' the screen; HideSizeBar relies on this.
			ControlPaint.DrawReversibleFrame(r, Me.BackColor, FrameStyle.Thick)
		End Sub

		''' <summary>
		''' Called once per child before it is placed; an override may change NewBounds or
		''' AllowUserSizing, or set DontProcess to leave the child untouched.
		''' </summary>
		Protected Overridable Sub OnGetSizeInfo(ByVal Ctl As Control, ByVal e As GetSizeInfoArgs)

		End Sub

		''' <summary>
		''' Free area left over after the last layout.
		''' </summary>
		Public Function GetClientArea() As Rectangle
			Return mClientRect
		End Function

		Private Sub GatherSizeInfo()
			Dim gap As Integer
			Dim tmp As Rectangle
			Dim sizerect As Rectangle
			Dim alControls As ArrayList
			Dim d As DockStyle
			Dim seedpos As Integer
			Dim c As Control
			Dim dock As Control
			Dim Args As GetSizeInfoArgs
			Dim ParentPadding As ScrollableControl.DockPaddingEdges

			If Not mSizeInfo Is Nothing Then
				mSizeInfo.Clear()
			End If

			ParentPadding = Me.DockPadding

			' Starts as the control size minus dock padding, e.g. 200x100 with padding 5 on every
			' side gives (5,5,190,90).
			sizerect = New Rectangle( _
			 ParentPadding.Left, _
			 ParentPadding.Top, _
			 Me.Size.Width - (ParentPadding.Left + ParentPadding.Right), _
			 Me.Size.Height - (ParentPadding.Top + ParentPadding.Bottom))

			mSizeInfo = New ArrayList(Me.Controls.Count)
			' Provisional value; if the padded area is empty the method exits here with this value
			' and an empty strip list.
			mClientRect = BBMinMaxFrame.GetClientRect(Me, False)

			If sizerect.Width <= 0 OrElse sizerect.Height <= 0 Then Exit Sub

			'Get the list of controls sorted by how they need to be layed out
			alControls = New ArrayList(Me.Controls.Count)
			' d starts as DockStyle.None. Each run of neighbouring Right or Bottom children is
			' reversed by inserting at the run's first index: A, B, C all Right become C, B, A.
			For Each c In Me.Controls
				Select Case c.Dock
					Case DockStyle.Right
						If d = DockStyle.Right Then
							alControls.Insert(seedpos, c)
						Else
							alControls.Add(c)
						End If

					Case DockStyle.Bottom
						If d = DockStyle.Bottom Then
							alControls.Insert(seedpos, c)
						Else
							alControls.Add(c)
						End If

					Case Else
						alControls.Add(c)

				End Select

				If d <> c.Dock Then
					d = c.Dock
					seedpos = alControls.Count - 1
				End If
			Next

			c = Nothing

			'Update the rectangle for each control
			For Each dock In alControls

				' Each child gets the free rectangle as it stands after the children before it.
				gap = ChildGap
				Args = New GetSizeInfoArgs(dock, sizerect)
				tmp = Rectangle.Empty

				OnGetSizeInfo(dock, Args)

				If Args.DontProcess Then Continue For

				Try
					' Bounds are read back after setting so the arithmetic below uses the size the
					' child really took; exceptions leave the proposal unchanged.
					If Not dock.Bounds.Equals(Args.NewBounds) Then
						dock.Bounds = Args.NewBounds
						Args.NewBounds = dock.Bounds
					End If
				Catch : End Try

				Select Case dock.Dock
					Case DockStyle.Fill
						'This rule is taken outside the loop
						c = dock

					' Child height 30 and gap 4 on free (5,5,190,90) give a strip at Y 35, height
					' 3, and free (5,39,190,56).
					Case DockStyle.Top
						tmp = Args.NewBounds
						tmp.Y += tmp.Height
						tmp.Height = SIZEBUFFER
						sizerect.Y += Args.NewBounds.Height + gap
						sizerect.Height -= (Args.NewBounds.Height + gap)

					Case DockStyle.Left
						tmp = Args.NewBounds
						tmp.X += tmp.Width
						tmp.Width = SIZEBUFFER
						sizerect.X += Args.NewBounds.Width + gap
						sizerect.Width -= Args.NewBounds.Width + gap

					' The strip sits just above the child; only the free height shrinks, since the
					' top is unchanged.
					Case DockStyle.Bottom
						tmp = Args.NewBounds
						tmp.Y -= SIZEBUFFER
						tmp.Height = SIZEBUFFER
						sizerect.Height -= Args.NewBounds.Height + gap

					Case DockStyle.Right
						tmp = Args.NewBounds
						tmp.X -= SIZEBUFFER
						tmp.Width = SIZEBUFFER
						sizerect.Width -= Args.NewBounds.Width + gap

				End Select

				' Fill and undocked children leave tmp empty, so they never get a strip.
				If Not tmp.IsEmpty AndAlso Args.AllowUserSizing Then
					mSizeInfo.Add(New SizingInfo(dock, tmp))
				End If
			Next

			'Size the fill control last

			mClientRect = sizerect

			' If setting the whole bounds fails, width, left, height and top are each set in their
			' own Try, so one refusal does not stop the rest.
			If Not c Is Nothing Then
				'If this is the default control bounds just return it.
				If Not c.Bounds.Equals(sizerect) Then

					'Hack Alert... for some reason Win.net retrieves a bad value
					'setting when setting the size.  Sadly I can't figure out why.
					Try : c.Bounds = sizerect : Catch : End Try

					If Not c.Equals(sizerect) Then
						Try : c.Width = sizerect.Width : Catch : End Try
						Try : c.Left = DrawingResources.DrawHelpers.MidPt(sizerect.X, sizerect.Width - c.Width) : Catch : End Try
						Try : c.Height = sizerect.Height : Catch : End Try
						Try : c.Top = DrawingResources.DrawHelpers.MidPt(sizerect.Y, sizerect.Height - c.Height) : Catch : End Try
					End If
				End If
			End If

		End Sub

		''' <summary>
		''' The first strip containing the mouse wins; Top and Bottom children resize vertically,
		''' all others horizontally.
		''' </summary>
		Private Sub getSizeControl()
			Dim p As Point
			Dim s As SizingInfo

			mSizeX = False
			mSizeY = False
			mSizeCtrl = Nothing

			If mSizeInfo Is Nothing Then GatherSizeInfo()

			p = Me.PointToClient(Control.MousePosition)

			For Each s In mSizeInfo
				If s.SizeRect.Contains(p) Then

					mSizeCtrl = s.ControlToSize
					mSizingRect = s.SizeRect

					If mSizeCtrl.Dock = DockStyle.Bottom OrElse mSizeCtrl.Dock = DockStyle.Top Then
						mSizeX = False
						mSizeY = True
					Else
						mSizeX = True
						mSizeY = False
					End If

					Exit For
				End If
			Next

			SetMousePtr(mSizeCtrl, mSizeX, mSizeY)
		End Sub

#End Region

#Region "Overridable Events"

		Protected Overrides Sub OnMouseMove( _
		 ByVal e As System.Windows.Forms.MouseEventArgs)
			If Me.IsDisposed Then Exit Sub
			If Me.Disposing Then Exit Sub

			' While the left button is down the current target is kept; with no button the target
			' is found again to update the cursor; any other button clears it.
			If Not mSizeCtrl Is Nothing AndAlso e.Button = MouseButtons.Left Then
				SetMousePtr(mSizeCtrl, mSizeX, mSizeY)
			ElseIf e.Button = MouseButtons.None Then
				getSizeControl()
			Else
				SetMousePtr(Nothing, False, False)
			End If

			MyBase.OnMouseMove(e)
		End Sub

		Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
			If Me.IsDisposed Then Exit Sub
			If Me.Disposing Then Exit Sub

			If e.Button = MouseButtons.Left Then
				getSizeControl()
			Else
				SetMousePtr(Nothing, False, False)
			End If
			MyBase.OnMouseDown(e)
		End Sub

		''' <summary>
		''' The new size comes from the release point: a Left child at Left 5 released at X 150
		''' becomes 144 wide. A Bottom child grows by the distance the mouse sits above its top,
		''' e.g. top 200, mouse 180 adds 20.
		''' </summary>
		Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
			Dim sz As Size

			If Me.IsDisposed Then Exit Sub
			If Me.Disposing Then Exit Sub

			HideSizeBar()

			If Not mSizeCtrl Is Nothing Then
				sz = mSizeCtrl.Size
				' Releases within SIZEBUFFER pixels of the left edge are ignored, so the width
				' stays above 3.
				If mSizeX AndAlso e.X > mSizeCtrl.Left + SIZEBUFFER Then
					sz.Width = (e.X - 1) - mSizeCtrl.Left
				End If
				If mSizeCtrl.Dock = DockStyle.Bottom Then
					' The drop must be above the bottom strip and more than 6 pixels below the
					' parent's client top.
					If mSizeY AndAlso e.Y < (mSizeCtrl.Top + mSizeCtrl.Height) - SIZEBUFFER AndAlso e.Y > mSizeCtrl.Parent.ClientRectangle.Top + 6 Then
						sz.Height += (mSizeCtrl.Top - e.Y)
					End If
				Else
					If mSizeY AndAlso e.Y > mSizeCtrl.Top + SIZEBUFFER Then
						sz.Height = (e.Y - 1) - mSizeCtrl.Top
					End If
				End If

				If Not mSizeCtrl.Size.Equals(sz) Then mSizeCtrl.Size = sz
			End If

			SetMousePtr(Nothing, False, False)

			MyBase.OnMouseUp(e)
		End Sub

		Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
			If Me.IsDisposed Then Exit Sub
			If Me.Disposing Then Exit Sub

			SetMousePtr(Nothing, False, False)
			MyBase.OnMouseLeave(e)
		End Sub

		''' <summary>
		''' Base layout is not called, so children are placed only by GatherSizeInfo.
		''' </summary>
		Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)
			If Me.IsDisposed Then Exit Sub
			If Me.Disposing Then Exit Sub

			GatherSizeInfo()
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)

			If disposing Then
				If Not mSizeInfo Is Nothing Then mSizeInfo.Clear()
				mSizeInfo = Nothing
			End If

			MyBase.Dispose(disposing)
		End Sub

#End Region

		''' <summary>
		''' Carries one child's proposed placement to OnGetSizeInfo and back.
		''' </summary>
		Public Class GetSizeInfoArgs
			Inherits EventArgs

#Region "Private members"

			Private mClientBounds As Rectangle

#End Region

#Region "Public members"

			Public DontProcess As Boolean
			Public AllowUserSizing As Boolean
			Public NewBounds As Rectangle

#End Region

#Region "Public Properties"

			Public ReadOnly Property ClientBounds() As Rectangle
				Get
					Return mClientBounds
				End Get
			End Property

#End Region

#Region "Public Methods"

			''' <summary>
			''' Places a docked child along its side of the client bounds: Bottom, height 20 in
			''' (5,5,190,90) gives (5,75,190,20). Fill and None keep current bounds.
			''' </summary>
			Public Function DefaultControlBounds(ByVal ctl As Control) As Rectangle
				If Not ctl Is Nothing Then
					Select Case ctl.Dock
						Case DockStyle.Top
							Return New Rectangle( _
							 mClientBounds.Left, mClientBounds.Top, _
							 mClientBounds.Width, ctl.Height)
						Case DockStyle.Bottom
							Return New Rectangle( _
							 mClientBounds.Left, mClientBounds.Bottom - ctl.Height, _
							 mClientBounds.Width, ctl.Height)
						Case DockStyle.Left
							Return New Rectangle( _
							 mClientBounds.Left, mClientBounds.Top, _
							 ctl.Width, mClientBounds.Height)
						Case DockStyle.Right
							Return New Rectangle( _
							 mClientBounds.Right - ctl.Width, mClientBounds.Top, _
							 ctl.Width, mClientBounds.Height)
						Case Else
							Return ctl.Bounds
					End Select
				End If
				Return Rectangle.Empty
			End Function

#End Region

#Region "Constructors"

			''' <summary>
			''' ctl must not be Nothing, since its Dock is read. Hidden children are skipped.
			''' </summary>
			Public Sub New(ByVal ctl As Control, ByVal rClient As Rectangle)
				mClientBounds = rClient
				NewBounds = DefaultControlBounds(ctl)
				AllowUserSizing = ctl.Dock <> DockStyle.None AndAlso ctl.Dock <> DockStyle.Fill
				DontProcess = Not ctl.Visible
			End Sub

#End Region

		End Class

	End Class

End Namespace
