' An owner-drawn WinForms menu item that mirrors an ImplementedCommand's text, enabled, visible
' and checked state, and rebuilds its submenu from the command's grouped child commands each time
' the submenu is about to open. Assigning BBCommand hooks the command's StateChanged and OnDetach
' events, and those events drive UpdateState or removal from the parent. Painting is split into
' two passes that share state. OnMeasureItem computes and caches the size, shortcut text and
' image, and OnDrawItem then paints with those cached values, using a flat bar style for top-level
' items and a check-column layout for popup items. A BBMenuHandler reached through the root main
' or context menu supplies the toolbar theme and tracks the last selected and last opened items.
Namespace BBComHandlers
Public Class BBComMenuItem
    Inherits System.Windows.Forms.MenuItem

#Region "Constants"

    ''' <summary>
    ''' System parameter code passed to SystemBooleanParameter by HideAccelerators to read whether
    ''' keyboard cues are shown.
    ''' </summary>
    Private Const SPI_GETKEYBOARDCUES As Int32 = 4106

    ''' <summary>
    ''' Boolean form of SystemParametersInfo; it returns nonzero on success, and HideAccelerators
    ''' treats zero as failure.
    ''' </summary>
    Public Declare Function SystemBooleanParameter Lib "user32" Alias _
        "SystemParametersInfoA" (ByVal uAction As Int32, _
                               ByVal uParam As Int32, _
                               ByRef bParam As Boolean, _
                               ByVal fuWinIni As Int32) As Int32


    ''' <summary>
    ''' Background colour for unselected top-level items, taken from the system menu-bar colour.
    ''' </summary>
    Public Shared Function TopItemBackColor() As System.Drawing.Color
        Return DrawingResources.DrawHelpers.GetSysColor(DrawingResources.DrawHelpers.GetSysColorConstants.COLOR_MENUBAR)
    End Function


#End Region

#Region "Where command is contained in Menu"

    Private mFont As Font
    Private mForeColor As Drawing.Color
    Private mCmd As Eltelix.Core.BBCommands.ImplementedCommand
    ''' <summary>
    ''' When True, UpdateState forces the item disabled even if the command is enabled; it is set
    ''' for drop-down-style items that have no visible children.
    ''' </summary>
    Private mOverrideEnabled As Boolean
    ''' <summary>
    ''' Width and height of the icon/check column, recomputed on every MeasureMenuItem call and
    ''' reused by DrawMenuItem and GetAppropriateImageSize.
    ''' </summary>
    Private mFixedSz As System.Drawing.Size
    Private mIsMainMenu As Boolean
    Private mIsTopMenu As Boolean
    Private mIsHighlited As Boolean
    ''' <summary>
    ''' Cache key for mSize: font, text, column size, top-level and default flags; MeasureMenuItem
    ''' re-measures only when this key changes.
    ''' </summary>
    Private mMeasureKey As String
    Private mSize As System.Drawing.Size
    ''' <summary>
    ''' Shortcut text and image are captured during measuring and painted by DrawMenuItem, so
    ''' drawing depends on a prior measure pass.
    ''' </summary>
    Private msShortCutText As String
    Private mImg As System.Drawing.Image
    ''' <summary>
    ''' Raw object behind Text; Value returns it and MyBase.Text holds its formatted string.
    ''' </summary>
    Private mText As Object
    ''' <summary>
    ''' Last DrawItemState seen by OnDrawItem, replayed by InvokeDrawItem so an external repaint
    ''' keeps the current highlight.
    ''' </summary>
    Private mlLastState As System.Windows.Forms.DrawItemState

    ''' <summary>
    ''' Returns Nothing rather than an empty array when there are no children.
    ''' </summary>
    Public Function ToArray() As BBComMenuItem()
        If Me.MenuItems.Count > 0 Then
            Dim mnuitms(Me.MenuItems.Count - 1) As BBComMenuItem
            Me.MenuItems.CopyTo(mnuitms, 0)
            Return mnuitms
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Clone and merge both produce a fresh item bound to the same command, so the copy has the
    ''' same state wiring but none of this item's children or cached sizes.
    ''' </summary>
    Public Overrides Function CloneMenu() As MenuItem
        Dim mnu As MenuItem = New BBComMenuItem(mCmd)
        Return mnu
    End Function

    Public Overrides Function MergeMenu() As MenuItem
        Dim mnu As MenuItem = New BBComMenuItem(mCmd)
        Return mnu
    End Function

    ''' <summary>
    ''' Raises the base DrawItem event with the last recorded state, for callers that repaint the
    ''' item outside a normal menu draw.
    ''' </summary>
    Friend Sub InvokeDrawItem(ByVal gr As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle)
        MyBase.OnDrawItem(New System.Windows.Forms.DrawItemEventArgs(gr, Me.Font, bounds, Me.Index, mlLastState))
    End Sub

    Public Overloads Property Font() As Font
        Get
            ' Top-level items always use the system menu font and ignore any explicit font.
            If Me.IsTopLevel Then
                Return System.Windows.Forms.SystemInformation.MenuFont
            End If

            Dim cmnd As Eltelix.Core.BBCommands.BBCommand
            ' With no explicit font, the active command is preferred and the bound command is the
            ' fallback; only a font command that carries a non-null Font changes the result,
            ' otherwise the system menu font is used.
            If mFont Is Nothing Then
                If Not mCmd Is Nothing Then
                    cmnd = mCmd.GetActive
                End If
                If cmnd Is Nothing Then
                    cmnd = mCmd
                End If
                If Not cmnd Is Nothing AndAlso TypeOf cmnd Is FontComMenu.BBFontCommand AndAlso Not CType(cmnd, FontComMenu.BBFontCommand).Font Is Nothing Then
                    Return CType(cmnd, FontComMenu.BBFontCommand).Font
                Else
                    Return System.Windows.Forms.SystemInformation.MenuFont
                End If
            End If
            Return mFont
        End Get
        Set(ByVal value As Font)
            mFont = value
        End Set
    End Property

    Public Overloads Property ForeColor() As Drawing.Color
        Get
            ' An unset colour falls back to the system menu text colour; the draw routines apply
            ' this colour only to enabled hot-lit items.
            If mForeColor.IsEmpty Then

                Return Drawing.SystemColors.MenuText
            End If
            Return mForeColor
        End Get
        Set(ByVal value As Drawing.Color)
            mForeColor = value
        End Set
    End Property

    Public ReadOnly Property IsTopLevel() As Boolean
        Get
            ' Set either by SetIsToplevel (done by BuildMenu for items of a main menu) or by
            ' SetIsMainMenu.
            Return mIsTopMenu Or mIsMainMenu
        End Get
    End Property

    Public Property BBCommand() As Eltelix.Core.BBCommands.ImplementedCommand
        Get
            Return mCmd
        End Get
        Set(ByVal Value As Eltelix.Core.BBCommands.ImplementedCommand)
            ' Owner draw is switched on before any state is applied, so every bound item goes
            ' through OnMeasureItem and OnDrawItem.
            Me.OwnerDraw = True

            mOverrideEnabled = False
            If Not Value Is Nothing Then
                ' With no visible children, old children are removed; a top-level item or one
                ' without a click handler has nothing to show or do, so it is forced disabled.
                If Not Value.ContainsVisibleChild Then
                    ClearMenuItems(Me.MenuItems)
                    If Me.IsTopLevel OrElse (Value.ClickHandler Is Nothing) Then
                        mOverrideEnabled = True
                    End If
                ElseIf Me.MenuItems.Count <= 0 Then
                    'Check if BBCommand can return child commands
                    AddMenuItem(Me.MenuItems, New BBComMenuItem("PlaceHolder"))
                End If
            End If

            ' Handlers are moved only when the command actually changes, so assigning the same
            ' command again does not subscribe twice.
            If mCmd IsNot Value Then
                If Not mCmd Is Nothing Then
                    RemoveHandler mCmd.StateChanged, AddressOf HandleStateChange
                    RemoveHandler mCmd.OnDetach, AddressOf HandleDetach
                End If
                mCmd = Value
                If Not mCmd Is Nothing Then
                    AddHandler mCmd.StateChanged, AddressOf HandleStateChange
                    AddHandler mCmd.OnDetach, AddressOf HandleDetach
                End If
            End If


            ' Children were already checked above, so UpdateState runs without its own child check
            ' and does not overwrite mOverrideEnabled.
            UpdateState(False)
            Dim img As System.Drawing.Image = Me.Image
        End Set
    End Property

    'this is the way to build a menu. It is done dynamically as the menu is popping. 
    'the approach should provide the advantage of hiding any commands or separators 
    'that are clearly not enabled at the time the menu pops down.
    Friend Sub BuildMenu(ByVal RecurseChildMenus As Boolean)
        ' Builds this item's own children without choosing a default item.
        BuildMenu(RecurseChildMenus, Me.MenuItems)
    End Sub

    Friend Sub BuildMenu(ByVal RecurseChildMenus As Boolean, ByVal mnuitems As System.Windows.Forms.Menu.MenuItemCollection, ByVal DetermineDefaultItem As Boolean)
        ' Shortcuts are shown by default on this path.
        BuildMenu(RecurseChildMenus, mnuitems, DetermineDefaultItem, True)
    End Sub

    Friend Sub SetIsMainMenu(ByVal b As Boolean)
        mIsMainMenu = b
    End Sub

    Friend Sub SetIsToplevel(ByVal b As Boolean)
        mIsTopMenu = b
    End Sub
    Protected Friend Sub setSelectHandler(ByVal mnu As BBComMenuItem, ByVal bRemove As Boolean)
    End Sub
    ''' <summary>
    ''' The items are copied to an array first, so unbinding and disposing each child does not run
    ''' while iterating the live collection; setting each child's BBCommand to Nothing unhooks its
    ''' command events before Dispose. An empty collection yields an empty array and only Clear
    ''' runs.
    ''' </summary>
    Protected Friend Sub ClearMenuItems(ByVal mnuItems As System.Windows.Forms.Menu.MenuItemCollection)
        Dim mnu As BBComMenuItem
        Dim items(mnuItems.Count - 1) As MenuItem
        mnuItems.CopyTo(items, 0)
        For Each mnu In items
            If Not mnu Is Nothing Then
                setSelectHandler(mnu, True)
                mnu.BBCommand = Nothing
                mnu.Dispose()
            End If
        Next
        mnuItems.Clear()
    End Sub
    Private Sub RemoveMenuItem(ByVal mnuItems As System.Windows.Forms.Menu.MenuItemCollection, ByVal index As Integer)
        Dim mnu As BBComMenuItem = CType(mnuItems.Item(index), BBComMenuItem)
        setSelectHandler(mnu, True)
        mnu.BBCommand = Nothing
        ' The child is removed from the collection before it is disposed.
        mnuItems.RemoveAt(index)
        mnu.Dispose()
    End Sub
    Protected Friend Sub RemoveMenuItem(ByVal mnuItems As System.Windows.Forms.Menu.MenuItemCollection, ByVal mnu As BBComMenuItem)
        setSelectHandler(mnu, True)
        mnu.BBCommand = Nothing
        mnuItems.Remove(mnu)
        mnu.Dispose()
    End Sub
    Private Function AddMenuItem(ByVal mnuItems As System.Windows.Forms.Menu.MenuItemCollection) As BBComMenuItem
        ' A new item starts with no command and not owner-drawn; BuildMenu binds it right after,
        ' and that turns on owner drawing.
        Dim mnu As New BBComMenuItem()
        mnuItems.Add(mnu)
        setSelectHandler(mnu, False)
        Return mnu
    End Function

    Private Function AddMenuItem(ByVal mnuItems As System.Windows.Forms.Menu.MenuItemCollection, ByVal mnu As BBComMenuItem) As BBComMenuItem
        mnuItems.Add(mnu)
        setSelectHandler(mnu, False)
        Return mnu
    End Function

    Friend Sub BuildMenu(ByVal RecurseChildMenus As Boolean, ByVal mnuitems As System.Windows.Forms.Menu.MenuItemCollection, ByVal DetermineDefaultItem As Boolean, ByVal ShowShortcut As Boolean)
        ' Without a command there is nothing to list, so all existing children are disposed.
        If mCmd Is Nothing Then

            Me.ClearMenuItems(mnuitems)
            Return
        End If
        Dim bFoundDefaultItem As Boolean
        Dim bNewCommand As Boolean
        Dim bNeedsSeparator As Boolean
        Dim lidx As Integer
        ' Existing children are reused by position (lidx) before new ones are appended; anything
        ' past the last written index is trimmed afterwards.
        Dim lMaxIdx As Integer = mnuitems.Count - 1
        Dim cnt As Integer
        Dim mnu As BBComMenuItem
        Dim sDefaultCommand As String

        If DetermineDefaultItem Then
            sDefaultCommand = mCmd.DefaultCommandID
        End If

        For Each list As System.Collections.ArrayList In mCmd.GroupedBBCommands(False)
            ' Separators go only between non-empty groups, and only once a command has been placed
            ' (cnt > 0), so a menu never starts with one; main-menu bars get none. Example: groups
            ' [A,B] and [C] in a popup with two existing items reuse them for A and B, then append
            ' a separator and C, giving four items.
            If cnt > 0 AndAlso Not mIsMainMenu AndAlso list.Count > 0 Then
                'If it is not a main menu, we add a separator between groups
                If lidx <= lMaxIdx Then
                    mnu = CType(mnuitems(lidx), BBComMenuItem)
                Else
                    mnu = AddMenuItem(mnuitems)
                    bNewCommand = True
                End If

                'We simple reset to display a seperator
                mnu.BBCommand = Nothing
                ' Children of a main-menu owner are flagged top-level, so they measure and draw as
                ' bar items.
                mnu.SetIsToplevel(mIsMainMenu)
                mnu.Visible = True
                lidx += 1
            End If
            For Each bbc As Eltelix.Core.BBCommands.ImplementedCommand In list
                'this process could dynamically add items to popup for state.
                cnt += 1
                If lidx <= lMaxIdx Then
                    mnu = CType(mnuitems(lidx), BBComMenuItem)
                Else
                    mnu = AddMenuItem(mnuitems)
                    bNewCommand = True
                End If
                lidx += 1
                With mnu   'this process could dynamically add items to popup for state.
                    .SetIsToplevel(mIsMainMenu)
                    'item is a single item in a main menu, not a menu
                    'if text of item is not the "Container" text,
                    'we'll need a seperator between container text and item
                    If mIsMainMenu AndAlso Not bNeedsSeparator AndAlso Not bNewCommand AndAlso .Text <> bbc.Text Then
                        bNeedsSeparator = True
                    End If
                    .BBCommand = bbc
                    ' Because of AndAlso, sDefaultCommand is compared only when
                    ' DetermineDefaultItem is set; only the first matching ID becomes the default,
                    ' and every other item is cleared.
                    If (Not bFoundDefaultItem AndAlso DetermineDefaultItem) AndAlso sDefaultCommand.Equals(bbc.ID) Then
                        bFoundDefaultItem = True
                        .DefaultItem = True
                    Else
                        .DefaultItem = False
                    End If

                    .ShowShortcut = ShowShortcut
                    If RecurseChildMenus Then
                        ' Recursion here builds the whole subtree now; otherwise each submenu
                        ' builds itself in OnInitMenuPopup when it opens.
                        .BuildMenu(RecurseChildMenus)
                    End If
                End With
            Next
        Next

        If lidx <= lMaxIdx Then
            If lidx = 0 Then
                ' No command produced an item, so the whole collection is cleared.
                ClearMenuItems(mnuitems)
            Else
                'Remove any extra menu items
                Dim lLowerBound As Integer
                lLowerBound = lidx
                ' Extras are removed from the highest index down, so the indices still to be
                ' removed stay valid. Example: six existing items and lidx = 4 removes indices 5
                ' then 4.
                For i As Integer = lMaxIdx To lLowerBound Step -1
                    RemoveMenuItem(mnuitems, i)
                Next
            End If
        Else
            ' This branch runs when the item count is unchanged (nothing appended, nothing
            ' trimmed); popups always take it, and main menus only when an item's text changed.
            If Not bNewCommand AndAlso (Not mIsMainMenu Or bNeedsSeparator) Then
                'Just adding a blank menu item to empty collection and remove it to invoke rebuild back
                mnuitems.Add("")
                mnuitems.RemoveAt(mnuitems.Count - 1)
            End If
        End If
    End Sub

    Friend Sub BuildMenu(ByVal RecurseChildMenus As Boolean, ByVal mnuitems As System.Windows.Forms.Menu.MenuItemCollection)
        ' Builds into the given collection without choosing a default item and with shortcuts
        ' shown.
        BuildMenu(RecurseChildMenus, mnuitems, False)
    End Sub

    Private Sub HandleDetach(ByVal sender As Object, ByVal args As Eltelix.Core.BBCommands.BBCommandDetachArgs)
        ' Inside a parent item, the item removes itself through the parent, which unbinds and
        ' disposes it; otherwise it only drops the command, which turns it into a separator.
        If Not Parent Is Nothing AndAlso TypeOf Parent Is BBComMenuItem Then
            Dim mnu As BBComMenuItem = CType(Me.Parent, BBComMenuItem)
            mnu.RemoveMenuItem(mnu.MenuItems, Me)
        Else
            BBCommand = Nothing
        End If
    End Sub
    Private Sub UpdateState(Optional ByVal bCheckForChildren As Boolean = True)

        ' An unbound item becomes a separator: its text becomes "-", its default flag is cleared
        ' and its children are disposed.
        If mCmd Is Nothing Then
            Me.DefaultItem = False
            Me.Value = "-"
            ClearMenuItems(MenuItems)
        Else
            Dim handler As BBMenuHandler
            Dim cmd As Eltelix.Core.BBCommands.ImplementedCommand = mCmd
            If bCheckForChildren Then
                ' Only top-level items and items without a click handler act as pure drop-downs,
                ' so only they get disabled when they have no visible child.
                If Me.IsTopLevel OrElse (cmd.ClickHandler Is Nothing) Then
                    'Top level items and item itself is a drop down is created dynamicaly
                    If Not cmd.ContainsVisibleChild Then
                        ClearMenuItems(MenuItems)
                        mOverrideEnabled = True
                    Else
                        mOverrideEnabled = False
                    End If
                End If
            End If

            ' Each property is assigned only when it differs from the command, so unchanged state
            ' causes no base-class update.
            If Me.Text <> cmd.Text Then
                Me.Text = cmd.Text
            End If
            ' Enabled follows the command unless mOverrideEnabled forces it off.
            If Me.Enabled <> (cmd.Enabled And (Not mOverrideEnabled)) Then
                Me.Enabled = cmd.Enabled And (Not mOverrideEnabled)
            End If
            If Me.Visible <> cmd.Visible Then
                Me.Visible = cmd.Visible
            End If
            ' Check marks are mirrored only on leaf popup items; parents and bar items ignore
            ' cmd.Checked.
            If Not Me.IsParent And Not Me.IsTopLevel Then
                If Me.Checked <> cmd.Checked Then
                    Me.Checked = cmd.Checked
                End If
            End If


            ' Top-level items are painted through the handler's bar, so the handler is asked to
            ' repaint this item after a state change.
            If Me.IsTopLevel Then
                handler = Me.getHandler
                If Not handler Is Nothing Then
                    handler.InvalidateTopItem(Me)
                End If
            End If
        End If
    End Sub

    Private Sub HandleStateChange(ByVal sender As Object, ByVal args As Eltelix.Core.BBCommands.BBCommandStateChangeArgs)
        ' Every command state change re-runs the full update, including the child check.
        UpdateState()
    End Sub

    Private Function ShortcutText() As String
        Dim i As Integer
        Dim sText As String
        Dim k As Keys

        ' Returns an empty string for parents, unbound items, a zero shortcut or when ShowShortcut
        ' is off.
        If ShowShortcut AndAlso Not Me.BBCommand Is Nothing AndAlso Me.BBCommand.Shortcut <> 0 AndAlso Not Me.IsParent Then
            sText = ""

            i = Me.BBCommand.Shortcut
            If i And Keys.Shift Then
                sText = sText & "Shift+"
            End If
            If i And Keys.Control Then
                sText = sText & "Ctrl+"
            End If
            If i And Keys.Alt Then
                sText = sText & "Alt+"
            End If
            ' Modifier prefixes are written in a fixed order and then stripped from the value, so
            ' KeysConverter formats only the key. Example: Control|Shift|S gives "Shift+Ctrl+"
            ' plus "S", that is "Shift+Ctrl+S".
            i = i And Not (Keys.Shift Or Keys.Control Or Keys.Alt)
            With New KeysConverter
                k = CType(i, Keys)
                Return sText & .ConvertToString(k)
            End With

        End If
        Return ""
    End Function

    Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
        ' Highlight is cleared at measure time and set again by the next OnDrawItem.
        mIsHighlited = False
        If Me.IsTopLevel Then
            ' The base measure runs first for top-level items, then MeasureTopMenuItem overwrites
            ' its width and height.
            MyBase.OnMeasureItem(e)
            MeasureTopMenuItem(e)
        Else
            ' Popup items use the cached size from MeasureMenuItem, which also refreshes the
            ' shortcut text and image used when drawing.
            Dim sz As System.Drawing.Size = MeasureMenuItem(e.Graphics)
            e.ItemHeight = sz.Height
            e.ItemWidth = sz.Width
        End If
    End Sub

    Private Sub MeasureTopMenuItem(ByVal e As MeasureItemEventArgs)
        ' The primary screen size bounds the layout box, so bar text is never clipped during
        ' measuring.
        Dim sz As New System.Drawing.SizeF(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height)
        ' An empty caption is measured as "W", so an item without text still gets a usable size.
        Dim sMeasureText As String = "W"
        If Len(Me.Text) > 0 Then
            sMeasureText = Me.Text
        End If
        Dim sfo As System.Drawing.Text.TextRenderingHint = e.Graphics.TextRenderingHint
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        Dim res As Drawing.SizeF = DrawingResources.DrawHelpers.MeasureDisplayString(e.Graphics, sMeasureText, Me.Font, sz, DrawingResources.DrawHelpers.GenericStringFormat(StringFormatFlags.NoClip Or StringFormatFlags.NoWrap, System.Drawing.Text.HotkeyPrefix.Hide))
        ' Two pixels are added to the text height; the width is the plain text width truncated to
        ' an integer.
        e.ItemHeight = CInt(res.Height + 2)
        e.ItemWidth = CInt(res.Width)
        e.Graphics.TextRenderingHint = sfo
    End Sub

    Public Overridable Property Value() As Object
        Get
            ' Falls back to the base text when no value was set, such as after the text-only
            ' constructor wrote MyBase.Text directly.
            If mText Is Nothing Then
                Return MyBase.Text
            End If
            Return mText
        End Get
        Set(ByVal val As Object)
            mText = val
            ' The raw value is kept and its formatted string is pushed to the base menu text,
            ' which is what Windows shows and what IsSeperator tests.
            MyBase.Text = DrawingResources.DrawHelpers.FormatValue(mText, Nothing, Nothing)
        End Set
    End Property

    Public Overloads Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal val As String)
            ' Routing Text through Value keeps mText and the displayed text in step.
            Me.Value = val
        End Set
    End Property

    Private Function MeasureMenuItem(ByVal gr As System.Drawing.Graphics) As System.Drawing.Size
        Dim mdfFlagBold As Boolean

        Dim fnt As System.Drawing.Font

        ' Subtracting a negative size grows the system check size by 9 wide and 6 high; a
        ' dimension landing between 16 and 22 is raised to 22. Example: a 13x13 check gives 22x19,
        ' then 22x22.
        mFixedSz = System.Windows.Forms.SystemInformation.MenuCheckSize() - New Size(-9, -6)
        If mFixedSz.Height < 22 AndAlso mFixedSz.Height > 16 Then
            mFixedSz.Height = 22
        End If
        If mFixedSz.Width < 22 AndAlso mFixedSz.Width > 16 Then
            mFixedSz.Width = 22
        End If
        If Me.IsSeperator Then
            mImg = Nothing
            msShortCutText = Nothing
            mMeasureKey = Nothing
            ' Separators get a fixed 16x8 and drop the cached key, so the next non-separator
            ' measure is forced to recompute.
            mSize = New Size(16, 8)
        Else
            fnt = Me.Font
            msShortCutText = ShortcutText()
            mImg = Me.Image
            ' Any change in font, text, column size, top-level flag or default flag produces a
            ' different key and forces a re-measure.
            Dim sMeasureKey As String = fnt.FontFamily.Name & fnt.Size.ToString & fnt.Style.ToString & Me.Text & mFixedSz.ToString & Me.IsTopLevel.ToString & Me.DefaultItem.ToString
            Dim sfo As System.Drawing.Text.TextRenderingHint = gr.TextRenderingHint
            gr.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
            If mSize.IsEmpty OrElse mMeasureKey Is Nothing OrElse Not sMeasureKey.Equals(mMeasureKey) Then
                Dim sf As System.Drawing.StringFormat = DrawingResources.DrawHelpers.GenericStringFormat(StringFormatFlags.NoClip Or StringFormatFlags.NoWrap, System.Drawing.Text.HotkeyPrefix.Hide)
                ' Default items are measured in bold, if the family supports it, to match how
                ' DrawMenuItem paints them; the temporary bold font is disposed once measuring is
                ' done.
                If Me.DefaultItem AndAlso Not fnt.Bold AndAlso fnt.FontFamily.IsStyleAvailable(fnt.Style Or FontStyle.Bold) Then
                    mdfFlagBold = True
                    fnt = New System.Drawing.Font(fnt, fnt.Style Or FontStyle.Bold)
                End If
                mSize = DrawingResources.DrawHelpers.MeasureObject(gr, Me.Value, fnt, New Drawing.SizeF(10000, 200), sf, Me, Nothing, Nothing).ToSize
                If Len(msShortCutText) > 0 Then
                    Dim res As System.Drawing.Size = DrawingResources.DrawHelpers.MeasureObject(gr, msShortCutText, fnt, New Drawing.SizeF(10000, 200), sf, Me, Nothing, Nothing).ToSize
                    ' The shortcut sits 2 pixels after the text, and the taller of the two sets
                    ' the height.
                    mSize.Width = mSize.Width + 2 + res.Width
                    If mSize.Height < res.Height Then
                        mSize.Height = res.Height
                    End If
                End If

                mSize.Height = mSize.Height + 6

                If mSize.Height < mFixedSz.Height Then
                    mSize.Height = mFixedSz.Height
                End If
                ' Adds 6 pixels of height, enforces the column height as a minimum, and reserves
                ' two column widths plus 8. Example: 60x15 text with a 22x22 column gives 112x22.
                mSize.Width = mSize.Width + mFixedSz.Width * 2 + 8
                mMeasureKey = sMeasureKey
                If mdfFlagBold Then
                    fnt.Dispose()
                End If
            End If
            gr.TextRenderingHint = sfo
        End If
        Return mSize
    End Function
    Public ReadOnly Property IsSeperator() As Boolean
        Get
            ' Any item whose displayed text is exactly "-" counts as a separator, including
            ' unbound items after UpdateState.
            Return Me.Text = "-"
        End Get
    End Property
    Private Function Image() As Drawing.Image
        If Not Me.BBCommand Is Nothing Then
            ' Returns Nothing when no command is bound; otherwise the first image found for the
            ' command's image key or ID.
            Return CoreUI.DrawingResources.ResourceImages.GetFirstExistingImage(Me.BBCommand.ImageKey, Me.BBCommand.ID)
        End If
    End Function

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        ' The state is saved for InvokeDrawItem, and the highlight flag behind IsHighlighted is
        ' taken from the Selected bit.
        mlLastState = e.State
        mIsHighlited = ((e.State And DrawItemState.Selected) <> 0)

        If Me.IsTopLevel Then
            DrawTopMenuItem(e)
        Else
            DrawMenuItem(e.Graphics, e.Bounds, e.State)
        End If
        ' A repaint in the unselected state clears the handler's LastSelected if it still points
        ' at this item; OnSelect sets it again.
        If (e.State And DrawItemState.Selected) = 0 Then
            Dim handler As BBMenuHandler
            handler = Me.getHandler
            If Not handler Is Nothing Then
                If handler.LastSelected Is Me Then
                    handler.LastSelected = Nothing
                End If
            End If
        End If
    End Sub

    Public ReadOnly Property IsHighlighted() As Boolean
        Get
            Return mIsHighlited
        End Get
    End Property

    Private Function GetAppropriateImageSize(ByVal ActualImageSize As Size, ByVal ItemHeight As Integer) As Size
        'This will make a best effort to return an appropriate image size to draw

        GetAppropriateImageSize = ActualImageSize
        With GetAppropriateImageSize
            Dim lCompare As Integer = .Height
            ' The target is a square of the column width minus 6, capped at the item height minus
            ' 6.
            Dim lSz As Size = New Drawing.Size(mFixedSz.Width - 6, mFixedSz.Width - 6)
            If lSz.Height > ItemHeight - 6 Then
                lSz.Height = ItemHeight - 6
            End If
            ' Oversized images are shrunk to the target height; images whose height falls short of
            ' the target by 42% or more are enlarged. Example, with a 16 target: 32 becomes 16, 8
            ' becomes 16 because (16-8)/16 = 0.5, and 10 stays because 6/16 = 0.375.
            If .Height > lSz.Height Then
                .Height = lSz.Height 'This one is too large, do our best to scale down
            ElseIf lSz.Height > 0 AndAlso (lSz.Height - .Height) / lSz.Height >= 0.42F Then
                .Height = lSz.Height 'This one is way too small try and scale up a bit
            End If

            ' Width scales by the same factor as height to keep the aspect ratio, then is capped
            ' at the target width.
            If .Height <> lCompare AndAlso lCompare > 0 Then
                .Width = .Width * .Height / lCompare
            End If

            If .Width > lSz.Width Then
                .Width = lSz.Width
            End If
        End With
    End Function

    Private Sub DrawMenuItem(ByVal gr As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal State As DrawItemState)
        Dim mdfFlagBold As Boolean
        Dim font As System.Drawing.Font
        Dim penColor As System.Drawing.Color
        Dim bEnabled As Boolean
        Dim img As Drawing.Image

        font = Me.Font
        ' Text is window-text coloured unless the item is enabled and hot-lit, when ForeColor is
        ' used.
        penColor = Drawing.SystemColors.WindowText
        bEnabled = ((State And DrawItemState.Disabled) = 0)
        If bEnabled AndAlso ((State And DrawItemState.HotLight) <> 0) Then
            penColor = Me.ForeColor
        End If
        If Me.DefaultItem AndAlso Not font.Bold AndAlso font.FontFamily.IsStyleAvailable(font.Style Or FontStyle.Bold) Then
            mdfFlagBold = True
            font = New System.Drawing.Font(font, font.Style Or FontStyle.Bold)
        End If

        ' A hot item gets one selection background across its whole width; otherwise the check
        ' column and the text area get separate fills.
        If (State And DrawItemState.HotLight) Then
            DrawingResources.DrawHelpers.DrawSelectedBackground(gr, bounds, DrawingResources.DrawHelpers.BBSelectedState.Normal, 255)
        Else
            gr.FillRectangle(DrawingResources.DrawHelpers.BrushCache.GetSolidBrush(gr, DrawingResources.DrawHelpers.BBFancyColors.Control), New System.Drawing.Rectangle(bounds.Left, bounds.Top, mFixedSz.Width, bounds.Height))
            gr.FillRectangle(DrawingResources.DrawHelpers.BrushCache.GetSolidBrush(gr, DrawingResources.DrawHelpers.BBFancyColors.Menu), New System.Drawing.Rectangle(bounds.Left + mFixedSz.Width, bounds.Top, bounds.Width - mFixedSz.Width, bounds.Height))
        End If
        If Not Me.IsSeperator Then

            Dim sz As Drawing.Size
            If State And DrawItemState.Checked Then
                ' Checked items show a framed check glyph inset 2 pixels in the column, sized from
                ' the column width minus 9, instead of the command image.
                DrawingResources.DrawHelpers.DrawSelectedBackground(gr, New System.Drawing.Rectangle(bounds.Left + 2, bounds.Top + 2, mFixedSz.Width - 4, bounds.Height - 4), DrawingResources.DrawHelpers.BBSelectedState.Checked, 255)
                sz = GetAppropriateImageSize(New Drawing.Size(mFixedSz.Width - 9, mFixedSz.Width - 9), bounds.Height)
                img = DrawingResources.DrawHelpers.GetMenuGlyphImage(gr, sz.Width, sz.Height, Windows.Forms.MenuGlyph.Checkmark)
            Else
                img = mImg
                If Not img Is Nothing Then
                    sz = GetAppropriateImageSize(img.Size, bounds.Height)
                End If
            End If

            If Not img Is Nothing Then

                Dim style As DrawingResources.DrawHelpers.BBItemStates = DrawingResources.DrawHelpers.BBItemStates.Normal
                If ((State And DrawItemState.HotLight) <> 0) Then
                    style = DrawingResources.DrawHelpers.BBItemStates.Raised
                End If
                ' The image is centred horizontally in the check column and vertically in the item
                ' bounds.
                DrawingResources.DrawHelpers.DrawImage(gr, img, New System.Drawing.Rectangle(DrawingResources.DrawHelpers.MidPt(bounds.Left, mFixedSz.Width - sz.Width), DrawingResources.DrawHelpers.MidPt(bounds.Top, bounds.Height - sz.Height), sz.Width, sz.Height), style, bEnabled)
            End If


            Dim sfo As System.Drawing.Text.TextRenderingHint = gr.TextRenderingHint
            gr.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
            ' The caption starts 7 pixels past the check column, and ampersand mnemonics are
            ' underlined.
            Dim sf As System.Drawing.StringFormat = DrawingResources.DrawHelpers.GenericStringFormat(StringFormatFlags.LineLimit Or StringFormatFlags.NoWrap, StringAlignment.Near, StringAlignment.Near)
            sf.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show
            If bEnabled Then
                DrawingResources.DrawHelpers.RenderObject(gr, Me.Value, font, New System.Drawing.Rectangle(bounds.Left + mFixedSz.Width + 7, bounds.Top, bounds.Width, bounds.Height), sf, Me, DrawingResources.DrawHelpers.BrushCache.GetSolidBrush(penColor), Nothing, Nothing)
            Else
                DrawingResources.DrawHelpers.RenderObject(gr, Me.Value, font, New System.Drawing.Rectangle(bounds.Left + mFixedSz.Width + 7, bounds.Top, bounds.Width, bounds.Height), sf, Me, DrawingResources.DrawHelpers.BrushCache.GetSolidBrush(gr, DrawingResources.DrawHelpers.BBFancyColors.Disabled), Nothing, Nothing)
            End If

            If Len(msShortCutText) > 0 Then

                ' The shortcut is right-aligned within the bounds width minus one column width,
                ' with no mnemonic processing.
                sf.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None
                sf.Alignment = StringAlignment.Far
                If bEnabled Then
                    gr.DrawString(msShortCutText, font, DrawingResources.DrawHelpers.BrushCache.GetSolidBrush(gr, penColor), New RectangleF(bounds.Left, bounds.Top, bounds.Width - mFixedSz.Width, bounds.Height), sf)
                Else
                    gr.DrawString(msShortCutText, font, DrawingResources.DrawHelpers.BrushCache.GetSolidBrush(gr, DrawingResources.DrawHelpers.BBFancyColors.Disabled), New RectangleF(bounds.Left, bounds.Top, bounds.Width - mFixedSz.Width, bounds.Height), sf)
                End If
            End If
            gr.TextRenderingHint = sfo
        Else
            gr.DrawLines(DrawingResources.DrawHelpers.BrushCache.GetPen(gr, DrawingResources.DrawHelpers.BBFancyColors.Disabled), New System.Drawing.Point() {New System.Drawing.Point(bounds.Left + mFixedSz.Width + 8, bounds.Top + 4), New System.Drawing.Point(bounds.Right - 1, bounds.Top + 4)})
        End If

        If mdfFlagBold Then
            font.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing unless the root menu is a BBComMainMenu or BBComContextMenu.
    ''' </summary>
    Private Function getHandler() As BBMenuHandler
        Dim m As System.Windows.Forms.Menu = getBaseMenu()
        If Not m Is Nothing Then
            If TypeOf m Is BBComMainMenu Then
                Return CType(m, BBComMainMenu).Handler
            ElseIf TypeOf m Is BBComContextMenu Then
                Return CType(m, BBComContextMenu).Handler
            End If
        End If
    End Function


    Private Function MenuStateToButtonState(ByVal e As DrawItemState) As DrawingResources.BBThemeMgr.EThemeToolbarPartStates
        ' HotLight and Selected both map to Hot and are checked before the disabled bits, so a hot
        ' disabled item reports Hot.
        If (e And DrawItemState.HotLight) = DrawItemState.HotLight Then
            Return DrawingResources.BBThemeMgr.EThemeToolbarPartStates.Hot
        End If
        If (e And DrawItemState.Selected) = DrawItemState.Selected Then
            Return DrawingResources.BBThemeMgr.EThemeToolbarPartStates.Hot
        End If
        If (e And (DrawItemState.Grayed Or DrawItemState.Disabled)) Then
            Return DrawingResources.BBThemeMgr.EThemeToolbarPartStates.Disabled
        End If
        Return DrawingResources.BBThemeMgr.EThemeToolbarPartStates.Normal
    End Function
    Private Function HideAccelerators() As Boolean
        ' Starts as True (cues shown), so a failed or throwing call leaves the accelerators
        ' visible; the result is the inverse of the cue setting.
        Dim bRet As Boolean = True
        Try
            If SystemBooleanParameter(SPI_GETKEYBOARDCUES, 0, bRet, 0) = 0 Then
                ' SystemBooleanParameter = 0 if it failed, else we got if successfully
                bRet = True
            End If
        Catch
            bRet = True
        End Try
        Return Not bRet
    End Function
    Private Sub DrawTopMenuItem(ByVal e As DrawItemEventArgs)
        With e.Graphics
            Dim rc As Rectangle = e.Bounds
            Dim sfo As System.Drawing.Text.TextRenderingHint
            If rc.Width > 0 AndAlso rc.Height > 0 Then
                Dim State As DrawItemState = e.State

                Dim lFont As Font = Me.Font
                Dim txtItemColor As Color = Drawing.SystemColors.WindowText
                Dim bEnabled As Boolean = ((State And DrawItemState.Disabled) = 0)
                Dim bDrawUsingTheme As Boolean
                Dim tm As BBMenuHandler = Me.getHandler
                ' Theme drawing needs a handler with both a toolbar and a toolbar theme; otherwise
                ' the handler is discarded and the flat style is used.
                If Not tm Is Nothing AndAlso Not tm.Toolbar Is Nothing AndAlso Not tm.TBTheme Is Nothing Then
                    'It should always return a non null thememgr or unthemed... return that
                    bDrawUsingTheme = True
                Else
                    'no toolbar, disable handler
                    tm = Nothing
                    bDrawUsingTheme = False
                End If
                If bEnabled AndAlso (State And DrawItemState.HotLight) <> 0 Then
                    txtItemColor = Me.ForeColor

                End If
                If (State And (DrawItemState.Selected Or DrawItemState.HotLight Or DrawItemState.Checked)) Then
                    'Enabled Draw State
                    If bDrawUsingTheme Then

                        Dim btState As DrawingResources.BBThemeMgr.EThemeToolbarPartStates = Me.MenuStateToButtonState(e.State)
                        ' A hot item that is also the handler's last opened menu is drawn pressed.
                        If Not tm.LastOpenMenu Is Nothing AndAlso (tm.LastOpenMenu Is Me) AndAlso btState = DrawingResources.BBThemeMgr.EThemeToolbarPartStates.Hot Then
                            btState = DrawingResources.BBThemeMgr.EThemeToolbarPartStates.Pressed
                        End If
                        With tm.TBTheme
                            With .Item(e.Graphics, e.Bounds, DrawingResources.BBThemeMgr.EThemePart.ToolBarButton, btState, e.Bounds)
                                ' When the theme part does not fill its own background, the flat
                                ' selection background is drawn; when it does, the theme's text
                                ' colour is used. The theme item is disposed right after.
                                If Not .FillBackground Then
                                    DrawingResources.DrawHelpers.DrawSelectedBackground(e.Graphics, e.Bounds, DrawingResources.DrawHelpers.BBSelectedState.Normal, 255)
                                Else
                                    txtItemColor = tm.TBTheme.ThemePartColor(DrawingResources.BBThemeMgr.EThemePart.ToolBarButton, DrawingResources.BBThemeMgr.EThemeIntIDs.TEXTCOLOR, btState)
                                End If
                                .Dispose()
                            End With
                        End With

                    Else
                        ' On OS version 5.1 or later, the unthemed highlight is shrunk by one
                        ' pixel at the top and bottom.
                        If Environment.OSVersion.Version.Major > 5 OrElse (Environment.OSVersion.Version.Major = 5 AndAlso Environment.OSVersion.Version.Minor >= 1) Then
                            rc.Inflate(0, -1)
                        End If
                        DrawingResources.DrawHelpers.DrawSelectedBackground(e.Graphics, rc, DrawingResources.DrawHelpers.BBSelectedState.Normal, 255)
                    End If
                Else
                    'Unselected / normal item draw state
                    If bDrawUsingTheme Then
                        ' The handler paints the bar background first; the plain menu-bar colour
                        ' fill is used only if it returns False.
                        If Not tm.RenderTopMenuItemBG(e.Graphics, rc) Then
                            e.Graphics.FillRectangle(DrawingResources.DrawHelpers.BrushCache.GetSolidBrush(e.Graphics, TopItemBackColor), rc)
                        End If
                    Else
                        If Environment.OSVersion.Version.Major > 5 OrElse (Environment.OSVersion.Version.Major = 5 AndAlso Environment.OSVersion.Version.Minor >= 1) Then
                            rc.Inflate(0, -1)
                        End If
                        e.Graphics.FillRectangle(DrawingResources.DrawHelpers.BrushCache.GetSolidBrush(e.Graphics, TopItemBackColor), rc)
                    End If
                End If

                Dim sf As System.Drawing.StringFormat = DrawingResources.DrawHelpers.GenericStringFormat(StringFormatFlags.LineLimit Or StringFormatFlags.NoWrap, StringAlignment.Near, StringAlignment.Center)
                ' Mnemonic underlines are hidden only when the draw state asks for it and the
                ' system keyboard-cue setting agrees.
                If State And DrawItemState.NoAccelerator AndAlso Me.HideAccelerators Then
                    sf.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Hide
                Else
                    sf.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show
                End If

                If Not Me.IsSeperator Then
                    sfo = e.Graphics.TextRenderingHint
                    If bEnabled Then
                        .DrawString(Me.Text, lFont, DrawingResources.DrawHelpers.BrushCache.GetSolidBrush(e.Graphics, txtItemColor), New RectangleF(rc.Left, rc.Top, rc.Width, rc.Height), sf)
                    Else
                        .DrawString(Me.Text, lFont, DrawingResources.DrawHelpers.BrushCache.GetSolidBrush(e.Graphics, DrawingResources.DrawHelpers.BBFancyColors.Disabled), New RectangleF(rc.Left, rc.Top, rc.Width, rc.Height), sf)
                    End If
                    e.Graphics.TextRenderingHint = sfo
                End If
            End If
        End With
    End Sub
    Protected Overrides Sub OnPopup(ByVal e As EventArgs)
        MyBase.OnPopup(e)
    End Sub

    Protected Overrides Sub OnInitMenuPopup(ByVal e As System.EventArgs)
        ' Children are rebuilt, non-recursively, right before the base handler opens the popup;
        ' each nested popup rebuilds itself when it opens.
        BuildMenu(False)
        MyBase.OnInitMenuPopup(e)
    End Sub

#End Region

#Region "Menu Item is 1st Level Popup Parent"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Cmd As Eltelix.Core.BBCommands.ImplementedCommand)
        MyBase.New()
        ' Goes through the BBCommand setter, so owner drawing, event hooks and state are all
        ' applied.
        BBCommand = Cmd
    End Sub

    Public Sub New(ByVal Text As String)
        MyBase.New()

        ' The text is set and then BBCommand is set to Nothing, which runs UpdateState; with no
        ' command that resets the text to "-".
        MyBase.Text = Text
        BBCommand = Nothing
    End Sub

    Private Sub RefreshCallerUI()
        Dim ctl As System.Windows.Forms.Control
        Dim frm As System.Windows.Forms.Form
        ' Failures are swallowed, so a refresh problem never blocks the click.
        Try
            ' The form comes from the owning main menu, or else from the source control of the
            ' owning context menu.
            If Not Me.GetMainMenu Is Nothing Then
                frm = Me.GetMainMenu.GetForm
            ElseIf Not Me.GetContextMenu Is Nothing Then
                ctl = Me.GetContextMenu.SourceControl
                frm = ctl.FindForm
            End If

            If Not frm Is Nothing Then
                ' Update forces any pending repaint of the form and the source control to finish
                ' before the command runs.
                CType(frm, System.Windows.Forms.Control).Update()
            End If
            If Not ctl Is Nothing Then
                ctl.Update()
            End If
        Catch
        Finally
            frm = Nothing
            ctl = Nothing
        End Try
    End Sub
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        ' Unbound items ignore clicks; the base Click event is raised before the command's own
        ' InvokeClick.
        If Not mCmd Is Nothing Then
            RefreshCallerUI()
            'here is where we can indicate that the activation of the command 
            'resulted from the menu item.
            MyBase.OnClick(e)
            mCmd.InvokeClick()
        End If
    End Sub

    Protected Overrides Sub OnSelect(ByVal e As EventArgs)
        MyBase.OnSelect(e)
        Dim handler As BBMenuHandler = getHandler()
        If Not handler Is Nothing Then
            handler.LastSelected = Me
        End If
    End Sub

    Friend Function getBaseMenu() As System.Windows.Forms.Menu
        ' Climbs through parent menu items until it reaches a Menu that is not a MenuItem, or
        ' Nothing if the item is detached.
        getBaseMenu = Me.Parent
        'Walk up through the parent menu items to the base menu
        While Not getBaseMenu Is Nothing AndAlso TypeOf getBaseMenu Is System.Windows.Forms.MenuItem
            getBaseMenu = CType(getBaseMenu, System.Windows.Forms.MenuItem).Parent
        End While
    End Function
#End Region

    ''' <summary>
    ''' Mono measures an owner-drawn item (OnMeasureItem) only when a MeasureItem handler is attached.
    ''' </summary>
    Private Sub BBComMenuItem_MeasureItem(ByVal sender As Object, ByVal e As MeasureItemEventArgs) Handles MyBase.MeasureItem
    End Sub

    Private Sub BBComMenuItem_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' The command events are unhooked so a live command no longer calls into the disposed
        ' item; the children are then cleared, with errors ignored.
        If Not mCmd Is Nothing Then
            RemoveHandler mCmd.StateChanged, AddressOf HandleStateChange
            RemoveHandler mCmd.OnDetach, AddressOf HandleDetach
        End If
        mCmd = Nothing

        Try
            ClearMenuItems(MenuItems)
        Catch
        End Try
    End Sub
End Class
End Namespace
