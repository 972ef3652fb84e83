' Paints the column-header area of the tree view and stores each node's cell values. A node's
' DataSection keeps an object array with one entry per column. It hooks the Invalidate and
' InvalidateSize events of any IBBOwnerDrawnItem values and raises ValueChanged when the contents
' change. The column collection keeps the caption, alignment, column-line and sort state, and it
' delegates persistence to its base class while batching treeview updates. DrawHeaders paints the
' heading background, the caption strip, each visible column through DrawColHeader, the filler
' past the last column, and the drag feedback for a moving column. MouseDownColumn, HotColumn and
' mMouseDownPt decide which columns get the pressed, hot and dragged looks.
Imports Eltelix.CoreUI.DrawingResources
Imports Eltelix.CoreUI.DrawingResources.DrawHelpers
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices

Namespace Controls

Partial Public Class BBTreeView
  Inherits Eltelix.CoreUI.Controls.BBTranslucentControlBase

  Partial Public Class BBTreeNode
    Implements IDisposable

    Public Enum BBTreeNodeCheckStyle
      ''Uses the check style set at the treeview level
      Inherit

      ''No checkboxes or optionbuttons are displayed on this node
      None

      ''A checkbox is displayed on this node
      Checkbox

      ''A optionbutton is displayed on this node
      OptionButton
    End Enum

    Public Enum BBTreeNodeExpandState
      undefined
      collapsed
      expanded
    End Enum

    Private Enum ECompareSortKeyResult
      Equal
      GreaterThan
      LessThan
      UnableToCompare1
      UnableToCompare2
    End Enum

    Partial Public Class DataSection

      Public Delegate Sub InvalidateEventHandler(ByVal sender As Object, ByVal args As EventArgs)
      Public Delegate Sub InvalidateSizeEventHandler(ByVal sender As Object, ByVal args As EventArgs)
      Public Delegate Sub ValueChangedEventHandler(ByVal sender As Object, ByVal args As EventArgs)

      ''' <summary>
      ''' Raised once by every SetValueArray call, by the Value setter only when it detects a real
      ''' change, and by the Value getter when it first creates the array.
      ''' </summary>
      Public Event ValueChanged As ValueChangedEventHandler

      ''' <summary>
      ''' The old array is walked first so that owner-drawn items leaving the row stop reaching this
      ''' section's handlers, before the new items are hooked. Passing Nothing clears the array and
      ''' still raises the single ValueChanged event.
      ''' </summary>
      Protected Friend Overridable Sub SetValueArray(ByVal Values As Object())
        Dim oVal, oValNew As Object

        ''Remove the event handlers previously hooked up
        If Not ValueArray Is Nothing AndAlso ValueArray.Length > 0 Then
          For Each oVal In ValueArray
            setValueHandler(oVal, False)
          Next
        End If

        ''Set the new array
        mValueArray = Values

        ''Hook up any handlers from the new array
        If Not ValueArray Is Nothing AndAlso ValueArray.Length > 0 Then
          For Each oValNew In ValueArray
            setValueHandler(oValNew, True)
          Next
        End If

        ''If we have possibly changed every cell value add a single event to the queue to represent it
        RaiseEvent ValueChanged(Me, New EventArgs)

      End Sub

      ''' <summary>
      ''' The value array starts as Nothing and is created on the first read or write of Value.
      ''' </summary>
      Protected Friend Sub New()

      End Sub

      ''Determine whether the passed object is an IBBOwnerDrawnItem, if so, hook
      ''or unhook whatever handlers we need
      Private Sub setValueHandler(ByVal o As Object, ByVal bAddHandler As Boolean)
        ' Non-owner-drawn values and Nothing are ignored, so arrays of plain strings or numbers
        ' can pass through here freely.
        If Not o Is Nothing AndAlso TypeOf o Is IBBOwnerDrawnItem Then
          If bAddHandler Then
            AddHandler DirectCast(o, IBBOwnerDrawnItem).Invalidate, New IBBOwnerDrawnItem.InvalidateEventHandler(AddressOf HandleOwnerDrawInvalidate)
            AddHandler DirectCast(o, IBBOwnerDrawnItem).InvalidateSize, New IBBOwnerDrawnItem.InvalidateSizeEventHandler(AddressOf HandleOwnerDrawInvalidateSize)
          Else
            ' RemoveHandler with a newly built delegate still detaches the earlier one, because
            ' .NET delegates compare equal when their target and method match.
            RemoveHandler DirectCast(o, IBBOwnerDrawnItem).Invalidate, New IBBOwnerDrawnItem.InvalidateEventHandler(AddressOf HandleOwnerDrawInvalidate)
            RemoveHandler DirectCast(o, IBBOwnerDrawnItem).InvalidateSize, New IBBOwnerDrawnItem.InvalidateSizeEventHandler(AddressOf HandleOwnerDrawInvalidateSize)
          End If
        End If
      End Sub

      Default Public Overridable Property Value(ByVal Column As Integer) As Object
        Get
          Dim oRet As Object
          ' Reading from an empty section creates a one-element array through SetValueArray, so
          ' the first read also raises ValueChanged.
          If mValueArray Is Nothing Then
            Dim sa(0) As Object
            SetValueArray(sa)
          End If
          ' An index past the end is not an error: the getter falls through and returns Nothing.
          If Column < ValueArray.Length Then
            Return ValueArray(Column)
          End If
          Return oRet
        End Get
        Set(ByVal Value As Object)
          Dim bChanged As Boolean
          ' A first write to column N creates an array of N + 1 slots, so column 3 gives slots 0
          ' to 3 with 0 to 2 left as Nothing.
          If mValueArray Is Nothing Then
            Dim sa(Column) As Object
            SetValueArray(sa)
          End If
          ''Resize the array if necessary
          If Column >= mValueArray.Length Then
            If Not Value Is Nothing Then
              bChanged = True
              ReDim Preserve mValueArray(Column)
              mValueArray(Column) = Value
              setValueHandler(Value, True)
            End If
          Else
            ''Remove the old handler
            setValueHandler(mValueArray(Column), False)
            If Value Is Nothing Then
              ''we are setting this value to Nothing
              ''mark changed true based on whether there was something there before
              bChanged = Not (mValueArray(Column) Is Nothing)
            Else
              ' A new value that equals the stored one leaves bChanged False, so no event is
              ' raised. The handler is still unhooked and re-hooked around the assignment.
              Try
                ''Mark changed true based on the comparison of the current valu and the new value
                bChanged = Not Value.Equals(mValueArray(Column))
              Catch ex As Exception
                ''mark changed true if any exception at all is thrown
                bChanged = True
              End Try
            End If
            ''Set the value
            mValueArray(Column) = Value
            ''Add the new handler, if necessary
            setValueHandler(mValueArray(Column), True)
          End If
          ''raise a change event if data in the row actually changed
          If bChanged Then RaiseEvent ValueChanged(Me, New EventArgs)
        End Set
      End Property

    End Class

  End Class

  ''column management stuff...
  <Serializable()> _
  Partial Public Class BBTreeColumnCollection
    Inherits BBColumnHeadingCollection

    Friend Const COL_HDR_TXT_INDENT As Integer = 3
    Friend Const COL_MIN_WIDTH As Integer = 5

    ''' <summary>
    ''' The base restore runs between BeginUpdate and EndUpdate so the treeview can hold back
    ''' repainting until every column setting has been applied. Nothing is done when the ini object
    ''' is Nothing or the treeview is gone according to IsDisposedControl.
    ''' </summary>
    Public Overrides Sub RestoreFromRegistry(ByVal oINI As Core.Settings.UserIni, ByVal GridName As String)
      If Not oINI Is Nothing Then
        If BBControlBase.IsDisposedControl(Treeview) Then Exit Sub
        Treeview.BeginUpdate()
        MyBase.RestoreFromRegistry(oINI, GridName)
        Treeview.EndUpdate()
      End If
    End Sub

    ''' <summary>
    ''' Skipped under the same conditions as RestoreFromRegistry, but no update batching is needed
    ''' because saving does not change the columns.
    ''' </summary>
    Public Overrides Sub SaveToRegistry(ByVal oINI As Core.Settings.UserIni, ByVal GridName As String)
      If Not oINI Is Nothing Then
        If BBControlBase.IsDisposedControl(Treeview) Then Exit Sub
        MyBase.SaveToRegistry(oINI, GridName)
      End If
    End Sub

    Private mText As String
    Public Property Caption() As String
      Get
        Return mText
      End Get
      Set(ByVal Value As String)
        ' HandleChange runs only when the text really changes. Assigning Nothing over a non-empty
        ' caption notifies, while Nothing over an empty caption is stored silently.
        If Value Is Nothing Then
          If Len(mText) > 0 Then
            mText = Value
            HandleChange(Nothing, New BBTreeColumn.BBTreeColumnChangedArgs(BBTreeColumn.EBBTreeColumnProps.ImageKey))
          End If
          mText = Value
        Else
          If Not Value.Equals(mText) Then
            mText = Value
            HandleChange(Nothing, New BBTreeColumn.BBTreeColumnChangedArgs(BBTreeColumn.EBBTreeColumnProps.ImageKey))
          End If
        End If
      End Set
    End Property

    Private mTextAlign As StringAlignment
    Public Property CaptionAlign() As StringAlignment
      Get
        Return mTextAlign
      End Get
      Set(ByVal Value As StringAlignment)
        ' HandleChange is asked to invalidate the header only when the alignment actually differs.
        If Not Value.Equals(mTextAlign) Then
          mTextAlign = Value
          HandleChange(Nothing, New BBTreeColumn.BBTreeColumnChangedArgs(BBTreeColumn.EBBTreeColumnProps.InvalidatesHeader))
        End If
      End Set
    End Property

    ''' <summary>
    ''' The first visible column's Index is returned in enumeration order. When there are no columns
    ''' or none is visible the result is 0, which looks the same as column 0 being first.
    ''' </summary>
    Public Function GetFirstVisible() As Integer
      Dim ret As Integer
      For Each oCol As BBTreeColumn In Me
        If oCol.Visible Then
          ret = oCol.Index
          Exit For
        End If
      Next
      Return ret
    End Function

    ''' <summary>
    ''' The column that Item returns for the given index is looked up again with IndexOf to get its
    ''' position in this collection. The result is -1 when Item yields Nothing.
    ''' </summary>
    Public Function GetCurrentIndex(ByVal OriginalIndex As Integer) As Integer
      Dim c As BBTreeColumn = Item(OriginalIndex)
      If Not c Is Nothing Then
        Return IndexOf(c)
      End If
      Return -1
    End Function


    Private moCaptionFont As Font

    Private mbShowColumnLines As Boolean
    Public Property ShowColumnLines() As Boolean
      Get
        Return mbShowColumnLines
      End Get
      Set(ByVal Value As Boolean)
        If Not Value.Equals(mbShowColumnLines) Then
          mbShowColumnLines = Value
          ' A repaint is requested only when there are columns to draw lines between and a live
          ' treeview exists.
          If Me.Count > 0 AndAlso Not Me.Treeview Is Nothing Then
            Me.Treeview.doInvalidate()
          End If
        End If
      End Set
    End Property

    Private mbShowColumnHeaders As Boolean
    Private moHeaderFont As Font
    Private mHeaderHgt As Integer
    Private mlastsortidx As Integer

    ''the treeview associated with this column collection
    <NonSerialized()> _
    Private mTreeView As BBTreeView

    ''handy property to return a current reference to our treeview... this will always return a non-disposed, valid treeview instance
    ''or Nothing if no such treeview can be found...
    Private ReadOnly Property Treeview() As BBTreeView
      Get
        ' Callers that need a live control go through this property rather than mTreeView.
        If Not BBControlBase.IsDisposedControl(mTreeView) Then Return mTreeView
        Return Nothing
      End Get
    End Property

    <NonSerialized()> _
    Private mWdt As Integer
    ''the minimum header height that any autosized column will ask for
    <NonSerialized()> _
    Private mMinHeaderHgt As Integer
    <NonSerialized()> _
    Private mCaptionHgt As Integer
    ''a cache of the last sizing bar drawn for a column
    <NonSerialized()> _
    Private mLastSizeBar As Rectangle
    ''the column whose sizing bar is currently being dragged
    <NonSerialized()> _
    Private mSizeCol As BBTreeColumn
    '' our "defer sizing updates" mode is on
    <NonSerialized()> _
    Private mDeferColumnSizing As Boolean

    ''when ShowHeaderBackground is true, then while the mouse is in the header or drag/sizing, the mouse's 
    ''coordinates will be tracked in the following variables
    ''_____________________________________________________________________
    ''which column is "under the cursor" -- to give "hot column" look...
    <NonSerialized()> _
    Private mHotCol As BBTreeColumn
    ''the column whose header is last moused down on -- for sorting...
    <NonSerialized()> _
    Private mMouseDownColumn As BBTreeColumn
    ''the location the mouse was last moused down at - for "sizeable hotspot"
    <NonSerialized()> _
    Private mMouseDownPt As Point

    Private mColumnMenuProv As Dialogs.BBColumnHeaderMenuHandler

    ''When mlastsortidx = -2, we've searched through the collection and 
    ''decided for sure that there is no column marked to be sorted
    Public ReadOnly Property LastSortedColumn() As BBTreeColumn
      Get
        ' -2 is sticky: once a scan finds no sorted column, this getter returns Nothing without
        ' scanning again until mlastsortidx is changed elsewhere.
        If mlastsortidx = -2 Then Return Nothing
        Dim c As BBTreeColumn
        ' The cached index is trusted only if that column still allows sorting and still has a
        ' sort state. Otherwise the full scan below runs.
        If mlastsortidx > -1 AndAlso mlastsortidx < Count Then
          c = Item(mlastsortidx)
          If Not c Is Nothing AndAlso _
          ((c.Style And EBBColumnHeadingStyles.CanSort) <> 0) AndAlso _
          (c.SortState <> EBBColumnSortStates.None) Then
            Return c
          End If
        End If
        ' The scan counts positions in mlastsortidx so the found column's index stays cached. For
        ' example, with column 2 sorted, the counter reaches 2, column 2 is returned, and the next
        ' call takes the fast path. If nothing matches, -2 is stored and the getter returns
        ' Nothing by default.
        mlastsortidx = 0
        For Each c In Me
          If ((c.Style And EBBColumnHeadingStyles.CanSort) <> 0) AndAlso (c.SortState <> EBBColumnSortStates.None) Then
            Return c
          End If
          mlastsortidx += 1
        Next
        mlastsortidx = -2
      End Get
    End Property


    ''' <summary>
    ''' Draws one column: its background below the heading, its vertical grid line, its header face,
    ''' image, sort arrow and text. rColBounds may be passed empty to have ColumnBounds compute it,
    ''' and rBounds receives the header rectangle. When bOverride is True, only the image, arrow and
    ''' text are drawn into the given rectangle, with no background, lines, state face, clipping or
    ''' saved graphics state. DrawHeaders uses this for the drag ghost.
    ''' </summary>
    Private Sub DrawColHeader(ByVal gr As Graphics, ByVal clip As Rectangle, ByVal col As BBTreeColumn, ByVal rColBounds As Rectangle, ByVal oTheme As BBThemeMgr, ByRef rBounds As Rectangle, ByVal bOverride As Boolean)

      Dim bGradientBack As Boolean
      Dim bVisualStyles As Boolean = Nothing
      Dim gbCol As Color = BlendColors(SystemColors.ControlDark, Color.Black, 10)

      ''check to see if visual styles are enabled in the current OS
      ''do we support visual styles?
      bVisualStyles = Not oTheme Is Nothing
      ''if we have not been handed a column bounds rectangle to get around the expensive ColumnBounds function,
      ''then calculate the bounds now
      If rColBounds.IsEmpty Then
        rColBounds = ColumnBounds(col, False)
      End If

      Dim rHdr As Rectangle = rColBounds

      ' rBounds is assigned before the visibility test, so the caller gets the bounds even when
      ' nothing is drawn.
      rBounds = rHdr

      If Not gr.IsVisible(rHdr) Then Exit Sub

      Dim st As GraphicsState
      If Not bOverride Then
        ' The state is saved here because IntersectClip below narrows the clip, and the clip must
        ' be restored before the next column is drawn.
        st = gr.Save
      End If
      ' The column's own back colour is filled from NodeOrigin.Y downward, and only when it
      ' differs from the treeview's back colour.
      If Not col.BackColor.IsEmpty Then
        If Not col.BackColor.Equals(Me.Treeview.BackColor) Then
          If Not bOverride Then
            gr.FillRectangle(BrushCache.GetSolidBrush(col.BackColor), rHdr.Left, mTreeView.NodeOrigin.Y, rHdr.Width, rHdr.Height - mTreeView.NodeOrigin.Y)
          End If
        End If
      End If

      If ShowColumnLines Then
        If Not bOverride Then
          Dim intEndY As Integer
          ' AutoScrollPosition.Y is negative when scrolled, so this finds the bottom of the
          ' content on screen, capped at the client bottom. For example, with content 500 high,
          ' scrolled by 100 and client bottom 300, min(300, 500 - 100 - 1) gives 300.
          intEndY = Math.Min(Treeview.ClientRectangle.Bottom, Me.Treeview.AutoScrollMinSize.Height + Treeview.AutoScrollPosition.Y - 1)
          If intEndY > Me.TotalHeadingHeight() Then
            gr.DrawLine(BrushCache.GetPen(mTreeView.GridColor), rHdr.Right, Me.TotalHeadingHeight(), rHdr.Right, intEndY)
          End If
        End If
      End If

      If ShowColumnHeaders Then
        Dim ri As Rectangle = rHdr
        ri.Y = Me.CaptionHeight
        ri.Height = Me.HeaderHeight
        If Not bOverride Then
          ' Three header looks are drawn: pressed for the column under the mouse-down, hot for the
          ' column under the cursor, and normal for the rest. Each uses the theme manager when one
          ' is supplied and ControlPaint borders otherwise.
          If col Is MouseDownColumn Then
            If Not bVisualStyles Then
              If bGradientBack Then
                gr.FillRectangle(BrushCache.GetSolidBrush(BBFancyColors.Control), ToRectF(ri))
                Dim rGrad As New RectangleF(0, Me.CaptionHeight - 5 + 3, 1, 5)
                Dim bGrad As New Drawing2D.LinearGradientBrush(rGrad, gbCol, Color.Transparent, Drawing2D.LinearGradientMode.Vertical)
                gr.FillRectangle(bGrad, New RectangleF(rHdr.Left, 0, rHdr.Width, 3))
                bGrad.Dispose()
                gr.FillRectangle(SystemBrushes.Control, New RectangleF(rHdr.Left, TotalHeadingHeight() - 3, rHdr.Width, 3))
              Else
                ControlPaint.DrawBorder3D(gr, ri, Border3DStyle.Flat)
              End If
            Else
              With oTheme.Item(gr, ri, BBThemeMgr.EThemePart.HeaderItem, BBThemeMgr.EGenericThemePartStates.Pushed)
                .FillBackground()
                .Dispose()
              End With
            End If
          ElseIf col Is HotColumn Then
            If Not bVisualStyles Then
              If bGradientBack Then
                Dim rGrad As New RectangleF(0, Me.TotalHeadingHeight() - 4, 1, 5)
                Dim bGrad As New Drawing2D.LinearGradientBrush(rGrad, Color.Transparent, SystemColors.HotTrack, Drawing2D.LinearGradientMode.Vertical)
                gr.FillRectangle(bGrad, New RectangleF(rHdr.Left, Me.TotalHeadingHeight() - 3, rHdr.Width, 3))
                bGrad.Dispose()
              Else
                ControlPaint.DrawBorder(gr, ri, _
                        SystemColors.Control, 1, ButtonBorderStyle.Outset, _
                        SystemColors.Control, 1, ButtonBorderStyle.Outset, _
                        SystemColors.Control, 1, ButtonBorderStyle.Outset, _
                        SystemColors.Control, 1, ButtonBorderStyle.Outset)
              End If
            Else
              With oTheme.Item(gr, ri, BBThemeMgr.EThemePart.HeaderItem, BBThemeMgr.EGenericThemePartStates.Hot)
                .FillBackground()
                .Dispose()
              End With
            End If
          Else
            ''draw regular state...
            If bVisualStyles Then
              With oTheme.Item(gr, ri, BBThemeMgr.EThemePart.HeaderItem, BBThemeMgr.EGenericThemePartStates.Normal)
                .FillBackground()
                .Dispose()
              End With
            Else
              If Not bGradientBack Then
                ControlPaint.DrawBorder(gr, ri, _
                        SystemColors.Control, 1, ButtonBorderStyle.Outset, _
                        SystemColors.Control, 1, ButtonBorderStyle.Outset, _
                        SystemColors.Control, 1, ButtonBorderStyle.Outset, _
                        SystemColors.Control, 1, ButtonBorderStyle.Outset)
              End If
            End If
          End If
        End If

        ''Calculate text bounds
        rHdr.Y = Me.CaptionHeight
        rHdr.Height = Me.HeaderHeight

        If Not bVisualStyles Then
          If bGradientBack Then
            gr.DrawLine(SystemPens.ControlDark, rHdr.Right, rHdr.Top + 2, rHdr.Right, rHdr.Top + rHdr.Height - 6)
            gr.DrawLine(SystemPens.ControlLightLight, rHdr.Right + 1, rHdr.Top + 2, rHdr.Right + 1, rHdr.Top + rHdr.Height - 6)
          End If
        End If

        ' The pressed header's content is shifted down one pixel so the text appears pushed in.
        If Not bOverride Then
          If col Is MouseDownColumn Then
            rHdr.Y += 1
          End If
        End If

        If Not bOverride Then
          ' Clipping to the column keeps a long caption, image or arrow from painting into the
          ' next column.
          gr.IntersectClip(rColBounds)
        End If

        Dim img As Image = Nothing
        Dim rText As Rectangle = rHdr
        ' The text box is inset COL_HDR_TXT_INDENT (3 px) on each side, so a 100 px column leaves
        ' 94 px for text before any image or arrow takes space.
        rText.X += COL_HDR_TXT_INDENT
        rText.Width -= COL_HDR_TXT_INDENT * 2

        If (Len(col.ImageKey) > 0) Then
          img = ResourceImages.GetImage(col.ImageKey, False)
          ''draw the image if one exists...
          If Not img Is Nothing Then
            ' The image sits 2 px from the left edge, and the text box then moves right by the
            ' image width plus 1 px.
            gr.DrawImage(img, New Point(rHdr.Left + 2, MidPt(rHdr.Top + 2, rHdr.Height - (img.Height + 4))))
            rText.X = rText.X + img.Width + 1
            rText.Width = rText.Width - (img.Width + 1)
          End If
        End If

        If Not col.SortState = EBBColumnSortStates.None Then
          ' The sort arrow takes a 12 x 12 box whose left edge is 16 px in from the column's right
          ' edge. The combo drop-down arrow is reused and flipped vertically for ascending order,
          ' and 12 px is taken from the text width.
          Dim rdir As Rectangle = New Rectangle(rHdr.Right - 16, MidPt(rHdr.Top, rHdr.Height - 12), 12, 12)
          With rdir
            img = GetComboArrowImage(gr, .Width + 1, .Height, ButtonState.Normal)
            If col.SortState = EBBColumnSortStates.Ascending Then
              img.RotateFlip(RotateFlipType.RotateNoneFlipY)
            End If
            DrawImage(gr, img, Rectangle.FromLTRB(.Left - 1, .Top, .Right, .Bottom), BBItemStates.Normal, False)
            rText.Width -= 12
          End With
        End If

        ''adjust the clipping region to represent the text rectangle
        rText.Height = rText.Height - 3

        ' Text is skipped when the image and arrow leave no positive area. Themed text drawing is
        ' used only for String values; any other value type is drawn through RenderObject.
        If rText.Width > 0 AndAlso rText.Height > 0 Then
          If bVisualStyles AndAlso Not col.Value Is Nothing AndAlso TypeOf col.Value Is String Then
            With oTheme.Item(gr, rText, BBThemeMgr.EThemePart.HeaderItem)
              .Font = Me.HeaderFont
              .DrawText(col.Value, GenericStringFormat(StringFormatFlags.NoWrap, col.HeaderTextAlign))
              .Dispose()
            End With
          Else
            RenderObject(gr, col.Value, HeaderFont, rText, GenericStringFormat(StringFormatFlags.NoWrap, col.HeaderTextAlign), Me, System.Drawing.SystemBrushes.ControlText, Nothing, Nothing)
          End If
        End If

      End If ''showcolumnheaders

      If Not bOverride Then
        gr.Restore(st)
      End If


      ''Put this in to draw the column sizing bars through to the below extents
      If Not bOverride Then
        ' When row grid lines are off and the content ends above the client bottom, a horizontal
        ' line closes the column at the content's end. For example, content 200 high with no
        ' scroll in a 300 px client draws the line at y = 200.
        If ShowColumnLines AndAlso Not Treeview.ShowRowGridLines Then
          If Not Me.Treeview.AutoScrollMinSize.Height + Treeview.AutoScrollPosition.Y >= Treeview.ClientSize.Height Then
            gr.DrawLine(BrushCache.GetPen(mTreeView.GridColor), rHdr.Left, Me.Treeview.AutoScrollMinSize.Height + Treeview.AutoScrollPosition.Y, rHdr.Right, Me.Treeview.AutoScrollMinSize.Height + Treeview.AutoScrollPosition.Y)
          End If
        End If
      End If

    End Sub

    ''' <summary>
    ''' Paints the full heading area: the background over the client width, the caption strip, each
    ''' column that intersects the clip bounds, the unthemed filler to the right of the last column,
    ''' and drag feedback last so it sits on top.
    ''' </summary>
    Friend Sub DrawHeaders(ByVal gr As Graphics, ByVal clip As Rectangle, ByVal oTheme As BBThemeMgr)

      If Me.Treeview Is Nothing Then Return
      ''This is designed to be an offscreen cache method
      Dim bGradientBack As Boolean = Nothing
      Dim gbCol As Color = BlendColors(SystemColors.ControlDark, Color.Black, 10)
      Dim bVisualStyles As Boolean = Nothing

      bVisualStyles = Not oTheme Is Nothing
      If TotalHeadingHeight() > 0 Then
        Dim rHdr As Rectangle = New Rectangle(0, 0, Treeview.ClientSize.Width, Me.TotalHeadingHeight)

        If bVisualStyles Then
          With oTheme.Item(gr, rHdr, BBThemeMgr.EThemePart.HeaderBorder)
            .FillBackground()
            .Dispose()
          End With
        Else
          gr.FillRectangle(SystemBrushes.Control, rHdr)

          If bGradientBack Then

            Dim rGrad As New RectangleF(0, rHdr.Bottom - 4, 1, 5)
            Dim bGrad As New Drawing2D.LinearGradientBrush(rGrad, Color.Transparent, gbCol, Drawing2D.LinearGradientMode.Vertical)
            gr.FillRectangle(bGrad, New RectangleF(0, rHdr.Bottom - 3, Treeview.ClientSize.Width, 3))
            bGrad.Dispose()

          End If

        End If

      End If

      ''Draw the caption
      If Me.CaptionHeight > 0 Then

        ' The caption strip occupies the top CaptionHeight pixels across the whole client width,
        ' above the column header row.
        Dim rCap As Rectangle = New Rectangle(0, 0, Treeview.ClientSize.Width, Me.CaptionHeight)

        If Not bVisualStyles Then

          ControlPaint.DrawBorder(gr, rCap, _
                  SystemColors.Control, 1, ButtonBorderStyle.Outset, _
                  SystemColors.Control, 1, ButtonBorderStyle.Outset, _
                  SystemColors.Control, 1, ButtonBorderStyle.Outset, _
                  SystemColors.Control, 1, ButtonBorderStyle.Outset)

        End If


        If Len(Me.Caption) > 0 Then

          ' The caption text is inset 2 px horizontally and 1 px vertically, centred vertically,
          ' and placed horizontally according to CaptionAlign.
          gr.DrawString(Me.Caption, Me.CaptionFont, SystemBrushes.ControlText, RectangleF.FromLTRB(rCap.Left + 2, rCap.Top + 1, rCap.Right - 2, rCap.Bottom - 1), GenericStringFormat(StringFormatFlags.NoWrap, StringAlignment.Center, Me.CaptionAlign))

        End If

      End If


      ''Draw the columns

      Dim rCol As Rectangle = Nothing
      Dim rBounds As Rectangle = Rectangle.Empty

      Dim vc As New VisibleColumns(Me, Rectangle.Round(gr.ClipBounds))

      ' rBounds stays Rectangle.Empty for every call, so each column computes its own bounds. rCol
      ' only receives the output and is reused below.
      For Each c As BBTreeColumn In vc

        Me.DrawColHeader(gr, clip, c, rBounds, oTheme, rCol, False)

      Next


      If Not bGradientBack AndAlso Not bVisualStyles AndAlso ShowColumnHeaders Then

        ' In the unthemed style, the space right of the last column gets a header-like border with
        ' no right edge, so it blends into the control's edge.
        rCol = Me.Bounds
        If Not rCol.IsEmpty Then

          If rCol.Right < Treeview.ClientRectangle.Right Then

            rBounds = New Rectangle(rCol.Right, Me.CaptionHeight, Treeview.ClientSize.Width - rCol.Right, Me.HeaderHeight)

            If rBounds.Width > 0 Then

              ControlPaint.DrawBorder(gr, rBounds, _
                      SystemColors.Control, 1, ButtonBorderStyle.Outset, _
                      SystemColors.Control, 1, ButtonBorderStyle.Outset, _
                      SystemColors.Control, 0, ButtonBorderStyle.None, _
                      SystemColors.Control, 1, ButtonBorderStyle.Outset)

            End If

          End If

        End If

      End If

      ' Drag feedback appears only while a movable column is held down.
      If Not Me.MouseDownColumn Is Nothing AndAlso (Me.MouseDownColumn.Style And EBBColumnHeadingStyles.CanMove) <> 0 Then

        Dim ptCurrentMouse As Point = Treeview.PointToClient(Control.MousePosition)

        ' A ghost of the header follows the mouse only after it has moved more than 5 px
        ' horizontally from the mouse-down point. It is a half-transparent fill (alpha 127) with
        ' the content drawn through DrawColHeader's override mode.
        If System.Math.Abs(ptCurrentMouse.X - Me.mMouseDownPt.X) > 5 Then

          rCol = Me.ColumnBounds(Me.MouseDownColumn, False)
          rCol.X = rCol.X + (ptCurrentMouse.X - Me.mMouseDownPt.X)
          rCol.Y = Me.CaptionHeight
          rCol.Height = Me.HeaderHeight
          gr.FillRectangle(BrushCache.GetSolidBrush(Color.FromArgb(127, SystemColors.ControlDark)), rCol)
          gr.DrawRectangle(SystemPens.ControlDark, rCol)

          DrawColHeader(gr, clip, MouseDownColumn, rCol, oTheme, rBounds, True)

        End If

        ''throttle the vertical component of ptCurrentMouse so that it always
        ''is "in the column header" which is always at captionheight
        ptCurrentMouse.Y = Me.CaptionHeight
        ' Because Y is forced into the header row, the hit test finds a column from the mouse's X
        ' alone, even when the cursor has left the header vertically.
        Dim cHit As BBTreeColumn = Me.GetHitHeader(ptCurrentMouse)

        If Not cHit Is Nothing AndAlso Not cHit Is Me.MouseDownColumn AndAlso (Me.MouseDownColumn.Style And EBBColumnHeadingStyles.CanMove) <> 0 Then

          rBounds = ColumnBounds(cHit, False)
          rBounds.Y = CaptionHeight
          rBounds.Height = Me.HeaderHeight

          ' A 2 px insertion bar marks where the column would land. It goes on the target's left
          ' edge when the target comes earlier in Sequence and on its right edge otherwise. For
          ' example, dragging sequence 3 over sequence 1 marks the left edge of column 1.
          If cHit.Sequence < Me.MouseDownColumn.Sequence Then

            gr.FillRectangle(SystemBrushes.HotTrack, New Rectangle(rBounds.X, rBounds.Y, 2, rBounds.Height))

          Else

            gr.FillRectangle(SystemBrushes.HotTrack, New Rectangle(rBounds.Right - 2, rBounds.Y, 2, rBounds.Height))

          End If

        End If

      End If

    End Sub

  End Class

End Class


End Namespace
