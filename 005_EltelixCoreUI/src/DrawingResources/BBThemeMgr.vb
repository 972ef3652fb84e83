' Wraps the uxtheme visual-style API for Windows Forms drawing, translating local enums into the
' class names, part numbers, state numbers and property IDs the API expects. A BBThemeMgr instance
' opens one theme handle for a window and a list of control classes, then answers colour, integer
' and part-defined queries against it. Its default indexer hands out ThemePartWithState objects
' that pair that handle with a part, a state, a Graphics wrapper and a rectangle, and those
' objects do the actual drawing and measuring. Shared state covers a per-thread override of the
' application's theme properties and a process-wide cache of whether a manifest file sits beside
' the executable. The expected order is: construct the manager, take part objects from it, dispose
' each part object, then dispose the manager, which closes the handle. Most methods fall back to
' zero, black, empty, False or the input size when the handle is zero or the API call fails or
' throws.
#Region "Imports"
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.IO
Imports Eltelix.CoreUI.DrawingResources.DrawHelpers
Imports System.ComponentModel
#End Region

Namespace DrawingResources

    ''' <summary>
    ''' Holds one theme handle, opened in the constructor and closed in Dispose; the shared members
    ''' work without an instance and only deal with whether theming is possible and with the
    ''' application-wide theme properties.
    ''' </summary>
    Public Class BBThemeMgr
        Implements IDisposable


#Region "Variables, Types, Enums"

#Region "Member Variables"
        ''' <summary>
        ''' Handle returned by OpenThemeData, or IntPtr.Zero when themes cannot be applied, the
        ''' class was None, or the open failed; the outer query methods test it through
        ''' ThemeAvailable, and only Dispose closes it.
        ''' </summary>
        Private mhTheme As IntPtr

        ''' <summary>
        ''' ThreadStatic, so each thread starts with False and sees only the value it set itself.
        ''' </summary>
        <ThreadStatic()> _
        Private Shared mOverrideXPThemes As Boolean
        ''' <summary>
        ''' Theme application properties that were in effect before the override was switched on,
        ''' kept so turning the override off can restore them; None means there is nothing to
        ''' restore.
        ''' </summary>
        <ThreadStatic()> _
        Private Shared mThemeAppProps As EThemeAppProps
        ''' <summary>
        ''' Cache of the manifest check: 0 means not checked yet, 1 means the file was found, 2
        ''' means it was not; it is not thread-static and is never reset once set, so later changes
        ''' to the file are not seen.
        ''' </summary>
        Private Shared miManifestExists As Integer
#End Region

#Region "Structures"

        ''' <summary>
        ''' Two sequential Int32 fields in the same order as a Win32 POINT.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Structure API_POINT_STRUCT
            Public x As Int32
            Public y As Int32
            <Description("Initializes a new instance of the API_POINT_STRUCT structure.")> _
            Public Sub New(ByVal ix As Int32, ByVal iy As Int32)
                Me.x = ix
                Me.y = iy
            End Sub
            <Description("Initializes a new instance of the API_POINT_STRUCT structure.")> _
            Public Sub New(ByVal source As Point)
                Me.New(source.X, source.Y)
            End Sub
        End Structure

        ''' <summary>
        ''' Stores edges rather than a size, in the field order of a Win32 RECT, so it can be passed
        ''' ByRef to the uxtheme calls, which read it and in some cases write it back.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Structure API_RECT_STRUCT
            Public Left As Int32
            Public Top As Int32
            Public Right As Int32
            Public Bottom As Int32
            <Description("Initializes a new instance of the API_RECT_STRUCT structure.")> _
            Public Sub New(ByVal x As Int32, ByVal y As Int32, ByVal width As Int32, ByVal height As Int32)
                ' Converts position plus size into edges: x 10, y 20, width 30, height 40 gives
                ' Left 10, Top 20, Right 40, Bottom 60.
                Me.Left = x
                Me.Top = y
                Me.Right = x + width
                Me.Bottom = y + height
            End Sub
            <Description("Initializes a new instance of the API_RECT_STRUCT structure.")> _
            Public Sub New(ByVal source As Rectangle)
                Me.New(source.X, source.Y, source.Width, source.Height)
            End Sub
            ''' <summary>
            ''' Turns edges back into a Rectangle: Left 10, Top 20, Right 40, Bottom 60 gives X 10,
            ''' Y 20, Width 30, Height 40.
            ''' </summary>
            Public Function ToRectangle() As Rectangle
                Return Rectangle.FromLTRB(Left, Top, Right, Bottom)
            End Function
            Public Function Width() As Int32
                Return (Right - Left)
            End Function
            Public Function Height() As Int32
                Return (Bottom - Top)
            End Function
            ''' <summary>
            ''' Moves opposite edges by the same amount so Width and Height stay unchanged;
            ''' Offset(5, -2) on Left 10, Right 40 gives 15 and 45.
            ''' </summary>
            Public Sub Offset(ByVal x As Int32, ByVal y As Int32)
                Left += x
                Right += x
                Top += y
                Bottom += y
            End Sub
        End Structure

        ''' <summary>
        ''' Output buffer for GetThemePartSize; ThemePartSize turns cx and cy into a Size.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Private Structure API_SIZE_STRUCT
            Public cx As Integer
            Public cy As Integer
        End Structure


#End Region

#Region "ENUMS"

        ''' <summary>
        ''' Several Win32 constant families share this one Flags enum, and their values collide
        ''' (DT_BOTTOM and BF_BOTTOM are both 8, BDR_INNER and BF_BOTTOMRIGHT are both &amp;HC), so
        ''' a value does not say which family it came from; only the API it is passed to gives it
        ''' meaning.
        ''' </summary>
        <DescriptionAttribute("Represents a collection of Windows messages and related constants.")> _
        <FlagsAttribute()> _
        Public Enum EDrawTextFlags
            BDR_INNER = &HC
            BDR_RAISED = &H5
            BDR_OUTER = &H3
            BDR_RAISEDINNER = &H4
            BDR_RAISEDOUTER = &H1
            BDR_SUNKEN = &HA
            BDR_SUNKENINNER = &H8
            BDR_SUNKENOUTER = &H2
            BF_ADJUST = &H2000
            BF_BOTTOM = &H8
            BF_BOTTOMLEFT = &H9
            BF_BOTTOMRIGHT = &HC
            BF_DIAGONAL = &H10
            BF_DIAGONAL_ENDBOTTOMLEFT = &H19
            BF_DIAGONAL_ENDBOTTOMRIGHT = &H1C
            BF_DIAGONAL_ENDTOPLEFT = &H13
            BF_DIAGONAL_ENDTOPRIGHT = &H16
            BF_FLAT = &H4000
            BF_LEFT = &H1
            BF_MIDDLE = &H800
            BF_MONO = &H8000
            BF_RECT = &HF
            BF_RIGHT = &H4
            BF_SOFT = &H1000
            BF_TOP = &H2
            BF_TOPLEFT = &H3
            BF_TOPRIGHT = &H6
            DT_BOTTOM = &H8
            DT_CALCRECT = &H400
            DT_CENTER = &H1
            DT_EDITCONTROL = &H2000
            DT_END_ELLIPSIS = &H8000
            DT_EXPANDTABS = &H40
            DT_EXTERNALLEADING = &H200
            DT_HIDEPREFIX = &H100000
            DT_LEFT = &H0
            DT_MODIFYSTRING = &H10000
            DT_NOCLIP = &H100
            DT_NOFULLWIDTHCHARBREAK = &H80000
            DT_NOPREFIX = &H800
            DT_PATH_ELLIPSIS = &H4000
            DT_PREFIXONLY = &H200000
            DT_RIGHT = &H2
            DT_RTLREADING = &H20000
            DT_SINGLELINE = &H20
            DT_TABSTOP = &H80
            DT_TOP = &H0
            DT_VCENTER = &H4
            DT_WORDBREAK = &H10
            DT_WORD_ELLIPSIS = &H40000
            DTT_GRAYED = &H1

            EC_LEFTMARGIN = &H1
            EC_RIGHTMARGIN = &H2
            ''' <summary>
            ''' These four are built with Or from the BDR_ members above, so changing a BDR_ value
            ''' changes them too; for example 1 Or 8 gives EDGE_BUMP.
            ''' </summary>
            EDGE_BUMP = (BDR_RAISEDOUTER Or BDR_SUNKENINNER)    'Returns 9
            EDGE_ETCHED = (BDR_SUNKENOUTER Or BDR_RAISEDINNER)  'Returns 6
            EDGE_RAISED = (BDR_RAISEDOUTER Or BDR_RAISEDINNER)  'Returns 5
            EDGE_SUNKEN = (BDR_SUNKENOUTER Or BDR_SUNKENINNER)  'Returns 10

            EM_GETMARGINS = &HD4
            EM_SETMARGINS = &HD3   'See this for useful usage example: http://www.codeproject.com/KB/tips/EditBoxPadding.aspx

            ''' <summary>
            ''' Written as arithmetic from fixed numbers, so HDN_BEGINTRACK is -326 and
            ''' HDN_ITEMCHANGING is -320; none of them refers to HDN_FIRST, so editing that member
            ''' moves none of them.
            ''' </summary>
            HDN_BEGINTRACK = -306 - 20
            HDN_DIVIDERDBLCLICK = -305 - 20
            HDN_ENDTRACK = -307 - 20
            HDN_FIRST = -300
            HDN_ITEMCHANGING = -300 - 20

            LVM_FIRST = &H1000  ' List view messages, next message though LVM_GETCOLUMN
            ''' <summary>
            ''' &amp;H1000 + 25 gives &amp;H1019, that is 4121.
            ''' </summary>
            LVM_GETCOLUMN = (LVM_FIRST + 25)

            WM_HSCROLL = &H114
            WM_MYSTERY = &H2111
            WM_NOTIFY = &H4E
            WM_PAINT = &HF
            WM_THEMECHANGED = &H31A
            WM_VSCROLL = &H115
            WM_WHEEL = &H20A

            WS_BORDER = &H800000
            WS_EX_CLIENTEDGE = &H200

        End Enum

        ''' <summary>
        ''' The numeric value of each member is the index into EThemeClassToClassName, so None, at
        ''' 0, picks the empty first entry.
        ''' </summary>
        <DescriptionAttribute("The base control classes under Windows XP.")> _
        Public Enum EThemeClass
            None = 0
            ' UX Theme API supports the following classes
            Button
            Clock
            ComboBox
            Edit
            ExplorerBar
            Globals
            Header
            ListView

            Menu
            MenuBand
            Page
            Progress
            Rebar
            ScrollBar
            Spin

            StartPanel
            Status
            Tab
            TaskBand
            TaskBar
            ToolBar
            ToolTip

            TrackBar
            TrayNotify
            TreeView
            Window
            OptionsBar
            ' END - UX Theme API supports the following classes
        End Enum

        ''' <summary>
        ''' Indexed by EThemeClass value, so there must be one name per member in the same order;
        ''' Edit is 4 and gives "EDIT". Adding an enum member without inserting a name here gives
        ''' the following members wrong names, and the last one an index out of range in
        ''' ThemeClassString.
        ''' </summary>
        <Description("Maps EThemeClass to the Class Name used by UXTheme.")> _
        Private Shared EThemeClassToClassName() As String = New String() { _
            "", "BUTTON", "CLOCK", "COMBOBOX", "EDIT", "EXPLORERBAR", "GLOBALS", "HEADER", "LISTVIEW", _
            "MENU", "MENUBAND", "PAGE", "PROGRESS", "REBAR", "SCROLLBAR", "SPIN", _
            "STARTPANEL", "STATUS", "TAB", "TASKBAND", "TASKBAR", "TOOLBAR", "TOOLTIP", _
            "TRACKBAR", "TRAYNOTIFY", "TREEVIEW", "WINDOW", "OPTIONSBAR"}

        ''' <summary>
        ''' Members take implicit values from 0 upward, and each value indexes both
        ''' EThemePartToThemePartID and EPartToEClass, so inserting a member shifts every later
        ''' value and both tables need a new entry at the same position.
        ''' </summary>
        <Description("The EThemePart control parts in the Windows XP theme.")> _
        Public Enum EThemePart
            ButtonBorder
            ButtonPushButton
            ButtonRadioButton
            ButtonCheckBox
            ButtonGroupBox
            ButtonUserButton

            ClockBorder
            ClockTime
            ComboBoxBorder
            ComboBoxDropDownButton

            EditBorder
            EditText
            EditCaret

            ExplorerBarBorder
            ExplorerBarHeaderBackground
            ExplorerBarHeaderClose
            ExplorerBarHeaderPin
            ExplorerBarIEBarMenu
            ExplorerBarNormalGroupBackground
            ExplorerBarNormalGroupCollapse
            ExplorerBarNormalGroupExpand
            ExplorerBarNormalGroupHeader
            ExplorerBarSpecialGroupBackground
            ExplorerBarSpecialGroupCollapse
            ExplorerBarSpecialGroupExpand
            ExplorerBarSpecialGroupHeader

            GlobalBorder
            GlobalLineHorizontal
            GlobalLineVetical

            HeaderBorder
            HeaderItem
            HeaderItemLeft
            HeaderItemRight
            HeaderSortArrow

            ListViewBorder
            ListViewItem
            ListViewGroup
            ListViewDetail
            ListViewSortedDetail
            ListViewEmptyText

            MenuBorder
            MenuItem
            MenuDropDown
            MenuBarItem
            MenuBarDropDown
            MenuChevron
            MenuSeparator

            MenuBandBorder
            MenuBandNewAppButton
            MenuBandSeparator

            PagerBorder
            PagerUp
            PagerDown
            PagerUpHorizontal
            PagerDownHorizontal

            ProgressBarBorder
            ProgressBar
            ProgressBarVertical
            ProgressBarChunk
            ProgressBarChunkVertical

            RebarBorder
            RebarGripper
            RebarGripperVertical
            RebarBand
            RebarChevron
            RebarChevronVertical

            ScrollBarBorder
            ScrollBarArrowButton
            ScrollBarThumbButtonHorizontal
            ScrollBarThumbButtonVertical
            ScrollBarLowerTrackHorizontal
            ScrollBarUpperTrackHorizontal
            ScrollBarLowerTrackVertical
            ScrollBarUpperTrackVertical
            ScrollBarGripperHorizontal
            ScrollBarGripperVertical
            ScrollBarSizeBox

            SpinBorder
            SpinUp
            SpinDown
            SpinUpHorizontal
            SpinDownHorizontal

            StartPanelBorder
            StartPanelUserPane
            StartPanelMorePrograms
            StartPanelMoreProgramsArrow
            StartPanelProgramList
            StartPanelProgramListSeparator
            StartPanelPlacesList
            StartPanelPlacesListSeparator
            StartPanelLogoff
            StartPanelLogoffButtons
            StartPanelUserPicture
            StartPanelPreview

            StatusBarBorder
            StatusBarPane
            StatusBarGripperPane
            StatusBarGripper

            TabBorder
            TabItem
            TabItemLeftEdge
            TabItemRightEdge
            TabItemBothEdge
            TabTopItem
            TabTopItemLeftEdge
            TabTopItemRightEdge
            TabTopItemBothEdge
            TabPane
            TabBody
            TabPaneAndBody

            TaskBandBorder
            TaskBandGroupCount
            TaskBandFlashButton
            TaskBandFlashButtonGroupMenu

            TaskBarBorder
            TaskBarBackgroundBottom
            TaskBarBackgroundRight
            TaskBarBackgroundTop
            TaskBarBackgroundLeft
            TaskBarSizingBarBottom
            TaskBarSizingBarRight
            TaskBarSizingBarTop
            TaskBarSizingBarLeft

            ToolBarBorder
            ToolBarButton
            ToolBarDropDownButton
            ToolBarSplitButton
            ToolBarSplitButtonDropDown
            ToolBarSeparator
            ToolBarSeparatorVertical

            ToolTipBorder
            ToolTipBasicUtils
            ToolTipBasicUtilsTitle
            ToolTipBalloon
            ToolTipBalloonTitle
            ToolTipClose

            TrackBarBorder
            TrackBar
            TrackBarVertical
            TrackBarThumb
            TrackBarThumbBottom
            TrackBarThumbTop
            TrackBarThumbVertical
            TrackBarThumbLeft
            TrackBarThumbRight
            TrackBarTicks
            TrackBarTicksVertical

            TrayNotifyBorder
            TrayNotifyBackground
            TrayNotifyAnimateBackground

            TreeViewBorder
            TreeViewItem
            TreeViewGlyph
            TreeViewBranch

            WindowBorder
            WindowCaption
            WindowSmallCaption
            WindowMinimizeCaption
            WindowSmallMinimizeCaption
            WindowMaximizeCaption
            WindowSmallMaximizeCaption
            WindowFrameLeft
            WindowFrameRight
            WindowFrameBottom
            WindowSmallFrameLeft
            WindowSmallFrameRight
            WindowSmallFrameBottom
            WindowSystemButton
            WindowMDISystemButton
            WindowMinimizeButton
            WindowMDIMinimizeButton
            WindowMaximizeButton
            WindowCloseButton
            WindowSmallCloseButton
            WindowMDICloseButton
            WindowRestoreButton
            WindowMDIRestoreButton
            WindowHelpButton
            WindowMDIHelpButton
            WindowHorizontalScrollbar
            WindowHorizontalThumb
            WindowVerticalScrollbar
            WindowVerticalThumb
            WindowDialog
            WindowCaptionSizingTemplate
            WindowSmallCaptionSizingTemplate
            WindowFrameLeftSizingTemplate
            WindowSmallFrameLeftSizingTemplate
            WindowFrameRightSizingTemplate
            WindowSmallFrameRightSizingTemplate
            WindowFrameBottomSizingTemplate
            WindowSmallFrameBottomSizingTemplate
            OptionsBar
        End Enum

        ''' <summary>
        ''' One entry per EThemePart member, in the same order, giving the control class that owns
        ''' the part; the first six entries are Button for ButtonBorder through ButtonUserButton.
        ''' </summary>
        <Description("Maps members of the local Enum to the Windows control classes they represent.")> _
        Private Shared EPartToEClass() As EThemeClass = New EThemeClass() { _
            EThemeClass.Button, EThemeClass.Button, EThemeClass.Button, EThemeClass.Button, EThemeClass.Button, EThemeClass.Button, _
            EThemeClass.Clock, EThemeClass.Clock, _
            EThemeClass.ComboBox, EThemeClass.ComboBox, _
            EThemeClass.Edit, EThemeClass.Edit, EThemeClass.Edit, _
            EThemeClass.ExplorerBar, EThemeClass.ExplorerBar, EThemeClass.ExplorerBar, EThemeClass.ExplorerBar, EThemeClass.ExplorerBar, EThemeClass.ExplorerBar, EThemeClass.ExplorerBar, EThemeClass.ExplorerBar, EThemeClass.ExplorerBar, EThemeClass.ExplorerBar, EThemeClass.ExplorerBar, EThemeClass.ExplorerBar, EThemeClass.ExplorerBar, _
            EThemeClass.Globals, EThemeClass.Globals, EThemeClass.Globals, _
            EThemeClass.Header, EThemeClass.Header, EThemeClass.Header, EThemeClass.Header, EThemeClass.Header, _
            EThemeClass.ListView, EThemeClass.ListView, EThemeClass.ListView, EThemeClass.ListView, EThemeClass.ListView, EThemeClass.ListView, _
            EThemeClass.Menu, EThemeClass.Menu, EThemeClass.Menu, EThemeClass.Menu, EThemeClass.Menu, EThemeClass.Menu, EThemeClass.Menu, _
            EThemeClass.MenuBand, EThemeClass.MenuBand, EThemeClass.MenuBand, _
            EThemeClass.Page, EThemeClass.Page, EThemeClass.Page, EThemeClass.Page, EThemeClass.Page, _
            EThemeClass.Progress, EThemeClass.Progress, EThemeClass.Progress, EThemeClass.Progress, EThemeClass.Progress, _
            EThemeClass.Rebar, EThemeClass.Rebar, EThemeClass.Rebar, EThemeClass.Rebar, EThemeClass.Rebar, EThemeClass.Rebar, _
            EThemeClass.ScrollBar, EThemeClass.ScrollBar, EThemeClass.ScrollBar, EThemeClass.ScrollBar, EThemeClass.ScrollBar, EThemeClass.ScrollBar, EThemeClass.ScrollBar, EThemeClass.ScrollBar, EThemeClass.ScrollBar, EThemeClass.ScrollBar, EThemeClass.ScrollBar, _
            EThemeClass.Spin, EThemeClass.Spin, EThemeClass.Spin, EThemeClass.Spin, EThemeClass.Spin, _
            EThemeClass.StartPanel, EThemeClass.StartPanel, EThemeClass.StartPanel, EThemeClass.StartPanel, EThemeClass.StartPanel, EThemeClass.StartPanel, EThemeClass.StartPanel, EThemeClass.StartPanel, EThemeClass.StartPanel, EThemeClass.StartPanel, EThemeClass.StartPanel, EThemeClass.StartPanel, _
            EThemeClass.Status, EThemeClass.Status, EThemeClass.Status, EThemeClass.Status, _
            EThemeClass.Tab, EThemeClass.Tab, EThemeClass.Tab, EThemeClass.Tab, EThemeClass.Tab, EThemeClass.Tab, EThemeClass.Tab, EThemeClass.Tab, EThemeClass.Tab, EThemeClass.Tab, EThemeClass.Tab, _
            EThemeClass.TaskBand, EThemeClass.TaskBand, EThemeClass.TaskBand, EThemeClass.TaskBand, _
            EThemeClass.TaskBar, EThemeClass.TaskBar, EThemeClass.TaskBar, EThemeClass.TaskBar, EThemeClass.TaskBar, EThemeClass.TaskBar, EThemeClass.TaskBar, EThemeClass.TaskBar, EThemeClass.TaskBar, _
            EThemeClass.ToolBar, EThemeClass.ToolBar, EThemeClass.ToolBar, EThemeClass.ToolBar, EThemeClass.ToolBar, EThemeClass.ToolBar, EThemeClass.ToolBar, _
            EThemeClass.ToolTip, EThemeClass.ToolTip, EThemeClass.ToolTip, EThemeClass.ToolTip, EThemeClass.ToolTip, EThemeClass.ToolTip, _
            EThemeClass.TrackBar, EThemeClass.TrackBar, EThemeClass.TrackBar, EThemeClass.TrackBar, EThemeClass.TrackBar, EThemeClass.TrackBar, EThemeClass.TrackBar, EThemeClass.TrackBar, EThemeClass.TrackBar, EThemeClass.TrackBar, EThemeClass.TrackBar, _
            EThemeClass.TrayNotify, EThemeClass.TrayNotify, EThemeClass.TrayNotify, _
            EThemeClass.TreeView, EThemeClass.TreeView, EThemeClass.TreeView, _
            EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, _
            EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, _
            EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, _
            EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.Window, EThemeClass.OptionsBar}

        ''' <summary>
        ''' Converts a local EThemePart value into the part number the API expects within its class:
        ''' ButtonPushButton (1) gives 1, ClockBorder (6) gives 0, EditText (11) gives 1. The last
        ''' entry belongs to OptionsBar, so the array must stay the same length as the enum.
        ''' </summary>
        <Description("Maps members of the local Enum to the integer values expected by DrawThemeBackground.")> _
        Private Shared EThemePartToThemePartID() As Integer = New Integer() {0, 1, 2, 3, 4, 5, 0, 1, 0, 1, 0, 1, 2, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 1, 2, 3, 0, 1, 2, 3, 4, 0, 1, 2, 3, 4, 5, 0, 1, 2, 3, 4, 5, 6, 0, 1, 2, 0, 1, 2, 3, 4, 0, 1, 2, 3, 4, 0, 1, 2, 3, 4, 5, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 0, 1, 2, 3, 4, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 0, 1, 2, 3, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 9, 0, 1, 2, 3, 0, 1, 2, 3, 4, 5, 6, 7, 8, 0, 1, 2, 3, 4, 5, 6, 0, 1, 2, 3, 4, 5, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 0, 1, 2, 0, 1, 2, 3, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24, 25, 26, 27, 28, 29, 30, 31, 32, 33, 34, 35, 36, 37, 0}

        ''' <summary>
        ''' Property identifiers passed unchanged as iPropId or iIntID to GetThemeColor,
        ''' GetThemeInt, GetThemeSysInt and GetThemeMargins; only the number reaches the API, so
        ''' each must equal the theme schema's property number.
        ''' </summary>
        Public Enum EThemeIntIDs
            PROGRESSCHUNKSIZE = 2411
            PROGRESSSPACESIZE = 2412
            BORDERCOLOR = 3801
            FILLCOLOR = 3802
            TEXTCOLOR = 3803
            EDGELIGHTCOLOR = 3804
            EDGEHIGHLIGHT = 3805
            EDGESHADOWCOLOR = 3806
            EDGEDKSHADOWCOLOR = 3807
            EDGEFILLCOLOR = 3808
            TRANSPARENT = 3809
            GRADIENTCOLOR1 = 3810
            GRADIENTCOLOR2 = 3811
            GRADIENTCOLOR3 = 3812
            GRADIENTCOLOR4 = 3813
            GRADIENTCOLOR5 = 3814
            SHADOWCOLOR = 3815
            GLOWCOLOR = 3816
            TEXTBORDERCOLOR = 3817
            TEXTSHADOWCOLOR = 3818
            GLYPHTEXTCOLOR = 3819
            GLYPHTRANSPARENT = 3820
            FILLCOLORHINT = 3821
            BORDERCOLORHINT = 3822
            ACCENTCOLORHINT = 3823
            SIZINGMARGINS = 3601
            CONTENTMARGINS = 3602
            CAPTIONMARGINS = 3603
            BORDERSIZE = 2403
            ROUNDCORNERWIDTH = 2404
            ROUNDCORNERHEIGHT = 2405
        End Enum

        ''' <summary>
        ''' Each group restarts at 1 because state numbers only mean something within one part;
        ''' members with equal values are the same value to the compiler (Checkbox_Checked_Hot and
        ''' RadioButton_Checked_Hot are both 6), so the part being drawn decides the meaning.
        ''' </summary>
        Public Enum EThemeButtonStates
            PushButton_Normal = 1
            PushButton_Hot = 2
            PushButton_Pressed = 3
            PushButton_Disabled = 4
            PushButton_Defaulted = 5
            RadioButton_UnChecked_Normal = 1
            RadioButton_UnChecked_Hot = 2
            RadioButton_UnChecked_Pressed = 3
            RadioButton_UnChecked_Disabled = 4
            RadioButton_Checked_Normal = 5
            RadioButton_Checked_Hot = 6
            RadioButton_Checked_Pressed = 7
            RadioButton_Checked_Disabled = 8
            Checkbox_UnChecked_Normal = 1
            Checkbox_UnChecked_Hot = 2
            Checkbox_UnChecked_Pressed = 3
            Checkbox_UnChecked_Disabled = 4
            Checkbox_Checked_Normal = 5
            Checkbox_Checked_Hot = 6
            Checkbox_Checked_Pressed = 7
            Checkbox_Checked_Disabled = 8
            Checkbox_MixedState_Normal = 9
            Checkbox_MixedState_Hot = 10
            Checkbox_MixedState_Pressed = 11
            Checkbox_MixedState_Disabled = 12
            GroupBox_Normal = 1
            GroupBox_Disabled = 2
        End Enum

        '   Note that there is also a State Enum defined for each PartID in "tmschema.h".
        Public Enum EThemeToolbarPartStates
            Normal = 1
            Hot = 2
            Pressed = 3
            Disabled = 4
            Checked = 5
            HotChecked = 6
        End Enum

        ''' <summary>
        ''' Pushed and Selected share 3, so a state read back through ThemePartWithState.State
        ''' cannot tell which one was set.
        ''' </summary>
        Public Enum EGenericThemePartStates
            Normal = 1
            Hot = 2
            Pushed = 3
            Selected = 3
            Disabled = 4
            Focused = 5
        End Enum

        ''' <summary>
        ''' Passed as eSize to GetThemePartSize; ThemePartWithState.ThemePartSize uses TrueSz unless
        ''' told otherwise.
        ''' </summary>
        Public Enum EThemeSize
            MinSz = 0
            TrueSz = 1
            DrawSz = 2
        End Enum

        ''' <summary>
        ''' Bit flags: AllowAll is 1 Or 2 Or 4 = 7; AppThemesAvailable tests the AllowControls bit
        ''' with And.
        ''' </summary>
        <Flags()> _
        Private Enum EThemeAppProps
            None = 0
            AllowControls = 2
            AllowNonClient = 1
            AllowWebContent = 4
            AllowAll = 7
        End Enum

#End Region

#End Region    'Variables, Types, Enums


#Region "Public API Methods"

        'UXTHEMEAPI BOOL WINAPI IsAppThemed()
        Private Declare Function IsAppThemed Lib "uxtheme.dll" () As Int32
        'UXTHEMEAPI BOOL WINAPI IsThemeActive()
        Private Declare Function IsThemeActive Lib "uxtheme.dll" () As Int32

        'Returns the minimum size of a specified visual style part.
        'STDAPI GetThemePartSize(HTHEME hTheme, HDC hdc, int iPartId, int iStateId, OPTIONAL LPCRECT prc, enum THEMESIZE eSize, SIZE *psz);
        Private Declare Function GetThemePartSize Lib "uxtheme.dll" ( _
            ByVal hTheme As IntPtr, _
            ByVal hDC As IntPtr, _
            ByVal iPartId As Int32, _
            ByVal iStateId As Int32, _
            ByRef prc As API_RECT_STRUCT, _
            ByVal eSize As EThemeSize, _
            ByRef psz As API_SIZE_STRUCT _
        ) As Int32

        'Returns the color value of a specified property.
        'STDAPI GetThemeColor(HTHEME hTheme, int iPartId, int iStateId, int iPropId, COLORREF *pColor);
        Private Declare Function GetThemeColor Lib "uxtheme.dll" ( _
            ByVal hTheme As IntPtr, _
            ByVal iPartId As Int32, _
            ByVal iStateId As Int32, _
            ByVal iPropId As EThemeIntIDs, _
            ByRef pColor As Int32) As Int32

        ''' <summary>
        ''' Reads a theme-wide integer with no part or state; returns an HRESULT, 0 on success, with
        ''' the value written to iRetValue.
        ''' </summary>
        Private Declare Function GetThemeSysInt Lib "uxtheme.dll" ( _
            ByVal hTheme As IntPtr, _
            ByVal iIntID As Int32, _
            ByRef iRetValue As Int32 _
        ) As Int32

        ''' <summary>
        ''' Given a content rectangle, writes the full rectangle the part needs including its
        ''' borders; SizeBasedOnContent uses it to grow a content size into an outer size.
        ''' </summary>
        Private Declare Function GetThemeBackgroundExtent Lib "uxtheme.dll" ( _
            ByVal hTheme As IntPtr, _
            ByVal hdc As IntPtr, _
            ByVal iPartId As Int32, _
            ByVal iStateId As Int32, _
            ByRef pContentRect As API_RECT_STRUCT, _
            ByRef pExtentRect As API_RECT_STRUCT _
        ) As Int32

        'UXTHEMEAPI DrawThemeBackground(IN HTHEME hTheme, IN HDC hdc, IN int iPartId, IN int iStateId, IN const RECT *pRect, OPTIONAL IN const RECT *pClipRect);
        Private Declare Function DrawThemeBackground Lib "uxtheme.dll" (ByVal hTheme As IntPtr, ByVal lhdc As IntPtr, ByVal iPartId As Int32, ByVal iStateId As Int32, ByRef pRect As API_RECT_STRUCT, ByRef pClipRect As API_RECT_STRUCT) As Int32

        ''' <summary>
        ''' The reverse of GetThemeBackgroundExtent: given the outer rectangle, writes the inner
        ''' area left for content; ClientRect relies on it.
        ''' </summary>
        Private Declare Function GetThemeBackgroundContentRect Lib "uxtheme.dll" (ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Int32, ByVal iStateId As Int32, ByRef pBoundingRect As API_RECT_STRUCT, ByRef pContentRect As API_RECT_STRUCT) As Int32

        'UXTHEMEAPI DrawThemeText(IN HTHEME hTheme, IN HDC hdc, IN int iPartId, IN int iStateId, IN LPCWSTR pszText, IN int iCharCount, IN DWORD dwTextFlags, IN DWORD dwTextFlags2, IN const RECT *pRect);
        Private Declare Function DrawThemeText Lib "uxtheme.dll" ( _
            ByVal hTheme As IntPtr, _
            ByVal hdc As IntPtr, _
            ByVal iPartId As Int32, _
            ByVal iStateId As Int32, _
            ByVal pszText As IntPtr, _
            ByVal iCharCount As Int32, _
            ByVal dwTextFlag As Int32, _
            ByVal dwTextFlags2 As Int32, _
            ByRef pRect As API_RECT_STRUCT) As Int32

        ''' <summary>
        ''' Draws one image-list entry within the part's rectangle; DrawIcon passes the list handle
        ''' and index straight through.
        ''' </summary>
        Private Declare Function DrawThemeIcon Lib "uxtheme.dll" ( _
            ByVal hTheme As IntPtr, _
            ByVal hdc As IntPtr, _
            ByVal iPartId As Int32, _
            ByVal iStateId As Int32, _
            ByRef pRect As API_RECT_STRUCT, _
            ByVal himl As IntPtr, _
            ByVal iImageIndex As Integer) As Int32

        'BOOL WINAPI DrawEdge(_In_     HDC hdc, _In_   LPRECT qrc, _In_ UINT edge, _In_     UINT grfFlags);
        '    "The BF_ADJUST flag will adjust the qrc rectangle so it excludes all space in drawn by DrawEdge."
        'BOOL WINAPI DrawFrameControl(_In_HDC hdc, _In_ LPRECT qrc, _In_ UINT uType, _In_ UINT uState)
        'UXTHEMEAPI DrawThemeEdge(
        '            IN HTHEME hTheme,
        '            IN HDC hdc,
        '            IN int iPartId,
        '            IN int iStateId,
        '            IN LPCRECT pDestRect,
        '            IN UINT uEdge,
        '            IN UINT uFlags,
        '            OUT RECT *pContentRect
        '        );
        'UINT edge						// The type of inner and outer edge to draw.
        '                | BDR_INNER:	Inner Edge.  Combination of BDR_INNER and BDR_OUTER is equal to EDGE_RAISED.
        '                Direction	Bit value	Colors
        '                Inner		BDR_RAISEDINNER	Lightens color
        '	                Outer		BDR_SUNKENOUTER	Darkens color
        '	                Dark color	COLOR_3dDKSHADOW, COLOR_BTNSHADOW
        '	                Light color	COLOR_3dHIGHLIGHT, COLOR_BTNHIGHLIGHT
        '                | BDR_OUTER:	Outer Edge.  Combination of BDR_INNER and BDR_OUTER is always equal to EDGE_RAISED.
        '                Direction	Bit value	Colors
        '                Inner		BDR_SUNKENINNER	Darkens color
        '	                Outer		BDR_RAISEDOUTER	Lightens color
        '	                Dark color	COLOR_3dDKSHADOW, COLOR_BTNSHADOW
        '	                Light color	COLOR_3dHIGHLIGHT, COLOR_BTNHIGHLIGHT
        '                | BDR_RAISED: exactly the same as:
        '                | BDR_RAISEDOUTER and BDR_RAISEDINNER
        '                | BDR_SUNKEN: exactly the same as:
        '                | BDR_SUNKENINNER and BDR_SUNKENOUTER
        'UINT grfFlags				// This parameter can be a combination of the following values:
        'Bit value	Description
        '|BF_BOTTOM	Include the bottom border of the rectangle.
        '|BF_BOTTOMLEFT	Include diagonal borders from the bottom-left corner.
        '|BF_BOTTOMRIGHT	Include diagonal borders from the bottom-right corner.
        '|BF_DIAGONAL	Draw a diagonal edge in the direction of the bottom right corner.
        '|BF_DIAGONAL_ENDBOTTOMLEFT	Draw a diagonal edge in the direction of the bottom left corner.
        '|BF_DIAGONAL_ENDBOTTOMRIGHT	Draw a diagonal edge in the direction of the bottom right corner.
        '|BF_DIAGONAL_ENDTOPLEFT	Draw a diagonal edge in the direction of the top left corner.
        '|BF_DIAGONAL_ENDTOPRIGHT	Draw a diagonal edge in the direction of the top right corner.
        '|BF_FLAT	Instead of calculating 3-D highlighting, use the color COLOR_3DFACE for the inner bevel and COLOR_3DFACE for the outer bevel.
        '|BF_LEFT	Include the left border of the rectangle.
        '|BF_MIDDLE	Fill the interior of the rectangle.
        '|BF_RECT	Include all four borders of the rectangle.
        '|BF_RIGHT	Include the right border of the rectangle.
        '|BF_SOFT	For backward compatibility.
        '|BF_TOP	Include the top border of the rectangle.
        '|BF_TOPLEFT	Include diagonal borders from the top-left corner.
        '|BF_TOPRIGHT	Include diagonal borders from the top-right corner.
        Private Declare Function DrawThemeEdge Lib "uxtheme.dll" ( _
            ByVal hTheme As IntPtr, _
            ByVal hdc As IntPtr, _
            ByVal iPartId As Int32, _
            ByVal iStateId As Int32, _
            ByRef pDestRect As API_RECT_STRUCT, _
            ByVal uEdge As Int32, _
            ByVal uFlags As Int32, _
            ByRef pContentRect As API_RECT_STRUCT) As Int32

        ''' <summary>
        ''' The class list is passed as an IntPtr to UTF-16 text made with Marshal.StringToBSTR, so
        ''' the Ansi string marshaling that Declare uses by default is not involved; a zero return
        ''' means no theme data was opened.
        ''' </summary>
        Private Declare Function OpenThemeData Lib "uxtheme.dll" ( _
            ByVal hWnd As IntPtr, _
            ByVal pszClassList As IntPtr) As IntPtr

        ''' <summary>
        ''' Only the manager's Dispose calls this, so the handle is closed once, by its owner.
        ''' </summary>
        Private Declare Function CloseThemeData Lib "uxtheme.dll" ( _
            ByVal hTheme As IntPtr) As Int32

#End Region        'Public API Methods


#Region "Private API Methods"
        'Calling the operating system Application Programming Interface on Windows XP
        Private Declare Function SetThemeAppProperties Lib "uxtheme.dll" ( _
            ByVal props As Int32) As Int32

        ''' <summary>
        ''' Declared to return EThemeAppProps directly, so the returned DWORD is read as the flag
        ''' bits of that enum.
        ''' </summary>
        Private Declare Function GetThemeAppProperties Lib "uxtheme.dll" ( _
            ) As EThemeAppProps

        'returns TRUE if the theme-defined borders are present
        Private Declare Function IsThemePartDefined Lib "uxtheme.dll" ( _
            ByVal hTheme As IntPtr, _
            ByVal iPartId As Int32, _
            ByVal iStateId As Int32) As Int32

        ''' <summary>
        ''' Shared by the manager's ThemeIntValue and the nested class's ThemeIntValue; the nested
        ''' class may call it because nested types can reach private members of the type that
        ''' contains them.
        ''' </summary>
        Private Declare Function GetThemeInt Lib "uxtheme.dll" ( _
            ByVal hTheme As IntPtr, _
            ByVal iPartId As Int32, _
            ByVal iStateId As Int32, _
            ByVal iPropId As Int32, _
            ByRef piVal As Int32) As Int32

#End Region     'Private API Methods


#Region "Top Level Shared Functions"

        ''' <summary>
        ''' Turning this on narrows the theme application properties to AllowNonClient and remembers
        ''' what they were; turning it off puts the remembered value back. Example: properties at
        ''' AllowAll (7), set True gives 1 with 7 saved, set False restores 7 and clears the saved
        ''' value.
        ''' </summary>
        Public Shared Property OverrideXPThemes() As Boolean
            Get
                Return mOverrideXPThemes
            End Get
            Set(ByVal Value As Boolean)
                ' Returning on an unchanged value keeps a second True from saving AllowNonClient
                ' over the properties that were really in effect before.
                If Value = mOverrideXPThemes Then Exit Property

                mOverrideXPThemes = Value
                If mOverrideXPThemes Then
                    ' SetThemeProps is called with its default bOnlyIfCurrentlySet of True, so
                    ' when the properties are None, or cannot be read, nothing changes and None is
                    ' saved, leaving nothing to restore later.
                    mThemeAppProps = BBThemeMgr.SetThemeProps(EThemeAppProps.AllowNonClient)
                ElseIf mThemeAppProps <> EThemeAppProps.None Then
                    BBThemeMgr.SetThemeProps(mThemeAppProps)
                    mThemeAppProps = EThemeAppProps.None
                End If
            End Set
        End Property

        ''' <summary>
        ''' Maps the local part to its API part number and reads one colour property; without a
        ''' handle, on a non-zero HRESULT, or on an exception the colour stays 0, which becomes
        ''' black, so a real black and a failure look the same to the caller.
        ''' </summary>
        Public Function ThemePartColor(ByVal PartID As EThemePart, _
                                   ByVal PropID As EThemeIntIDs, _
                                   Optional ByVal StateID As EGenericThemePartStates = EGenericThemePartStates.Normal) As Color
            Dim iColor As Int32
            If ThemeAvailable() Then
                Try
                    ' A non-zero HRESULT means failure, and whatever the call wrote to iColor is
                    ' discarded.
                    If GetThemeColor(mhTheme, EThemePartToThemePartID(PartID), _
                                     StateID, PropID, iColor) <> 0 Then
                        iColor = 0
                    End If
                Catch ex As Exception
                    iColor = 0
                End Try
            End If
            ' FromWin32 reads the low byte of the COLORREF as red, so &H0000FF gives pure red and
            ' &HFF0000 pure blue.
            Return ColorTranslator.FromWin32(iColor)
        End Function    'ThemePartColor

        ''' <summary>
        ''' Sets the theme application properties and returns the ones in effect before the call,
        ''' which is how OverrideXPThemes knows what to restore; every exit returns the old value or
        ''' None, never the new one.
        ''' </summary>
        Private Shared Function SetThemeProps( _
            ByVal newProps As EThemeAppProps, _
            Optional ByVal bOnlyIfCurrentlySet As Boolean = True) As EThemeAppProps

            Dim oldProps As EThemeAppProps = EThemeAppProps.None
            Try
                ' If the properties cannot be read, None is returned and nothing is set, so the
                ' caller records nothing to restore.
                oldProps = GetThemeAppProperties()
            Catch
                Return EThemeAppProps.None
            End Try

            ' With bOnlyIfCurrentlySet, properties that are None stay None, so an application with
            ' theming turned off is not switched partly on.
            If bOnlyIfCurrentlySet AndAlso oldProps.Equals(EThemeAppProps.None) Then Return oldProps
            ' No call is made when the value would not change; the old value is still returned so
            ' the caller's bookkeeping stays the same.
            If oldProps.Equals(newProps) Then Return oldProps
            Try
                ' An exception here is swallowed and the old value is still returned, so the
                ' caller cannot tell whether the new value took effect.
                SetThemeAppProperties(newProps)
            Catch
                'ANNOYING EXCEPTION COMES FROM WITHIN IN THE UXTHEME.DLL!
            End Try

            Return oldProps
        End Function    'SetThemeProps

        ''' <summary>
        ''' Converts a button state into the Windows Forms ButtonState flags. Select Case compares
        ''' numbers only and the first matching Case wins, so state names sharing a value share a
        ''' result: RadioButton_Checked_Pressed (7) gives Checked Or Pushed, and
        ''' Checkbox_Checked_Pressed, also 7, gives the same.
        ''' </summary>
        Public Shared Function EThemeButtonStateToButtonState(ByVal State As EThemeButtonStates) As ButtonState
            Dim iButtonState As ButtonState = 0
            Select Case State
                ' Normal and Hot (1 and 2) have empty cases and leave the result at 0, which is
                ' ButtonState.Normal; RadioButton and Checkbox unchecked Normal and Hot share
                ' these values and land here too.
                Case EThemeButtonStates.PushButton_Normal
                Case EThemeButtonStates.PushButton_Hot
                Case EThemeButtonStates.PushButton_Pressed
                    iButtonState = iButtonState Or ButtonState.Pushed
                Case EThemeButtonStates.PushButton_Disabled
                    iButtonState = iButtonState Or ButtonState.Inactive
                Case EThemeButtonStates.PushButton_Defaulted
                    iButtonState = iButtonState Or ButtonState.Checked
                ' RadioButton_Checked_Normal is 5 and is caught earlier by the
                ' PushButton_Defaulted case, which also yields Checked; the checkbox mixed states,
                ' 9 to 12, reach Case Else and stay Normal.
                Case EThemeButtonStates.RadioButton_Checked_Hot
                    iButtonState = iButtonState Or ButtonState.Checked
                Case EThemeButtonStates.RadioButton_Checked_Pressed
                    iButtonState = iButtonState Or ButtonState.Checked Or ButtonState.Pushed
                Case EThemeButtonStates.RadioButton_Checked_Disabled
                    iButtonState = iButtonState Or ButtonState.Checked Or ButtonState.Inactive
                Case Else
            End Select

            Return iButtonState
        End Function

#End Region     'Top Level Shared Functions


#Region "New/Dispose Methods"

        ''' <summary>
        ''' Closes the handle once and sets it to zero, so a second Dispose does nothing and
        ''' ThemeAvailable turns False, making the query methods return their fallback values.
        ''' ThemePartWithState objects obtained from Item keep their own copy of the handle, so they
        ''' should be disposed before the manager.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            'release the theme style data associated with a window
            If Not mhTheme.Equals(IntPtr.Zero) Then
                CloseThemeData(mhTheme)
                mhTheme = IntPtr.Zero
            End If

        End Sub

        ''' <summary>
        ''' True only when themes can be applied and the AllowControls bit is set: properties of
        ''' AllowNonClient (1) give 1 And 2 = 0, hence False, which is exactly the state
        ''' OverrideXPThemes = True produces. Exceptions give False.
        ''' </summary>
        Public Shared Function AppThemesAvailable() As Boolean
            If ThemesCanBeApplied() Then
                Try
                    If (GetThemeAppProperties() And EThemeAppProps.AllowControls) = EThemeAppProps.AllowControls Then
                        Return True
                    End If
                Catch ex As Exception
                End Try
            End If

            Return False
        End Function

        ''' <summary>
        ''' Three gates in order: the operating system version, a manifest file beside the
        ''' executable, and IsAppThemed; the first one that fails, or any exception, gives False.
        ''' </summary>
        Public Shared Function ThemesCanBeApplied() As Boolean
            ' Version comparison takes both parts into account, so 5.0 fails and 5.1 or 6.1
            ' passes.
            If Not (Environment.OSVersion.Version >= New Version(5, 1)) Then Return False

            Try
                ' The file system is consulted only while the cache is 0; later calls reuse the
                ' stored answer.
                If miManifestExists = 0 Then
                    ' The name is the full executable path with ".manifest" appended, so Tool.exe
                    ' is matched by Tool.exe.manifest in the same folder; only such a separate
                    ' file counts here.
                    If File.Exists(System.Windows.Forms.Application.ExecutablePath & ".manifest") Then
                        miManifestExists = 1
                    Else
                        miManifestExists = 2
                    End If
                End If
                If miManifestExists = 2 Then Return False
                ' IsAppThemed returns a Win32 BOOL, so any non-zero value means true; unlike the
                ' manifest check it is asked again on each call.
                If IsAppThemed() <> 0 Then
                    Return True
                End If
            Catch ex As Exception
            End Try

            Return False
        End Function

#End Region 'New/Dispose Methods


#Region "ThemeClassString Type"

        ''' <summary>
        ''' Builds the class-list text that OpenThemeData takes: the names of one or more
        ''' EThemeClass values, looked up in EThemeClassToClassName by enum value and joined with
        ''' semicolons.
        ''' </summary>
        Private Class ThemeClassString
            Private mClasses As ArrayList

            Public Sub New(ByVal EClass As EThemeClass)
                mClasses = New ArrayList(New EThemeClass() {EClass})
            End Sub
            ''' <summary>
            ''' Used by the ParamArray constructor; the ArrayList copies the elements, so later
            ''' changes to the passed array do not affect the text.
            ''' </summary>
            Public Sub New(ByVal oCol As ICollection)
                mClasses = New ArrayList(oCol)
            End Sub
            ''' <summary>
            ''' Example: {Button, Edit} gives "BUTTON;EDIT"; the separator goes before every item
            ''' but the first, an empty list gives "", and None contributes an empty name, so {None,
            ''' Edit} gives ";EDIT".
            ''' </summary>
            Public Overrides Function ToString() As String
                Dim iClass As EThemeClass
                Dim sb As New StringBuilder
                Dim bAddSeperator As Boolean
                ' Each ArrayList element is converted to EThemeClass by the loop variable, so only
                ' values of that enum or plain integers within the table's range belong in the
                ' collection.
                For Each iClass In mClasses
                    If bAddSeperator Then sb.Append(";")
                    sb.Append(EThemeClassToClassName(iClass))
                    bAddSeperator = True
                Next
                Return sb.ToString
            End Function
        End Class

#End Region 'ThemeClassString Type


#Region " Public Sub New() "

        ''' <summary>
        ''' Leaves mhTheme at zero when EClass is None or themes cannot be applied, giving a manager
        ''' whose queries all return fallbacks instead of failing.
        ''' </summary>
        Public Sub New(ByVal hWnd As IntPtr, ByVal EClass As EThemeClass)
            'Obtain the handle of a window's theme data.
            'HTHEME OpenThemeData(HWND hwnd,LPCWSTR pszClassList);
            If Not EClass.Equals(EThemeClass.None) AndAlso _
               ThemesCanBeApplied() Then

                ' The BSTR is freed in the Finally block, so it is released even if OpenThemeData
                ' throws.
                Dim pClassList As IntPtr = Marshal.StringToBSTR(New ThemeClassString(EClass).ToString)
                Try
                    mhTheme = OpenThemeData(hWnd, pClassList)
                Finally
                    Marshal.FreeBSTR(pClassList)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Unlike the single-class constructor there is no None check; a call with exactly one
        ''' class binds to that other constructor, while a call with no classes passes an empty
        ''' class list.
        ''' </summary>
        Public Sub New(ByVal hWnd As IntPtr, ByVal ParamArray EClasses() As EThemeClass)
            'Obtain the handle of a window's theme data.
            'HTHEME OpenThemeData(HWND hwnd,LPCWSTR pszClassList);
            If ThemesCanBeApplied() Then
                Dim pClassList As IntPtr = Marshal.StringToBSTR(New ThemeClassString(EClasses).ToString)
                Try
                    mhTheme = OpenThemeData(hWnd, pClassList)
                Finally
                    Marshal.FreeBSTR(pClassList)
                End Try
            End If

        End Sub

#End Region 'New/Dispose Methods


#Region "IntID and Bool Functions - State Independent"

        ''' <summary>
        ''' Reads a theme-wide integer that does not depend on a part or state; no handle, a
        ''' non-zero HRESULT or an exception all give 0, so 0 cannot be told apart from failure.
        ''' </summary>
        Public Function ThemeSysIntValue(ByVal IntID As EThemeIntIDs) As Int32
            Dim iIntValue As Int32

            If ThemeAvailable() Then
                Try
                    If GetThemeSysInt(mhTheme, CInt(IntID), iIntValue) <> 0 Then
                        iIntValue = 0
                    End If
                Catch ex As Exception
                    iIntValue = 0
                End Try
            End If
            Return iIntValue
        End Function    'ThemeSysIntValue

        ''' <summary>
        ''' Same pattern as ThemeSysIntValue, but for one part and state: the part goes through
        ''' EThemePartToThemePartID and the state is passed as its number.
        ''' </summary>
        Public Function ThemeIntValue(ByVal PartID As EThemePart, _
                                     ByVal IntID As EThemeIntIDs, _
                                     Optional ByVal StateID As EGenericThemePartStates = EGenericThemePartStates.Normal) As Int32
            Dim iIntValue As Int32

            If ThemeAvailable() Then
                Try
                    If GetThemeInt(mhTheme, EThemePartToThemePartID(PartID), CInt(StateID), CInt(IntID), iIntValue) <> 0 Then
                        iIntValue = 0
                    End If
                Catch ex As Exception
                    iIntValue = 0
                End Try
            End If
            Return iIntValue
        End Function    'ThemeIntValue

        ''' <summary>
        ''' The handle test that the manager's instance query methods rely on; it goes False after
        ''' Dispose.
        ''' </summary>
        Public Function ThemeAvailable() As Boolean
            'Checks to see if theme information is available.
            Return (Not mhTheme.Equals(IntPtr.Zero))
        End Function    'ThemeAvailable


#End Region  'IntID Functions - State Independent


#Region "Special Drawing Routines"

        ''' <summary>
        ''' False has three causes: no handle, the API returning 0 (the function then reaches its
        ''' end and returns the default False), or an exception.
        ''' </summary>
        Public Function IsPartDefined(ByVal PartID As EThemePart, Optional ByVal State As EGenericThemePartStates = EGenericThemePartStates.Normal) As Boolean
            If Not ThemeAvailable() Then Return False
            Try
                If IsThemePartDefined(mhTheme, CType(EThemePartToThemePartID(PartID), Int32), CType(State, Int32)) <> 0 Then
                    Return True
                End If
            Catch ex As Exception
                Return False
            End Try

        End Function

#End Region 'Special Drawing Routines


#Region "Overloaded Indexor Properties - ThemePartWithState"

        Public Function Self() As BBThemeMgr
            Return Me
        End Function

        ''' <summary>
        ''' Default property, so mgr(gr, r, part) works; it uses the Normal state and the bounds as
        ''' clip. Each access builds a new ThemePartWithState that owns a BBhDC made from gr and
        ''' disposes it in its own Dispose, so each result should be disposed after drawing.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal gr As Graphics, ByVal rBounds As Rectangle, ByVal PartID As EThemePart) As ThemePartWithState
            Get
                Return Item(gr, rBounds, PartID, EGenericThemePartStates.Normal)
            End Get
        End Property

        ''' <summary>
        ''' rBounds is passed twice, once as the drawing rectangle and once as the clip rectangle.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal gr As Graphics, ByVal rBounds As Rectangle, ByVal PartID As EThemePart, ByVal StateID As EGenericThemePartStates) As ThemePartWithState
            Get
                Return New ThemePartWithState(gr, rBounds, mhTheme, PartID, StateID, rBounds)
            End Get
        End Property

        ''' <summary>
        ''' Takes the part as Int32 so raw API part numbers can be given as negative values: -3
        ''' reaches the constructor as a negative EThemePart and becomes part number 3, bypassing
        ''' the table; non-negative values are treated as EThemePart members.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal gr As Graphics, ByVal rBounds As Rectangle, ByVal PartID As Int32, ByVal StateID As EGenericThemePartStates, ByVal rClip As Rectangle) As ThemePartWithState
            Get
                Return New ThemePartWithState(gr, rBounds, mhTheme, _
                                        CType(PartID, EThemePart), StateID, rClip)
            End Get
        End Property

#End Region ' Overloaded Indexor Properties - ThemePartWithState


#Region "ThemePartWithState Class"

        ''' <summary>
        ''' A single drawing request: the manager's theme handle plus an API part number, state,
        ''' Graphics wrapper, bounds, clip, font and text colour. Each method that asks mDC for a DC
        ''' hands it back in its Finally block, so the pairing holds when the API fails or throws.
        ''' </summary>
        Public Class ThemePartWithState

            Implements IDisposable

#Region "Private Structures"

            ''' <summary>
            ''' Field order left, right, top, bottom matches the Win32 MARGINS layout the API fills;
            ''' ThemeMargins reads the fields by name.
            ''' </summary>
            <StructLayoutAttribute(LayoutKind.Sequential)> _
            Private Structure API_MARGINS_STRUCT
                Dim cxLeftWidth As Int32
                Dim cxRightWidth As Int32
                Dim cyTopHeight As Int32
                Dim cyBottomHeight As Int32
            End Structure

#End Region

#Region "Member Variables"
            ''' <summary>
            ''' Copy of the manager's handle; it is cleared in Dispose but never closed here,
            ''' because the manager owns it.
            ''' </summary>
            Private mhTheme As IntPtr

            ''' <summary>
            ''' mPartID is the number sent to the API; mThemePartID is the local enum value, or -1
            ''' when a raw part number was given, and is only compared against TabPaneAndBody.
            ''' </summary>
            Private mPartID As Int32
            Private mThemePartID As EThemePart
            Private mStateID As Int32

            ''' <summary>
            ''' Graphics wrapper created from the Graphics passed to the constructor; Dispose
            ''' disposes it.
            ''' </summary>
            Private mDC As BBhDC
            Private mFont As Font
            Private mForeColor As Color
            ''' <summary>
            ''' mAPIBounds is where everything is drawn and measured; mAPIClip is used only as the
            ''' clip of DrawThemeBackground.
            ''' </summary>
            Private mAPIBounds As API_RECT_STRUCT
            Private mAPIClip As API_RECT_STRUCT

#End Region


            'ConstantUsage: EDrawTextFlags
            Private Declare Function GetThemeTextExtent Lib "uxtheme.dll" ( _
                ByVal hTheme As IntPtr, _
                ByVal hdc As IntPtr, _
                ByVal iPartId As Int32, _
                ByVal iStateId As Int32, _
                ByVal pszText As IntPtr, _
                ByVal iCharCount As Int32, _
                ByVal dwTextFlags As EDrawTextFlags, _
                ByVal pBoundingRect As Integer, _
                ByRef pExtentRect As API_RECT_STRUCT) As Int32

            ''' <summary>
            ''' prc is passed ByRef with the part's bounds, and the four margin widths come back in
            ''' pMargins.
            ''' </summary>
            Private Declare Function GetThemeMargins Lib "uxtheme.dll" _
                (ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Int32, _
                 ByVal iStateId As Int32, ByVal iPropId As EThemeIntIDs, _
                 ByRef prc As API_RECT_STRUCT, ByRef pMargins As API_MARGINS_STRUCT) As Int32

            ''' <summary>
            ''' Stores the part, state, rectangles and handle; nothing is drawn and no API is called
            ''' here.
            ''' </summary>
            Protected Friend Sub New(ByVal gr As Graphics, ByVal rBounds As Rectangle, ByVal hTheme As IntPtr, _
                            ByVal PartID As EThemePart, ByVal StateID As Int32, _
                            ByVal rClip As Rectangle)

                ' A negative value is a raw API part number: -3 stores -1 as the local part and 3
                ' as mPartID, so the table is not consulted and the tab special cases never apply.
                If PartID < 0 Then
                    mThemePartID = CType(-1, EThemePart)
                    mPartID = Math.Abs(CInt(PartID))
                Else
                    mThemePartID = PartID
                    mPartID = EThemePartToThemePartID(PartID)
                End If

                mDC = New BBhDC(gr)
                ' The Bounds setter also sets the clip to the bounds, so rClip must be assigned
                ' after it, as the next line does; swapping the two lines would lose the caller's
                ' clip.
                Me.Bounds = rBounds
                mAPIClip = New API_RECT_STRUCT(rClip)
                mhTheme = hTheme

                ' Kept as a plain integer so any state number can be stored; the State property
                ' casts it back to the enum.
                mStateID = StateID

            End Sub

            ''' <summary>
            ''' Measures text drawn with this part, state and font; no handle, a non-zero HRESULT or
            ''' an exception all give Rectangle.Empty.
            ''' </summary>
            Public Function ThemeTextExtent( _
                        ByVal Value As Object, _
                        ByVal fmt As StringFormat) As Rectangle

                If Not mhTheme.Equals(IntPtr.Zero) Then

                    'GetThemeTextExtent(hTheme, hdc, iPartId, iStateId, pszText,
                    '   iCharCount, dwTextFlags, pBoundingRect, pExtentRect);

                    Dim pText As IntPtr = IntPtr.Zero
                    Try
                        Dim sValue As String = FormatValue(Value)
                        ' The font is selected before the DC is handed to the API so the
                        ' measurement uses it.
                        mDC.SetFont(Font)
                        Dim pExtentRect As New API_RECT_STRUCT
                        ' A char count of -1 tells the API to read up to the terminating null,
                        ' which the BSTR text carries.
                        pText = Marshal.StringToBSTR(sValue)
                        ' The 0 passed as pBoundingRect is a null pointer, so no bounding
                        ' rectangle limits the measurement; fmt is converted to draw-text flags
                        ' first.
                        If GetThemeTextExtent(mhTheme, mDC.getDC, mPartID, _
                                              mStateID, _
                                              pText, _
                                              -1, StringFormatToDTFlags(fmt), 0, _
                                              pExtentRect) = 0 Then

                            Return pExtentRect.ToRectangle
                        End If
                    Catch ex As Exception
                        Return Rectangle.Empty
                    Finally
                        ' Runs on every exit, including the early Return inside the Try, so the
                        ' text is freed and the DC released each time.
                        Marshal.FreeBSTR(pText)
                        mDC.releaseDC()
                    End Try

                End If
                ' If everything else fails:
                Return Rectangle.Empty
            End Function

            ''' <summary>
            ''' Reads a colour property for the stored part and state; failure or no handle gives 0,
            ''' which FromWin32 turns into black.
            ''' </summary>
            Public Function ThemePartColor(ByVal PropID As EThemeIntIDs) As Color
                Dim iColor As Int32
                If Not mhTheme.Equals(IntPtr.Zero) Then
                    Try
                        If BBThemeMgr.GetThemeColor(mhTheme, mPartID, mStateID, PropID, iColor) <> 0 Then
                            iColor = 0
                        End If
                    Catch ex As Exception
                        iColor = 0
                    End Try
                End If
                Return ColorTranslator.FromWin32(iColor)
            End Function

            ''' <summary>
            ''' Nothing for a Size is Size.Empty, returned without a handle; a non-zero HRESULT
            ''' reaches the end of the function and also yields an empty Size, and an exception
            ''' returns whatever pSize holds.
            ''' </summary>
            Public Function ThemePartSize(Optional ByVal iThemeSizeToGet As EThemeSize = EThemeSize.TrueSz) As Size
                If mhTheme.Equals(IntPtr.Zero) Then Return Nothing
                Dim pSize As New API_SIZE_STRUCT

                Try
                    If BBThemeMgr.GetThemePartSize(mhTheme, mDC.getDC, mPartID, mStateID, _
                            mAPIBounds, iThemeSizeToGet, pSize) = 0 Then

                        Return New Size(pSize.cx, pSize.cy)
                    End If
                Catch ex As Exception
                    Return New Size(pSize.cx, pSize.cy)
                Finally
                    mDC.releaseDC()
                End Try

            End Function

            ''' <summary>
            ''' Changing the state affects only the calls made afterwards; the bounds, clip and part
            ''' stay as they were.
            ''' </summary>
            Public Property State() As EGenericThemePartStates
                Get
                    Return CType(mStateID, EGenericThemePartStates)
                End Get
                Set(ByVal Value As EGenericThemePartStates)
                    mStateID = Value
                End Set
            End Property

            ''' <summary>
            ''' Reading converts the stored edges back to a Rectangle; writing also resets the clip
            ''' to the new bounds.
            ''' </summary>
            Public Property Bounds() As Rectangle
                Get
                    Return FromAPIRect(mAPIBounds)
                End Get
                Set(ByVal Value As Rectangle)
                    ' Example: constructed with bounds (0,0,100,50) and clip (0,0,40,50), then set
                    ' to (0,0,80,50), the clip becomes (0,0,80,50) and the original clip is lost.
                    mAPIBounds = New API_RECT_STRUCT(Value)
                    mAPIClip = mAPIBounds
                End Set
            End Property

            ''' <summary>
            ''' Selected into the DC by ThemeTextExtent and DrawText right before the text call.
            ''' </summary>
            Public Property Font() As Font
                Get
                    Return mFont
                End Get
                Set(ByVal Value As Font)
                    mFont = Value
                End Set
            End Property

            ''' <summary>
            ''' Applied to the DC only by DrawText; no other method reads it.
            ''' </summary>
            Public Property ForeColor() As Color
                Get
                    Return mForeColor
                End Get
                Set(ByVal Value As Color)
                    mForeColor = Value
                End Set
            End Property

            ''' <summary>
            ''' Same conversion as API_RECT_STRUCT.ToRectangle.
            ''' </summary>
            Private Function FromAPIRect(ByVal rAPI As API_RECT_STRUCT) As Rectangle
                Return Rectangle.FromLTRB(rAPI.Left, rAPI.Top, rAPI.Right, rAPI.Bottom)
            End Function

            ''' <summary>
            ''' True only when the main background draw returns S_OK; a non-zero result or an
            ''' exception reaches the end of the function and gives the default False.
            ''' </summary>
            Public Function FillBackground() As Boolean
                If mhTheme.Equals(IntPtr.Zero) Then Return False
                Try
                    Dim iRC As Integer = DrawThemeBackground(mhTheme, mDC.getDC, mPartID, mStateID, mAPIBounds, mAPIClip)
                    If iRC = 0 Then
                        If mThemePartID = EThemePart.TabPaneAndBody Then
                            Dim rBkBounds As Rectangle = Me.Bounds
                            ' Example: bounds (0,0,100,50) become (4,2,92,46) after Inflate and
                            ' (4,2,92,44) after the height cut, so the tab body covers X 4 to 96
                            ' and Y 2 to 46; the result of that second draw does not change the
                            ' return value.
                            rBkBounds.Inflate(-4, -2) : rBkBounds.Height -= 2
                            Dim tmpBounds As New API_RECT_STRUCT(rBkBounds)
                            'Draw the client background within the default border
                            DrawThemeBackground(mhTheme, mDC.getDC, EThemePartToThemePartID(EThemePart.TabBody), mStateID, tmpBounds, mAPIClip)
                        End If
                        Return True
                    End If
                Catch
                Finally
                    mDC.releaseDC()
                End Try

            End Function

            ''' <summary>
            ''' Asks whether the stored part and state exist in the theme; no handle, a zero result
            ''' or an exception give False.
            ''' </summary>
            Public Function IsDefined() As Boolean
                If mhTheme.Equals(IntPtr.Zero) Then Return False
                Try
                    If BBThemeMgr.IsThemePartDefined(mhTheme, mPartID, mStateID) <> 0 Then
                        Return True
                    End If
                Catch ex As Exception
                    Return False
                End Try

            End Function

            ''' <summary>
            ''' The two object overloads only convert their input: the value to text with
            ''' FormatValue and the format to draw-text flags, then call the string overload with 0
            ''' as the second flag word.
            ''' </summary>
            Public Function DrawText(ByVal s As Object) As Boolean
                Return DrawText(s, DrawHelpers.GenericStringFormat())
            End Function

            Public Function DrawText(ByVal s As Object, ByVal oFormat As StringFormat) As Boolean
                Return DrawText(DrawHelpers.FormatValue(s), _
                                DrawHelpers.StringFormatToDTFlags(oFormat), 0)
            End Function

            ''' <summary>
            ''' Draws the text inside the bounds with the stored font and colour; True only when the
            ''' API returns S_OK, and False without a handle, on failure or on an exception.
            ''' </summary>
            Public Function DrawText(ByVal s As String, ByVal flags As EDrawTextFlags, ByVal flags2 As Int32) As Boolean
                If mhTheme.Equals(IntPtr.Zero) Then Return False
                Dim pText As IntPtr = IntPtr.Zero
                Try
                    ' Len of Nothing is 0 in Visual Basic, so Nothing and "" both take the Else
                    ' branch.
                    Dim iStringLen As Int32 = Len(s)
                    If iStringLen > 0 Then
                        mDC.SetFont(Font)
                        mDC.SetForeColor(ForeColor)
                        pText = Marshal.StringToBSTR(s)
                        ' The character count is passed explicitly, so the text length, not the
                        ' BSTR terminator, limits what is drawn.
                        Dim iRC As Integer = DrawThemeText(mhTheme, mDC.getDC, _
                            mPartID, mStateID, pText, iStringLen, _
                            flags, flags2, mAPIBounds)

                        If iRC = 0 Then Return True
                    Else
                        ' Empty text draws nothing, and the result then reports whether the part
                        ' and state are defined instead of whether drawing happened.
                        Return IsDefined()
                    End If
                Catch
                Finally
                    ' On the empty-text path this Finally runs with pText still IntPtr.Zero.
                    Marshal.FreeBSTR(pText)
                    mDC.releaseDC()
                End Try

            End Function

            ''' <summary>
            ''' Draws one image from the image list into the bounds using the stored part and state;
            ''' True only when the API returns S_OK.
            ''' </summary>
            Public Function DrawIcon(ByVal hImagelist As IntPtr, _
                                     ByVal ImageIndex As Integer) As Boolean
                If mhTheme.Equals(IntPtr.Zero) Then Return False
                Try
                    If BBThemeMgr.DrawThemeIcon(mhTheme, mDC.getDC, mPartID, _
                                     mStateID, mAPIBounds, _
                                     hImagelist, ImageIndex) = 0 Then
                        Return True
                    End If
                Catch
                Finally
                    mDC.releaseDC()
                End Try

            End Function

            ''' <summary>
            ''' The Border3DStyle and Border3DSide values are passed straight through as the API's
            ''' edge and flag integers, so they are read as the BDR_/EDGE_ and BF_ bits described at
            ''' the DrawThemeEdge declaration.
            ''' </summary>
            Public Function DrawEdge( _
                            ByVal style As Border3DStyle, _
                            ByVal sides As Border3DSide) As Boolean
                If mhTheme.Equals(IntPtr.Zero) Then Return False

                ' Starts as a copy of the bounds and receives the content rectangle from the API;
                ' that result is not returned.
                Dim JustOutsideEdge As API_RECT_STRUCT = mAPIBounds

                Try
                    If BBThemeMgr.DrawThemeEdge(mhTheme, mDC.getDC, mPartID, _
                                  mStateID, mAPIBounds, style, sides, JustOutsideEdge) = 0 Then

                        Return True
                    End If
                Catch
                Finally
                    mDC.releaseDC()
                End Try

            End Function

            ''' <summary>
            ''' Returns the area inside the part's borders; when the API fails or throws, the full
            ''' bounds come back instead.
            ''' </summary>
            Public Function ClientRect() As Rectangle
                Dim pContentRect As New API_RECT_STRUCT
                Try
                    ' For TabPaneAndBody the content rectangle is narrowed to the same inset that
                    ' FillBackground uses for the tab body, so content stays inside what was
                    ' painted.
                    If mThemePartID = EThemePart.TabPaneAndBody AndAlso _
                            BBThemeMgr.GetThemeBackgroundContentRect(mhTheme, mDC.getDC, mPartID, mStateID, _
                                mAPIBounds, pContentRect) = 0 Then

                        Dim rBkBounds As Rectangle = Me.Bounds
                        rBkBounds.Inflate(-4, -2) : rBkBounds.Height -= 2

                        ' Intersection of the two: inset (4,2)-(96,46) and content (2,3)-(98,45)
                        ' give (4,3)-(96,45).
                        rBkBounds = Rectangle.FromLTRB( _
                            Math.Max(rBkBounds.X, pContentRect.Left), _
                            Math.Max(rBkBounds.Y, pContentRect.Top), _
                            Math.Min(rBkBounds.Right, pContentRect.Right), _
                            Math.Min(rBkBounds.Bottom, pContentRect.Bottom))

                        Return rBkBounds

                    ElseIf BBThemeMgr.GetThemeBackgroundContentRect(mhTheme, mDC.getDC, mPartID, mStateID, _
                                mAPIBounds, pContentRect) = 0 Then

                        ' Reached for every other part, and also for TabPaneAndBody when the first
                        ' query failed, because the ElseIf repeats the same call.
                        Return FromAPIRect(pContentRect)
                    End If
                Catch ex As Exception
                    ' An exception gives the full bounds, as does a failed query after the Try.
                    Return Me.Bounds
                Finally
                    mDC.releaseDC()
                End Try
                Return Me.Bounds
            End Function

            ''' <summary>
            ''' Grows a content size into the outer size the part needs. Example: a content of 80 by
            ''' 20, with a theme adding 3 pixels on every side, gives an extent of (-3,-3)-(83,23),
            ''' so 86 by 26 is returned.
            ''' </summary>
            Public Function SizeBasedOnContent(ByVal szContent As Size) As Size
                Dim pContentRect As API_RECT_STRUCT = New API_RECT_STRUCT(0, 0, szContent.Width, szContent.Height)
                Dim pExtentRect As New API_RECT_STRUCT
                Try
                    If BBThemeMgr.GetThemeBackgroundExtent(mhTheme, mDC.getDC, mPartID, mStateID, _
                                pContentRect, pExtentRect) = 0 Then

                        ' Width and height come from the extent's edges, so an extent that starts
                        ' at a negative offset is still measured correctly.
                        Return New Size(pExtentRect.Right - pExtentRect.Left, pExtentRect.Bottom - pExtentRect.Top)
                    End If

                Catch ex As Exception
                    Return szContent
                Finally
                    mDC.releaseDC()
                End Try
                Return szContent
            End Function

            ''' <summary>
            ''' Reads an integer property for the stored part and state; a non-zero HRESULT or an
            ''' exception gives 0, so 0 cannot be told apart from failure.
            ''' </summary>
            Public Function ThemeIntValue(ByVal IntID As EThemeIntIDs) As Int32
                Dim iIntValue As Int32
                Try
                    If GetThemeInt(mhTheme, mPartID, mStateID, IntID, iIntValue) <> 0 Then
                        iIntValue = 0
                    End If
                Catch ex As Exception
                    iIntValue = 0
                End Try
                Return iIntValue
            End Function
            ''' <summary>
            ''' Reads margins of the part, by default the content margins; no handle gives Nothing,
            ''' that is Rectangle.Empty, and a failed call or an exception reaches the end with the
            ''' same default.
            ''' </summary>
            Public Function ThemeMargins(Optional ByVal iPropId As EThemeIntIDs = EThemeIntIDs.CONTENTMARGINS) As Rectangle
                If mhTheme.Equals(IntPtr.Zero) Then Return Nothing

                Dim pMargins As New API_MARGINS_STRUCT
                Try
                    If GetThemeMargins(mhTheme, mDC.getDC, mPartID, mStateID, iPropId, _
                            mAPIBounds, pMargins) = 0 Then
                        ' The Rectangle only carries the four margins: Left, Top, Right and Bottom
                        ' are the margin widths, and Width and Height are derived from them.
                        ' Margins of 2, 3, 4, 5 (left, top, right, bottom) give Left 2, Top 3,
                        ' Right 4, Bottom 5 and a Width of 2.
                        Return Rectangle.FromLTRB( _
                            pMargins.cxLeftWidth, _
                            pMargins.cyTopHeight, _
                            pMargins.cxRightWidth, _
                            pMargins.cyBottomHeight)
                    End If
                Catch
                Finally
                    mDC.releaseDC()
                End Try
            End Function

            ''' <summary>
            ''' Disposes the Graphics wrapper and clears the stored values; the theme handle is only
            ''' forgotten, not closed, because the manager that supplied it closes it in its own
            ''' Dispose.
            ''' </summary>
            Public Sub Dispose() Implements IDisposable.Dispose
                If Not mDC Is Nothing Then mDC.Dispose()
                mDC = Nothing
                mhTheme = IntPtr.Zero
                mPartID = 0
                mFont = Nothing
                mStateID = 0
            End Sub

        End Class

#End Region  'ThemePartWithState Class

    End Class

End Namespace
