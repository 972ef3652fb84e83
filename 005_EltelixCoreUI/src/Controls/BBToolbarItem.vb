' Implements a toolbar button control that sizes itself to its text and image, paints either
' through a theme manager or with plain drawing calls, and tracks hover, press and toggle states
' from mouse, keyboard and focus input. Property setters such as Text, Image, Style, DisplayStyle,
' FixedSize and Value call doAutoSize, which runs CalcSize and PreferredSize to rebuild four
' client-coordinate rectangles (text, image, button, drop part); OnPaint then reads those
' rectangles through doThemedPaint or doStandardPaint. Button and drop-part states change only
' through SetState, which refreshes the back color and opens the drop menu through HandleDrop when
' a drop part becomes pressed. OnThemesChanged loads the theme and the border margins that layout
' depends on, so sizes computed before it runs use zero margins. DeferLayout suppresses sizing and
' recoloring until it is cleared, and a nested accessibility class reports a name and role derived
' from Style.
Imports Eltelix.CoreUI.DrawingResources
Imports Eltelix.CoreUI.DrawingResources.DrawHelpers
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

Namespace Controls
''' <summary>
''' Geometry lives in mTextRect, mImageRect, mButtonRect and mDropRect, all in client coordinates;
''' painting never measures anything itself and relies on the last sizing pass having filled these
''' in.
''' </summary>
<Serializable()> Public Class BBToolbarItem
    Inherits BBTranslucentControlBase
    ''' <summary>
    ''' Accessibility object that reports the tooltip as description, a name built from the item's
    ''' cleaned text plus a phrase chosen by Style, and a role chosen by Style.
    ''' </summary>
    Friend Class BBToolbarItemAccessibilityObject
        Inherits ControlAccessibleObject
        Public Sub New(ByVal tbi As BBToolbarItem)
            MyBase.New(tbi)
        End Sub

        ''' <summary>
        ''' The only constructor takes a BBToolbarItem and passes it to the base as the owner, so
        ''' this cast holds for every instance built through that constructor.
        ''' </summary>
        Private Function ToolbarItem() As BBToolbarItem
            Return DirectCast(Owner, BBToolbarItem)
        End Function

        Public Overrides ReadOnly Property Description() As String
            Get
                Return ToolbarItem().ToolTipText
            End Get
        End Property

        Public Overrides Property Name() As String
            Get
                Dim result As String
                ' ComboboxButton and StanardButton have no case of their own and both fall through
                ' to the plain "Tool Bar Button" phrase.
                Select Case ToolbarItem().Style
                    Case BBToolbarItemStyles.ButtonWithDropdown
                        result = "Tool Bar Button With Dropdown Menu"
                    Case BBToolbarItemStyles.DropdownButton
                        result = "Dropdown Menu"
                    Case BBToolbarItemStyles.Seperator
                        result = "Tool Bar Separator"
                    Case BBToolbarItemStyles.ToggleButton
                        result = "Tool Bar Toggle Button"
                    Case Else
                        result = "Tool Bar Button"
                End Select
                ' Me.Value here is the accessible Value below, not the control's Value property.
                ' For Text "&Open..." the result is "Open", a tab character, then "Tool Bar
                ' Button".
                If Len(Me.Value) > 0 Then
                    result = Me.Value & Chr(9) & result
                End If
                Return result
            End Get
            Set(ByVal Value As String)
                MyBase.Name = Value
            End Set
        End Property

        Public Overrides ReadOnly Property Role() As AccessibleRole
            Get
                ' Both dropdown styles report ButtonMenu, while the toggle style reports the same
                ' PushButton role as a plain button; the checked state is not reflected in the
                ' role.
                Select Case ToolbarItem().Style
                    Case BBToolbarItemStyles.ButtonWithDropdown
                        Return AccessibleRole.ButtonMenu
                    Case BBToolbarItemStyles.DropdownButton
                        Return AccessibleRole.ButtonMenu
                    Case BBToolbarItemStyles.Seperator
                        Return AccessibleRole.Separator
                    Case BBToolbarItemStyles.ToggleButton
                        Return AccessibleRole.PushButton
                    Case Else
                        Return AccessibleRole.PushButton
                End Select
            End Get
        End Property

        Public Overrides Property Value() As String
            Get
                ' Text already returns "" for separators and for a Nothing or empty text, so those
                ' items fall back to the base value.
                If Len(ToolbarItem().Text) > 0 Then
                    ' Every ampersand and every period is removed, so mnemonic markers and
                    ' trailing ellipses disappear: "&Save..." becomes "Save".
                    Return ToolbarItem().Text.Replace("&", "").Replace(".", "")
                End If
                Return MyBase.Value
            End Get
            Set(ByVal Value As String)
                MyBase.Value = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Raised by doClick after any toggle has flipped Checked, for every style except
    ''' DropdownButton.
    ''' </summary>
    Public Event ButtonClick(ByVal sender As Object, ByVal args As System.EventArgs)
    ''' <summary>
    ''' Raised by HandleDrop each time a drop part becomes pressed, before the menu is shown and
    ''' even when no DropMenu is set, so handlers can fill or replace the menu first.
    ''' </summary>
    Public Event BeforeDropDown(ByVal sender As Object, ByVal args As System.EventArgs)

    ''' <summary>
    ''' Chooses layout, painting, theme part and click behaviour; the member names are used as they
    ''' are spelled here.
    ''' </summary>
    Public Enum BBToolbarItemStyles
        StanardButton
        ToggleButton
        DropdownButton
        ButtonWithDropdown
        Seperator
        ComboboxButton
    End Enum
    ''' <summary>
    ''' Bit flags tested with And throughout the layout and paint code; ShowDefault is 0 and
    ''' DisplayStyle treats a stored 0 as all three other flags set.
    ''' </summary>
    Public Enum BBToolbarItemDisplayStyles
        ShowDefault = 0
        ShowImage = 1
        ShowText = 2
        ShowDropdownArrow = 4
    End Enum
    ''' <summary>
    ''' Remains 0 until DisplayStyle is first read or written; the getter expands 0 into the full
    ''' flag set.
    ''' </summary>
    Private mShowStyle As BBToolbarItemDisplayStyles
    Private mImg As Image
    ''' <summary>
    ''' Not serialized and created on first use inside DeferLayout, so a deserialized item starts
    ''' without one and lazily gets a fresh one.
    ''' </summary>
    <NonSerialized()> Private mDeferlayout As Eltelix.Core.BBCommands.NestedBoolean
    ''' <summary>
    ''' Set on a left press outside the split drop area, read by OnClick to decide whether a click
    ''' counts, and cleared by CleanupState and by each new mouse-down.
    ''' </summary>
    Private mMouseDownOnButton As Boolean
    Private mMouseOver As Boolean
    Private mToggled As Boolean
    Private mCustomDrawMode As Boolean

    ''' <summary>
    ''' mState drives the main button and mDropState the split drop part; both are written only in
    ''' SetState so the back color and drop handling stay in step.
    ''' </summary>
    Private mState As BBItemStates
    Private mDropState As BBItemStates
    Private mStyle As BBToolbarItemStyles
    Private mTextAlign As ContentAlignment = ContentAlignment.MiddleLeft
    Private mImgAlign As ContentAlignment = ContentAlignment.MiddleLeft
    Private mMinWidth As Integer
    ''' <summary>
    ''' These four rectangles are reset to empty at the start of every PreferredSize call and
    ''' rebuilt there and in PositionContent; painting reads them as they were left.
    ''' </summary>
    Private mTextRect As Rectangle
    Private mImageRect As Rectangle
    Private mDropRect As Rectangle
    Private mButtonRect As Rectangle
    ''' <summary>
    ''' Shown by HandleDrop just below the item at client point (0, Height).
    ''' </summary>
    Private mDropMenu As ContextMenu
    Private mChecked As Boolean

    ''' <summary>
    ''' Minimum content area enforced by the non-custom layout; a button with no text and no image
    ''' still gets a 16 by 16 content area.
    ''' </summary>
    Private Const MINCONTENTCX As Integer = 16
    Private Const MINCONTENTCY As Integer = 16

    ''' <summary>
    ''' Floor applied to every theme margin in OnThemesChanged, so margins are never below 3 pixels.
    ''' </summary>
    Private Const MINBRDRCX As Integer = 3
    Private Const MINBRDRCY As Integer = 3
    ''' <summary>
    ''' Used as four margins rather than a real rectangle: Left and Top come from the location and
    ''' Right and Bottom from FromLTRB, so FromLTRB(3,3,3,3) yields margins of 3 on each side and a
    ''' zero-size rectangle. Location is also the origin of the content area.
    ''' </summary>
    Private mButtonBorders As Rectangle
    ''' <summary>
    ''' True while this control assigns its own Size, so the OnLayout raised by that resize does not
    ''' start a second sizing pass.
    ''' </summary>
    <NonSerialized()> Private mbSkipLayout As Boolean
    ''' <summary>
    ''' Nothing when theming is unavailable or custom drawing is on; its presence selects the themed
    ''' paint path, themed separator and split-drop sizes, and a transparent back color.
    ''' </summary>
    Private moTheme As BBThemeMgr

    Private ReadOnly Property ActLikeComboButton() As Boolean
        Get
            Return Style = BBToolbarItemStyles.ComboboxButton
        End Get
    End Property

#Region " Component Designer generated code "

    ''' <summary>
    ''' With no theme loaded yet and the default Normal state, setbkcolor here sets the Background
    ''' color at alpha 0, so a new item starts fully transparent.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        setbkcolor()
    End Sub
    ''' <summary>
    ''' Fields and base properties are assigned directly so the overridden Text and Style setters do
    ''' not each trigger their own resize; a single doAutoSize at the end sizes the item once for
    ''' the final combination.
    ''' </summary>
    Public Sub New(ByVal Text As String, ByVal Image As Image, ByVal Enabled As Boolean, ByVal Visible As Boolean, ByVal Style As BBToolbarItemStyles)
        Me.New()
        MyBase.Text = Text
        mImg = Image
        MyBase.Enabled = Enabled
        MyBase.Visible = Visible
        mStyle = Style
        Me.doAutoSize()

    End Sub
    ''' <summary>
    ''' The shorter constructors default to enabled, visible and StanardButton style.
    ''' </summary>
    Public Sub New(ByVal Text As String, ByVal Image As Image, ByVal Enabled As Boolean, ByVal Visible As Boolean)
        Me.New(Text, Image, Enabled, Visible, BBToolbarItemStyles.StanardButton)
    End Sub
    Public Sub New(ByVal Text As String, ByVal Image As Image, ByVal Enabled As Boolean)
        Me.New(Text, Image, Enabled, True, BBToolbarItemStyles.StanardButton)
    End Sub

    Public Sub New(ByVal Text As String, ByVal Image As Image)
        Me.New(Text, Image, True, True, BBToolbarItemStyles.StanardButton)
    End Sub
    Public Sub New(ByVal Text As String)
        Me.New(Text, Nothing, True, True, BBToolbarItemStyles.StanardButton)
    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Visual Basic Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Visual Basic Component Designer
    'It can be modified using the Visual Basic Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.AccessibleRole = AccessibleRole.PushButton
        Me.AccessibleName = "Toolbar Button"
    End Sub

#End Region

#Region " Public Properties "


    Private mFixedSz As Size

    ''' <summary>
    ''' A zero width or height means "use the measured value" for that axis only; CalcSize
    ''' substitutes the nonzero parts and then repositions content to fit.
    ''' </summary>
    Public Property FixedSize() As Size
        Get
            Return mFixedSz
        End Get
        Set(ByVal Value As Size)
            ' Re-sizing runs only when the size actually changes, so assigning the same value
            ' repeatedly costs nothing.
            If Not mFixedSz.Equals(Value) Then
                mFixedSz = Value
                doAutoSize()
            End If
        End Set
    End Property

    Public Property DropMenu() As ContextMenu
        Get
            Return mDropMenu
        End Get
        Set(ByVal Value As ContextMenu)
            mDropMenu = Value
        End Set
    End Property
    ''' <summary>
    ''' Changing the value triggers a resize; an equal value is ignored.
    ''' </summary>
    Friend Property MinWidth() As Integer
        Get
            Return mMinWidth
        End Get
        Set(ByVal Value As Integer)
            If Value <> mMinWidth Then
                mMinWidth = Value
                doAutoSize()
            End If
        End Set
    End Property
    ' This calls a user drawn textbutton with no button
    ' borders
    Public Overridable Property CustomDrawMode() As Boolean
        Get
            Return mCustomDrawMode
        End Get
        Set(ByVal Value As Boolean)
            ' A change is routed through the base theme-change handling rather than a plain
            ' resize, because OnThemesChanged skips loading a theme while custom drawing is on and
            ' the paint path depends on that.
            If (Value <> mCustomDrawMode) Then
                mCustomDrawMode = Value
                InvokeThemeChanged()
            End If
        End Set
    End Property

    Private mValue As Object
    ''' <summary>
    ''' The getter falls back to Text while no value is set, so measuring and rendering always have
    ''' something to show.
    ''' </summary>
    Public Property Value() As Object
        Get
            If mValue Is Nothing Then
                Return Text
            End If
            Return mValue
        End Get
        Set(ByVal Value As Object)
            ' Clearing an already clear value leaves Text untouched; clearing a set value also
            ' clears the displayed text and resizes.
            If Value Is Nothing Then
                If Not (mValue Is Nothing) Then
                    mValue = Nothing
                    MyBase.Text = ""
                    doAutoSize()
                End If
            ElseIf Not (mValue Is Value) Then
                mValue = Value
                ' The displayed text is whatever FormatValue produces for the object, which is
                ' what Text and the mnemonic check then see.
                MyBase.Text = FormatValue(mValue, Nothing, Nothing)
                doAutoSize()
            End If
        End Set
    End Property
#End Region
#Region " Paint "
    ''' <summary>
    ''' On a tie both MinOf and MaxOf return the first argument.
    ''' </summary>
    Private Function MinOf(ByVal ValueOne As Integer, ByVal ValueTwo As Integer) As Integer
        If ValueOne <= ValueTwo Then
            Return ValueOne
        End If
        Return ValueTwo
    End Function

    Private Function MaxOf(ByVal ValueOne As Integer, ByVal ValueTwo As Integer) As Integer
        If (ValueOne >= ValueTwo) Then
            Return ValueOne
        End If
        Return ValueTwo
    End Function

    ''' <summary>
    ''' Selectability is updated even while layout is deferred, so a separator is never selectable
    ''' regardless of deferral.
    ''' </summary>
    Public Sub doAutoSize()
        MyBase.ControlCanBeSelected = (Me.mStyle <> BBToolbarItemStyles.Seperator)
        If Me.DeferLayout Then
            Return
        End If
        ' The flag brackets the Size assignment so the resulting OnLayout call returns without
        ' recomputing.
        Me.mbSkipLayout = True
        Me.Size = Me.CalcSize
        Me.mbSkipLayout = False

    End Sub

    ''' <summary>
    ''' PreferredSize measures the content and fills the rectangles; for a nonzero FixedSize
    ''' component the measured value is replaced and PositionContent fits the rectangles into the
    ''' forced size. For FixedSize (100, 0) the width becomes 100 and the height stays as measured.
    ''' </summary>
    Private Function CalcSize() As Size
        Dim szSized As Size = PreferredSize(FixedSize)

        '  Handle fixed size button
        If Not mFixedSz.IsEmpty Then
            If mFixedSz.Width > 0 Then szSized.Width = mFixedSz.Width
            If mFixedSz.Height > 0 Then szSized.Height = mFixedSz.Height
            PositionContent(szSized)
        End If
        Return szSized
    End Function
    ' Compute the size of the button that is needed to contain the button content
    Private Function SizeBasedOnContent( _
                    ByVal gr As Graphics, _
                    ByVal szContent As Size _
                ) As Size
        ' Asks the theme's ToolBarButton part for the outer size needed around the content; with
        ' no theme, or if the theme call throws, the content size is returned unchanged.
        Dim sz As Size = szContent
        If Not moTheme Is Nothing Then
            With moTheme
                ' First, I need to get the overall size of the button (incl borders, etc)
                Try
                    With .Item(gr, BGBrushRectangle, BBThemeMgr.EThemePart.ToolBarButton)
                        sz = .SizeBasedOnContent(szContent)
                        .Dispose()
                    End With
                Catch
                    ' Return unthemed size on failure
                    sz = szContent
                Finally
                End Try
            End With
        End If
        Return sz
    End Function

    ' Constrain the layout of the contents within the button
    Private Sub PositionContent(ByVal sz As Size)
        ' Content size is rebuilt from the rectangles PreferredSize left behind: image plus text
        ' widths side by side and the taller of the two heights.
        Dim rContent As New Rectangle( _
                        0, 0, _
                        mImageRect.Width + mTextRect.Width, _
                        Math.Max(mImageRect.Height, mTextRect.Height) _
                    )
        Dim rCWithBorderAndSplit As Rectangle = rContent
        If Not mImageRect.IsEmpty AndAlso Not mTextRect.IsEmpty Then
            rCWithBorderAndSplit.Width += 1
        End If

        Dim pBdrPos As Point = mButtonBorders.Location
        ' The inner bound is the forced size minus the left and right margins and the drop width,
        ' and minus the top and bottom margins. For size 100 by 22 with margins of 3 and no drop
        ' part the bound is 94 by 16 at (3, 3).
        Dim szBdr As Size = New Size( _
                    sz.Width - (mButtonBorders.Left + mButtonBorders.Right + mDropRect.Width), _
                    sz.Height - (mButtonBorders.Top + mButtonBorders.Bottom) _
                )
        Dim rBdrBound As New Rectangle(pBdrPos, szBdr)
        ' The button rectangle excludes the drop part, which sits to its right.
        mButtonRect = New Rectangle(0, 0, sz.Width - mDropRect.Width, sz.Height)

        ' If the button width is smaller than the total content, we will first
        ' reduce the image rect width before touching the label text rect
        If Not mImageRect.IsEmpty Then
            Dim rImgBound As Rectangle = rBdrBound
            If Not mTextRect.IsEmpty Then rImgBound.Width = Math.Min(mImageRect.Width, rBdrBound.Width)
            mImageRect = getScaledImageRect(mImageRect.Size, rImgBound, ContentAlignment.MiddleCenter)
        End If

        If Not mTextRect.IsEmpty Then
            ' Text is placed vertically with MidPt over the button height left after the text
            ' height, then intersected with the bound; Intersect empties the rectangle when
            ' nothing overlaps.
            mTextRect.Y = MidPt(0, mButtonRect.Height - mTextRect.Height)
            mTextRect.Intersect(rBdrBound)
        End If

        ' Now constrain the content rect to the button bounds
        rContent.Size = rBdrBound.Size
        rContent.Location = mButtonBorders.Location

        '  If image rect has presence, then give that sucker first precedence
        If Not mImageRect.IsEmpty Then
            Dim rImgBound As Rectangle = rContent
            If Not mTextRect.IsEmpty Then rImgBound.Width = Math.Min(mImageRect.Width, rContent.Width)
            mImageRect = getScaledImageRect(mImageRect.Size, rImgBound, ContentAlignment.MiddleCenter)
            If Not mTextRect.IsEmpty Then
                ' Text starts one pixel to the right of the image, matching the one-pixel gap
                ' added during measurement.
                mTextRect.Location = New Point(mImageRect.Right + 1, MidPt(mButtonRect.Y, mButtonRect.Height - mTextRect.Height))
            End If
        ElseIf Not mTextRect.IsEmpty Then
            mTextRect.Location = New Point( _
                                        MidPt(rContent.X, rContent.Width - mTextRect.Width), _
                                        MidPt(mButtonRect.Y, mButtonRect.Height - mTextRect.Height) _
                                     )
        End If

        ' Position the dropdown portion (if present)
        If Me.Style = BBToolbarItemStyles.ButtonWithDropdown Then
            mDropRect.X = mButtonRect.Right
        ElseIf Me.Style = BBToolbarItemStyles.DropdownButton AndAlso _
               (DisplayStyle And BBToolbarItemDisplayStyles.ShowDropdownArrow) <> 0 Then
            mDropRect.X = mButtonRect.Right
            mButtonRect.Size = sz
        End If
    End Sub
    ' Compute the size of the button that is needed to contain the button content
    Private Function PreferredSize(ByVal szFixedSize As Size) As Size
        Dim gr As Graphics = Nothing
        Dim buttonContent As Rectangle
        mTextRect = Rectangle.Empty : mImageRect = Rectangle.Empty
        mDropRect = Rectangle.Empty : mButtonRect = Rectangle.Empty
        ' Starting from the current Size means a failure before any assignment leaves the
        ' control's size as it was.
        Dim szSized As Size = Me.Size
        Dim fThemed As Boolean = Not moTheme Is Nothing
        Dim szReqTextSize As SizeF
        Try
            gr = Me.CreateGraphics
            ' Since a toolbar item does not draw its text directly, I will
            ' have to do some of the computation differently here
            If Style = BBToolbarItemStyles.Seperator Then
                ' Seperator style buttons have a distinct size
                If fThemed Then
                    ' A themed separator takes the theme part's true size with a height of at
                    ' least 22; an unthemed one is a fixed 3 by 22. Nonzero FixedSize components
                    ' then override either value.
                    With moTheme.Item(gr, BGBrushRectangle, BBThemeMgr.EThemePart.ToolBarSeparator)
                        szSized = .ThemePartSize(BBThemeMgr.EThemeSize.TrueSz)
                        If szSized.Height < 22 Then szSized.Height = 22
                        .Dispose()
                    End With
                Else
                    szSized = New Size(3, 22)  ' Fixed size
                End If
                If szFixedSize.Width > 0 Then szSized.Width = szFixedSize.Width
                If szFixedSize.Height > 0 Then szSized.Height = szFixedSize.Height
            Else
                ' Custom draw mode measures the Value text on one line and adds a 3-pixel margin
                ' on each side. For text 40 by 13 with a current Height of 22 the size is 46 by
                ' 22, and after the inflate the content area is 40 pixels wide starting at x = 3.
                If CustomDrawMode Then
                    '  If custom drawing mode is enabled then space should be
                    '  left for the text
                    szReqTextSize = MeasureObject( _
                                gr, _
                                Value, _
                                Me.Font, _
                                New SizeF(10000.0F, 10000.0F), _
                                GenericStringFormat( _
                                    StringFormatFlags.NoWrap Or StringFormatFlags.NoClip, _
                                    System.Drawing.Text.HotkeyPrefix.Hide _
                                ), _
                                Me, _
                                Nothing, _
                                Nothing _
                            )
                    mTextRect.Size = szReqTextSize.ToSize
                    szSized = New System.Drawing.Size( _
                                        mTextRect.Width, _
                                        Math.Max(mTextRect.Height, Me.Height) _
                                     )
                    buttonContent.Size = szSized
                    'wrap contents
                    szSized = buttonContent.Size
                    szSized.Width += 6 '3pixel margin on each side
                    If (szFixedSize.Width > 0) Then szSized.Width = szFixedSize.Width
                    If (szFixedSize.Height > 0) Then szSized.Height = szFixedSize.Height
                    buttonContent.Size = szSized
                    buttonContent.Inflate(-3, 0)

                    'translate to the origin
                    buttonContent.Location = New Point(3, 0)
                    mButtonRect.Size = szSized
                    'set text
                    If (mTextRect.IsEmpty = False) Then mTextRect.Location = _
                        New Point( _
                            MidPt(buttonContent.X, buttonContent.Width - mTextRect.Width), _
                            MidPt(Me.mButtonRect.Y, Me.mButtonRect.Height - _
                                                         Me.mTextRect.Height) _
                        )
                    ' The right side of the dropdown button is href the button bounds,
                    ' so the dropdown button will not overlap the right hand border
                    If Style = BBToolbarItemStyles.ButtonWithDropdown Then
                        ' The custom-mode split drop part is 8 pixels wide and starts one pixel
                        ' past the button, and the total width grows to its right edge: a 46-pixel
                        ' button gives a drop part from 47 to 55 and a width of 55.
                        Me.mDropRect.Size = New Size(8, szSized.Height)
                        Me.mDropRect.X = Me.mButtonRect.Right + 1
                        szSized.Width = Me.mDropRect.Right
                    ElseIf Style = BBToolbarItemStyles.DropdownButton AndAlso _
                           (DisplayStyle And BBToolbarItemDisplayStyles.ShowDropdownArrow) <> 0 Then
                        ' A DropdownButton showing its arrow gets a 16-pixel drop part, and the
                        ' button rectangle is widened to cover the whole item including that part.
                        Me.mDropRect.Size = New Size(16, szSized.Height)
                        Me.mDropRect.X = Me.mButtonRect.Right + 1
                        szSized.Width = Me.mDropRect.Right
                        Me.mButtonRect.Size = szSized
                    End If
                Else
                    ' Get the size of the text
                    If (DisplayStyle And BBToolbarItemDisplayStyles.ShowText) <> 0 Then
                        szReqTextSize = MeasureObject( _
                                        gr, _
                                        Value, _
                                        Me.Font, _
                                        New SizeF(10000.0F, 10000.0F), _
                                        GenericStringFormat( _
                                            StringFormatFlags.NoWrap Or StringFormatFlags.NoClip, _
                                            System.Drawing.Text.HotkeyPrefix.Hide _
                                        ), _
                                        Me, _
                                        Nothing, _
                                        Nothing _
                                        )
                        mTextRect.Size = szReqTextSize.ToSize
                    End If

                    ' Image size
                    If Not mImg Is Nothing AndAlso (DisplayStyle And BBToolbarItemDisplayStyles.ShowImage) <> 0 Then
                        mImageRect.Size = mImg.Size
                    End If
                    ' Content is the image and text side by side with a one-pixel gap, at least 16
                    ' by 16. A 16 by 16 icon with 30 by 13 text gives 47 by 16, and unthemed
                    ' margins of 3 then make the button 53 by 22.
                    buttonContent.Size = New Size(mImageRect.Width + mTextRect.Width, Math.Max(mImageRect.Height, mTextRect.Height))
                    If Not mTextRect.IsEmpty AndAlso Not mImageRect.IsEmpty Then
                        buttonContent.Width += 1 ' account for separation between image and text
                    End If
                    If (buttonContent.Width < MINCONTENTCX) Then buttonContent.Width = MINCONTENTCX
                    If (buttonContent.Height < MINCONTENTCY) Then buttonContent.Height = MINCONTENTCY
                    'determine full button size
                    szSized = New Size(buttonContent.Width + mButtonBorders.Left + mButtonBorders.Right, buttonContent.Height + mButtonBorders.Top + mButtonBorders.Bottom)
                    'set content location at upper left inside the borders
                    buttonContent.Location = mButtonBorders.Location
                    'set button and drop down bounds
                    mButtonRect.Size = szSized
                    ' If button width is smaller than the total content, we will first
                    ' reduce the image rect width before touching the label text rect
                    If Not mImageRect.IsEmpty Then
                        ' The image is fitted inside the content area, capped at its own width
                        ' when text is present, and scaled down only if the area is smaller.
                        Dim rImgBound As Rectangle = buttonContent

                        If Not Me.mTextRect.IsEmpty _
                            Then rImgBound.Width = Math.Min(mImageRect.Width, buttonContent.Width)


                        mImageRect = getScaledImageRect(mImageRect.Size, rImgBound, ContentAlignment.MiddleCenter)
                        If (mTextRect.IsEmpty = False) Then
                            mTextRect.Location = New Point(Me.mImageRect.Right + 1, MidPt(Me.mButtonRect.Y, Me.mButtonRect.Height - Me.mTextRect.Height))
                        End If
                    ElseIf (mTextRect.IsEmpty = False) Then
                        ' Text-only buttons place the text horizontally within the content area
                        ' and vertically within the button, both through MidPt.
                        mTextRect.Location = New Point( _
                                                    MidPt(buttonContent.X, buttonContent.Width - Me.mTextRect.Width), _
                                                    MidPt(Me.mButtonRect.Y, Me.mButtonRect.Height - Me.mTextRect.Height) _
                                                 )
                    End If
                    ' The right side of the dropdown button is href the button bounds,
                    ' so the dropdown button will not overlap the right hand border
                    If Style = BBToolbarItemStyles.ButtonWithDropdown Then
                        ' A themed split drop part takes the width of the theme's split-dropdown
                        ' part; unthemed it is 8 pixels. Unlike custom mode it starts exactly at
                        ' the button's right edge.
                        If fThemed Then
                            With moTheme.Item(gr, mButtonRect, BBThemeMgr.EThemePart.ToolBarSplitButtonDropDown)
                                Me.mDropRect.Size = _
                                   New Size( _
                                      .ThemePartSize(BBThemeMgr.EThemeSize.TrueSz).Width, szSized.Height _
                                      )
                                .Dispose()
                            End With
                        Else
                            Me.mDropRect.Size = New Size(8, szSized.Height)
                        End If
                        Me.mDropRect.X = Me.mButtonRect.Right
                        szSized.Width = Me.mDropRect.Right
                    ElseIf Style = BBToolbarItemStyles.DropdownButton AndAlso _
                           (DisplayStyle And BBToolbarItemDisplayStyles.ShowDropdownArrow) <> 0 Then
                        ' In standard mode the 16-pixel arrow part also starts exactly at the
                        ' button's right edge, and the button rectangle again spans the whole
                        ' item.
                        Me.mDropRect.Size = New Size(16, szSized.Height)
                        Me.mDropRect.X = Me.mButtonRect.Right
                        szSized.Width = Me.mDropRect.Right
                        Me.mButtonRect.Size = szSized
                    End If
                End If
            End If
        Catch ex As Exception
            ' giveup and overwrite any possible edufication
        Finally
            If Not gr Is Nothing Then gr.Dispose()
            gr = Nothing
        End Try

        Return szSized
    End Function
    ' Draw the border for the specified state
    Private Sub DrawBorder(ByVal gr As Graphics, ByVal r As Rectangle, ByVal State As BBItemStates)
        ' Combobox-style items always draw a 3D border, raised for Normal and Raised and flat for
        ' Sunken; states not listed draw nothing.
        If Me.Style = BBToolbarItemStyles.ComboboxButton Then
            Select Case State
                Case BBItemStates.Normal, BBItemStates.Raised
                    ControlPaint.DrawBorder3D(gr, r, Border3DStyle.Raised)
                Case BBItemStates.Sunken
                    ControlPaint.DrawBorder3D(gr, r, Border3DStyle.Flat)
            End Select
            Return
        End If
        ' Other styles draw a one-pixel border only when hot or pressed. Width and height are
        ' reduced by one because DrawRectangle covers one pixel beyond the given size, which would
        ' fall outside the control.
        If State <> BBItemStates.Normal Then
            gr.DrawRectangle(BrushCache.GetPen(BBFancyColors.Border), New Rectangle(r.Left, r.Top, r.Width - 1, r.Height - 1))
        End If
    End Sub
    Private Function RectToRectF(ByVal r As Rectangle) As RectangleF
        Return New RectangleF(r.Left, r.Top, r.Width, r.Height)
    End Function
    Private Function SizeToRect(ByVal sz As Size) As Rectangle
        ' Produces an inclusive rectangle whose right and bottom edges are the last pixel inside
        ' the size.
        Return New Rectangle(0, 0, sz.Width - 1, sz.Height - 1)
    End Function
    Private Function CenterRect( _
                    ByVal rToCenter As Rectangle, _
                    ByVal rBounds As Rectangle, _
                    ByVal iOffset As Integer _
              ) As Rectangle
        ' Centering applies only to a rectangle with positive width and height; an empty one is
        ' placed at the bounds' corner plus the offset.
        If rToCenter.Width > 0 And rToCenter.Height > 0 Then
            Return New Rectangle( _
                        rBounds.Left + CenterValue(rToCenter.Width, rBounds.Width) + iOffset, _
                        rBounds.Top + CenterValue(rToCenter.Height, rBounds.Height) + iOffset, _
                        rToCenter.Width, rToCenter.Height _
                    )
        Else
            Return New Rectangle( _
                        rBounds.Left + iOffset, _
                        rBounds.Top + iOffset, _
                        rToCenter.Width, rToCenter.Height _
                    )
        End If
    End Function
    Private Function VCenterRect( _
                    ByVal rToCenter As Rectangle, _
                     ByVal rBounds As Rectangle, _
                    ByVal iOffset As Integer _
              ) As Rectangle
        ' Keeps the horizontal position and only centers vertically within the bounds.
        Return New Rectangle( _
                    rToCenter.Left + iOffset, _
                    rBounds.Top + CenterValue(rToCenter.Height, rBounds.Height) + iOffset, _
                    rToCenter.Width, rToCenter.Height _
                )
    End Function
    Private Function CenterValue( _
                ByVal iValueToCenter As Integer, _
                ByVal iBoundsValue As Integer _
            ) As Integer

        ' CInt rounds halves to even: centering 16 in 22 gives 3, centering 16 in 21 gives 2.5
        ' which becomes 2. A value larger than the bounds gives a negative offset.
        Return CInt((iBoundsValue - iValueToCenter) / 2)
    End Function
    Private Sub RenderOffscreen(ByVal gr As Graphics)

    End Sub
    Private Sub setbkcolor()
        ' While layout is deferred the color is not touched; clearing DeferLayout calls this again
        ' to catch up.
        If Me.DeferLayout Then Return
        '  If themed, do not set backcolor because the 
        '  control will simply render the back color of
        '  the parent 
        '  In a nutshell, the control still becomes transparent
        If Not Me.moTheme Is Nothing Then
            ' A themed item stays transparent so the parent shows through and the theme background
            ' is painted over it in doThemedPaint.
            Me.BackColor = Color.Transparent
            Me.Invalidate()
            Return
        End If
        ' Alpha defaults to 0, so separators and idle buttons get a fully transparent background
        ' color.
        Dim nAlpha As Integer = 0
        Dim bc As Color
        ' Order matters: a checked toggle that is sunken gets the Checked color at alpha 100
        ' before the general Sunken case can pick Pressed. A hovered button gets Selection at
        ' alpha 225 and a pressed one Pressed at 225, and combobox items are opaque Control color.
        If Me.Style = BBToolbarItemStyles.ComboboxButton Then
            bc = SystemColors.Control
            nAlpha = 255
            Me.Invalidate()
        ElseIf Me.Style = BBToolbarItemStyles.Seperator Then
            bc = GetFancyColor(BBFancyColors.Background)
        ElseIf Me.Style = BBToolbarItemStyles.ToggleButton And Me.Checked And Me.mState = BBItemStates.Sunken Then
            bc = GetFancyColor(BBFancyColors.Checked)
            nAlpha = 100
        ElseIf Me.mState = BBItemStates.Raised Then
            bc = GetFancyColor(BBFancyColors.Selection)
            nAlpha = 225
        ElseIf Me.mState = BBItemStates.Sunken Then
            bc = GetFancyColor(BBFancyColors.Pressed)
            nAlpha = 225
        Else
            bc = GetFancyColor(BBFancyColors.Background)
        End If
        ' In custom draw mode the back color is left unchanged and only a repaint is requested.
        If Not Me.CustomDrawMode Then
            Me.BackColor = Color.FromArgb(nAlpha, bc)
        Else
            Me.Invalidate()
        End If

    End Sub
    ''' <summary>
    ''' Maps the local state to a theme toolbar state: a checked item is Checked, HotChecked when
    ''' hot and Pressed when pressed, while an unchecked one is Normal, Hot or Pressed. A disabled
    ''' item is always Disabled, whatever its state or check.
    ''' </summary>
    Private Function getThemeState(ByVal localstate As BBItemStates) As BBThemeMgr.EThemeToolbarPartStates
        Dim state As BBThemeMgr.EThemeToolbarPartStates =
                               BBThemeMgr.EThemeToolbarPartStates.Normal
        If Me.Checked Then
            'the selection model for checked
            state = BBThemeMgr.EThemeToolbarPartStates.Checked

            If localstate = BBItemStates.Raised Then
                state = BBThemeMgr.EThemeToolbarPartStates.HotChecked
            End If
            If localstate = BBItemStates.Sunken Then
                state = BBThemeMgr.EThemeToolbarPartStates.Pressed
            End If
        Else
            If localstate = BBItemStates.Raised Then
                state = BBThemeMgr.EThemeToolbarPartStates.Hot
            End If
            If localstate = BBItemStates.Sunken Then
                state = BBThemeMgr.EThemeToolbarPartStates.Pressed
            End If
        End If
        If Not MyBase.Enabled Then
            state = BBThemeMgr.EThemeToolbarPartStates.Disabled
        End If
        Return state
    End Function
    ''' <summary>
    ''' Scales an image rectangle down proportionally to fit the container and aligns it; it never
    ''' enlarges. A 32 by 32 image in a 20 by 16 container has relative sizes of -0.375 and -0.5,
    ''' the smaller wins, and the image becomes 16 by 16.
    ''' </summary>
    Private Function getScaledImageRect( _
                ByVal actualSize As Size, _
                ByVal container As Rectangle, _
                Optional ByVal align As ContentAlignment = ContentAlignment.MiddleCenter _
             ) As Rectangle
        Dim r As New Rectangle(container.Location, actualSize)
        ' A zero or negative image size is returned as is at the container's corner, with no
        ' scaling and no alignment.
        If actualSize.Width <= 0 Or actualSize.Height <= 0 Then Return r

        Dim relativeSizeX As Single
        Dim relativeSizeY As Single
        relativeSizeX = (container.Width - actualSize.Width) / actualSize.Width
        relativeSizeY = (container.Height - actualSize.Height) / actualSize.Height
        If relativeSizeX < 0 AndAlso relativeSizeX <= relativeSizeY Then
            r.Size = New Size(CInt(actualSize.Width + actualSize.Width * relativeSizeX), CInt(actualSize.Height + actualSize.Height * relativeSizeX))
        ElseIf relativeSizeY < 0 AndAlso relativeSizeY <= relativeSizeX Then
            r.Size = New Size(CInt(actualSize.Width + actualSize.Width * relativeSizeY), CInt(actualSize.Height + actualSize.Height * relativeSizeY))
        End If
        ' After proportional scaling each side is clamped so it cannot exceed the container, even
        ' when the container has a negative dimension.
        If r.Height > container.Height Then r.Height = container.Height
        If r.Width > container.Width Then r.Width = container.Width
        Select Case align
            Case ContentAlignment.BottomCenter, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                r.Y = (container.Bottom - r.Height)
            Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                r.Y = MidPt(container.Y, container.Height - r.Height)
            Case ContentAlignment.TopCenter, ContentAlignment.TopLeft, ContentAlignment.TopRight
                r.Y = container.Y
        End Select
        Select Case align
            Case ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter, ContentAlignment.TopCenter
                r.X = MidPt(container.X, container.Width - r.Width)
            Case ContentAlignment.BottomLeft, ContentAlignment.MiddleLeft, ContentAlignment.TopLeft
                r.X = container.X
            Case ContentAlignment.BottomRight, ContentAlignment.MiddleRight, ContentAlignment.TopRight
                r.X = (container.Right - r.Width)
        End Select
        ' If we stuff is so tight that we can't draw anything then draw nothing
        If r.Width <= 0 OrElse r.Height <= 0 Then
            r = Rectangle.Empty
        End If
        Return r
    End Function
    Private Function getThemePart() As BBThemeMgr.EThemePart
        ' Each of the six styles maps to a part; plain and toggle buttons share the ToolBarButton
        ' part, and combobox items use a push-button part.
        Select Case Me.Style
            Case BBToolbarItemStyles.ButtonWithDropdown
                Return BBThemeMgr.EThemePart.ToolBarSplitButton
            Case BBToolbarItemStyles.DropdownButton
                Return BBThemeMgr.EThemePart.ToolBarDropDownButton
            Case BBToolbarItemStyles.Seperator
                Return BBThemeMgr.EThemePart.ToolBarSeparator
            Case BBToolbarItemStyles.StanardButton
                Return BBThemeMgr.EThemePart.ToolBarButton
            Case BBToolbarItemStyles.ToggleButton
                Return BBThemeMgr.EThemePart.ToolBarButton
            Case BBToolbarItemStyles.ComboboxButton
                Return BBThemeMgr.EThemePart.ButtonPushButton
        End Select
    End Function
    Private Sub doPaint(ByVal gr As Graphics)

        ' A control with zero area, or a missing Graphics, is not painted at all.
        If Me.Size.Height * Me.Size.Width <= 0 Then Return
        If gr Is Nothing Then
            Return
        End If

        '  paint in one of two modes..theme or standard
        If Not Me.moTheme Is Nothing AndAlso Not Me.CustomDrawMode Then
            doThemedPaint(gr)
        Else
            doStandardPaint(gr)
        End If
        'dashes?
        If Control.MouseButtons = MouseButtons.None AndAlso Me.Focused Then
            Dim r As Rectangle
            'increase potential dash area
            r = Me.mButtonRect
            r.Inflate(-2, -2)
            ControlPaint.DrawFocusRectangle(gr, r)
        End If
    End Sub

    Private Sub doThemedPaint(ByVal gr As Graphics)

        ' Separators are just a vertical line at x = 1 running from 2 pixels above the bottom to y
        ' = 1, in a blend of window and dark control colors.
        If Me.Style = BBToolbarItemStyles.Seperator Then
            gr.DrawLine(BrushCache.GetPen(BlendColors(SystemColors.Window, SystemColors.ControlDark, 127)), 1, Height - 2, 1, 1)

            Return
        End If
        Dim nibble As Integer
        'on down? shift 1 pixel
        If Me.mState = BBItemStates.Sunken Then
            nibble = 1
        End If
        '  Now paint the button using theming for
        '  the overall button border/background.
        Dim th As BBThemeMgr.EThemePart
        Dim s As BBThemeMgr.EGenericThemePartStates
        s = getThemeState(Me.mState)
        th = getThemePart()
        ' The theme fills the button background for the part chosen by Style and the state from
        ' getThemeState; the item is transparent, so this is the only background drawn.
        With Me.moTheme.Item(gr, Me.mButtonRect, th, s)
            .FillBackground()
            .Dispose()
        End With

        If (Me.DisplayStyle And BBToolbarItemDisplayStyles.ShowImage) <> 0 Then
            ' Combobox-style images are always drawn in the Sunken state, and moved down one pixel
            ' while pressed to look pushed in.
            If Style = BBToolbarItemStyles.ComboboxButton Then
                Dim r As Rectangle = mImageRect
                If Me.mState = BBItemStates.Sunken Then
                    r.Y += 1
                    DrawImage(gr, Me.Image, r, BBItemStates.Sunken, Me.Enabled)
                Else
                    DrawImage(gr, Me.Image, mImageRect, BBItemStates.Sunken, Me.Enabled)
                End If
            Else
                DrawImage(gr, Me.Image, Me.mImageRect, Me.mState, Me.Enabled)

            End If

        End If

        If Me.Style = BBToolbarItemStyles.ToggleButton And Me.Checked Or Me.mState = BBItemStates.Sunken Then
            nibble = 1
        End If
        Dim sfmt As StringFormat
        ' The mnemonic underline is shown only for tab-stop items, matching ProcessMnemonic, which
        ' handles mnemonics only for those items.
        If Me.TabStop Then
            sfmt = GenericStringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.NoClip, System.Drawing.Text.HotkeyPrefix.Show)
        Else
            sfmt = GenericStringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.NoClip, System.Drawing.Text.HotkeyPrefix.Hide, StringTrimming.None)
        End If
        sfmt.LineAlignment = StringAlignment.Center
        ' Enabled text uses the theme text color of the ToolBarButton part for the current state;
        ' disabled text uses the system gray.
        If (Me.DisplayStyle And BBToolbarItemDisplayStyles.ShowText) <> 0 Then
            '  set fore color appropriately
            Dim fc As Color
            If Not MyBase.Enabled Then
                fc = SystemColors.GrayText
            Else
                fc = Me.moTheme.ThemePartColor(BBThemeMgr.EThemePart.ToolBarButton, _
                                                BBThemeMgr.EThemeIntIDs.TEXTCOLOR, _
                                                s)
            End If
            ' The fly-over state stays 0 for Normal; hot and pressed both include the left-mouse
            ' flag along with MouseOver or MouseDown.
            Dim od As OwnerDrawFlyOverState.EMouseState
            If Me.mState = BBItemStates.Raised Then
                od = OwnerDrawFlyOverState.EMouseState.MouseOver Or OwnerDrawFlyOverState.EMouseState.LeftMouse
            End If
            If Me.mState = BBItemStates.Sunken Then
                od = OwnerDrawFlyOverState.EMouseState.MouseDown Or OwnerDrawFlyOverState.EMouseState.LeftMouse
            End If
            Dim odtp As New OwnerDrawTextParams( _
                                gr, _
                                mTextRect, _
                                Font, _
                                sfmt, _
                                BrushCache.GetSolidBrush(fc), _
                                Nothing, _
                                Nothing, _
                                 New OwnerDrawFlyOverState(MyBase.Enabled, Me.ContainsFocus, Me.Checked, od) _
                              )
            ' Now render the text!
            RenderObject(Value, Me, odtp)
        End If

        ' The split drop part is themed separately using mDropState, so it can look pressed while
        ' the main button is only hot.
        If Me.Style = BBToolbarItemStyles.ButtonWithDropdown Then
            With Me.moTheme.Item( _
                                gr, Me.mDropRect, _
                                BBThemeMgr.EThemePart.ToolBarSplitButtonDropDown, _
                                getThemeState(Me.mDropState) _
                            )
                .FillBackground() : .Dispose()
            End With
        ElseIf Me.Style = BBToolbarItemStyles.DropdownButton AndAlso _
               (Me.DisplayStyle And BBToolbarItemDisplayStyles.ShowDropdownArrow) <> 0 Then
            ' A DropdownButton draws its arrow image, generated one pixel wider than the drop
            ' part, using the main button state.
            DrawImage(gr, GetComboArrowImage(gr, Me.mDropRect.Width + 1, Me.mDropRect.Height, ButtonState.Normal), Me.mDropRect, Me.mState, MyBase.Enabled)
        End If
    End Sub

    Private Sub doStandardPaint(ByVal gr As Graphics)
        ' Standard separators use the same vertical line as the themed path, with a different
        ' blend weight.
        If Me.Style = BBToolbarItemStyles.Seperator Then
            gr.DrawLines( _
                BrushCache.GetPen(BlendColors(SystemColors.Window, SystemColors.ControlDark, 195)), _
                New System.Drawing.Point() {New Point(1, Me.Height - 2), New Point(1, 1)} _
            )
            Return
        End If
        Dim nibble As Integer
        Dim c As BBThemeMgr.EThemePart
        Dim s As BBThemeMgr.EGenericThemePartStates
        s = getThemeState(Me.mState)
        c = getThemePart()
        ' No background is filled here; the back color set by setbkcolor provides it. In custom
        ' draw mode no image is drawn.
        If Not Me.CustomDrawMode Then
            If (Me.DisplayStyle And BBToolbarItemDisplayStyles.ShowImage) <> 0 Then
                If Style = BBToolbarItemStyles.ComboboxButton Then
                    If Me.mState = BBItemStates.Sunken Then
                        Dim r As Rectangle = mImageRect
                        r.Y += 1
                        DrawImage(gr, Me.Image, r, BBItemStates.Sunken, Me.Enabled)
                    Else
                        DrawImage(gr, Me.Image, mImageRect, BBItemStates.Sunken, Me.Enabled)
                    End If
                Else
                    DrawImage(gr, Me.Image, mImageRect, mState, Me.Enabled)

                End If
            End If
        End If
        If Me.Style = BBToolbarItemStyles.ToggleButton And Me.Checked Or Me.mState = BBItemStates.Sunken Then
            nibble = 1
        End If
        Dim sfmt As StringFormat
        If Me.TabStop Then
            sfmt = GenericStringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.NoClip, System.Drawing.Text.HotkeyPrefix.Show)
        Else
            sfmt = GenericStringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.NoClip, System.Drawing.Text.HotkeyPrefix.Hide, StringTrimming.None)
        End If
        sfmt.LineAlignment = StringAlignment.Center
        ' Custom draw mode always draws text, even when ShowText is cleared, using the control's
        ' ForeColor unless disabled.
        If CustomDrawMode OrElse (Me.DisplayStyle And BBToolbarItemDisplayStyles.ShowText) <> 0 Then
            '  set fore color appropriately
            Dim fc As Color
            If Not MyBase.Enabled Then
                fc = SystemColors.GrayText
            Else
                fc = MyBase.ForeColor
            End If
            Dim od As OwnerDrawFlyOverState.EMouseState
            If Me.mState = BBItemStates.Raised Then
                od = OwnerDrawFlyOverState.EMouseState.MouseOver Or OwnerDrawFlyOverState.EMouseState.LeftMouse
            End If
            If Me.mState = BBItemStates.Sunken Then
                od = OwnerDrawFlyOverState.EMouseState.MouseDown Or OwnerDrawFlyOverState.EMouseState.LeftMouse
            End If
            Dim odtp As New OwnerDrawTextParams( _
                                gr, _
                                mTextRect, _
                                Font, _
                                sfmt, _
                                BrushCache.GetSolidBrush(fc), _
                                Nothing, _
                                Nothing, _
                                 New OwnerDrawFlyOverState(MyBase.Enabled, Me.ContainsFocus, Me.Checked, od) _
                              )
            ' Now render the text!
            RenderObject(Value, Me, odtp)

        End If

        If Me.Style = BBToolbarItemStyles.ButtonWithDropdown Then
            ' The arrow image is drawn starting one pixel left of the drop part so it shares the
            ' button's right border column; a pressed drop part draws the arrow in the Sunken
            ' state.
            If mDropState = BBItemStates.Normal Then
                'this is just to stop the border from double thick
                DrawImage(gr, _
                           GetComboArrowImage(gr, Me.mDropRect.Width + 1, Me.mDropRect.Height, ButtonState.Normal), _
                           Rectangle.FromLTRB(Me.mDropRect.Left - 1, Me.mDropRect.Top, Me.mDropRect.Right, Me.mDropRect.Bottom), _
                           BBItemStates.Normal, MyBase.Enabled)
            Else
                DrawImage(gr, _
                           GetComboArrowImage(gr, Me.mDropRect.Width + 1, Me.mDropRect.Height, ButtonState.Normal), _
                           Rectangle.FromLTRB(Me.mDropRect.Left - 1, Me.mDropRect.Top, Me.mDropRect.Right, Me.mDropRect.Bottom), _
                           BBItemStates.Sunken, MyBase.Enabled)
            End If
            'in custoumdrawing mode, this call causes an extra border
            'just avoid it by checking the custumdraw flag
            If Not CustomDrawMode Then
                ' The drop part gets its own border for mDropState, over the same widened
                ' rectangle as the arrow.
                DrawBorder(gr, _
                        Rectangle.FromLTRB(Me.mDropRect.Left - 1, Me.mDropRect.Top, Me.mDropRect.Right, Me.mDropRect.Bottom), _
                        Me.mDropState)
            End If
        ElseIf Me.Style = BBToolbarItemStyles.DropdownButton AndAlso _
               (Me.DisplayStyle And BBToolbarItemDisplayStyles.ShowDropdownArrow) <> 0 Then
            DrawImage(gr, GetComboArrowImage(gr, Me.mDropRect.Width + 1, Me.mDropRect.Height, ButtonState.Normal), Me.mDropRect, Me.mState, MyBase.Enabled)
        End If
        If Not CustomDrawMode Then
            ' A checked toggle always shows the sunken border, whatever the hover state.
            If Me.Checked And Me.Style = BBToolbarItemStyles.ToggleButton Then
                DrawBorder(gr, Me.mButtonRect, BBItemStates.Sunken)
            Else
                DrawBorder(gr, Me.mButtonRect, Me.mState)
            End If
        End If
    End Sub
#End Region
#Region " Public Properties "
    Public Property Image() As Image
        Get
            Return Me.mImg
        End Get
        Set(ByVal Value As Image)
            ' Comparison is by reference; assigning a different Image object resizes even if it
            ' has the same dimensions.
            If Not Value Is Me.mImg Then
                Me.mImg = Value
                Me.doAutoSize()
            End If
        End Set
    End Property

    Public Property Checked() As Boolean
        Get
            Return mChecked
        End Get
        Set(ByVal chk As Boolean)
            ' Only toggle buttons change their visual state when checked; other styles just store
            ' the flag and refresh the back color. Unchecking passes Normal, which SetState
            ' accepts because the flag is already cleared.
            If chk <> Me.mChecked Then
                Me.mChecked = chk

                If Me.Style = BBToolbarItemStyles.ToggleButton Then
                    If Me.mChecked Then
                        Me.SetState(BBItemStates.Sunken, Me.mDropState)
                    Else
                        Me.SetState(BBItemStates.Normal, Me.mDropState)
                    End If
                End If
                Me.setbkcolor()
            End If
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            ' A disposed control reports Nothing, while a live control never does: separators
            ' always report "" and a Nothing text becomes "".
            If BBControlBase.IsDisposedControl(Me) Then
                Return Nothing
            End If

            If Me.Style = BBToolbarItemStyles.Seperator Then
                Return ""
            Else
                If MyBase.Text Is Nothing Then
                    Return ""
                ElseIf Len(MyBase.Text) = 0 Then
                    Return ""
                End If
                Return MyBase.Text
            End If
        End Get
        Set(ByVal Value As String)
            If BBControlBase.IsDisposedControl(Me) Then
                Return
            End If

            ' VB string comparison treats Nothing and "" as equal, so switching between them does
            ' not resize.
            If Value <> MyBase.Text Then
                MyBase.Text = Value
                doAutoSize()
            End If
        End Set
    End Property


    Public Property Style() As BBToolbarItemStyles
        Get
            Return mStyle
        End Get
        Set(ByVal Value As BBToolbarItemStyles)
            If mStyle <> Value Then
                ' The theme class is captured before the change. Moving to or from ComboboxButton
                ' changes the class and needs a full theme reload; any other change only resizes
                ' and recolors.
                Dim etc As BBThemeMgr.EThemeClass = ThemeClass
                mStyle = Value
                If etc <> Me.ThemeClass Then
                    InvokeThemeChanged()
                Else
                    doAutoSize()
                    setbkcolor()
                End If
            End If
        End Set
    End Property

    Public Property DisplayStyle() As BBToolbarItemDisplayStyles
        Get
            'contructor doesn't initialize display style
            If mShowStyle = 0 Then mShowStyle = BBToolbarItemDisplayStyles.ShowDefault Or _
                                     BBToolbarItemDisplayStyles.ShowImage Or _
                                     BBToolbarItemDisplayStyles.ShowText Or _
                                     BBToolbarItemDisplayStyles.ShowDropdownArrow
            Return mShowStyle
        End Get
        Set(ByVal Value As BBToolbarItemDisplayStyles)
            'contructor doesn't initialize display style
            If mShowStyle = BBToolbarItemDisplayStyles.ShowDefault Then mShowStyle = BBToolbarItemDisplayStyles.ShowDefault Or _
                                     BBToolbarItemDisplayStyles.ShowImage Or _
                                     BBToolbarItemDisplayStyles.ShowText Or _
                                     BBToolbarItemDisplayStyles.ShowDropdownArrow

            ' Setting ShowDefault first expands the stored value to all flags, but the following
            ' comparison against the raw 0 still differs, so 0 is stored and the item resizes; the
            ' getter then expands it again. Setting ShowImage alone stores 1, and text is no
            ' longer measured or drawn.
            If Value = BBToolbarItemDisplayStyles.ShowDefault Then mShowStyle = BBToolbarItemDisplayStyles.ShowDefault Or _
                                               BBToolbarItemDisplayStyles.ShowImage Or _
                                               BBToolbarItemDisplayStyles.ShowText Or _
                                               BBToolbarItemDisplayStyles.ShowDropdownArrow
            If Me.mShowStyle <> Value Then
                Me.mShowStyle = Value
                doAutoSize()

            End If
        End Set
    End Property
#End Region
#Region " MouseEvents "

    Private Sub HandleDrop()
        ' The event fires before the menu is shown. Without a menu nothing resets the state here,
        ' so the item stays pressed until a mouse handler changes it.
        RaiseEvent BeforeDropDown(Me, New EventArgs)
        If Not Me.DropMenu Is Nothing Then
            Me.DropMenu.Show(Me, New Point(0, Me.Height))
            ' After the menu call returns, CleanupState recomputes hover or normal state from the
            ' current pointer position.
            Me.CleanupState()
        End If
    End Sub
    Private Sub SetState( _
                ByVal State As BBItemStates, _
                ByVal DropState As BBItemStates _
            )
        ' A checked toggle cannot drop to Normal; any such request becomes Sunken so it keeps
        ' looking pushed in.
        If Me.Style = BBToolbarItemStyles.ToggleButton And Me.Checked And State = BBItemStates.Normal Then
            State = BBItemStates.Sunken
        End If

        Dim fChgd As Boolean
        'prevent redraw if no change
        If State <> Me.mState Then
            fChgd = True
            Me.mState = State
        End If
        Dim fDropChgd As Boolean
        'prvent redraw if no change
        If DropState <> Me.mDropState Then
            Me.mDropState = DropState
            fDropChgd = True
        End If
        ' The back color is refreshed on every call, even when neither state changed.
        Me.setbkcolor()
        ' The drop menu opens only on a transition into Sunken: the main state for a
        ' DropdownButton, the drop state for a split button. Repeated requests while already
        ' sunken do not reopen it.
        If fChgd Or fDropChgd Then
            If fChgd And Me.mState = BBItemStates.Sunken And Me.Style = BBToolbarItemStyles.DropdownButton Then
                Me.HandleDrop()
            End If
            If fDropChgd And Me.mDropState = BBItemStates.Sunken And Me.Style = BBToolbarItemStyles.ButtonWithDropdown Then
                Me.HandleDrop()
            End If
        End If
    End Sub
    ' Are we over the dropdown button?
    Private Function OverDropButton(ByVal pt As Point) As Boolean
        ' Only split buttons have a separate drop area; a DropdownButton counts as its main button
        ' everywhere.
        Return Me.mStyle = BBToolbarItemStyles.ButtonWithDropdown AndAlso Me.mDropRect.Contains(pt)
    End Function

    Private Function ContainsPoint(ByVal ScreenPt As Point) As Boolean
        ' Takes screen coordinates, such as Control.MousePosition, and converts them to client
        ' coordinates before testing.
        Return Me.BGBrushRectangle.Contains(Me.PointToClient(ScreenPt))
    End Function
#End Region
#Region " Public "
    Public Property DeferLayout() As Boolean
        Get
            ' The getter reports True only when the nested value is True; otherwise it reaches the
            ' end and returns the Boolean default, False.
            If mDeferlayout Is Nothing Then mDeferlayout = New Eltelix.Core.BBCommands.NestedBoolean(False)
            If mDeferlayout.Value Then Return mDeferlayout.Value
        End Get
        Set(ByVal value As Boolean)
            If mDeferlayout Is Nothing Then mDeferlayout = New Eltelix.Core.BBCommands.NestedBoolean(False)
            ' Only a False assignment that ValueWillCauseChange reports as changing the value
            ' catches up the work skipped during deferral: back color, size and a repaint. Every
            ' other assignment just stores the value.
            If Not value AndAlso mDeferlayout.ValueWillCauseChange(value) Then
                mDeferlayout.Value = value
                setbkcolor()
                doAutoSize()
                Invalidate()
            Else
                mDeferlayout.Value = value
            End If
        End Set
    End Property
#End Region
#Region " Overriden Methods "

    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        If BBControlBase.IsDisposedControl(Me) Then Return False
        ' A mnemonic counts only with Alt held, on a tab-stop and enabled item, and is matched
        ' against the formatted Value, which is the same text that is drawn.
        If ((Control.ModifierKeys And Keys.Alt) = Keys.Alt) AndAlso Me.TabStop AndAlso _
           Control.IsMnemonic(charCode, FormatValue(Value, Nothing, Nothing)) AndAlso MyBase.Enabled Then
            Me.doClick()
            Return True
        End If
        Return False
    End Function

    Private Sub doClick()
        ' A DropdownButton click presses the button, which opens the menu through SetState and
        ' raises no ButtonClick. Other styles flip Checked first for toggles, so ButtonClick
        ' handlers see the new value, and then reset the hover state.
        If Me.Style = BBToolbarItemStyles.DropdownButton Then
            Me.SetState(BBItemStates.Sunken, Me.mDropState)
        Else

            If Me.Style = BBToolbarItemStyles.ToggleButton Then
                Me.Checked = Not Me.Checked
            End If
            RaiseEvent ButtonClick(Me, New EventArgs)
            Me.CleanupState()
        End If
    End Sub
    Protected Overloads Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        If BBControlBase.IsDisposedControl(Me) Then Return
        ' Disabling the item clears its hover or press state, unless a mouse button is still held.
        If (Not Me.Enabled) Then
            Me.doMouseLeave()
        End If
        MyBase.OnEnabledChanged(e)
    End Sub
    Protected Overloads Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If BBControlBase.IsDisposedControl(Me) Then Return
        doPaint(e.Graphics)
    End Sub

    ' pass these events on, so the ownerdrawmenuitem can handle them
    Private Sub HandleDropDown(ByVal sender As Object, ByVal e As EventArgs)
        Me.HandleDrop()
    End Sub
    Protected Overloads Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)
        If BBControlBase.IsDisposedControl(Me) Then Return
        ' Layout is skipped while this control is resizing itself or while layout is deferred;
        ' otherwise the base layout runs and the size is recomputed with the guard set.
        If Not Me.mbSkipLayout AndAlso Not Me.DeferLayout Then
            Me.mbSkipLayout = True
            MyBase.OnLayout(levent)
            Me.Size = Me.CalcSize()
            Me.mbSkipLayout = False
        End If
    End Sub
    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        If BBControlBase.IsDisposedControl(Me) Then Return
        MyBase.OnGotFocus(e)
        ' Focus highlights only tab-stop items, raising both the button and its drop part.
        If Me.TabStop Then Me.SetState(BBItemStates.Raised, BBItemStates.Raised)
        Me.Invalidate()
    End Sub
    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        If BBControlBase.IsDisposedControl(Me) Then Return
        MyBase.OnLostFocus(e)
        If Me.TabStop Then Me.SetState(BBItemStates.Normal, BBItemStates.Normal)
        Me.Invalidate()
    End Sub
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not e.Handled Then
            ' Enter and Space click the item. The base handler still receives the event, already
            ' marked handled, before the click runs.
            If e.KeyChar = Chr(&HD) OrElse e.KeyChar = Chr(32) Then
                e.Handled = True
                MyBase.OnKeyPress(e)
                Me.doClick()
                Return
            End If
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Private ReadOnly Property ThemeClass() As BBThemeMgr.EThemeClass
        Get
            ' Combobox-style items use the button theme class and every other style the toolbar
            ' class; Style compares this value to decide whether to reload the theme.
            If Me.Style = BBToolbarItemStyles.ComboboxButton Then
                Return BBThemeMgr.EThemeClass.Button
            End If
            Return BBThemeMgr.EThemeClass.ToolBar
        End Get
    End Property

    Protected Overrides Sub OnThemesChanged(ByVal e As System.Windows.Forms.PaintEventArgs)
        'Finished with the theme? Then dispose of it. 
        If Not Me.moTheme Is Nothing Then Me.moTheme.Dispose() : Me.moTheme = Nothing
        ' Margins are reset before loading so a missing theme leaves them at zero and the clamp
        ' below raises them to the 3-pixel floor.
        Me.mButtonBorders = Nothing
        ' Only attempt to handle theming if not in custom draw mode
        If Not Me.CustomDrawMode Then

            With New BBThemeMgr(Me.Handle, Me.ThemeClass)
                ' The new theme is kept only if it defines this item's part; otherwise it is
                ' disposed and the item paints unthemed.
                If .IsPartDefined(Me.getThemePart, BBThemeMgr.EGenericThemePartStates.Normal) Then
                    Me.moTheme = .Self
                    Dim eTP As BBThemeMgr.EThemePart = BBThemeMgr.EThemePart.ToolBarButton
                    ' If a combobox style button, then use the combobox theme
                    If Style = BBToolbarItemStyles.ComboboxButton Then
                        eTP = getThemePart()
                    End If
                    ' Margins are read from the button part, or the combobox part for combobox
                    ' items, using a fixed 100 by 100 sample rectangle, since only the margin
                    ' values are needed.
                    With .Item(e.Graphics, New Rectangle(0, 0, 100, 100), eTP)
                        ' Grab theme margins at this time for computing content
                        ' region later.
                        Me.mButtonBorders = .ThemeMargins(BBThemeMgr.EThemeIntIDs.CONTENTMARGINS)
                        .Dispose()
                    End With
                Else
                    .Dispose() ' Doesn't change Me.moTheme outside scope
                End If
            End With
        End If
        ' If the button borders are negative, then set them to
        ' the minimum defined value
        mButtonBorders = _
              Rectangle.FromLTRB( _
                        Math.Max(mButtonBorders.Left, MINBRDRCX), _
                        Math.Max(mButtonBorders.Top, MINBRDRCY), _
                         Math.Max(mButtonBorders.Right, MINBRDRCX), _
                         Math.Max(mButtonBorders.Bottom, MINBRDRCY) _
               )
        Me.setbkcolor()
        MyBase.OnThemesChanged(e)
    End Sub
    Protected Overrides Sub OnReleaseThemes(ByVal e As EventArgs)
        ' Releasing disposes the theme and sets it to Nothing, so later sizing and painting use
        ' the unthemed paths until a theme is loaded again.
        If Not Me.moTheme Is Nothing Then Me.moTheme.Dispose() : Me.moTheme = Nothing
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Normalize the cursor - could be changed by hosting
        Cursor.Current = Cursors.Default

        ' Hover is set only when no button is held, so moving while pressed keeps the pressed
        ' look.
        If Me.Enabled AndAlso e.Button = Windows.Forms.MouseButtons.None Then
            Me.SetState(BBItemStates.Raised, BBItemStates.Raised)
        End If
        MyBase.OnMouseMove(e)
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' Normalize the cursor - could be changed by hosting
        Cursor.Current = Cursors.Default
        MyBase.OnMouseDown(e)
        ' Each press starts by clearing the flag. A press on a split button's drop area presses
        ' only the drop part, which opens the menu; any other left press presses the main button,
        ' and for a DropdownButton that opens the menu immediately.
        Me.mMouseDownOnButton = False
        If Me.Enabled AndAlso e.Button = MouseButtons.Left Then
            If Me.OverDropButton(New Point(e.X, e.Y)) Then
                Me.SetState(BBItemStates.Raised, BBItemStates.Sunken)
            Else
                Me.mMouseDownOnButton = True
                Me.SetState(BBItemStates.Sunken, BBItemStates.Raised)
            End If
        End If
    End Sub

    Private Delegate Sub ClickCallbackDelegate()
    Private Sub ClickCallback()
        Me.doClick()
    End Sub

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
        ' A click counts only when the press started on the main button and the pointer is not
        ' over the split drop area now. The action is posted with BeginInvoke so it runs after the
        ' current click message has been processed.
        If Me.mMouseDownOnButton AndAlso Not Me.OverDropButton(Me.PointToClient(Control.MousePosition)) Then

            Me.BeginInvoke(New ClickCallbackDelegate(AddressOf ClickCallback))

        End If
    End Sub
    Private Sub doMouseEnter()
        ' Entering the item shows hover only when enabled and no mouse button is held.
        If Me.Enabled AndAlso Control.MouseButtons = Windows.Forms.MouseButtons.None Then
            Me.SetState(BBItemStates.Raised, BBItemStates.Raised)
        End If
    End Sub
    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        Me.doMouseEnter()
        MyBase.OnMouseEnter(e)
    End Sub
    Private Sub doMouseLeave()
        ' While a button is held the state is kept, so dragging out of a pressed item leaves it
        ' pressed until release.
        If Control.MouseButtons = Windows.Forms.MouseButtons.None Then
            Me.SetState(BBItemStates.Normal, BBItemStates.Normal)
        End If
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        Me.doMouseLeave()
        MyBase.OnMouseLeave(e)
    End Sub
    Private Sub CleanupState()
        ' Clears the press flag, then shows hover or normal state depending on whether the pointer
        ' is inside the item.
        Me.mMouseDownOnButton = False
        If Not Me.ContainsPoint(Control.MousePosition) Then
            Me.doMouseLeave()
        Else
            Me.doMouseEnter()
        End If
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Releasing outside the item drops back to normal; releasing inside leaves both parts in
        ' the hover state.
        If Me.Enabled AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
            If Not Me.ContainsPoint(Control.MousePosition) Then
                Me.CleanupState()
            Else
                Me.SetState(BBItemStates.Raised, BBItemStates.Raised)
            End If
        End If
        MyBase.OnMouseUp(e)
    End Sub
    Private maccess As BBToolbarItemAccessibilityObject
    ' Provide a concrete accessibility object so the item reports
    ' a toolbar button role rather than a generic pane
    Protected Overloads Overrides Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject
        ' Created once and cached, so the same accessibility object is returned for the life of
        ' the control.
        If maccess Is Nothing Then maccess = New BBToolbarItemAccessibilityObject(Me)
        Return maccess
    End Function
#End Region


End Class
End Namespace
