' Subclasses a form's window to paint a themed background behind its main menu bar, to track which
' top-level menu item the mouse is over or has opened, and to keep a tree of command-backed menu
' items in step with a command provider. The Form setter attaches to the form's handle, either at
' once or when HandleCreated fires. WndProc then intercepts non-client paint, hit-test, menu-loop
' and menu-select messages, but only when the wrapped menu is a BBComMainMenu. Non-client painting
' fills the bar through the rebar theme, draws each top-level item, and then cuts the bar out of
' the update region before default processing. Hover state flows from WM_NCHITTEST and
' Application.Idle polling through LastFlyOver into LastSelected and LastOpenMenu, whose setters
' raise the public events.
Imports System.Runtime.InteropServices
Imports Eltelix.CoreUI.DrawingResources
Imports Eltelix.CoreUI.DrawingResources.BBThemeMgr
Imports Eltelix.CoreUI.DrawingResources.DrawHelpers
Imports Eltelix.CoreUI.Controls

Namespace BBComHandlers
''' <summary>
''' Inherits NativeWindow so it can sit in the form's message chain. Dispose undoes everything the
''' constructor and setters hook up, so call it before dropping the handler.
''' </summary>
Friend Class BBMenuHandler
    Inherits System.Windows.Forms.NativeWindow
    Implements IDisposable
    ''' <summary>
    ''' Win32 menu flag bits, as carried in the high word of WM_MENUSELECT's WParam and passed to
    ''' HiliteMenuItem. Flags lets them be combined with Or and tested with And.
    ''' </summary>
    <Flags()> _
    Private Enum EMenuFlags As Integer
        MF_BYCOMMAND = &H0
        MF_BYPOSITION = &H400
        MF_SEPARATOR = &H800
        MF_ENABLED = &H0
        MF_GRAYED = &H1
        MF_DISABLED = &H2
        MF_UNCHECKED = &H0
        MF_CHECKED = &H8
        MF_USECHECKBITMAPS = &H200
        MF_STRING = &H0
        MF_BITMAP = &H4
        MF_OWNERDRAW = &H100
        MF_POPUP = &H10
        MF_MENUBARBREAK = &H20
        MF_MENUBREAK = &H40
        MF_UNHILITE = &H0
        MF_HILITE = &H80
        MF_SYSMENU = &H2000
        MF_HELP = &H4000
        MF_MOUSESELECT = &H8000
    End Enum

    ''' <summary>
    ''' GDI region combine modes. Only RGN_DIFF is used, to cut rectangles out of an existing region
    ''' in place.
    ''' </summary>
    Private Const RGN_AND As Integer = 1
    Private Const RGN_OR As Integer = 2
    Private Const RGN_XOR As Integer = 3
    Private Const RGN_DIFF As Integer = 4
    Private Const RGN_COPY As Integer = 5

    ''' <summary>
    ''' Standard non-client message values. WndProc reacts to calc-size, hit-test, activate and
    ''' paint so that it owns the drawing of the menu-bar strip.
    ''' </summary>
    Private Const WM_NCCREATE As Integer = &H81
    Private Const WM_NCCALCSIZE As Integer = &H83
    Private Const WM_NCHITTEST As Integer = &H84
    Private Const WM_NCACTIVATE As Integer = &H86

    ''' <summary>
    ''' Sent around modal menu tracking. WndProc uses them to set and clear mbMenuMode, which
    ''' suspends hover tracking while a menu is open.
    ''' </summary>
    Private Const WM_ENTERMENULOOP As Integer = &H211
    Private Const WM_EXITMENULOOP As Integer = &H212

    Private Const WM_MENUSELECT As Integer = &H11F
    Private Const WM_MENUBASE As Integer = &H100
    Private Const WM_INITMENUPOPUP As Integer = &H117
    Private Const WM_TIMER As Integer = &H113

    Private Const DCX_INTERSECTRGN As Long = &H80&
    Private Const DCX_WINDOW As Long = &H1&

    ''' <summary>
    ''' A system theme switch rebuilds both theme managers through doThemeChanged, so the cached
    ''' theme handles never outlive the theme they were opened for.
    ''' </summary>
    Private Const WM_THEMECHANGED As Integer = &H31A
    Private Const WM_NCPAINT As Integer = &H85
    Private Const WM_ENTERIDLE As Integer = &H121
    Private Const WM_NCMOUSEMOVE As Integer = &HA0

    Private Const WM_NCDESTROY As Integer = &H82
    Private Const WM_DESTROY As Integer = &H2

    ''' <summary>
    ''' Menu bar rectangle in window-relative coordinates, recomputed after every WM_NCCALCSIZE. It
    ''' serves as the clip for background painting and as the area cut from the paint region.
    ''' </summary>
    Private mMenuRect As System.Drawing.Rectangle

    ''' <summary>
    ''' True between WM_ENTERMENULOOP and WM_EXITMENULOOP. While it is set, hit-testing and idle
    ''' polling leave the flyover item alone.
    ''' </summary>
    Private mbMenuMode As Boolean

    Private mForm As System.Windows.Forms.Form
    Private mParentMenu As System.Windows.Forms.Menu
    ''' <summary>
    ''' This is the requested theming state. Themed reports True only when a rebar theme was also
    ''' found.
    ''' </summary>
    Private mThemed As Boolean
    Private moTBTheme As Eltelix.CoreUI.DrawingResources.BBThemeMgr
    Private moRebarTheme As Eltelix.CoreUI.DrawingResources.BBThemeMgr

    ''' <summary>
    ''' Top-level item whose popup is open. It is set from WM_INITMENUPOPUP and cleared through
    ''' LastSelected.
    ''' </summary>
    Private mLastOpenMenu As BBComMenuItem
    ''' <summary>
    ''' Item most recently reported by WM_MENUSELECT, or the item cleared by hover tracking.
    ''' </summary>
    Private mLastSelected As BBComMenuItem
    ''' <summary>
    ''' Top-level item currently highlighted under the mouse while no menu is open.
    ''' </summary>
    Private mFlyOver As System.Windows.Forms.MenuItem

    Private mProvider As Eltelix.Core.BBCommands.BBCommandProvider
    ''' <summary>
    ''' Root of the command-backed item tree. It is replaced whenever the provider or category
    ''' changes, and its BuildMenu fills mParentMenu.MenuItems.
    ''' </summary>
    Private mRootItem As BBComMenuItem
    Private mTB As BBToolbar

    ''' <summary>
    ''' Category whose command becomes the root for menus that are not main menus. ResetInfo
    ''' compares against it to skip needless rebuilds.
    ''' </summary>
    Private _CategoryName As String

    ''' <summary>
    ''' P/Invoke declarations for window DCs, GDI regions and brushes, and window rectangles. Every
    ''' DC obtained here is paired with ReleaseDC, and every region with DeleteObject.
    ''' </summary>
    <DllImport("user32", Entrypoint:="GetWindowDC", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function GetWindowDC(ByVal hwnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32", Entrypoint:="ReleaseDC", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function ReleaseDC(ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer
    End Function

    <DllImport("gdi32", Entrypoint:="FillRgn", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function FillRgn(ByVal hdc As IntPtr, ByVal hRgn As IntPtr, ByVal hBrush As IntPtr) As Integer
    End Function

    <DllImport("gdi32", Entrypoint:="CreateSolidBrush", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function CreateSolidBrush(ByVal crColor As Integer) As IntPtr
    End Function

    <DllImport("gdi32", Entrypoint:="DeleteObject", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function DeleteObject(ByVal hObject As IntPtr) As Integer
    End Function

    <DllImport("user32", Entrypoint:="GetDCEx", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function GetDCEx(ByVal hwnd As IntPtr, ByVal hrgnclip As IntPtr, ByVal fdwOptions As Integer) As IntPtr
    End Function

    <DllImport("user32", Entrypoint:="GetWindowRect", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function GetWindowRect(ByVal hwnd As IntPtr, ByRef lpRect As API_RECT_STRUCT) As Integer
    End Function

    ''' <summary>
    ''' Declare-style imports for region work, client-to-screen mapping and menu geometry. CPtToSPt
    ''' is bound to ClientToScreen.
    ''' </summary>
    Private Declare Function CombineRgn Lib "gdi32" (ByVal hDestRgn As IntPtr, ByVal hSrcRgn1 As IntPtr, ByVal hSrcRgn2 As IntPtr, ByVal nCombineMode As Integer) As Integer
    Private Declare Function CreateRectRgn Lib "gdi32" (ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As IntPtr
    Private Declare Function GetClientRect Lib "user32" (ByVal hWnd As IntPtr, ByRef lpRECT As API_RECT_STRUCT) As Integer
    Private Declare Function CPtToSPt Lib "user32" _
        Alias "ClientToScreen" (ByVal hWnd As IntPtr, ByRef lpPoint As API_POINT_STRUCT) As Integer

    Private Declare Function GetMenuItemRect Lib "user32" (ByVal hWnd As IntPtr, ByVal hMenu As IntPtr, ByVal uItem As Integer, ByRef lprcItem As API_RECT_STRUCT) As Integer
    Private Declare Function KillTimer Lib "user32" (ByVal hWnd As IntPtr, ByVal nIDEvent As Integer) As Integer
    Private Declare Function SetTimer Lib "user32" (ByVal hWnd As IntPtr, ByVal nIDEvent As Integer, ByVal uElapse As Integer, ByVal lpTimerFunc As IntPtr) As Integer

    Private Declare Function GetSubMenu Lib "user32" (ByVal hMenu As IntPtr, ByVal nPos As Integer) As Integer
    Private Declare Function GetMenuItemID Lib "user32" (ByVal hMenu As IntPtr, ByVal nPos As Integer) As Integer
    ''' <summary>
    ''' LastFlyOver calls this with MF_BYPOSITION to switch a top-level item's highlight on or off
    ''' by its index.
    ''' </summary>
    Private Declare Function HiliteMenuItem Lib "user32" (ByVal hWnd As IntPtr, ByVal hMenu As IntPtr, ByVal wIDHiliteItem As Integer, ByVal wHilite As EMenuFlags) As Integer
    Private Declare Function DrawMenuBar Lib "user32" (ByVal hWnd As IntPtr) As Integer
    Private Declare Function InvalidateRgn Lib "user32" (ByVal hwnd As IntPtr, ByVal hRgn As IntPtr, ByVal bErase As Integer) As Integer

    Public Event FormClosed(ByVal sender As Object, ByVal args As System.EventArgs)
    ''' <summary>
    ''' Raised from the LastSelected and LastOpenMenu setters and on menu-loop messages. An argument
    ''' wrapping Nothing marks entering or leaving the menu loop rather than a particular item.
    ''' </summary>
    Public Event MenuItemSelected(ByVal sender As Object, ByVal args As BBComOverMenuItemArgs)
    Public Event TopMenuActivated(ByVal sender As Object, ByVal args As BBComOverMenuItemArgs)
    Public Event TopMenuDeactivated(ByVal sender As Object, ByVal args As BBComOverMenuItemArgs)

    ''' <summary>
    ''' Only a Form is accepted as the host. With a BBComMainMenu, the Provider setter hooks
    ''' provider events and builds the tree at once. Any other menu gets a root made from the
    ''' category's command, which Populate builds later.
    ''' </summary>
    Public Sub New(ByVal oMenu As System.Windows.Forms.Menu, ByVal oForm As Object, ByVal Provider As Eltelix.Core.BBCommands.BBCommandProvider, ByVal Category As String)
        MyBase.New()
        mParentMenu = oMenu
        If Not oForm Is Nothing AndAlso TypeOf oForm Is System.Windows.Forms.Form Then
            ' Setting Form subclasses the window now, or after its handle is created.
            Form = oForm
        End If
        If Not BBMainMenu() Is Nothing Then
            Me.Provider = Provider
        Else
            _CategoryName = Category
            mProvider = Provider
            ' Menus that are not main menus hook no provider events, so a change in provider
            ' content does not rebuild them by itself.
            mRootItem = New BBComMenuItem(mProvider.ImplementedCommand(_CategoryName))
            mRootItem.ShowShortcut = False
        End If
    End Sub

    ''' <summary>
    ''' Builds items only for a context menu. For a main menu the call does nothing, because the
    ''' Provider setter and the idle rebuild already handle that case.
    ''' </summary>
    Public Sub Populate()
        If Not BBContextMenu() Is Nothing Then
            mRootItem.BuildMenu(True, mParentMenu.MenuItems, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the root only when the provider or the category actually differs, so repeated calls
    ''' with the same values keep the built tree. The new root is marked as not a main menu and
    ''' stays unbuilt until Populate runs.
    ''' </summary>
    Public Sub ResetInfo(ByVal Provider As Eltelix.Core.BBCommands.BBCommandProvider, ByVal CategoryName As String)
        If (Not Provider Is mProvider) OrElse (_CategoryName <> CategoryName) Then
            mProvider = Provider
            _CategoryName = CategoryName
            mRootItem = New BBComMenuItem(mProvider.ImplementedCommand(_CategoryName))
            mRootItem.SetIsMainMenu(False)
            mRootItem.ShowShortcut = False
        End If
    End Sub

    ''' <summary>
    ''' Invalidate mode repaints just the cached menu rectangle through a synthetic WM_NCPAINT.
    ''' Otherwise DrawMenuBar asks Windows to redraw the whole bar.
    ''' </summary>
    Public Sub RedrawMenuBar(Optional ByVal bJustInvalidate As Boolean = False)
        If bJustInvalidate Then
            Me.reDirectToNCPAINT(True)
        Else
            DrawMenuBar(Me.Handle)
        End If
    End Sub

    ''' <summary>
    ''' Setting a different value rebuilds both theme managers and redraws the bar. Reading it also
    ''' requires the rebar theme, so a system that lacks that part reads as unthemed even when
    ''' theming was requested.
    ''' </summary>
    Public Property Themed() As Boolean
        Get
            Return mThemed AndAlso Not moRebarTheme Is Nothing
        End Get
        Set(ByVal value As Boolean)
            If mThemed <> value Then
                mThemed = value
                doThemeChanged()
            End If
        End Set
    End Property

    Friend ReadOnly Property TBTheme() As Eltelix.CoreUI.DrawingResources.BBThemeMgr
        Get
            Return moTBTheme
        End Get
    End Property

    Friend ReadOnly Property ReBarTheme() As Eltelix.CoreUI.DrawingResources.BBThemeMgr
        Get
            Return moRebarTheme
        End Get
    End Property

    ''' <summary>
    ''' Derives the bar from the window rectangle and the screen position of the client origin. The
    ''' side border is the client x minus the window left, the top border is taken as the same
    ''' width, the bar starts below border plus caption height, and it ends at the client top.
    ''' Example: window at (100,50), client origin at (108,100), caption 23: border 8, top
    ''' 50+8+23=81, height 100-81=19. bOffset makes the result window-relative.
    ''' </summary>
    Public Function getMenuBarRect(ByVal bOffset As Boolean) As Drawing.Rectangle
        Dim rcWin As API_RECT_STRUCT
        Dim rcClient As API_RECT_STRUCT
        Dim pt As API_POINT_STRUCT
        Dim wBorder As Integer
        Dim wWinBorder As Integer
        Dim wMenuHieght As Integer

        GetWindowRect(Me.Handle, rcWin)
        ' pt starts at (0,0), so after the call it holds the screen position of the client area's
        ' top-left corner.
        CPtToSPt(Me.Handle, pt)

        wMenuHieght = System.Windows.Forms.SystemInformation.CaptionHeight
        wBorder = pt.x - rcWin.Left
        wWinBorder = pt.y - (rcWin.Top + wBorder + wMenuHieght)
        getMenuBarRect = Drawing.Rectangle.FromLTRB(pt.x, (rcWin.Top + (wBorder + wMenuHieght)), rcWin.Right - wBorder, rcWin.Top + (wBorder + wMenuHieght) + wWinBorder)

        ' Clamps the bottom to the inside of the bottom border when the client origin lies below
        ' it.
        If rcWin.Bottom - wBorder < getMenuBarRect.Bottom Then
            getMenuBarRect = Drawing.Rectangle.FromLTRB(getMenuBarRect.X, getMenuBarRect.Y, getMenuBarRect.Right, rcWin.Bottom - wBorder)
        End If

        If bOffset Then
            getMenuBarRect.Offset(-rcWin.Left, -rcWin.Top)
        End If
    End Function

    ''' <summary>
    ''' RenderTopMenuItemBG and RenderToolbarBG both paint from this rectangle, so the menu bar and
    ''' a visible toolbar share one continuous themed background.
    ''' </summary>
    Friend Function MenuBarRect(ByVal bOffset As Boolean) As Drawing.Rectangle
        ' Rectangle of the area and whether or not the toolbar is part of it
        Dim r As System.Drawing.Rectangle = Me.getMenuBarRect(bOffset)
        ' Here we resize the rectangle to include the toolbar if the toolbar is visible
        If Not Me.Toolbar Is Nothing AndAlso Me.Toolbar.Visible Then
            r.Height = r.Height + Me.Toolbar.Height
        End If
        MenuBarRect = r
    End Function

    ''' <summary>
    ''' Linking a toolbar turns theming on and unlinking it turns theming off. Each change rebuilds
    ''' the themes. LinkedToolbar writes the same field without touching theming.
    ''' </summary>
    Public Property Toolbar() As BBToolbar
        Get
            Return mTB
        End Get
        Set(ByVal Value As BBToolbar)
            mTB = Value
            Me.Themed = Not Me.mTB Is Nothing AndAlso True
        End Set
    End Property

    ''' <summary>
    ''' Handlers on the previous form are removed first, so an old form cannot re-subclass this
    ''' window when it later creates a handle.
    ''' </summary>
    Friend Property Form() As System.Windows.Forms.Form
        Get
            Return mForm
        End Get
        Set(ByVal Value As System.Windows.Forms.Form)
            ReleaseHandlers()
            mForm = Value
            If Not mForm Is Nothing Then
                If mForm.IsHandleCreated Then
                    HandleNewHandle(mForm, System.EventArgs.Empty)
                Else
                    AddHandler mForm.HandleCreated, AddressOf HandleNewHandle
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Runs once, on the next idle after new provider content arrives. It unhooks itself and then
    ''' rebuilds the main menu items while the form returned by GetForm has its layout suspended, so
    ''' that form lays out only once after the rebuild.
    ''' </summary>
    Private Sub HandleTurnSuspendOff(ByVal sender As Object, ByVal args As System.EventArgs)
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf HandleTurnSuspendOff
        If Not Me.BBMainMenu() Is Nothing AndAlso Not BBMainMenu().GetForm Is Nothing Then
            BBMainMenu.GetForm.SuspendLayout()
        End If
        mRootItem.BuildMenu(False, mParentMenu.MenuItems)
        If Not Me.BBMainMenu() Is Nothing AndAlso Not BBMainMenu().GetForm Is Nothing Then
            BBMainMenu.GetForm.ResumeLayout()
        End If
    End Sub

    Private Sub HandleContent(ByVal sender As Object, ByVal args As System.EventArgs)
        'Somehow the windows form won't take a resume layout immediatly...I dunno why.  Various problems about overlapping the menubar
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf HandleTurnSuspendOff
        ' Removing the handler first means that several notifications arriving before the next
        ' idle still queue only one rebuild.
        AddHandler System.Windows.Forms.Application.Idle, AddressOf HandleTurnSuspendOff
    End Sub

    ''' <summary>
    ''' Clears the provider only when the sender is the current provider. That unhooks its events
    ''' and disposes the root tree.
    ''' </summary>
    Private Sub HandleDetach(ByVal sender As Object, ByVal args As System.EventArgs)
        If sender Is mProvider Then
            Me.Provider = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Assigning the same provider does nothing. Otherwise the old provider's events and any
    ''' pending idle rebuild are unhooked, and the old root is detached from its command and
    ''' disposed. A new root is then built from the provider's root command straight into the parent
    ''' menu. Assigning Nothing leaves no root.
    ''' </summary>
    Public Property Provider() As Eltelix.Core.BBCommands.BBCommandProvider
        Get
            Return mProvider
        End Get
        Set(ByVal Value As Eltelix.Core.BBCommands.BBCommandProvider)
            If Not Value Is mProvider Then
                'We need to turn off the current branch
                If Not mProvider Is Nothing Then
                    RemoveHandler mProvider.OnNewContent, AddressOf HandleContent
                    RemoveHandler mProvider.OnDetach, AddressOf HandleDetach
                    RemoveHandler System.Windows.Forms.Application.Idle, AddressOf HandleTurnSuspendOff
                End If

                If Not (mRootItem Is Nothing) Then
                    mRootItem.BBCommand = Nothing
                    mRootItem.Dispose()
                End If
                mRootItem = Nothing
                mProvider = Value
                If Not mProvider Is Nothing Then
                    AddHandler mProvider.OnNewContent, AddressOf HandleContent
                    AddHandler mProvider.OnDetach, AddressOf HandleDetach
                    mRootItem = New BBComMenuItem(mProvider.ImplementRoot)
                    mRootItem.SetIsMainMenu(True)
                    mRootItem.BuildMenu(False, mParentMenu.MenuItems)
                End If
            End If
        End Set
    End Property

    Public Property LinkedToolbar() As BBToolbar
        Get
            Return mTB
        End Get
        Set(ByVal Value As BBToolbar)
            mTB = Value
        End Set
    End Property

    ''' <summary>
    ''' Disposes both current themes and probes fresh ones. The rebar theme is opened with no window
    ''' and kept only if it defines a normal RebarBorder part. The toolbar theme is opened against
    ''' this window and kept only if it defines a normal button. Either one may end up Nothing, and
    ''' the bar is redrawn at the end in both cases.
    ''' </summary>
    Private Sub doThemeChanged()
        If Not moRebarTheme Is Nothing Then
            moRebarTheme.Dispose()
        End If
        moRebarTheme = Nothing
        If Not moTBTheme Is Nothing Then
            moTBTheme.Dispose()
        End If
        moTBTheme = Nothing

        Dim oNew As New BBThemeMgr(IntPtr.Zero, EThemeClass.Rebar)
        If oNew.IsPartDefined(EThemePart.RebarBorder, EGenericThemePartStates.Normal) Then
            moRebarTheme = oNew.Self
        Else
            oNew.Dispose()
        End If
        oNew = Nothing

        oNew = New BBThemeMgr(Me.Handle, EThemeClass.ToolBar)
        If oNew.IsPartDefined(EThemePart.ToolBarButton, EGenericThemePartStates.Normal) Then
            moTBTheme = oNew.Self
        Else
            oNew.Dispose()
        End If
        oNew = Nothing

        Me.RedrawMenuBar()
    End Sub

    ''' <summary>
    ''' Runs for the form's handle, called either directly from the Form setter or from
    ''' HandleCreated. ReleaseHandlers also drops any pending idle refresh or rebuild. The
    ''' HandleCreated hook is re-added so that a recreated handle gets subclassed again.
    ''' </summary>
    Private Sub HandleNewHandle(ByVal sender As Object, ByVal args As System.EventArgs)
        ReleaseHandlers()
        If Not mForm Is Nothing Then
            AddHandler mForm.HandleCreated, AddressOf HandleNewHandle
        End If
        If sender Is mForm Then
            AssignHandle(mForm.Handle)
        End If
        doThemeChanged()
    End Sub

    ''' <summary>
    ''' Builds a region, either the whole window rectangle or the cached menu rectangle shifted by
    ''' the window origin. It feeds that region to this class's WndProc as a WM_NCPAINT, so both the
    ''' custom painting and the default painting run with explicit geometry. The region is deleted
    ''' once the message returns.
    ''' </summary>
    Private Sub reDirectToNCPAINT(Optional ByVal bJustMenuRect As Boolean = False)
        Dim rcWin As API_RECT_STRUCT
        Dim hRgn As IntPtr
        GetWindowRect(Me.Handle, rcWin)
        Dim rcUpdate As API_RECT_STRUCT = rcWin
        If bJustMenuRect Then
            rcUpdate = New API_RECT_STRUCT(mMenuRect.X + rcWin.Left, mMenuRect.Y + rcWin.Top, mMenuRect.Width, mMenuRect.Height)
        End If
        hRgn = CreateRectRgn(rcUpdate.Left, rcUpdate.Top, rcUpdate.Right, rcUpdate.Bottom)
        Me.WndProc(System.Windows.Forms.Message.Create(Me.Handle, WM_NCPAINT, hRgn, IntPtr.Zero))
        DeleteObject(hRgn)
    End Sub

    ''' <summary>
    ''' One-shot idle handler queued by InvalidateTopItem. Repainting at idle merges several
    ''' invalidations into a single paint of the menu rectangle.
    ''' </summary>
    Private Sub HandleTopMenuRefresh(ByVal sender As Object, ByVal args As EventArgs)
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf HandleTopMenuRefresh
        Me.RedrawMenuBar(True)
    End Sub

    ''' <summary>
    ''' The item is checked only for Nothing. The whole menu rectangle is repainted, not just that
    ''' item's area.
    ''' </summary>
    Public Sub InvalidateTopItem(ByVal oMnuItem As BBComMenuItem)
        If Not oMnuItem Is Nothing AndAlso (Not mForm Is Nothing) AndAlso (Not mForm.Menu Is Nothing) Then
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf HandleTopMenuRefresh
            AddHandler System.Windows.Forms.Application.Idle, AddressOf HandleTopMenuRefresh
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the wrapped menu is of another type. WndProc, idle polling and
    ''' background painting all depend on a non-Nothing result here.
    ''' </summary>
    Private Function BBMainMenu() As BBComMainMenu
        If Not mParentMenu Is Nothing AndAlso TypeOf mParentMenu Is BBComMainMenu Then
            Return DirectCast(mParentMenu, BBComMainMenu)
        End If
    End Function

    Private Function BBContextMenu() As BBComContextMenu
        If Not mParentMenu Is Nothing AndAlso TypeOf mParentMenu Is BBComContextMenu Then
            Return DirectCast(mParentMenu, BBComContextMenu)
        End If
    End Function

    ''' <summary>
    ''' Paints into the main menu handler's MenuBarRect(True), which is window-relative and includes
    ''' a visible toolbar. It returns the default False when the menu is not a main menu.
    ''' </summary>
    Public Function RenderTopMenuItemBG(ByVal gr As Drawing.Graphics, ByVal clip As Rectangle) As Boolean
        If Not BBMainMenu() Is Nothing Then
            Return Me.RenderBarBG(gr, BBMainMenu.Handler.MenuBarRect(True), clip, Drawing.Point.Empty)
        End If
    End Function

    ''' <summary>
    ''' Moves the screen-coordinate bar rectangle by the point NegativePt gives for the toolbar's
    ''' screen position, so that the toolbar paints its slice of the shared background.
    ''' </summary>
    Friend Sub RenderToolbarBG(ByVal gr As Drawing.Graphics, ByVal bounds As Rectangle, ByVal ScreenPt As System.Drawing.Point)
        Dim r As System.Drawing.Rectangle = Me.MenuBarRect(False)
        r.Offset(Eltelix.CoreUI.DrawingResources.DrawHelpers.NegativePt(ScreenPt))
        Me.RenderBarBG(gr, r, bounds, Drawing.Point.Empty)
    End Sub

    ''' <summary>
    ''' Fills bounds with the rebar theme's normal border part, limited to clip, and disposes the
    ''' per-draw theme item right after. It returns False without drawing when there is no main menu
    ''' or theming is off. WM_NCPAINT uses that result to decide whether to draw the items and cut
    ''' the bar from the region.
    ''' </summary>
    Private Function RenderBarBG(ByVal gr As Drawing.Graphics, ByVal bounds As Rectangle, ByVal clip As Rectangle, ByVal offsetpt As Drawing.Point) As Boolean
        If BBMainMenu() Is Nothing OrElse Not Me.Themed Then
            Return False
        End If
        bounds.Offset(offsetpt)
        With Me.moRebarTheme
            With .Item(gr, bounds, EThemePart.RebarBorder, EGenericThemePartStates.Normal, clip)
                .FillBackground()
                .Dispose()
            End With
        End With
        Return True
    End Function

    ''' <summary>
    ''' Subtracts every visible top-level item's screen rectangle from the caller's region in place,
    ''' so painting with that region afterwards leaves the items alone. A zero region, a missing
    ''' form or menu, or a zero menu handle leaves the region unchanged.
    ''' </summary>
    Friend Sub RemoveMenuItemRects(ByVal hRgn As IntPtr)
        If hRgn.Equals(IntPtr.Zero) Then
            Exit Sub
        End If
        If (Not mForm Is Nothing) AndAlso (Not mForm.Menu Is Nothing) Then
            Dim hMenu As IntPtr = mForm.Menu.Handle
            If Not hMenu.Equals(IntPtr.Zero) Then
                Dim oMnuItm As System.Windows.Forms.MenuItem
                Dim hRec As IntPtr
                Dim API_rect As API_RECT_STRUCT
                For Each oMnuItm In mForm.Menu.MenuItems
                    If oMnuItm.Visible Then
                        GetMenuItemRect(Me.Handle, hMenu, oMnuItm.Index, API_rect)
                        hRec = CreateRectRgn(API_rect.Left, API_rect.Top, API_rect.Right, API_rect.Bottom)
                        ' The destination is also the first source, so the difference is applied
                        ' in place and the temporary item region can be deleted straight away.
                        CombineRgn(hRgn, hRgn, hRec, RGN_DIFF)
                        DeleteObject(hRec)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redraws one top-level item directly on the window DC. GetMenuItemRect gives screen
    ''' coordinates, which are shifted by the negated window origin so they fit the window DC. Any
    ''' exception is swallowed, and Finally releases the graphics object and the DC.
    ''' </summary>
    Friend Sub RenderTopMenuItem(ByVal oMnuItem As BBComMenuItem)
        If Me.mForm Is Nothing Then
            Exit Sub
        End If
        If mForm.Menu Is Nothing Then
            Exit Sub
        End If
        If oMnuItem Is Nothing Then
            Exit Sub
        End If
        Dim hMenu As IntPtr = Me.mForm.Menu.Handle

        If hMenu.Equals(IntPtr.Zero) Then
            Exit Sub
        End If
        Dim oG As System.Drawing.Graphics
        Dim stMine As IntPtr
        Try
            stMine = GetWindowDC(Me.Handle)
            If stMine.Equals(IntPtr.Zero) Then
                Exit Sub
            End If
            oG = Drawing.Graphics.FromHdc(stMine)

            Dim rcClip As System.Drawing.Rectangle = Me.mMenuRect
            Dim wJustClip As System.Drawing.Rectangle = rcClip
            Dim wBounds As API_RECT_STRUCT
            GetWindowRect(Me.Handle, wBounds)
            wJustClip.Offset(wBounds.Left, wBounds.Top)
            Dim ptOffset As New Drawing.Point(-wBounds.Left, -wBounds.Top)

            Dim itemRectApi As API_RECT_STRUCT
            Dim itemRect As System.Drawing.Rectangle
            GetMenuItemRect(Me.Handle, hMenu, oMnuItem.Index, itemRectApi)
            itemRect = Drawing.Rectangle.FromLTRB(itemRectApi.Left, itemRectApi.Top, itemRectApi.Right, itemRectApi.Bottom)
            itemRect.Offset(ptOffset)
            oMnuItem.InvokeDrawItem(oG, itemRect)

        Catch
            'Don't want to kill the app
        Finally
            If Not oG Is Nothing Then
                oG.Dispose()
            End If
            If Not stMine.Equals(IntPtr.Zero) Then
                ReleaseDC(Me.Handle, stMine)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Takes a screen point and returns Nothing unless it lies inside the bar. Otherwise it walks
    ''' the top-level items and returns the first visible one whose screen rectangle contains the
    ''' point. A missing form, menu or menu handle also gives Nothing.
    ''' </summary>
    Friend Function TopItemHitTest(ByVal pt As Point) As System.Windows.Forms.MenuItem
        If mForm Is Nothing Then
            Exit Function
        End If
        If mForm.Menu Is Nothing Then
            Exit Function
        End If

        'first make sure the pt is in the menu area
        If Not Me.getMenuBarRect(False).Contains(pt) Then
            Exit Function
        End If

        Dim itemRectApi As API_RECT_STRUCT
        Dim hMMenu As IntPtr = mForm.Menu.Handle
        Dim oReturn As System.Windows.Forms.MenuItem
        Dim nIndex As Integer
        If Not hMMenu.Equals(IntPtr.Zero) Then
            Dim oMnuItm As System.Windows.Forms.MenuItem
            For Each oMnuItm In mForm.Menu.MenuItems
                If oMnuItm.Visible Then
                    GetMenuItemRect(Me.Handle, hMMenu, nIndex, itemRectApi)
                    If Drawing.Rectangle.FromLTRB(itemRectApi.Left, itemRectApi.Top, itemRectApi.Right, itemRectApi.Bottom).Contains(pt) Then
                        oReturn = oMnuItm
                        Exit For
                    End If
                End If
                ' The counter advances for every item, visible or not, and is passed as the
                ' position to GetMenuItemRect.
                nIndex += 1
            Next
        End If

        Return oReturn
    End Function

    ''' <summary>
    ''' Asks each visible BBComMenuItem on the bar to draw itself at its GetMenuItemRect rectangle
    ''' shifted by offsetpt. WndProc passes the negated window origin, which turns screen rectangles
    ''' into window-DC coordinates. Other MenuItem types are skipped but still advance the position
    ''' counter.
    ''' </summary>
    Friend Sub RenderMenuItems(ByVal gr As Drawing.Graphics, ByVal offsetpt As Drawing.Point)
        If gr Is Nothing OrElse Me.mForm Is Nothing OrElse mForm.Menu Is Nothing Then
            Exit Sub
        End If
        Dim hMMenu As IntPtr = mForm.Menu.Handle
        If Not hMMenu.Equals(IntPtr.Zero) Then
            Dim oMnuItm As System.Windows.Forms.MenuItem
            Dim nIndex As Integer
            Dim itemRectApi As API_RECT_STRUCT
            Dim itemRect As Drawing.Rectangle
            For Each oMnuItm In mForm.Menu.MenuItems
                If TypeOf oMnuItm Is BBComMenuItem AndAlso oMnuItm.Visible Then
                    GetMenuItemRect(Me.Handle, hMMenu, nIndex, itemRectApi)
                    itemRect = Drawing.Rectangle.FromLTRB(itemRectApi.Left, itemRectApi.Top, itemRectApi.Right, itemRectApi.Bottom)
                    itemRect.Offset(offsetpt)
                    DirectCast(oMnuItm, BBComMenuItem).InvokeDrawItem(gr, itemRect)
                End If
                nIndex += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Decodes a WM_MENUSELECT: the low word of WParam is the id or position, the high word holds
    ''' the flags, and LParam is the menu handle. System-menu selections yield Nothing. A closing
    ''' menu sends flags of all ones, which include MF_SYSMENU, so it yields Nothing too. Ids at or
    ''' below WM_MENUBASE are treated as a position: for example, id 2 looks up the submenu at
    ''' position 2 of that menu. Larger ids are matched by scanning that menu's positions for an
    ''' equal command id.
    ''' </summary>
    Private Function MenuItemForMsg(ByVal m As System.Windows.Forms.Message) As System.Windows.Forms.MenuItem
        Dim wMenuID As Int32
        Dim wFlags As EMenuFlags
        Dim hSysMenu As IntPtr
        wMenuID = GetLoWord(m.WParam)
        wFlags = CType(GetHiWord(m.WParam), EMenuFlags)
        hSysMenu = m.LParam

        If ((wFlags And EMenuFlags.MF_SYSMENU) = EMenuFlags.MF_SYSMENU) Then
            Exit Function
        End If

        Dim oMnuItm As System.Windows.Forms.MenuItem
        If wMenuID <= WM_MENUBASE Then
            oMnuItm = mParentMenu.FindMenuItem(0, New IntPtr(GetSubMenu(hSysMenu, wMenuID)))
        Else
            Dim smi As System.Windows.Forms.Menu.MenuItemCollection
            Dim smiContainer As MenuItem = mParentMenu.FindMenuItem(0, hSysMenu)

            If Not smiContainer Is Nothing Then
                smi = smiContainer.MenuItems
            ElseIf mParentMenu.Handle.Equals(hSysMenu) Then
                smi = mParentMenu.MenuItems
            End If

            If Not smi Is Nothing Then
                Dim n As Int32
                For n = 0 To smi.Count - 1
                    If GetMenuItemID(hSysMenu, n) = wMenuID Then
                        oMnuItm = smi(n)
                        Exit For
                    End If
                Next
            End If
        End If

        Return oMnuItm
    End Function

    ''' <summary>
    ''' A change raises TopMenuDeactivated for the old item before TopMenuActivated for the new one.
    ''' Setting the same item again raises nothing.
    ''' </summary>
    Public Property LastOpenMenu() As BBComMenuItem
        Get
            Return mLastOpenMenu
        End Get
        Set(ByVal Value As BBComMenuItem)
            If Not Value Is mLastOpenMenu Then
                Dim oOldMnu As BBComMenuItem = mLastOpenMenu
                mLastOpenMenu = Value
                If Not oOldMnu Is Nothing Then
                    RaiseEvent TopMenuDeactivated(Me, New BBComOverMenuItemArgs(oOldMnu))
                End If
                If Not mLastOpenMenu Is Nothing Then
                    RaiseEvent TopMenuActivated(Me, New BBComOverMenuItemArgs(mLastOpenMenu))
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property Menu() As System.Windows.Forms.Menu
        Get
            Return mParentMenu
        End Get
    End Property

    ''' <summary>
    ''' MenuItemSelected fires only when the value changes, but the open-menu reset below runs on
    ''' every set. Selecting Nothing closes the open menu. Reselecting the open top item itself also
    ''' clears LastOpenMenu, which raises TopMenuDeactivated.
    ''' </summary>
    Public Property LastSelected() As BBComMenuItem
        Get
            Return mLastSelected
        End Get
        Set(ByVal Value As BBComMenuItem)
            If Not Value Is mLastSelected Then
                mLastSelected = Value
                RaiseEvent MenuItemSelected(Me, New BBComOverMenuItemArgs(mLastSelected))
            End If
            If mLastSelected Is Nothing Then
                LastOpenMenu = Nothing
            ElseIf (Not Value Is Nothing) AndAlso (Value Is LastOpenMenu) Then
                LastOpenMenu = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' True while HandleIdle is hooked to Application.Idle. The polling rides on idle events rather
    ''' than on a Win32 timer.
    ''' </summary>
    Private mTimerSet As Boolean

    Private Sub StopTimer()
        If mTimerSet Then
            mTimerSet = False
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf HandleIdle
        End If
    End Sub

    ''' <summary>
    ''' StopTimer leaves the flag False, so the inner check always passes when there is a main menu,
    ''' and the handler is attached exactly once.
    ''' </summary>
    Private Sub StartTimer()
        StopTimer()
        'We only timer on the main menu
        If Not BBMainMenu() Is Nothing Then
            If Not mTimerSet Then
                AddHandler System.Windows.Forms.Application.Idle, AddressOf HandleIdle
                mTimerSet = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each idle pass hit-tests the current mouse position. Once the pointer is outside the window
    ''' no hit-test messages arrive, so this polling is what notices the mouse leaving an item. A
    ''' missing form or an open menu unhooks the polling instead.
    ''' </summary>
    Private Sub HandleIdle(ByVal sender As Object, ByVal args As System.EventArgs)
        'We only care about idle on the main form!
        If Not mForm Is Nothing AndAlso Not mbMenuMode Then
            'We need to be very careful about when this occurs.
            'We want to poll our current state by looking for 
            'when the mouse is moving over a menu item or if we have a current submenu open
            LastFlyOver = TopItemHitTest(System.Windows.Forms.Control.MousePosition)
        Else
            StopTimer()
        End If
    End Sub

    ''' <summary>
    ''' On a change, polling stops, the old item's highlight is cleared and the new item is
    ''' highlighted by position. Polling then restarts only while some item is hovered. Moving off
    ''' every item while no menu is open also sets LastSelected to Nothing, which in turn clears
    ''' LastOpenMenu.
    ''' </summary>
    Private Property LastFlyOver() As System.Windows.Forms.MenuItem
        Get
            Return mFlyOver
        End Get
        Set(ByVal Value As System.Windows.Forms.MenuItem)
            If Not Value Is mFlyOver Then
                StopTimer()
                If Not mFlyOver Is Nothing AndAlso Not mForm Is Nothing AndAlso (Not mForm.Menu Is Nothing) Then
                    HiliteMenuItem(Me.Handle, mForm.Menu.Handle, mFlyOver.Index, EMenuFlags.MF_BYPOSITION)
                End If
                mFlyOver = Value
                If Not mFlyOver Is Nothing AndAlso Not mForm Is Nothing AndAlso (Not mForm.Menu Is Nothing) Then
                    HiliteMenuItem(Me.Handle, mForm.Menu.Handle, mFlyOver.Index, EMenuFlags.MF_BYPOSITION Or EMenuFlags.MF_HILITE)
                End If
                If Not mFlyOver Is Nothing Then
                    Me.StartTimer()
                ElseIf Not mbMenuMode Then
                    LastSelected = Nothing
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set while WndProc is handling a message and cleared on every exit path, including the early
    ''' ones.
    ''' </summary>
    Private mbInMsg As Boolean

    ''' <summary>
    ''' Custom handling runs only when the wrapped menu is a BBComMainMenu; other menus go straight
    ''' to default processing. Messages that fall out of the Select reach MyBase.WndProc at the end.
    ''' Destroy, activate and calc-size make their own base call and return early.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        'We're trying to paint our own toprow through the nc functions, capture the hitpts...
        mbInMsg = True
        If Not BBMainMenu() Is Nothing Then
            Select Case m.Msg
                ' The handle is released after default destroy processing, so this object stops
                ' receiving messages for a window that is going away.
                Case WM_NCDESTROY, WM_DESTROY
                    mbInMsg = False
                    MyBase.WndProc(m)
                    Me.ReleaseHandle()
                    Exit Sub
                Case WM_THEMECHANGED
                    doThemeChanged()

                ' A real update region, meaning neither zero nor 1, is painted here. The
                ' background and items are drawn clipped to that region, and then the menu
                ' rectangle is cut from it so the default non-client painting that follows leaves
                ' them alone. A zero or whole-window value is instead turned into an explicit
                ' window-sized region and sent back through this method.
                Case WM_NCPAINT
                    If Not m.WParam.Equals(IntPtr.Zero) Then
                        If Not m.WParam.Equals(New IntPtr(1)) Then ' 1 = the entire rgn
                            Dim stMine As IntPtr = GetWindowDC(Me.Handle)
                            If stMine.Equals(IntPtr.Zero) Then
                                Exit Select
                            End If
                            Dim oG As System.Drawing.Graphics = Drawing.Graphics.FromHdc(stMine)
                            Dim rgnMsg As System.Drawing.Region = Drawing.Region.FromHrgn(m.WParam)
                            Dim rcClip As System.Drawing.Rectangle = Me.mMenuRect
                            Dim wJustClip As System.Drawing.Rectangle = rcClip
                            Dim wBounds As API_RECT_STRUCT
                            GetWindowRect(Me.Handle, wBounds)
                            wJustClip.Offset(wBounds.Left, wBounds.Top)
                            ' The update region arrives in screen coordinates. Translating it by
                            ' the negated window origin makes it match the window DC.
                            rgnMsg.Translate(-wBounds.Left, -wBounds.Top)
                            oG.SetClip(rgnMsg, Drawing.Drawing2D.CombineMode.Intersect)
                            rgnMsg.Dispose()
                            ' When no background was painted because there is no theme, nothing is
                            ' cut from the region, and default painting draws the bar normally.
                            If Me.RenderTopMenuItemBG(oG, rcClip) Then
                                Me.RenderMenuItems(oG, New Drawing.Point(-wBounds.Left, -wBounds.Top))
                                oG.Dispose()
                                Me.ReleaseDC(Me.Handle, stMine)
                                Dim hRgn As IntPtr
                                ' wJustClip is the menu rectangle moved back to screen
                                ' coordinates, to match the region held in WParam.
                                hRgn = CreateRectRgn(wJustClip.X, wJustClip.Y, wJustClip.Right, wJustClip.Bottom)
                                'Keep us from rendering menu items
                                CombineRgn(m.WParam, m.WParam, hRgn, RGN_DIFF)
                                DeleteObject(hRgn)
                            Else
                                oG.Dispose()
                                Me.ReleaseDC(Me.Handle, stMine)
                            End If
                            Exit Select
                        End If
                    End If
                    ' No base call follows, because the synthetic message has already passed
                    ' through this method and default processing.
                    Me.reDirectToNCPAINT()
                    mbInMsg = False
                    Exit Sub

                Case WM_NCACTIVATE
                    'Eventually we'll use this msg to change the flyover when we are not over the menu
                    'and we need special handling for the sysmenu
                    MyBase.WndProc(m)
                    ' After the default activation handling, the menu rectangle is repainted
                    ' through the custom path so the themed bar shows again.
                    Me.reDirectToNCPAINT(True)
                    mbInMsg = False
                    Exit Sub

                ' The base call runs first, so the new frame layout is in place before the bar
                ' rectangle is measured and cached.
                Case WM_NCCALCSIZE
                    mbInMsg = False
                    MyBase.WndProc(m)
                    'We are only excluding the top left corner...which is what counts
                    mMenuRect = Me.getMenuBarRect(True)
                    Exit Sub

                Case WM_NCHITTEST
                    If Not mbMenuMode Then
                        ' LParam carries the screen coordinates in its low and high words, which
                        ' is what TopItemHitTest expects.
                        Me.LastFlyOver = Me.TopItemHitTest(New Drawing.Point(GetLoWord(m.LParam), GetHiWord(m.LParam)))
                    End If

                Case WM_ENTERMENULOOP
                    'This isn't always sent when entering the menu though
                    StopTimer()
                    mbMenuMode = True
                    ' An argument wrapping Nothing signals that menu mode has started without
                    ' naming an item.
                    RaiseEvent TopMenuActivated(Me, New BBComOverMenuItemArgs(Nothing))

                Case WM_EXITMENULOOP
                    'Just incase the user escapes out of the selection without selecting an item
                    mbMenuMode = False
                    ' Listeners are told that no item is selected, and LastOpenMenu is cleared,
                    ' which raises TopMenuDeactivated if a menu was open. Because mbMenuMode is
                    ' already False, clearing a still-hovered flyover also clears LastSelected.
                    RaiseEvent MenuItemSelected(Me, New BBComOverMenuItemArgs(Nothing))
                    Me.LastOpenMenu = Nothing
                    Me.LastFlyOver = Nothing
                    RaiseEvent TopMenuActivated(Me, New BBComOverMenuItemArgs(Nothing))

                Case WM_INITMENUPOPUP
                    'We get this when an item gets expanded.
                    If Not LastSelected Is Nothing AndAlso Not mParentMenu Is Nothing Then
                        ' Only a direct child of the parent menu counts as an opened top-level
                        ' menu. Nested popups leave LastOpenMenu unchanged.
                        If mParentMenu.MenuItems.Contains(Me.LastSelected) Then
                            LastOpenMenu = LastSelected
                        End If
                    End If

                Case WM_MENUSELECT
                    ' A Nothing result, from the system menu, a closing menu or no match, also
                    ' clears LastOpenMenu through the setter.
                    LastSelected = MenuItemForMsg(m)

            End Select
        End If
        mbInMsg = False
        MyBase.WndProc(m)
    End Sub


    ''' <summary>
    ''' ReleaseHandlers runs before mForm is cleared, because it needs the form in order to remove
    ''' the HandleCreated hook. Errors from ReleaseHandle are swallowed so the themes and the root
    ''' tree still get disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not mProvider Is Nothing Then
            RemoveHandler mProvider.OnNewContent, AddressOf HandleContent
            RemoveHandler mProvider.OnDetach, AddressOf HandleDetach
        End If
        ReleaseHandlers()
        mForm = Nothing
        mParentMenu = Nothing
        If Not moTBTheme Is Nothing Then
            moTBTheme.Dispose()
        End If
        If Not moRebarTheme Is Nothing Then
            moRebarTheme.Dispose()
        End If
        moTBTheme = Nothing
        moRebarTheme = Nothing
        Try
            Me.ReleaseHandle()
        Catch ex As Exception
        End Try
        If Not mRootItem Is Nothing Then
            mRootItem.Dispose()
            mRootItem = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Removes the pending idle refresh, the pending idle rebuild and the current form's
    ''' HandleCreated hook. Idle polling for hover is left to StopTimer.
    ''' </summary>
    Private Sub ReleaseHandlers()
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf HandleTopMenuRefresh
        If Not Me.mForm Is Nothing Then
            RemoveHandler mForm.HandleCreated, AddressOf HandleNewHandle
        End If
        RemoveHandler Application.Idle, AddressOf HandleTurnSuspendOff
    End Sub

End Class
End Namespace 'BBComHandlers
