' Stand-in for the Microsoft.PIA.MSComCtl2 interop assembly (the type library of MSCOMCT2.OCX):
' the control interfaces, event-source interfaces, DataObject and enums that 001's AxHost
' wrappers name. The OCX itself cannot be hosted under Mono; these let the wrappers build.
Imports System.Runtime.InteropServices

Namespace Microsoft.PIA.MSComCtl2
    ''' <summary>
    ''' This is declared with no members, unlike the type library's DataObject, which has Clear,
    ''' GetData, GetFormat, SetData and Files, so handlers given one here can only pass it on.
    ''' </summary>
    Public Interface DataObject
    End Interface

    Public Enum AlignmentConstants
        cc2AlignmentLeft = 0
        cc2AlignmentRight = 1
    End Enum
    Public Enum OrientationConstants
        cc2OrientationVertical = 0
        cc2OrientationHorizontal = 1
    End Enum
    Public Enum OLEDropConstants
        cc2OLEDropNone = 0
        cc2OLEDropManual = 1
    End Enum
    Public Enum BackStyleConstants
        cc2Transparent = 0
        cc2Opaque = 1
    End Enum
    Public Enum FlatScrollBarAppearanceConstants
        fsb3D = 0
        fsbFlat = 1
        fsbTrack3D = 2
    End Enum
    Public Enum ArrowsConstants
        cc2Both = 0
        cc2LeftUp = 1
        cc2RightDown = 2
    End Enum
    ''' <summary>
    ''' Only two pointer values are named here, whereas the type library also names the standard
    ''' cursor shapes that lie between them, such as cc2Arrow.
    ''' </summary>
    Public Enum MousePointerConstants
        cc2Default = 0
        cc2Custom = 99
    End Enum

    Public Interface IAnimation
        Sub OLEDrag()
        Sub AboutBox()
        Sub [Stop]()
        Sub Play(Optional varRepeatCount As Object = Nothing, Optional varStartFrame As Object = Nothing, Optional varEndFrame As Object = Nothing)
        Sub Open(bstrFilename As String)
        Sub Close()
        Property AutoPlay As Boolean
        Property BackStyle As BackStyleConstants
        Property Center As Boolean
        Property Enabled As Boolean
        ReadOnly Property hWnd As Integer
        Property BackColor As UInteger
        Property OLEDropMode As OLEDropConstants
    End Interface

    Public Interface IUpDown
        Property Value As Integer
        Property Acceleration As Short
        Property Alignment As AlignmentConstants
        Property AutoBuddy As Boolean
        Property BuddyControl As Object
        Property Increment As Integer
        Property Max As Integer
        Property Min As Integer
        Property Orientation As OrientationConstants
        Property SyncBuddy As Boolean
        Property Wrap As Boolean
        Property BuddyProperty As Object
        Property Enabled As Boolean
        ReadOnly Property hWnd As Integer
        Property OLEDropMode As OLEDropConstants
        Sub OLEDrag()
        Sub AboutBox()
    End Interface

    Public Interface IFlatSB
        Property Appearance As FlatScrollBarAppearanceConstants
        Property Arrows As ArrowsConstants
        Property Enabled As Boolean
        Property hWnd As Integer
        Property LargeChange As Short
        Property Min As Short
        Property Max As Short
        Property MouseIcon As stdole.IPictureDisp
        Property MousePointer As MousePointerConstants
        Property Orientation As OrientationConstants
        Property SmallChange As Short
        Property Value As Short
        Property _Value As Short
        Sub Refresh()
        Sub AboutBox()
    End Interface

    ' Event-source interfaces: the control calls these on the wrappers' multicasters.
    Public Interface DOleEvents
        Sub OLEDragDrop(ByRef data As DataObject, ByRef effect As Integer, ByRef button As Short, ByRef shift As Short, ByRef x As Single, ByRef y As Single)
        Sub OLEDragOver(ByRef data As DataObject, ByRef effect As Integer, ByRef button As Short, ByRef shift As Short, ByRef x As Single, ByRef y As Single, ByRef state As Short)
        Sub OLECompleteDrag(ByRef effect As Integer)
        Sub OLESetData(ByRef data As DataObject, ByRef dataFormat As Short)
        Sub OLEGiveFeedback(ByRef effect As Integer, ByRef defaultCursors As Boolean)
        Sub OLEStartDrag(ByRef data As DataObject, ByRef allowedEffects As Integer)
        Sub MouseUp(button As Short, shift As Short, x As Integer, y As Integer)
        Sub MouseMove(button As Short, shift As Short, x As Integer, y As Integer)
        Sub MouseDown(button As Short, shift As Short, x As Integer, y As Integer)
    End Interface

    Public Interface DAnimationEvents
        Inherits DOleEvents
        Sub DblClick()
        Sub Click()
    End Interface

    Public Interface DUpDownEvents
        Inherits DOleEvents
        Sub UpClick()
        Sub DownClick()
        Sub Change()
    End Interface

    Public Interface DFlatSBEvents
        Sub Scroll()
        Sub Change()
    End Interface

    Public Interface DDTPickerEvents
        Inherits DOleEvents
        Sub KeyPress(ByRef keyAscii As Short)
        Sub KeyUp(ByRef keyCode As Short, shift As Short)
        Sub KeyDown(ByRef keyCode As Short, shift As Short)
        Sub DblClick()
        Sub Click()
        Sub FormatSize(callbackField As String, <Out()> ByRef size As Short)
        Sub Format(callbackField As String, <Out()> ByRef formattedString As String)
        Sub DropDown()
        Sub CloseUp()
        Sub Change()
        Sub CallbackKeyDown(keyCode As Short, shift As Short, callbackField As String, ByRef callbackDate As Date)
    End Interface

    Public Interface DMonthViewEvents
        Inherits DOleEvents
        Sub KeyPress(ByRef keyAscii As Short)
        Sub KeyUp(ByRef keyCode As Short, shift As Short)
        Sub KeyDown(ByRef keyCode As Short, shift As Short)
        Sub DblClick()
        Sub Click()
        Sub SelChange(startDate As Date, endDate As Date, <Out()> ByRef cancel As Boolean)
        Sub GetDayBold(startDate As Date, count As Short, ByRef state As Boolean())
        Sub DateDblClick(dateDblClicked As Date)
        Sub DateClick(dateClicked As Date)
    End Interface
End Namespace
