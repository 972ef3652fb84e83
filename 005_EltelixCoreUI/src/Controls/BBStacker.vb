' Arranges the visible child controls in columns (when stacking vertically) or in rows, and wraps
' to a new column or row when the next child would cross the client edge, as long as MaxBreaks
' wraps remain; it can also fit its own size to the result. Property setters store a value and
' call PerformLayout, whose OnLayout runs calcLayout. calcLayout copies the child bounds into an
' array, lets the shared LayoutRectangles move them, then writes the locations back. With
' AllowChildSizing on, the mouse handlers also let the user drag a child's right or bottom edge:
' hovering picks the target through getSizeControl, a left drag resizes it, and release or leave
' clears it.
Option Explicit On
Option Strict On

Imports System.Runtime.Serialization
Imports System.ComponentModel

Namespace Controls

<Serializable()> _
Public Class BBStacker

#Region "Members"
  ''' <summary>
  ''' Default width in pixels for both ChildGap and BreakGap.
  ''' </summary>
  Private Const SIZEBUFFER As Integer = 3

  ''' <summary>
  ''' Starts at 0, which allows no wrapping, so children form a single column or row until MaxBreaks
  ''' is raised.
  ''' </summary>
  Private mMaxBreaks As Integer
  Private mCtrlTabs As New Hashtable(10)

  Private mStackVert As Boolean = True

  Private mChildGap As Integer = SIZEBUFFER
  Private mBreakGap As Integer = SIZEBUFFER

  Private mAutosize As Boolean

  ''' <summary>
  ''' Re-entrancy guard for calcLayout: moving children from inside the layout can raise layout
  ''' again, and those nested calls return at once.
  ''' </summary>
  Private mCalcing As Boolean

  ''' <summary>
  ''' Child being hovered or dragged for resizing; mSizeX and mSizeY say whether its width, its
  ''' height or both follow the pointer. Set through getSizeControl and SetMousePtr.
  ''' </summary>
  Private mSizeCtrl As Control

  Private mSizeX, mSizeY As Boolean
  Private mAllowChildSizing As Boolean
  Private mAutoSizeBoth As Boolean

  ''' <summary>
  ''' The 4-pixel edge strip last invalidated, kept so the next SetMousePtr call can invalidate that
  ''' area again.
  ''' </summary>
  <NonSerialized()> _
  Private mLastSizeRect As Rectangle
#End Region

#Region "Constructors/Destructors"
  Public Sub New()
    InitializeComponent()
  End Sub 'New

  ''' <summary>
  ''' Passes the serialization data to the base constructor; no field of this class is read here.
  ''' </summary>
  Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(info, context)
  End Sub 'New
#End Region

#Region "Properties - Public"

    ''' <summary>
    ''' Also sets AutoSize to the same value, so turning AutoSizeBoth off turns AutoSize off too;
    ''' layout runs only when it becomes true.
    ''' </summary>
    Public Overridable Property AutoSizeBoth() As Boolean
        Get
            Return mAutoSizeBoth
        End Get
        Set(ByVal Value As Boolean)
            If (Value <> mAutoSizeBoth) Then
                mAutoSizeBoth = Value
                mAutosize = Value
                If Value Then PerformLayout()
            End If
        End Set
    End Property

    Public Overridable Property AutoSize() As Boolean
        Get
            Return mAutosize
        End Get
        Set(ByVal Value As Boolean)
            ' Turning autosize on re-lays out only on a real change; turning it off only clears
            ' the flag, and the current size stays as it is.
            If Value Then
                If Not (Value = mAutosize) Then
                    mAutosize = Value
                    If Value = True Then
                        PerformLayout()
                    End If
                End If
            Else
                mAutosize = Value
            End If
        End Set
    End Property

  Public Overridable Property AllowChildSizing() As Boolean
        Get
            Return mAllowChildSizing
        End Get
        Set(ByVal Value As Boolean)
            ' Rerunning getSizeControl at once picks or drops a resize target under the pointer,
            ' so switching sizing off also clears any target and restores the default cursor.
            If Value <> mAllowChildSizing Then
                mAllowChildSizing = Value
                getSizeControl()
            End If
        End Set
    End Property

  Public Property MaxBreaks() As Integer
    Get
      Return mMaxBreaks
    End Get
    Set(ByVal Value As Integer)
      ' Negative values clamp to 0, which means no wrap; each extra unit allows one more new
      ' column or row in LayoutRectangles.
      If (Value < 0) Then
        Value = 0
      End If
      If (Value <> mMaxBreaks) Then
        mMaxBreaks = Value
        PerformLayout()
      End If
    End Set
  End Property

 Public Property StackVertically() As Boolean
    Get
      Return mStackVert
    End Get
    Set(ByVal Value As Boolean)
      If (mStackVert <> Value) Then
        mStackVert = Value
        PerformLayout()
      End If
    End Set
  End Property

Public Property ChildGap() As Integer
    Get
      Return mChildGap
    End Get
    Set(ByVal Value As Integer)
      ' Negative gaps clamp to 0; this gap follows each child, between neighbours in the same
      ' column or row.
      If Value < 0 Then Value = 0
      If (Value <> mChildGap) Then
        mChildGap = Value
        PerformLayout()
      End If
    End Set
  End Property

Public Property BreakGap() As Integer
    Get
      Return mBreakGap
    End Get
    Set(ByVal Value As Integer)
      ' Clamped the same way; when wrapping, this gap follows the widest child of a column or the
      ' tallest child of a row.
      If Value < 0 Then Value = 0
      If (Value <> mBreakGap) Then
        mBreakGap = Value
        PerformLayout()
      End If
    End Set
  End Property
#End Region

#Region "Methods - Non Public"
  Private Sub buildTabIndexHash()

  End Sub 'buildTabIndexHash

  ''' <summary>
  ''' Moves each of the first Count rectangles, in order, so they follow one another from the
  ''' container's top-left corner, keeping their sizes; the array elements change in place and the
  ''' caller reads the new positions back. A new column or row starts when the next rectangle would
  ''' cross the container's bottom or right edge, but only while fewer than MaxBreaks breaks have
  ''' been made; after that, rectangles run past the edge. Autosizing changes only ContainerRect's
  ''' size.
  ''' </summary>
  Public Shared Sub LayoutRectangles(ByRef ContainerRect As Rectangle, ByVal ChildRectangles() As Rectangle, ByVal Count As Integer, _
  ByVal Gap As Integer, ByVal VerticallyStacked As Boolean, ByVal MaxBreaks As Integer, _
  ByVal BreakGap As Integer, ByVal AutoSizeContainer As Boolean, ByVal AutoSizeContainerBoth As Boolean)

    Dim i As Integer
    Dim j As Integer
    Dim NextPoint As Point
    Dim breaks As Integer
    Dim TotalRegion As Rectangle
    Dim NextDimension As Integer

    ' Starts as a zero-size rectangle at the container's corner, so the union below spans from
    ' that corner to the furthest child edge; with no rectangles it stays zero, and autosizing
    ' then sets the size to 0.
    TotalRegion = New Rectangle(ContainerRect.Left, ContainerRect.Top, 0, 0)

    ' Clamped so a caller may pass a count larger than the array.
    If (Count > ChildRectangles.Length) Then
      Count = ChildRectangles.Length
    End If

    If Count > 0 Then ' We have rectangles to interate through?
      NextPoint = New Point(ContainerRect.Left, ContainerRect.Top)

      For j = 0 To Count - 1
        i = j
        ' Offsetting by the difference puts the rectangle's top-left exactly on NextPoint.
        ChildRectangles(i).Offset(NextPoint.X - ChildRectangles(i).Left, NextPoint.Y - ChildRectangles(i).Top)

        If VerticallyStacked Then

          NextPoint.Y = ChildRectangles(i).Bottom + Gap
          ' NextDimension tracks the widest rectangle in the current column, which sets how far
          ' right the next column starts.
          If ChildRectangles(i).Width > NextDimension Then NextDimension = ChildRectangles(i).Width

          ' OrElse stops ChildRectangles(i + 1) being read past the end on the last rectangle.
          ' Example with top 0, bottom 100, Gap 3, heights 40 and MaxBreaks 1: the first rectangle
          ' ends at 40, NextPoint.Y is 43, and 43 + 40 = 83 fits. The second ends at 83, and 86 +
          ' 40 = 126 overflows, so the third starts a new column at the top, shifted right by the
          ' widest width plus BreakGap.
          If ((breaks < MaxBreaks) AndAlso (i >= Count - 1 OrElse NextPoint.Y + ChildRectangles(i + 1).Height > ContainerRect.Bottom)) Then

            breaks = breaks + 1
            NextPoint.X = NextPoint.X + (NextDimension + (BreakGap))
            NextPoint.Y = ContainerRect.Top

            NextDimension = 0

          End If

        Else ' not vertically stacked

          NextPoint.X = ChildRectangles(i).Right + Gap
          If ChildRectangles(i).Height > NextDimension Then NextDimension = ChildRectangles(i).Height

          ' Same rule across: the next rectangle wraps to a new row at the left when it would
          ' cross the right edge, and rows step down by the row's tallest height plus BreakGap.
          If breaks < MaxBreaks AndAlso (i >= Count - 1 OrElse (NextPoint.X + ChildRectangles(i + 1).Width > ContainerRect.Right)) Then

            breaks = breaks + 1
            NextPoint.X = ContainerRect.Left
            NextPoint.Y = NextPoint.Y + NextDimension + BreakGap

            NextDimension = 0

          End If
        End If

        TotalRegion = System.Drawing.Rectangle.Union(TotalRegion, ChildRectangles(i))

      Next

    End If

    ' A vertical stack grows sideways, so its width is always fitted, and a horizontal stack's
    ' height is; the other axis is fitted only with AutoSizeContainerBoth.
    If AutoSizeContainer Then
      If VerticallyStacked Then

        ContainerRect.Width = TotalRegion.Width

        If AutoSizeContainerBoth Then
          ContainerRect.Height = TotalRegion.Height
        End If

      Else  ' Horizontal

        ContainerRect.Height = TotalRegion.Height

        If AutoSizeContainerBoth Then
          ContainerRect.Width = TotalRegion.Width
        End If

      End If
    End If

  End Sub 'layoutRectangles

  Protected Friend Overridable Sub calcLayout()
    If mCalcing = False Then
      ' A hidden control is not laid out; the return comes before the guard is set.
      If Not Visible Then Exit Sub
      mCalcing = True
      Dim ctrl As Control
      Dim rProposed As System.Drawing.Rectangle
      Dim rArray() As System.Drawing.Rectangle
      Dim rTotal As System.Drawing.Rectangle
      Dim forarray As Integer

      rProposed = BBMinMaxFrame.GetClientRect(Me, False)
      ' AutoScrollPosition is negative when scrolled, so subtracting it turns the client rectangle
      ' into unscrolled coordinates; adding it back below converts the results.
      rProposed.Offset(0 - AutoScrollPosition.X, 0 - AutoScrollPosition.Y)

      ' Sized for every child, but only the first forarray slots are filled, since hidden children
      ' are skipped and that count goes to LayoutRectangles.
      ReDim rArray(Me.Controls.Count - 1)

      forarray = 0

      For Each ctrl In Controls
        If ctrl.Visible = True Then
          rArray(forarray) = ctrl.Bounds
          forarray += 1
        End If
      Next

      LayoutRectangles(rProposed, rArray, forarray, ChildGap, StackVertically, MaxBreaks, BreakGap, AutoSize, AutoSizeBoth)

      forarray = 0
      ' Walks Controls in the same order with the same Visible test, so each array index lines up
      ' with the child it was taken from.
      For Each ctrl In Controls

        If ctrl.Visible = True Then
          ' rTotal starts empty at the origin and grows to the furthest right and bottom edge of
          ' any placed child, giving the scrollable extent.
          If rArray(forarray).Right > rTotal.Right Then rTotal.Width = rTotal.Width + (rArray(forarray).Right - rTotal.Right)
          If rArray(forarray).Bottom > rTotal.Bottom Then rTotal.Height = rTotal.Height + (rArray(forarray).Bottom - rTotal.Bottom)

          ctrl.Location = New Point(rArray(forarray).Left + AutoScrollPosition.X, rArray(forarray).Top + AutoScrollPosition.Y)
          forarray = forarray + 1
        End If
      Next

      ' The extent gains only the right and bottom padding, while the proposed size gains the
      ' padding of both sides.
      rTotal.Height = rTotal.Height + Me.DockPadding.Bottom
      rTotal.Width = rTotal.Width + Me.DockPadding.Right
      rProposed.Width = rProposed.Width + (DockPadding.Left + DockPadding.Right)
      rProposed.Height = rProposed.Height + (DockPadding.Top + DockPadding.Bottom)

      ' With AutoSize the control takes the size LayoutRectangles fitted; either way,
      ' AutoScrollMinSize lets the scrollbars reach the furthest child.
      If AutoSize Then
        Size = rProposed.Size
        AutoScrollMinSize = rTotal.Size
      Else
        AutoScrollMinSize = rTotal.Size
      End If
      If rTotal.Width > Me.Size.Width Then
      End If

      mCalcing = False
    End If
  End Sub

  Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)
    ' Layout runs only when BBControlBase.IsDisposedControl reports false for this control.
    If Not BBControlBase.IsDisposedControl(Me) Then
      calcLayout()
    End If
  End Sub

  ''' <summary>
  ''' Records the resize target and its axes, sets the cursor (corner, vertical split for width,
  ''' horizontal split for height, else default) and invalidates a 4-pixel strip along the edge
  ''' being sized. A Nothing control clears both axes, which falls through to the last branch and
  ''' drops the target.
  ''' </summary>
  Private Sub SetMousePtr(ByVal sizectrl As Control, ByVal sizex As Boolean, ByVal sizey As Boolean)
    If sizectrl Is Nothing Then
      mSizeX = False
      mSizeY = False
    Else
      mSizeCtrl = sizectrl
      mSizeX = sizex
      mSizeY = sizey
    End If

    ' The previous strip is kept so that the old area and the new one are both invalidated below.
    Dim lastrect As Rectangle = mLastSizeRect
    If (mSizeX = True) AndAlso mSizeY = True Then
      Cursor.Current = System.Windows.Forms.Cursors.SizeNWSE
      ' Corner sizing uses no strip.
      mLastSizeRect = Rectangle.Empty
    ElseIf mSizeX = True Then
      Cursor.Current = System.Windows.Forms.Cursors.VSplit
      mLastSizeRect = New Rectangle(mSizeCtrl.Right, mSizeCtrl.Top, 4, mSizeCtrl.Height)
    ElseIf mSizeY = True Then
      Cursor.Current = System.Windows.Forms.Cursors.HSplit
      mLastSizeRect = New Rectangle(mSizeCtrl.Left, mSizeCtrl.Bottom, mSizeCtrl.Width, 4)
    Else
      mSizeCtrl = Nothing
      mLastSizeRect = Rectangle.Empty
      Cursor.Current = System.Windows.Forms.Cursors.Default
    End If

    If Not lastrect.IsEmpty Then Invalidate(lastrect)
    If Not mLastSizeRect.IsEmpty Then Invalidate(mLastSizeRect)
  End Sub

  ''' <summary>
  ''' Only applies when the pointer is over no child. A probe 3 pixels left finds a child whose
  ''' right edge is near; a probe 3 pixels up finds one whose bottom edge is near. When neither finds
  ''' a child, a probe 3 pixels up and left finds one whose corner is near, so both axes size. Each
  ''' probe restores the point, so the other probe offsets only one axis.
  ''' </summary>
  Private Sub getSizeControl()
    mSizeX = False
    mSizeY = False
    mSizeCtrl = Nothing

    If mAllowChildSizing = True Then
      Dim otherctrl As Control
      Dim thisctrl As Control
      Dim testpoint As Point = Control.MousePosition

      thisctrl = GetChildAtPoint(PointToClient(testpoint))

      If thisctrl Is Nothing Then
        testpoint.X = testpoint.X - 3
        thisctrl = GetChildAtPoint(PointToClient(testpoint))
        testpoint.X = testpoint.X + 3
        testpoint.Y = testpoint.Y - 3
        otherctrl = GetChildAtPoint(PointToClient(testpoint))
        testpoint.Y = testpoint.Y + 3
      
        ' Both edge probes agree. Either both missed, so the diagonal probe looks for a corner, or
        ' both hit the same child, which puts the pointer just past that child's bottom-right
        ' corner; in both cases both axes size.
        If otherctrl Is thisctrl Then
          If otherctrl Is Nothing Then
            otherctrl = GetChildAtPoint(PointToClient(New Point(testpoint.X - 3, testpoint.Y - 3)))
          End If
          If (Not otherctrl Is Nothing) Then
            mSizeCtrl = otherctrl
            mSizeX = True
            mSizeY = True
          End If
        Else
          If otherctrl Is Nothing Then
            'thisctrl is different from otherctrl, and otherctrl is Nothing, 
            ' so see if thisctrl is clicked in top-right corner
            If (Not thisctrl Is Nothing) Then
              mSizeX = True
              mSizeCtrl = thisctrl
            End If

          ElseIf thisctrl Is Nothing Then
            'otherctrl is different from thisctrl, and thisctrl is Nothing, 
            ' so see if otherctrl clicked in bottom-left corner
            mSizeY = True
            mSizeCtrl = otherctrl

          Else
            'otherctrl is Nonempty, and different from thisctrl. 
            'Must see if clicking on top area or side area of container is heavier 
            ' than clicking on bottom area or other side. Do this by comparing point 
            ' to the corner on both axes and finding shorter distance
            If Math.Abs(thisctrl.Right - PointToClient(testpoint).X) <= Math.Abs(otherctrl.Bottom - PointToClient(testpoint).Y) Then
              ' A tie goes to width. Example: a pointer 1 pixel right of thisctrl.Right and 2
              ' pixels below otherctrl.Bottom gives 1 <= 2, so thisctrl's width is sized.
              mSizeX = True
              mSizeCtrl = thisctrl
            Else
              mSizeY = True
              mSizeCtrl = otherctrl
            End If
          End If

        End If

      End If
    End If
    ' Always ends in SetMousePtr, so the cursor and invalidated strips follow the result,
    ' including the cleared state.
    SetMousePtr(mSizeCtrl, mSizeX, mSizeY)
  End Sub

  Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
    If Me.IsDisposed Then Exit Sub
    If Me.Disposing Then Exit Sub

    ' A left-button drag with a target resizes it; the target was chosen at mouse down or hover
    ' and is not re-probed while dragging.
    If Not (mSizeCtrl Is Nothing) And e.Button = Windows.Forms.MouseButtons.Left Then
      SetMousePtr(mSizeCtrl, mSizeX, mSizeY)
      If Not (mSizeCtrl Is Nothing) Then
        Dim newSize As Size = mSizeCtrl.Size
        ' The edge follows the pointer 1 pixel behind, and only once the pointer is more than 3
        ' pixels past the child's left, so the child stays at least 3 pixels wide. Example: Left
        ' 10 and e.X 60 give a width of 49; e.X 12 leaves the width unchanged.
        If mSizeX = True AndAlso e.X > mSizeCtrl.Left + 3 Then newSize.Width = e.X - 1 - mSizeCtrl.Left
        If mSizeY = True AndAlso e.Y > mSizeCtrl.Top + 3 Then newSize.Height = e.Y - 1 - mSizeCtrl.Top
        mSizeCtrl.Size = newSize
      End If
    ElseIf e.Button = Windows.Forms.MouseButtons.None Then
      ' With no button pressed the pointer is only hovering, so the target and cursor are
      ' re-probed on every move.
      getSizeControl()
    Else
      ' Any other button state cancels sizing.
      SetMousePtr(Nothing, False, False)
    End If

    MyBase.OnMouseMove(e)
  End Sub

  Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
    If Me.IsDisposed Then Exit Sub
    If Me.Disposing Then Exit Sub

    If e.Button = Windows.Forms.MouseButtons.Left Then
      ' The target is fixed at the press, and OnMouseMove then drags it while the left button
      ' stays down.
      getSizeControl()
    Else
      SetMousePtr(Nothing, False, False)
    End If

    MyBase.OnMouseDown(e)

  End Sub

  Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
    If Me.IsDisposed Then Exit Sub
    If Me.Disposing Then Exit Sub

    ' Release ends any drag and restores the default cursor.
    SetMousePtr(Nothing, False, False)

    MyBase.OnMouseUp(e)
  End Sub

  Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
    If Me.IsDisposed Then Exit Sub
    If Me.Disposing Then Exit Sub

    ' Leaving the control clears the target, so no sizing cursor or strip is left behind.
    SetMousePtr(Nothing, False, False)

    MyBase.OnMouseLeave(e)
  End Sub

#End Region

End Class 'BBStacker

End Namespace
