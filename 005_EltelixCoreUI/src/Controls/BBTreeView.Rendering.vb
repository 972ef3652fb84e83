' Paints the tree view and computes the sizes its layout depends on. HandleRender narrows the clip
' to the visible client area and finds the first node under it. NodesToRender then collects the
' visible rows with their tops and the selected row's focus rectangle. RenderCol draws those rows
' once per visible column, or once for the whole canvas when there are no columns, and
' HandleRender finishes with the full-row focus rectangle. Nodes and RowTops are parallel lists:
' entry i of RowTops is the top of Nodes(i). The sizing helpers measure column content, locate
' node parts through getRects, and total the visible client size while recording the widest node
' in mMaxRight.
#Region "Imports"

Option Explicit On 

Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Windows.Forms

Imports Eltelix.CoreUI.DrawingResources
Imports Eltelix.CoreUI.DrawingResources.DrawHelpers


#End Region

Namespace Controls
#Region "BBTreeView Class"
    Partial Public Class BBTreeView : Inherits BBTranslucentControlBase


        ' Members

#Region "Render Code"
        ''' <summary>
        ''' Widens an integer rectangle to a RectangleF with the same left, top, width and height.
        ''' </summary>
        Private Function fRect(ByVal r As Rectangle) As RectangleF
            Return New RectangleF(r.Left, r.Top, r.Width, r.Height)
        End Function

        '*** DrawCheckBox(). Draws CheckBoxes in the Control. The CheckBox is drawn
        '    depending on the current State and the current mouse state.

        Public Sub DrawCheckbox(ByVal gr As Graphics, ByVal r As Rectangle, ByVal Checked As Boolean, ByVal Enabled As Boolean, ByVal DrawRadioButton As Boolean, ByVal MouseState As OwnerDrawFlyOverState.EMouseState)
            With r
                ' A rectangle with no area or a missing Graphics draws nothing; callers rely on
                ' this when a node has an empty check rectangle.
                If .Width <= 0 Or .Height <= 0 Then Exit Sub
                If gr Is Nothing Then Exit Sub
                ' The state is built as an offset from a base member: checked adds 4, pointer over
                ' adds 1, and pressed adds 1 more when over or 2 when not over. For example, an
                ' enabled, checked box that is hovered and left-pressed gives Normal+6, and one
                ' that is pressed while the pointer is off it also gives Normal+6. The arithmetic
                ' depends on the numeric layout of EThemeButtonStates.
                Dim themeState As BBThemeMgr.EThemeButtonStates = BBThemeMgr.EThemeButtonStates.PushButton_Normal
                If Enabled = False Then
                    themeState = BBThemeMgr.EThemeButtonStates.PushButton_Disabled
                    If Checked = True Then themeState += 4
                Else
                    If Checked = True Then themeState += 4
                    If (MouseState And OwnerDrawFlyOverState.EMouseState.MouseOver) = OwnerDrawFlyOverState.EMouseState.MouseOver Then
                        themeState += 1
                        ' Counts as pressed only when both the MouseDown and the LeftMouse flags
                        ' are set; either flag alone adds nothing.
                        If (MouseState And (OwnerDrawFlyOverState.EMouseState.MouseDown Or OwnerDrawFlyOverState.EMouseState.LeftMouse)) = (OwnerDrawFlyOverState.EMouseState.MouseDown Or OwnerDrawFlyOverState.EMouseState.LeftMouse) Then themeState += 1
                    Else
                        If (MouseState And (OwnerDrawFlyOverState.EMouseState.MouseDown Or OwnerDrawFlyOverState.EMouseState.LeftMouse)) = (OwnerDrawFlyOverState.EMouseState.MouseDown Or OwnerDrawFlyOverState.EMouseState.LeftMouse) Then themeState += 2
                    End If
                End If
                ' Uses the themed renderer when mobuttonTheme exists: it fills the part and is
                ' disposed at once. Otherwise ControlPaint draws with the theme state converted to
                ' a ButtonState.
                If DrawRadioButton Then
                    If mobuttonTheme IsNot Nothing Then
                        With mobuttonTheme(gr, r, BBThemeMgr.EThemePart.ButtonRadioButton, CType(themeState, BBThemeMgr.EGenericThemePartStates))
                            .FillBackground()
                            .Dispose()
                        End With
                    Else
                        ControlPaint.DrawRadioButton(gr, r, BBThemeMgr.EThemeButtonStateToButtonState(themeState))
                    End If
                Else
                    If mobuttonTheme IsNot Nothing Then
                        With mobuttonTheme(gr, r, BBThemeMgr.EThemePart.ButtonCheckBox, CType(themeState, BBThemeMgr.EGenericThemePartStates))
                            .FillBackground()
                            .Dispose()
                        End With
                    Else
                        ' The non-themed check box adds ButtonState.Flat; the non-themed radio
                        ' button does not.
                        ControlPaint.DrawCheckBox(gr, r, BBThemeMgr.EThemeButtonStateToButtonState(themeState) Or ButtonState.Flat)
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Draws one column for rows already chosen by NodesToRender, using i to read the matching
        ''' entry of RowTops. Only the primary column draws tree lines, glyphs, check boxes and
        ''' icons, and only there is the text moved right past rAnchor. The Graphics state is saved
        ''' before the column's translation and clip and restored at the end, so nothing carries
        ''' over to the next column.
        ''' </summary>
        Private Sub RenderCol(ByVal gr As Graphics, ByVal Nodes As ArrayList, ByVal RowTops As ArrayList, ByVal rColumnBounds As Rectangle, ByVal bIsPrimaryCol As Boolean, ByVal ColumnIndex As Integer)

            If (rColumnBounds.Width <= 0) OrElse (rColumnBounds.Height <= 0) Then
                Exit Sub
            End If

            ' Returns before gr.Save when the column lies wholly outside the clip, so there is no
            ' saved state to restore.
            If Not gr.IsVisible(rColumnBounds) Then
                Return
            End If

            ' State Vars. Stores info about current state and whether or not
            ' certain re=paint information has been done.
            Dim i As Integer
            Dim root As BBTreeNode
            Dim rLinkTextLayout As Rectangle, rExpand As Rectangle, rCheck As Rectangle, rIcon As Rectangle
            Dim rAnchor As Rectangle, rTextLayout As Rectangle
            ' The pointer position is read once per column and used for the check box hover tests
            ' on every row.
            Dim ptMousePos As Point = Me.PointToClient(Control.MousePosition)
            Dim mouseState As OwnerDrawFlyOverState.EMouseState = OwnerDrawFlyOverState.EMouseState.None, fWindowHasFocus As Boolean, bEnabled As Boolean, colorBackground As Color, bColumnMode As Boolean

            ' Init State vars
            fWindowHasFocus = ContainsFocus
            bEnabled = Enabled
            colorBackground = BackColor
            ' Column mode means at least one column exists. Without columns colorDefaultFont stays
            ' empty here and is filled by the fallback below.
            bColumnMode = Columns.Count > 0

            ' Set Translation Matrix and Clip Region
            Dim state As GraphicsState = gr.Save()

            ' Setup Initial String Format Flags/Alignment/Trimming info
            Dim sf As StringFormat
            Dim fNodeSelected As Boolean
            Dim colorDefaultFont As Color

            If bColumnMode Then
                Dim col As BBTreeColumn = Columns(ColumnIndex)

                sf = DrawHelpers.GenericStringFormat(StringFormatFlags.NoWrap, col.TextAlignment)

                ' Near-aligned text is trimmed with an ellipsis at any character; centred or
                ' far-aligned text is trimmed at word boundaries.
                If (sf.Alignment = StringAlignment.Near) Then
                    sf.Trimming = StringTrimming.EllipsisCharacter
                Else
                    sf.Trimming = StringTrimming.EllipsisWord
                End If

                If bEnabled Then
                    colorDefaultFont = col.ForeColor
                Else
                    colorDefaultFont = SystemColors.GrayText
                End If


                col = Nothing

                ' Adds the column bounds to the existing clip, so long cell text cannot paint into
                ' the neighbouring columns.
                gr.IntersectClip(rColumnBounds)
            Else
                sf = DrawHelpers.GenericStringFormat(StringFormatFlags.NoWrap, StringAlignment.Center)
            End If

            ' Ampersands in node text are drawn as literal characters, not as hotkey prefixes.
            sf.HotkeyPrefix = Drawing.Text.HotkeyPrefix.None

            ' Records which single button is held while the pointer is inside BGBrushRectangle.
            ' The tests use equality, so a chord of two buttons sets no flag, and nothing is set
            ' when the control is disabled or mbIgnoreMouseEvents is set.
            If bEnabled AndAlso Not mbIgnoreMouseEvents Then
                With BGBrushRectangle
                    If .Contains(ptMousePos) Then
                        If Control.MouseButtons = MouseButtons.Left Then
                            mouseState = mouseState Or OwnerDrawFlyOverState.EMouseState.LeftMouse
                        ElseIf Control.MouseButtons = MouseButtons.Middle Then
                            mouseState = mouseState Or OwnerDrawFlyOverState.EMouseState.MiddleMouse
                        ElseIf Control.MouseButtons = MouseButtons.Right Then
                            mouseState = mouseState Or OwnerDrawFlyOverState.EMouseState.RightMouse
                        End If
                    End If
                End With
            End If

            ' Setup initial Icon, Checkbox, and Expansion associated with Root node of tree
            If bIsPrimaryCol Then root = SelectedNode

            ' After this translation all X values are local to the column with its left edge at 0.
            ' Y is untouched, so the values in RowTops stay in client coordinates.
            gr.TranslateTransform(rColumnBounds.X, 0)
            rColumnBounds.X = 0

            ' Default font is...
            If colorDefaultFont.IsEmpty Then
                If bEnabled Then
                    colorDefaultFont = ForeColor
                Else
                    colorDefaultFont = SystemColors.GrayText
                End If
            End If


            ' Cycle through all the Nodes we are going to be displaying.
            Dim oCurrent As BBTreeNode
            ' i advances for every node, including rows that are not visible, so it stays aligned
            ' with RowTops.
            For Each oCurrent In Nodes

                ' Update State.
                fNodeSelected = (bEnabled AndAlso oCurrent.Selected)

                Dim rRow As New Rectangle(0, RowTops(i), rColumnBounds.Width, oCurrent.MinSize.Height)
                i += 1

                ' Only bother to go on with drawing operation if current row is 
                ' actually within the confines of the rendering area.
                If gr.IsVisible(rRow) Then

                    ' getRects fills the expand, check, icon and anchor rectangles for this row,
                    ' with rAnchor marking where the text begins. In non-primary columns these
                    ' variables keep their default empty values.
                    If bIsPrimaryCol Then
                        ' Determine areas of Icon, Checkbox, and Expansion in primary column
                        getRects(oCurrent, oCurrent.Level, rRow.Top, rRow.Height, rExpand, rCheck, rIcon, rAnchor, 0, True)
                    End If

                    ' Read Background color of node.
                    Dim colorNodeBackground As Color = oCurrent.BackColor

                    ' Fill the node with the background color.
                    If Not colorBackground.Equals(colorNodeBackground) Then
                        ' A row whose colour equals the control's BackColor is not filled here;
                        ' only rows with their own colour are painted.
                        gr.FillRectangle(BrushCache.GetSolidBrush(colorNodeBackground), rRow)
                    End If


                    ' Carries enabled, selected-while-focused, checked, and whether this node is
                    ' the one under the pointer (mOverNode) to RenderObject.
                    Dim drawState As New OwnerDrawFlyOverState(bEnabled, (fNodeSelected AndAlso fWindowHasFocus), oCurrent.Checked, oCurrent Is mOverNode)

                    '' Handle Row Selection
                    If fNodeSelected Then

                        ' The highlight area depends on the mode. With FullRowSelect it is the
                        ' whole row, one pixel shorter when grid lines are shown so the line stays
                        ' visible. Otherwise, in the primary column, it is the text anchor grown
                        ' by 1 pixel horizontally and 2 vertically, then clipped to the row. In
                        ' other columns it is empty, and its zero width fails the test below.
                        rLinkTextLayout = rRow

                        If FullRowSelect Then
                            If ShowRowGridLines Then rLinkTextLayout.Height = rLinkTextLayout.Height - 1
                        ElseIf bIsPrimaryCol Then
                            rLinkTextLayout = rAnchor
                            rLinkTextLayout.Inflate(1, 2)
                            rLinkTextLayout.Intersect(rRow)
                        Else
                            rLinkTextLayout = Nothing
                        End If

                        If SelectionMode <> ESelectionMode.None AndAlso rLinkTextLayout.Width > 0 Then
                            If HideSelection AndAlso Not fWindowHasFocus Then
                                gr.FillRectangle(SystemBrushes.Control, rLinkTextLayout)
                            Else
                                ' Over a background image, an opaque selection colour is drawn at
                                ' alpha 180 so the image shows through.
                                If BackgroundImage IsNot Nothing AndAlso SelectionColor.A >= 255 Then
                                    gr.FillRectangle(BrushCache.GetSolidBrush(Color.FromArgb(180, SelectionColor)), rLinkTextLayout)
                                Else
                                    gr.FillRectangle(BrushCache.GetSolidBrush(SelectionColor), rLinkTextLayout)
                                End If
                            End If
                        End If

                    End If


                    ' The grid line sits on the last pixel row of each row.
                    If ShowRowGridLines Then gr.DrawLine(BrushCache.GetPen(GridColor), rRow.Left, rRow.Bottom - 1, rRow.Right, rRow.Bottom - 1)

                    ' Handle Treeline Drawing, Icon/Expansion/Checkbox drawing, and text drawing only
                    ' for Primary Column.
                    If bIsPrimaryCol Then

                        ' Start Tree Line
                        If ShowLines Then

                            ' Tree lines start at the centre of the expand glyph and move one
                            ' TreeIndent to the left for each ancestor level.
                            Dim oMove As BBTreeNode = oCurrent
                            Dim ptMove As Point = New Point(MidPt(rExpand.Left, rExpand.Width), MidPt(rExpand.Top, rExpand.Height))

                            ' For an expanded node with children, this draws the start of the
                            ' children's connector one indent to the right, down to the row
                            ' bottom. When that connector falls at or past the text anchor, it
                            ' starts below the text box rather than at the glyph centre, so it
                            ' does not cross the text.
                            If oCurrent.ExpandState = BBTreeNode.BBTreeNodeExpandState.expanded AndAlso oCurrent.FirstNode IsNot Nothing Then
                                If ptMove.X + TreeIndent >= rAnchor.X Then
                                    gr.DrawLine(mTreelinePen, ptMove.X + TreeIndent, MidPt(rRow.Top, (rRow.Height - oCurrent.TextSize.Height)) + oCurrent.TextSize.Height, ptMove.X + TreeIndent, rRow.Bottom)
                                Else
                                    gr.DrawLine(mTreelinePen, ptMove.X + TreeIndent, ptMove.Y, ptMove.X + TreeIndent, rRow.Bottom)
                                End If
                            End If

                            ' Top-level nodes get no horizontal connector. For other nodes it runs
                            ' from the glyph centre to the icon, else to the check box when
                            ' MinTextIndent is 0, else to the text anchor.
                            If Not (oCurrent.Parent Is Nothing OrElse oCurrent.Parent.IsRoot = True) Then

                                Dim EndLine As Integer
                                If Not rIcon.IsEmpty Then
                                    EndLine = rIcon.Left
                                ElseIf Not rCheck.IsEmpty AndAlso (MinTextIndent = 0) Then
                                    EndLine = rCheck.Left
                                Else
                                    EndLine = rAnchor.Left
                                End If

                                gr.DrawLine(mTreelinePen, ptMove.X, ptMove.Y, EndLine, ptMove.Y)

                            End If

                            ' At each level a full-height line is drawn when that ancestor (or the
                            ' node itself) has a following sibling. A last-sibling node gets a
                            ' half line from the row top to its centre, forming an elbow. For
                            ' example, at depth 3, a last child whose parent has a next sibling
                            ' gets a half line at its own X and a full line one indent to the
                            ' left. The walk stops at top-level nodes or when X goes negative.
                            While (oMove IsNot Nothing) AndAlso (ptMove.X >= 0) AndAlso (oMove.Parent IsNot Nothing) AndAlso (Not oMove.Parent.IsRoot)
                                If Not (oMove.NextNode Is Nothing) Then
                                    gr.DrawLine(mTreelinePen, ptMove.X, rRow.Top, ptMove.X, rRow.Bottom)
                                ElseIf oMove Is oCurrent Then
                                    gr.DrawLine(mTreelinePen, ptMove.X, rRow.Top, ptMove.X, ptMove.Y)
                                End If
                                oMove = oMove.Parent
                                ptMove.X -= TreeIndent
                            End While

                        End If

                        If HasExpandRect(oCurrent) Then
                            If motreeTheme IsNot Nothing Then
                                ' The node's expand state is cast directly to a theme part state,
                                ' so the two enums must share numbering.
                                With motreeTheme(gr, rExpand, BBThemeMgr.EThemePart.TreeViewGlyph, CType(oCurrent.ExpandState, BBThemeMgr.EGenericThemePartStates))
                                    .FillBackground()
                                    .Dispose()
                                End With
                            Else
                                If getExpandImage() IsNot Nothing Then
                                    ' Without a theme, the expand bitmap is drawn at the glyph's
                                    ' corner. For any state other than expanded, a short vertical
                                    ' stroke is added through its centre.
                                    gr.DrawImage(getExpandImage(), rExpand.Left, rExpand.Top)
                                    If (oCurrent.ExpandState <> BBTreeView.BBTreeNode.BBTreeNodeExpandState.expanded) Then
                                        gr.DrawLine(SystemPens.ControlDarkDark, MidPt(rExpand.Left, rExpand.Width), MidPt(rExpand.Top, rExpand.Height) - 2, MidPt(rExpand.Left, rExpand.Width), MidPt(rExpand.Top, rExpand.Height) + 2)
                                    End If
                                End If
                            End If
                        End If

                        ' The hover look appears only while no node is pressed and no button is
                        ' held. The pressed look appears when this node received the left press
                        ' and the pointer is still on the box. Off the box, a pressed node passes
                        ' mouseState without MouseOver or MouseDown, so DrawCheckbox adds no hover
                        ' or press offset.
                        If rCheck.Contains(ptMousePos) Then
                            If (MouseDownNode Is Nothing) AndAlso (Control.MouseButtons = 0) Then
                                DrawCheckbox(gr, rCheck, oCurrent.Checked, bEnabled, (oCurrent.CheckBoxStyle = BBTreeView.BBTreeNode.BBTreeNodeCheckStyle.OptionButton), mouseState Or OwnerDrawFlyOverState.EMouseState.MouseOver)
                            ElseIf (oCurrent Is MouseDownNode) AndAlso (CBool(mouseState And OwnerDrawFlyOverState.EMouseState.LeftMouse)) Then
                                DrawCheckbox(gr, rCheck, oCurrent.Checked, bEnabled, (oCurrent.CheckBoxStyle = BBTreeView.BBTreeNode.BBTreeNodeCheckStyle.OptionButton), mouseState Or OwnerDrawFlyOverState.EMouseState.MouseDown)
                            Else
                                DrawCheckbox(gr, rCheck, oCurrent.Checked, bEnabled, (oCurrent.CheckBoxStyle = BBTreeView.BBTreeNode.BBTreeNodeCheckStyle.OptionButton), OwnerDrawFlyOverState.EMouseState.None)
                            End If
                        ElseIf (oCurrent Is MouseDownNode) AndAlso (CBool(mouseState And OwnerDrawFlyOverState.EMouseState.LeftMouse)) Then
                            DrawCheckbox(gr, rCheck, oCurrent.Checked, bEnabled, (oCurrent.CheckBoxStyle = BBTreeView.BBTreeNode.BBTreeNodeCheckStyle.OptionButton), mouseState)
                        Else
                            DrawCheckbox(gr, rCheck, oCurrent.Checked, bEnabled, (oCurrent.CheckBoxStyle = BBTreeView.BBTreeNode.BBTreeNodeCheckStyle.OptionButton), OwnerDrawFlyOverState.EMouseState.None)
                        End If

                        ' The icon is drawn at its own size from rIcon's top-left corner, without
                        ' scaling.
                        Dim Img As Image = oCurrent.getImage
                        If Not Img Is Nothing Then
                            gr.DrawImage(Img, rIcon.X, rIcon.Y)
                        End If
                        ' Narrows the row to start at the text anchor, so primary-column text
                        ' begins after the glyph, check box and icon.
                        rRow.Width -= rAnchor.X - rRow.X
                        rRow.X = rAnchor.X
                    End If


                    ''''''''''''''''''''''''''''''''''''''

                    With oCurrent

                        Dim f As Font = .Font

                        If Not (f Is Nothing) Then '''''''''''''''''''''''''''''''''''''''''''''' start draw text & icon

                            ' A node with no font, or no value for this column, draws no text for
                            ' the cell.
                            Dim objRender As Object = .Value(ColumnIndex)

                            If Not objRender Is Nothing Then

                                rTextLayout = rRow
                                ' The primary column in column mode gives up 3 pixels on the
                                ' right; every other column is inset 3 pixels on both sides.
                                If bIsPrimaryCol Then
                                    'Include 1 pixel for the rectangle around the focus rectangle
                                    If bColumnMode Then rTextLayout.Width = rTextLayout.Width - 3
                                Else
                                    rTextLayout.Inflate(-3, 0)
                                End If

                                Dim sColor As Color = Color.Empty
                                ' The selection text colour applies only to selected rows with
                                ' selection enabled, and only in the primary column or with
                                ' FullRowSelect. Every other cell falls back to the column or
                                ' control foreground colour.
                                If fNodeSelected AndAlso SelectionMode <> ESelectionMode.None Then
                                    If bIsPrimaryCol OrElse FullRowSelect Then
                                        If Not fWindowHasFocus AndAlso HideSelection Then
                                            sColor = SystemColors.ControlText
                                        Else
                                            sColor = SelectionForeColor
                                        End If
                                    End If
                                End If


                                If sColor.IsEmpty Then
                                    sColor = colorDefaultFont
                                End If

                                ' RenderObject receives the cell value, its layout box, font,
                                ' format, brush, the node's indexed entry for this column and the
                                ' draw state, and performs the actual drawing.
                                RenderObject(objRender, Me, New OwnerDrawTextParams(gr, rTextLayout, f, sf, BrushCache.GetSolidBrush(sColor), _
                                    .Format(ColumnIndex), oCurrent(ColumnIndex), drawState))

                            End If
                        End If '''''''''''''''''''''''''''''''''''''''''''''' end draw text & icon

                    End With

                    ' Draws the per-node focus rectangle only for the selected node in the primary
                    ' column, since root is set only there. With FullRowSelect the focus rectangle
                    ' is drawn once by HandleRender instead.
                    If SelectionMode <> ESelectionMode.None AndAlso rLinkTextLayout.Width > 0 Then
                        If fWindowHasFocus AndAlso oCurrent Is root AndAlso Not FullRowSelect Then
                            ControlPaint.DrawFocusRectangle(gr, rLinkTextLayout, SelectionForeColor, SelectionColor)
                        End If
                    End If

                End If

            Next

            ' Undoes the column translation and clip.
            gr.Restore(state)

        End Sub

        ''' <summary>
        ''' Entry point for painting. The clip is limited to the visible clip bounds and to the area
        ''' from Offset to the client's bottom-right corner, and an empty result draws nothing.
        ''' </summary>
        Private Sub HandleRender(ByVal gr As Graphics, ByVal cliprect As Rectangle, ByVal rClientRect As Rectangle, ByVal Offset As Point, ByVal Origin As Point)

            If cliprect.IsEmpty OrElse (gr Is Nothing) Then
                Exit Sub
            End If

            Dim rOffsetClient As Rectangle = Rectangle.FromLTRB(Offset.X, Offset.Y, rClientRect.Right, rClientRect.Bottom)

            cliprect.Intersect(Rectangle.Round(gr.VisibleClipBounds))
            cliprect.Intersect(rOffsetClient)

            If cliprect.Width <= 0 OrElse cliprect.Height <= 0 Then
                Exit Sub
            End If

            ' Get first Node
            Dim root As BBTreeNode

            ' Excludes the band above Origin.Y from the clip, so nothing draws into the part of
            ' the canvas scrolled out of view.
            If Origin.Y > 0 Then
                ' If we are only rendering a portion of the treeview.. (ie a AutoScroll "Hidden Canvas" which occurs when the tree is larger
                ' then the viewing area)... We MUST take this step to exclude the clip region of the invisible region of the input graphics
                ' layer.. otherwise there will be spurious draw attemps at weird places using the entire graphics layer as a base offset
                ' to determine where to place text... resulting in mega weird text drawing effects all over the place
                gr.ExcludeClip(New Rectangle(0, 0, rClientRect.Width, Origin.Y))
            End If


            ' Get first node.. if none.. than there is nothing to draw at all!
            root = GetNodeAt(cliprect.Location)

            ' With no node under the clip there are no rows to paint. A focused control still
            ' shows a focus rectangle at most 18 pixels tall at Origin.
            If root Is Nothing Then
                If SelectionMode <> ESelectionMode.None Then
                    If ContainsFocus Then ControlPaint.DrawFocusRectangle(gr, New Rectangle(Origin.X, Origin.Y, rClientRect.Width, Math.Min(18, rClientRect.Height)))
                End If
                Exit Sub
            End If

            ' Get a list of nodes to render
            Dim RowTops As ArrayList
            Dim rFocusRect As Rectangle
            ' Returns the rows to paint and fills RowTops and rFocusRect through their ByRef
            ' parameters.
            Dim Nodes As ArrayList = NodesToRender(gr, root, RowTops, rFocusRect, cliprect)
            If Nodes Is Nothing OrElse Nodes.Count <= 0 Then
                Exit Sub
            End If

            If Columns.Count > 0 Then
                ' Calls RenderCol once for each column that intersects the clip; only column index
                ' 0 is treated as the primary column.
                For Each Column As BBTreeColumn In New BBTreeColumnCollection.VisibleColumns(Columns, cliprect)
                    RenderCol(gr, Nodes, RowTops, Columns.ColumnBounds(Column, False), (Column.Index = 0), Column.Index)
                Next
            Else
                ' Without columns, one primary column covers the scrolled canvas from
                ' AutoScrollPosition, at least as large as the client rectangle.
                RenderCol(gr, Nodes, RowTops, New Rectangle(AutoScrollPosition, New Size(Math.Max(AutoScrollMinSize.Width, rClientRect.Width), Math.Max(AutoScrollMinSize.Height, rClientRect.Height))), True, 0)
            End If

            ' The full-row focus rectangle is drawn after all columns so that it spans them and is
            ' not painted over by later columns.
            If SelectionMode <> ESelectionMode.None AndAlso FullRowSelect AndAlso ContainsFocus AndAlso rFocusRect.Width > 0 Then
                ControlPaint.DrawFocusRectangle(gr, rFocusRect, SelectionForeColor, SelectionColor)
            End If

        End Sub

        ' ********************************************************************************
        ' NodesToRender(). Gets the visible Nodes whose rows intersect the clip rectangle
        ' ********************************************************************************
        Private Function NodesToRender(ByVal gr As Graphics, ByVal oCurrent As BBTreeNode, ByRef RowTops As ArrayList, ByRef rFocusRect As Rectangle, ByVal rClip As Rectangle) As ArrayList

            ' Walks NextVisibleNode from the start node, adding each row's height to the next
            ' row's Y. A row is kept when it meets both rClip and the Graphics clip region.
            ' rClip's top moves down to each row's bottom, which ends the walk. For example, with
            ' a clip from 0 to 50 and 20-pixel rows starting at 0, the rows at 0, 20 and 40 are
            ' kept; the next row would start at 60, past 50, so the walk stops.
            Dim Nodes As New ArrayList(100)

            ' Get the node on which the Selection Rectangle will be displayed.
            Dim Selected As BBTreeNode = SelectedNode
            Dim ColumnMode As Boolean = Columns.Count > 0
            RowTops = New ArrayList(100)

            ' Cycle through children if they exist
            Dim rRow As New Rectangle
            rRow.X = AutoScrollPosition.X
            rRow.Y = oCurrent.AbsoluteTop + NodeOffset.Y
            rRow.Height = oCurrent.MinSize.Height
            rRow.Width = Math.Max(ClientSize.Width, AutoScrollMinSize.Width)
            rFocusRect = Nothing
            ' The clip region read here is disposed after the loop.
            Dim rgnClip As Region = gr.Clip

            While (Not oCurrent Is Nothing) AndAlso (rClip.Height > 0)
                If rClip.IntersectsWith(rRow) AndAlso rgnClip.IsVisible(rRow) Then
                    ' If the node is selected into the special FocusRect Rectangle.
                    If oCurrent Is Selected Then
                        rFocusRect = rRow
                        ' In column mode the focus rectangle spans the full scrollable width
                        ' rather than the client width.
                        If ColumnMode Then rFocusRect.Width = AutoScrollMinSize.Width
                    End If
                    Nodes.Add(oCurrent)
                    RowTops.Add(rRow.Y)
                End If
                oCurrent = oCurrent.NextVisibleNode
                If oCurrent Is Nothing Then Exit While

                rClip = Rectangle.FromLTRB(rClip.X, rRow.Bottom, rClip.Right, rClip.Bottom)
                rRow.Y += rRow.Height
                rRow.Height = oCurrent.MinSize.Height
                If rRow.Y > rClip.Bottom Then Exit While

            End While
            rgnClip.Dispose()

            Return Nodes

        End Function

#End Region

        Public Sub AutoSizeColumn(ByVal Column As Integer)

            ' A value of -1 resizes every column inside BeginUpdate/EndUpdate so that redraws are
            ' batched; any other value resizes just that index. Both paths add 6 pixels to the
            ' measured width.
            If Column = -1 Then
                Me.BeginUpdate()
                For Each ColumnObject As BBTreeColumn In Columns
                    ColumnObject.Width = AutoSizeColumnWidth(ColumnObject, ClientRectangle) + 6
                Next
                Me.EndUpdate()
            Else
                With Columns(Column)
                    .Width = AutoSizeColumnWidth(.Self, ClientRectangle) + 6
                End With
            End If

        End Sub


        ''' <summary>
        ''' Returns 0 (the function's default) when r is empty or the control has no font. A missing
        ''' column gives mRoot.ClientCX + 6. Column 0 uses the larger of the header width and
        ''' ClientCX, plus 6. Other columns return 4 + widest + 6. For example, a header measuring
        ''' 50 gives 56; if the widest cell is 80, the result is 90, and AutoSizeColumn sets the
        ''' width to 96.
        ''' </summary>
        Friend Function AutoSizeColumnWidth(ByVal Column As BBTreeColumn, ByVal r As Rectangle) As Integer

            If r.IsEmpty = False Then
                If Font Is Nothing Then Exit Function
                If (Column Is Nothing) Then
                    Return mRoot.ClientCX + 6
                End If

                Dim NodeIndent As Integer = NodeOffset.X
                Dim sf As StringFormat = Nothing

                Dim root As BBTreeNode
                Dim oCurrent As BBTreeNode
                Dim maxWidth As Integer = 0

                ' Cycle through all the Nodes we are going to be displaying.
                r.Intersect(Rectangle.FromLTRB(NodeIndent, NodeOffset.Y, ClientRectangle.Right, ClientRectangle.Bottom))
                oCurrent = GetNodeAt(r.Location)

                ' Cells are measured with the control's font, not with each node's own font.
                Dim fFont As Font = Font()

                Try
                    Using gr As Graphics = CreateGraphics()

                        Dim tsz As SizeF
                        Dim i As Integer = 0

                        If Not Column.Value Is Nothing Then
                            tsz = DrawHelpers.MeasureObject(gr, Column.Value, Columns.HeaderFont, New SizeF(10000, Columns.HeaderHeight), Nothing, Me, Nothing, Nothing)
                            ' Only the header width gets 6 pixels of padding before it is compared
                            ' with the cell widths.
                            i = CInt(tsz.Width + 6)
                            If i > maxWidth Then maxWidth = i
                        End If

                        If Column.Index = 0 Then
                            If mRoot.ClientCX > maxWidth Then Return (mRoot.ClientCX + 6)
                            Return (maxWidth + 6)
                        End If

                        With Column
                            sf = GenericStringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.NoClip, .TextAlignment)
                            If sf.Alignment = StringAlignment.Near Then
                                sf.Trimming = StringTrimming.EllipsisCharacter
                            Else
                                sf.Trimming = StringTrimming.EllipsisWord
                            End If
                        End With

                        While Not oCurrent Is Nothing

                            root = oCurrent
                            tsz = DrawHelpers.MeasureObject(gr, root.Value(Column.Index), fFont, New SizeF(10000, root.MinSize.Height), sf, Me, root.Format(Column.Index), root(Column.Index))

                            i = CInt(tsz.Width)

                            If i > maxWidth Then maxWidth = i
                            ' Each measured row uses up part of r's height; measuring stops once
                            ' the visible height is used up.
                            r.Height -= root.MinSize.Height
                            If r.Height <= 0 Then Exit While

                            oCurrent = root.NextVisibleNode
                        End While

                    End Using

                Catch ex As Exception

                End Try

                Return 4 + maxWidth + 6

            End If
        End Function

        Private Function HasExpandRect(ByVal o As BBTreeNode) As Boolean
            ' Return Nothing converts to False for a Boolean result.
            If o Is Nothing Then Return Nothing
            ' No glyph is shown when plus/minus is off, when a node has no children and its state
            ' is not undefined, or for a top-level node when root lines are off.
            If (ShowPlusMinus = False) OrElse ((o.FirstNode Is Nothing AndAlso o.ExpandState <> BBTreeView.BBTreeNode.BBTreeNodeExpandState.undefined) OrElse ((ShowRootLines = False) AndAlso (o.Level <= 0))) Then Return False
            Return True
        End Function

        Private Function HasCheckRect(ByVal o As BBTreeNode) As Boolean
            If o Is Nothing Then Return Nothing
            Return (o.CheckBoxStyle <> BBTreeView.BBTreeNode.BBTreeNodeCheckStyle.None)
        End Function

        ''' <summary>
        ''' The function's result variable is passed ByRef to getRects as the output. With no glyph
        ''' it stays an empty Rectangle. The rectangle is in client coordinates (it uses NodeOffset
        ''' and AbsoluteTop), unlike the column-local rectangles in RenderCol.
        ''' </summary>
        Private Function getExpandRect(ByVal o As BBTreeNode) As Rectangle
            If HasExpandRect(o) Then
                getRects(o, o.Level, o.AbsoluteTop() + NodeOffset.Y, o.MinSize.Height, getExpandRect, Nothing, Nothing, Nothing, NodeOffset.X, False)
            End If
        End Function


        ''' <summary>
        ''' Same pattern as getExpandRect, returning the check box rectangle, or an empty one for
        ''' nodes whose check style is None.
        ''' </summary>
        Private Function getCheckRect(ByVal o As BBTreeNode) As Rectangle
            If HasCheckRect(o) Then
                getRects(o, o.Level, o.AbsoluteTop() + NodeOffset.Y, o.MinSize.Height, Nothing, getCheckRect, Nothing, Nothing, NodeOffset.X, False)
            End If
        End Function


        Public Function GetNodeRect(ByVal oNode As BBTreeView.BBTreeNode) As Rectangle

            ' The row spans the wider of the client and scroll widths; a Nothing node yields an
            ' empty Rectangle.
            If Not oNode Is Nothing Then Return New Rectangle(NodeOffset.X, oNode.AbsoluteTop() + NodeOffset.Y, Math.Max(ClientSize.Width, AutoScrollMinSize.Width), oNode.MinSize.Height)

        End Function

        '*** getClientSize(). Calculates the total client size needed to display all
        '    currently visible nodes, and remembers the node that reaches furthest right.

        Private Function getClientSize() As Size


            Dim i As Integer
            Dim root As BBTreeNode

            ' Starts from the first child of mRoot and walks every visible node, so a tree with no
            ' visible nodes gives Size(0, 0) and mMaxRight stays Nothing.
            root = mRoot.FirstNode
            mMaxRight = Nothing

            Dim rRow As Rectangle
            Dim rect As New Size(0, 0)
            While root IsNot Nothing
                'reset all rectangles and points
                Dim ms As Size = root.MinSize
                ' Only the anchor rectangle is requested; its right edge is where the node's text
                ' area ends.
                getRects(root, root.Level, 0, ms.Height, Nothing, Nothing, Nothing, rRow, 0, False)
                i = rRow.Right

                ' The width is the largest anchor right edge and the height is the sum of row
                ' heights. For example, right edges of 120, 180 and 150 with 18-pixel rows give
                ' Size(180, 54), and mMaxRight is the second node; on a tie the first node is
                ' kept.
                If rRow.Right > rect.Width Then
                    rect.Width = rRow.Right
                    mMaxRight = root
                End If
                rect.Height += ms.Height
                root = root.NextVisibleNode
            End While

            Return rect

        End Function

    End Class
#End Region

End Namespace
