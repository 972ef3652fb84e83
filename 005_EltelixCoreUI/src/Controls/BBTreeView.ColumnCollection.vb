' Holds the tree view's columns and runs their header strip. It measures header and caption
' heights from fonts and column images, lays out column positions and total width, repaints the
' affected areas, and turns mouse input over the header into resizing, reordering, sorting and a
' columns context menu. Setters and the Add and Remove members pass changes to HandleChange, which
' lays out the visible columns again, adjusts the tree view's AutoScrollMinSize and invalidates
' one combined region. The measured height is cached in mMinHeaderHgt and rebuilt by calcMinHeight
' the next time it is read while zero or below. The tree view forwards its mouse events to the
' HandleTV methods, which return True when the header used the event; a resize starts in
' HandleTVMouseDown, follows the mouse in HandleTVMouse and is applied in HandleTVMouseUP.
Namespace Controls

	Partial Public Class BBTreeView
		Inherits BBTranslucentControlBase

#Region "Column Implementation"

		Partial Public Class BBTreeColumnCollection
			Inherits BBColumnHeadingCollection

			''' <summary>
			''' Not serialised with the collection; Clear empties it together with the columns.
			''' </summary>
			<NonSerialized()> _
			Private mHash As New Hashtable

			' These are for runtime behaviour.

#Region " Overrides "

			''' <summary>
			''' Measures a "W" in the header font, and in the caption font when there is a caption.
			''' It then raises the header height to the tallest image of any visible column and adds
			''' a 6 pixel buffer to each height. For example, a 13 pixel font with a 20 pixel image
			''' gives mMinHeaderHgt 26. With no tree view it returns early, so the height is
			''' measured again on the next read.
			''' </summary>
			Private Sub calcMinHeight()
				mCaptionHgt = 0
				If Treeview Is Nothing Then Exit Sub
				Dim g As Graphics = Nothing
				Try
					g = Treeview.CreateGraphics
					' Get the currently set font height.
					mMinHeaderHgt = CInt(g.MeasureString("W", HeaderFont).Height)
					If Len(Caption) > 0 Then
						' Reference comparison: when CaptionFont falls back to HeaderFont both are
						' the same object, so the header measurement is reused.
						If HeaderFont IsNot CaptionFont Then
							' Use different font - so cater for it.
							mCaptionHgt = CInt(g.MeasureString("W", CaptionFont).Height)
						Else
							mCaptionHgt = mMinHeaderHgt
						End If
					End If

				Catch
					'Cannot get g.
					mMinHeaderHgt = 0
				Finally
					' Runs in Finally so the Graphics is released even when measuring throws and
					' the header height has been set back to 0.
					If g IsNot Nothing Then g.Dispose()
				End Try
				Dim col As BBTreeColumn
				Dim i As Image
				For Each col In Me
					If col.Visible AndAlso Len(col.ImageKey) > 0 Then
						' Images are looked up by key in the shared resource store; a key with no
						' image gives Nothing and is skipped.
						i = Eltelix.CoreUI.DrawingResources.ResourceImages.GetImage(col.ImageKey, False)
						If i IsNot Nothing AndAlso i.Height > mMinHeaderHgt Then
							mMinHeaderHgt = i.Height
						End If
					End If
				Next
				' Give it a buffer.
				mMinHeaderHgt += 6
				' The buffer is added to the caption only when a caption was measured, so no
				' caption keeps CaptionHeight at 0.
				If mCaptionHgt > 0 Then mCaptionHgt += 6

			End Sub

#End Region

#Region " Properties Exposed - And stuff "

			''' <summary>
			''' Vertical space the caption and header take at the top of the tree view; each part
			''' reports 0 when hidden.
			''' </summary>
			Public Function TotalHeadingHeight() As Integer
				Return CaptionHeight + HeaderHeight
			End Function

			' The Standard height for Column Headers.
			Public Property HeaderHeight() As Integer
				Get
					' The header takes no space unless headers are shown and at least one column
					' exists. The stored height is only a floor: setting 10 with a measured 26
					' still gives 26.
					If ShowColumnHeaders AndAlso Count > 0 Then
						If mMinHeaderHgt <= 0 Then
							calcMinHeight()
						End If
						Return Math.Max(mMinHeaderHgt, mHeaderHgt)
					Else
						Return 0
					End If
				End Get
				Set(ByVal Value As Integer)
					' An unchanged value returns early, so nothing is redrawn.
					If Value.Equals(mHeaderHgt) Then Exit Property
					' The old total is kept so the scroll extent moves by exactly the difference;
					' going from 26 to 40 adds 14 to AutoScrollMinSize.Height.
					Dim lastHgt As Integer = TotalHeadingHeight()
					mHeaderHgt = Value
					If Count > 0 AndAlso ShowColumnHeaders Then
						If Treeview IsNot Nothing AndAlso TotalHeadingHeight() <> lastHgt Then
							With Treeview
								If .RootNode IsNot Nothing AndAlso .AutoRedraw Then
									.AutoScrollMinSize = New Size(.AutoScrollMinSize.Width, .AutoScrollMinSize.Height + TotalHeadingHeight() - lastHgt)
								End If
								.doInvalidate(New Region(.ClientRectangle))
							End With
						End If
						' The ImageKey flag makes HandleChange discard the cached measured height,
						' so it is measured again.
						HandleChange(Nothing, New BBTreeColumn.BBTreeColumnChangedArgs(BBTreeColumn.EBBTreeColumnProps.ImageKey))
					End If
				End Set
			End Property

			' Can only be read.
			Public ReadOnly Property CaptionHeight() As Integer
				Get
					' The caption height is worked out together with the header height, so it is
					' refreshed whenever mMinHeaderHgt has been reset.
					If Len(Caption) > 0 Then
						If mMinHeaderHgt <= 0 Then
							calcMinHeight()
						End If
						Return mCaptionHgt
					Else
						Return 0
					End If
				End Get
			End Property

			Public Property CaptionFont() As Font
				Get
					' Without a font of its own, the caption follows the header font.
					If moCaptionFont Is Nothing Then
						Return HeaderFont
					Else
						Return moCaptionFont
					End If
				End Get
				Set(ByVal Value As Font)
					' The collection owns its font: the previous one is disposed and a clone of
					' the value is stored, so the caller keeps control of its own instance.
					If moCaptionFont IsNot Nothing Then moCaptionFont.Dispose()
					moCaptionFont = CType(Value.Clone, Font)
					If Len(Caption) > 0 Then
						HandleChange(Nothing, New BBTreeColumn.BBTreeColumnChangedArgs(BBTreeColumn.EBBTreeColumnProps.ImageKey))
					End If
					' Resetting here makes the next height read measure again with the new font.
					mMinHeaderHgt = 0
				End Set
			End Property

			Public Property HeaderFont() As Font
				Get
					' Falls back to the tree view's font; with neither a header font nor a tree
					' view the result is Nothing.
					If moHeaderFont Is Nothing AndAlso Treeview IsNot Nothing Then
						Return Treeview.Font
					Else
						Return moHeaderFont
					End If
				End Get
				Set(ByVal Value As Font)
					If moHeaderFont IsNot Nothing Then moHeaderFont.Dispose()
					moHeaderFont = CType(Value.Clone, Font)
					mMinHeaderHgt = 0
					If Count > 0 AndAlso ShowColumnHeaders AndAlso Treeview IsNot Nothing Then
						' The tree view is told about the size change only when headers are
						' actually on screen.
						Treeview.doSizeChange(True, Nothing)
					End If
				End Set
			End Property

			Public Property ShowColumnHeaders() As Boolean
				Get
					Return mbShowColumnHeaders
				End Get
				Set(ByVal Value As Boolean)
					If Value.Equals(mbShowColumnHeaders) Then Exit Property
					mbShowColumnHeaders = Value
					' Both showing and hiding change the heading height, so the tree view is told
					' whenever columns exist.
					If Count > 0 AndAlso Treeview IsNot Nothing Then Treeview.doSizeChange(False, Nothing)
				End Set
			End Property

			''' <summary>
			''' Header area in client coordinates, shifted by the scroll position. It is as wide as
			''' the visible columns and as tall as the scrollable content; with no tree view it
			''' returns an empty rectangle.
			''' </summary>
			Friend ReadOnly Property Bounds() As Rectangle
				Get
					If Treeview IsNot Nothing Then
						Return New Rectangle(Treeview.AutoScrollPosition.X, Treeview.AutoScrollPosition.Y, Width, Treeview.AutoScrollMinSize.Height)
					End If
				End Get
			End Property

			''' <summary>
			''' Sum of the visible column widths, worked out again by HandleChange.
			''' </summary>
			Friend ReadOnly Property Width() As Integer
				Get
					Return mWdt
				End Get
			End Property

			''' <summary>
			''' The Add overloads build a visible column with no sort state, 30 pixels wide unless a
			''' width is given. Each goes through Add(Column), which appends by inserting at Count.
			''' A non-sortable column gets the NoSort style.
			''' </summary>
			Public Overloads Function Add(ByVal Text As String, ByVal Sortable As Boolean) As BBTreeColumn
				If Sortable Then
					Return Add(New BBTreeColumn(Nothing, Text, EBBColumnHeadingStyles.StandardColumn, True, 30, EBBColumnSortStates.None, 0, Nothing))
				Else
					Return Add(New BBTreeColumn(Nothing, Text, EBBColumnHeadingStyles.StandardColumnNoSort, True, 30, EBBColumnSortStates.None, 0, Nothing))
				End If
			End Function

			Public Overloads Function Add(ByVal Column As BBTreeColumn) As BBTreeColumn
				Return CType(InsertAt(Column, Count), BBTreeColumn)
			End Function

			Public Overloads Function Add(ByVal Text As String) As BBTreeColumn
				Return Add(New BBTreeColumn(Nothing, Text, EBBColumnHeadingStyles.StandardColumn, True, 30, EBBColumnSortStates.None, 0, Nothing))
			End Function

			Public Overloads Function Add(ByVal Text As String, ByVal Width As Integer) As BBTreeColumn
				Return Add(New BBTreeColumn(Nothing, Text, EBBColumnHeadingStyles.StandardColumn, True, Width, EBBColumnSortStates.None, 0, Nothing))
			End Function

			Public Overloads Function Add(ByVal Width As Integer) As BBTreeColumn
				Return Add(New BBTreeColumn(Nothing, Nothing, EBBColumnHeadingStyles.StandardColumn, True, Width, EBBColumnSortStates.None, 0, Nothing))
			End Function

			Public Overloads Function Add(ByVal Width As Integer, ByVal BackColor As System.Drawing.Color) As BBTreeColumn
				Dim col As New BBTreeColumn(Nothing, Nothing, EBBColumnHeadingStyles.StandardColumn, True, Width, EBBColumnSortStates.None, 0, Nothing)
				col.BackColor = BackColor
				Return Add(col)
			End Function

			Public Overloads Function Add(ByVal Text As String, ByVal Width As Integer, ByVal BackColor As System.Drawing.Color) As BBTreeColumn
				Dim col As New BBTreeColumn(Nothing, Text, EBBColumnHeadingStyles.StandardColumn, True, Width, EBBColumnSortStates.None, 0, Nothing)
				col.BackColor = BackColor
				Return Add(col)
			End Function

			''' <summary>
			''' The index goes straight to the base collection and the result is cast to the column
			''' type.
			''' </summary>
			Public Overloads Function Item(ByVal OriginalIndex As Integer) As BBTreeColumn
				Return CType(MyBase.Item(OriginalIndex), BBTreeColumn)
			End Function

			''' <summary>
			''' Detaches the column only when it belongs here and cancels any resize in progress
			''' before removing it. A layout change is raised only when the removed column took
			''' space, and the columns menu is rebuilt so it stops listing the column.
			''' </summary>
			Public Overrides Sub Remove(ByVal Column As IBBColumnHeading)
				If Column Is Nothing Then
					Exit Sub
				End If

				Dim col As BBTreeColumn = CType(Column, BBTreeColumn)

				If col.Parent Is Me Then
					col.Parent = Nothing
				End If
				col = Nothing

				mSizeCol = Nothing
				HideSizeBar()

				MyBase.Remove(Column)

				If Column.Visible AndAlso Column.Width > 0 Then
					HandleChange(Column, New BBTreeColumn.BBTreeColumnChangedArgs(BBTreeColumn.EBBTreeColumnProps.ImageKey Or BBTreeColumn.EBBTreeColumnProps.Width Or BBTreeColumn.EBBTreeColumnProps.Visible))
				End If

				If mColumnMenuProv IsNot Nothing Then
					mColumnMenuProv.Rebuild()
				End If

				mlastsortidx = -1
			End Sub

			''' <summary>
			''' Parents are detached while the columns can still be enumerated. The change for size,
			''' height and visibility is raised only when something was actually removed.
			''' </summary>
			Overloads Overrides Sub Clear()

				mSizeCol = Nothing
				HideSizeBar()

				If Count > 0 Then
					Dim col As BBTreeColumn
					For Each col In Me
						col.Parent = Nothing
					Next
					MyBase.Clear()
					mHash.Clear()
					HandleChange(Nothing, New BBTreeColumn.BBTreeColumnChangedArgs(BBTreeColumn.EBBTreeColumnProps.ImageKey Or BBTreeColumn.EBBTreeColumnProps.Width Or BBTreeColumn.EBBTreeColumnProps.Visible))
				End If
				mlastsortidx = -1
			End Sub

#End Region

#Region "Internal Helper Functions"

			''' <summary>
			''' Runs for a column whose sort state changed. Every other column loses its sort state
			''' and highlight, and the chosen column gets a faint black tint with alpha 5. The whole
			''' node tree is then sorted by that column's index between BeginUpdate and EndUpdate.
			''' </summary>
			Friend Sub HandleSort(ByVal sender As Object, ByVal args As EventArgs)
				' A Static local keeps its value between calls on this instance; it blocks a
				' nested call while a sort is running.
				Static bInSort As Boolean

				If bInSort Then Exit Sub
				If Treeview Is Nothing Then Exit Sub

				bInSort = True

				Dim col As BBTreeColumn = CType(sender, BBTreeColumn)

				Dim curCol As BBTreeColumn
				With Treeview
					.BeginUpdate()
					For Each curCol In Me
						If curCol IsNot col Then
							curCol.SortState = EBBColumnSortStates.None
							curCol.BackColor = Color.Empty
						End If
					Next

					col.BackColor = Color.FromArgb(5, Color.Black)
					' The direction flag is True for every sort state except Descending.
					.RootNode.SortOffspring(True, col.SortState <> EBBColumnSortStates.Descending, col.Index)
					' Only the header strip below the caption is repainted here; the nodes are
					' handled by the update bracket.
					.Invalidate(New Rectangle(0, CaptionHeight, .ClientSize.Width, HeaderHeight))

					.EndUpdate()
				End With
				mlastsortidx = -1
				bInSort = False

			End Sub

			''' <summary>
			''' Starts with an empty region and the current scroll size, then adds areas to repaint
			''' for each group of flags set in WhatChanged. The new scroll size is applied only when
			''' there is a root node and AutoRedraw is on. The region is then invalidated if any
			''' flag is set, or disposed if none is.
			''' </summary>
			Friend Sub HandleChange(ByVal sender As Object, ByVal args As BBTreeColumn.BBTreeColumnChangedArgs)
				If Treeview Is Nothing Then Exit Sub

				Dim reg As New Region(RectangleF.Empty)
				Dim da As Size = Treeview.AutoScrollMinSize

				If (args.WhatChanged And BBTreeColumn.EBBTreeColumnProps.AffectsColumnSize) <> 0 Then
					Dim lastlen As Integer = mWdt
					Dim col As BBTreeColumn
					Dim curloc As New Point

					mWdt = 0
					' Visible columns are placed left to right. A column is moved, and its old and
					' new padded bounds repainted, only when its position differs or it is the
					' sender. For example, widths 50, a hidden column, then 80 place the third
					' column at X 50 and give mWdt 130.
					For Each col In Me
						If col.Visible Then
							Dim curcol As BBTreeColumn = col
							If curloc <> col.Location OrElse col Is sender Then
								reg.Union(Me.ColumnBounds(col, True))
								col.SetLocation(curloc)
								reg.Union(Me.ColumnBounds(col, True))
							End If
							curloc.X += col.Width
							mWdt += col.Width
						Else
							If col Is sender Then
								reg.Union(Me.ColumnBounds(col, True))
							End If
						End If
					Next
					' When the row got narrower, the strip past the new end is repainted too.
					' Going from 200 to 130 repaints 71 pixels starting at X 130, offset by
					' scroll.
					If mWdt < lastlen Then
						reg.Union(New Rectangle(Treeview.AutoScrollPosition.X + mWdt, 0, lastlen - mWdt + 1, Treeview.Height))
					End If

					' If necessary align the size of the component with the added/removed column.
					If mWdt <> lastlen Then
						' Only the width is taken from the column total; the height keeps the
						' current scroll height.
						da.Width = mWdt
					End If

				End If

				'Do we need to recalculate the measured height.
				If (args.WhatChanged And BBTreeColumn.EBBTreeColumnProps.ImageKey) <> 0 Then
					' Compares the total before and after discarding the measured height; reading
					' it again measures anew. Any difference repaints the whole client area and
					' moves the scroll height by that amount.
					Dim lastidx As Integer = TotalHeadingHeight()
					mMinHeaderHgt = 0
					If TotalHeadingHeight() <> lastidx Then
						reg.Union(Treeview.ClientRectangle)
						da.Height += TotalHeadingHeight() - lastidx
					End If
				End If

				If (args.WhatChanged And BBTreeColumn.EBBTreeColumnProps.InvalidatesHeader) <> 0 Then
					reg.Union(New Rectangle(0, 0, Treeview.ClientSize.Width, TotalHeadingHeight()))
				End If

				If sender IsNot Nothing AndAlso (args.WhatChanged And BBTreeColumn.EBBTreeColumnProps.InvalidatesColumn) <> 0 Then
					reg.Union(Me.ColumnBounds(CType(sender, BBTreeColumn)))
				End If

				With Treeview
					If .RootNode IsNot Nothing AndAlso .AutoRedraw Then
						If Not .AutoScrollMinSize.Equals(da) Then
							.AutoScrollMinSize = da
						End If
					End If
				End With

				' Any set flag passes the region to doInvalidate; otherwise the region is disposed
				' here.
				If reg IsNot Nothing AndAlso (args.WhatChanged And BBTreeColumn.EBBTreeColumnProps.All) <> 0 Then
					Treeview.doInvalidate(reg)
				ElseIf reg IsNot Nothing Then
					reg.Dispose()
				End If

				' Visibility changes alter what the columns menu lists, so it is rebuilt.
				If (args.WhatChanged And BBTreeColumn.EBBTreeColumnProps.Visible) <> 0 Then
					If mColumnMenuProv IsNot Nothing Then
						mColumnMenuProv.Rebuild()
					End If
				End If

			End Sub

			''' <summary>
			''' shtr is in screen coordinates. With deferred sizing, the old frame is erased and a
			''' new reversible frame is drawn while the bar overlaps the tree view. Otherwise the
			''' column width follows the bar live, but only while the bar is right of the column's
			''' left edge, so the width stays positive.
			''' </summary>
			Private Sub ShowSizeBar(ByVal shtr As Rectangle)
				If Treeview Is Nothing Then Exit Sub

				If mDeferColumnSizing Then

					HideSizeBar()

					If Treeview.RectangleToScreen(Treeview.ClientRectangle).IntersectsWith(shtr) Then
						mLastSizeBar = shtr
						DrawBar(mLastSizeBar)
					End If
				Else
					shtr = Treeview.RectangleToClient(shtr)
					If mSizeCol IsNot Nothing Then
						If shtr.Left > Me.ColumnBounds(mSizeCol).Left Then
							mSizeCol.Width = shtr.Left - Me.ColumnBounds(mSizeCol).Left
						End If
					End If
				End If
			End Sub

			''' <summary>
			''' A reversible frame inverts the screen, so drawing the same rectangle again erases
			''' it. Clearing the rectangle makes a second call do nothing.
			''' </summary>
			Private Sub HideSizeBar()
				If mLastSizeBar.IsEmpty = False Then
					DrawBar(mLastSizeBar)
					mLastSizeBar = System.Drawing.Rectangle.Empty
				End If
			End Sub

			''' <summary>
			''' The rectangle is in screen coordinates, as DrawReversibleFrame expects.
			''' </summary>
			Private Sub DrawBar(ByVal r As Rectangle)
				If Treeview IsNot Nothing Then
					ControlPaint.DrawReversibleFrame(r, mTreeView.BackColor, FrameStyle.Thick)
				End If
			End Sub

			' Invalidate a region of the Treeview.
			Friend Sub InvalidateColHeader(ByVal col As BBTreeColumn)

				If Treeview Is Nothing Then
					Exit Sub
				End If

				Dim r As Rectangle
				' The rectangle starts at Y 0 and covers both caption and header, with one extra
				' pixel on the left for the border shared with the previous column. Nothing is
				' repainted when the heading height is 0.
				r.Height = TotalHeadingHeight()
				If r.Height <= 0 Then
					Exit Sub
				End If
				If col IsNot Nothing Then
					' Single column.
					r.X = ColumnBounds(col).Left - 1
					r.Width = ColumnBounds(col).Width + 1
				Else
					r.X = Bounds.Left - 1
					r.Width = Bounds.Width + 1
				End If
				Treeview.Invalidate(r)
			End Sub

			''' <summary>
			''' Pressed header. A change repaints both the old and the new header, and a new column
			''' also records the mouse position in client coordinates in mMouseDownPt. Setting the
			''' same column again does nothing.
			''' </summary>
			Private Property MouseDownColumn() As BBTreeColumn
				Get
					Return mMouseDownColumn
				End Get
				Set(ByVal c As BBTreeColumn)
					If c Is Nothing Then
						If mMouseDownColumn IsNot Nothing Then
							c = mMouseDownColumn
							mMouseDownColumn = Nothing
							InvalidateColHeader(c)
						End If
					ElseIf c IsNot mMouseDownColumn Then
						If mMouseDownColumn IsNot Nothing Then
							InvalidateColHeader(mMouseDownColumn)
						End If
						mMouseDownColumn = c
						If Treeview IsNot Nothing Then
							mMouseDownPt = Treeview.PointToClient(Control.MousePosition)
						End If
						InvalidateColHeader(mMouseDownColumn)
					End If
				End Set
			End Property

			''' <summary>
			''' Hovered header; a change repaints both the old and the new header, and setting the
			''' same column again does nothing.
			''' </summary>
			Private Property HotColumn() As BBTreeColumn
				Get
					Return mHotCol
				End Get
				Set(ByVal c As BBTreeColumn)
					If c Is Nothing Then
						If mHotCol IsNot Nothing Then
							c = mHotCol
							mHotCol = Nothing
							InvalidateColHeader(c)
						End If
					ElseIf c IsNot mHotCol Then
						If mHotCol IsNot Nothing Then
							InvalidateColHeader(mHotCol)
						End If
						mHotCol = c
						InvalidateColHeader(mHotCol)
					End If
				End Set
			End Property

			''' <summary>
			''' Mouse move. With no button, a point on a resize edge clears the hover and, for a
			''' resizable column, shows the split cursor; anywhere else the hover follows the header
			''' under the mouse, and True is returned when there is one. With the left button during
			''' a resize, the bar follows the mouse, or is hidden left of the column's start, and
			''' True is returned. Other buttons clear the pressed column; the remaining paths return
			''' False.
			''' </summary>
			Friend Function HandleTVMouse(ByVal args As MouseEventArgs) As Boolean
				' Lots of deep nesting.
				If args.Button = 0 Then
					Dim col As BBTreeColumn = Me.GetSizeCol(New Point(args.X, args.Y))
					If col IsNot Nothing Then
						HotColumn = Nothing
						If (col.Style And EBBColumnHeadingStyles.CanResize) <> 0 Then
							Cursor.Current = Cursors.VSplit
						End If
					Else
						HotColumn = Me.GetHitHeader(New Point(args.X, args.Y))
						Return (HotColumn IsNot Nothing)
					End If
				ElseIf args.Button = Windows.Forms.MouseButtons.Left Then
					If mSizeCol IsNot Nothing Then
						Cursor.Current = Cursors.VSplit
						If args.X > ColumnBounds(mSizeCol).Left Then
							If Treeview IsNot Nothing Then
								Me.ShowSizeBar(Treeview.RectangleToScreen(New Rectangle(args.X, Me.TotalHeadingHeight(), 1, Treeview.ClientSize.Height - Me.TotalHeadingHeight())))
							End If
						Else
							HideSizeBar()
						End If
						Return True
					End If
					HotColumn = Nothing
					If MouseDownColumn IsNot Nothing Then
						' While the left button is held over a pressed header, the whole heading
						' strip is repainted.
						InvalidateColHeader(Nothing)
					End If
				Else
					MouseDownColumn = Nothing
				End If
			End Function

			''' <summary>
			''' A left press on a resizable edge starts a resize and shows the bar. A left press
			''' elsewhere records the pressed header and counts as handled inside the heading area.
			''' A right press that is not yet handled, inside that area, opens the columns menu
			''' unless HideColumnMenu is set. With no tree view the result is False.
			''' </summary>
			Friend Function HandleTVMouseDown(ByVal args As MouseEventArgs) As Boolean
				' Test - first see if its down in a sizing point.
				If Treeview IsNot Nothing Then

					Dim handled As Boolean

					If args.Button = Windows.Forms.MouseButtons.Left Then
						mSizeCol = GetSizeCol(New Point(args.X, args.Y))
						If mSizeCol IsNot Nothing AndAlso (mSizeCol.Style And EBBColumnHeadingStyles.CanResize) = 0 Then
							mSizeCol = Nothing
						End If
						If mSizeCol IsNot Nothing Then
							handled = True
							Cursor.Current = Cursors.VSplit
							ShowSizeBar(mTreeView.RectangleToScreen(New Rectangle(args.X, Me.TotalHeadingHeight, 1, mTreeView.ClientSize.Height - Me.TotalHeadingHeight())))
							MouseDownColumn = Nothing
						Else
							HideSizeBar()
							Dim pt As New Point(args.X, args.Y)
							MouseDownColumn = GetHitHeader(pt)
							handled = (TotalRect.Contains(pt))
						End If
					Else
						MouseDownColumn = Nothing
					End If

					If Not handled AndAlso args.Button = Windows.Forms.MouseButtons.Right AndAlso Treeview IsNot Nothing AndAlso Not Treeview.HideColumnMenu Then
						If TotalRect.Contains(New Point(args.X, args.Y)) Then
							Dim mn As New Eltelix.CoreUI.BBComHandlers.BBComContextMenu(ColumnsMenuProvider, ColumnsMenuProvider.ColumnsCategoryName)
							handled = True
							mn.Show(Treeview, New Point(args.X, args.Y))
						End If
					End If
					Return handled
				End If
			End Function

			''' <summary>
			''' Created on first use and then kept, so Remove, Clear and HandleChange rebuild the
			''' same instance.
			''' </summary>
			Public ReadOnly Property ColumnsMenuProvider() As Dialogs.BBColumnHeaderMenuHandler
				Get
					If Me.mColumnMenuProv Is Nothing Then
						mColumnMenuProv = New Dialogs.BBColumnHeaderMenuHandler(Me, "")
					End If
					Return mColumnMenuProv

				End Get
			End Property

			''' <summary>
			''' A release during a resize applies the final width, measured from the column's left
			''' edge and only when positive, and counts as handled. Otherwise, releasing over
			''' another header moves the pressed column to that header's index if it may move, and
			''' releasing over the same header toggles its sort. Y is fixed at CaptionHeight, so
			''' only X chooses the header.
			''' </summary>
			Friend Function HandleTVMouseUP(ByVal args As MouseEventArgs) As Boolean
				' If we are mouse proxy up while sizing col, restore cursor.
				Dim handled As Boolean = (mSizeCol IsNot Nothing)
				HideSizeBar()
				Cursor.Current = Cursors.Default

				' Adjust the column width.
				If mSizeCol IsNot Nothing Then
					If args.X > ColumnBounds(mSizeCol).Left Then
						mSizeCol.Width = args.X - ColumnBounds(mSizeCol).Left
					End If
				End If
				mSizeCol = Nothing

				If MouseDownColumn IsNot Nothing AndAlso Not handled Then
					Dim hitcol As BBTreeColumn = GetHitHeader(New Point(args.X, Me.CaptionHeight))

					' Proceed if it is the same one that mouse down on - then
					' either sort, reorder, resize or return.
					If hitcol IsNot Nothing AndAlso hitcol IsNot MouseDownColumn AndAlso (MouseDownColumn.Style And EBBColumnHeadingStyles.CanMove) <> 0 Then
						SetSequence(MouseDownColumn, CInt(Me.IndexOf(hitcol)))
						mlastsortidx = -1
						handled = True
					ElseIf hitcol IsNot Nothing AndAlso hitcol Is MouseDownColumn Then
						hitcol.ToggleSortState()
						handled = True

					Else
						InvalidateColHeader(Nothing)
					End If

				End If
				' Any release inside the caption or header counts as handled, even when nothing
				' changed.
				If handled = False Then handled = TotalRect.Contains(New Point(args.X, args.Y))

				MouseDownColumn = Nothing
				Return handled
			End Function

			' Suppress the normal procedure if we are dealin with columns. This
			' banks on the expectation of a HandleTVMouseUp Event.
			Friend Function HandleTVClick(ByVal args As EventArgs) As Boolean
				' EventArgs carries no position, so the current mouse position is used; clicks on
				' a header or anywhere in the heading area are reported as handled.
				If Treeview IsNot Nothing Then

					Dim pt As Point = Treeview.PointToClient(Control.MousePosition)
					Dim clA As BBTreeColumn = GetHitHeader(pt)

					If clA IsNot Nothing Then
						Return True
					End If

					Return TotalRect.Contains(pt)

				End If

			End Function

			''' <summary>
			''' Header strip below the caption in client coordinates, not shifted by scrolling; with
			''' no tree view it is an empty rectangle.
			''' </summary>
			Private Function HeadingRect() As Rectangle
				If Treeview IsNot Nothing Then
					Return New Rectangle(0, CaptionHeight, Treeview.ClientSize.Width, HeaderHeight)
				End If
			End Function

			Private Function CaptionRect() As Rectangle
				If Treeview IsNot Nothing AndAlso Len(Caption) > 0 Then
					Return New Rectangle(0, 0, Treeview.ClientSize.Width, CaptionHeight)
				End If
			End Function

			''' <summary>
			''' Caption plus header, the area used to decide whether mouse events are handled here.
			''' </summary>
			Private Function TotalRect() As Rectangle
				If Treeview IsNot Nothing Then
					Return New Rectangle(0, 0, Treeview.ClientSize.Width, TotalHeadingHeight())
				End If
			End Function

			''' <summary>
			''' A double click on a resize edge cancels any resize and sizes that column through the
			''' tree view. Otherwise the result only tells whether the click fell inside a heading
			''' area of non-zero height.
			''' </summary>
			Friend Function HandleTVDblClick(ByVal args As EventArgs) As Boolean
				If Treeview IsNot Nothing Then
					Dim col As BBTreeColumn = GetSizeCol(Treeview.PointToClient(Control.MousePosition))
					HandleTVDblClick = (Treeview.PointToClient(Control.MousePosition).Y < (TotalHeadingHeight())) AndAlso TotalHeadingHeight() > 0
					If col IsNot Nothing Then
						HandleTVDblClick = True
						HideSizeBar()
						mSizeCol = Nothing
						col.Width = Treeview.AutoSizeColumnWidth(col, Treeview.ClientRectangle)
					End If
				End If
			End Function

			''' <summary>
			''' Column rectangle in client coordinates, shifted by the scroll position. It runs from
			''' below the caption down to the larger of the content height and the client height.
			''' The padded form adds one pixel each way so region unions include the right and
			''' bottom edge lines.
			''' </summary>
			Friend Function ColumnBounds(ByVal Col As BBTreeColumn, Optional ByVal bPadForRgn As Boolean = False) As Rectangle
				If Treeview IsNot Nothing Then
					If bPadForRgn Then
						Return New Rectangle(Col.Location.X + Treeview.AutoScrollPosition.X, Col.Location.Y + Treeview.AutoScrollPosition.Y + CaptionHeight, Col.Width + 1, Math.Max(Treeview.AutoScrollMinSize.Height, Treeview.ClientSize.Height) + 1 - CaptionHeight)
					Else
						Return New Rectangle(Col.Location.X + Treeview.AutoScrollPosition.X, Col.Location.Y + Treeview.AutoScrollPosition.Y + CaptionHeight, Col.Width, Math.Max(Treeview.AutoScrollMinSize.Height, Treeview.ClientSize.Height) - CaptionHeight)
					End If
				End If
			End Function

			''' <summary>
			''' Returns the first visible resizable column whose right edge is within one pixel of
			''' the point, so an edge at 130 matches X from 129 to 131; otherwise it returns
			''' Nothing. By default only points in the header strip are tested.
			''' </summary>
			Private Function GetSizeCol(ByVal pt As Point, Optional ByVal bOnlyInHdr As Boolean = True) As BBTreeColumn
				If bOnlyInHdr = False OrElse HeadingRect.Contains(pt) Then
					Dim col As BBTreeColumn
					For Each col In Me
						If col.Visible AndAlso (col.Style And EBBColumnHeadingStyles.CanResize) <> 0 Then
							Dim r As Rectangle = ColumnBounds(col)
							If Math.Abs(r.Right - pt.X) <= 1 AndAlso pt.Y <= r.Bottom AndAlso pt.Y >= r.Top Then
								Return col
							End If
						End If
					Next
				End If
			End Function

			''' <summary>
			''' Returns the first visible column whose bounds contain the point, testing only points
			''' in the header strip; otherwise it returns Nothing.
			''' </summary>
			Private Function GetHitHeader(ByVal pt As Point) As BBTreeColumn
				If HeadingRect.Contains(pt) Then
					Dim col As BBTreeColumn
					For Each col In Me
						If col.Visible Then
							Dim r As Rectangle = ColumnBounds(col)
							If r.Contains(pt) Then
								Return col
							End If
						End If
					Next
				End If
			End Function

#End Region

#Region " Constructors -Cannot let anybody else create new columns "

			''' <summary>
			''' Parameterless construction is private, so outside code has to pass a tree view.
			''' </summary>
			Private Sub New()
				MyBase.New()
			End Sub

			Public Sub New(ByVal TreeView As BBTreeView)
				Me.New()
				mTreeView = TreeView
			End Sub

#End Region

		End Class

#End Region

	End Class

End Namespace
