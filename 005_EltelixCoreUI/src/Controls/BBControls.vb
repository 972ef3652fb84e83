' Provides owner-drawn text items for the UI, along with the state objects and parameter bundles a
' host passes in when it measures or draws one. A caller builds OwnerDrawParameters, or
' OwnerDrawTextParams when text settings are needed, and passes it with a container object to
' BBGraphicalString. Measure sizes an optional image plus formatted text, and Render draws the
' image first and the text in the space left beside it. Font and colour are resolved in order from
' the item, the parameters and then a Control container. Property setters raise Invalidate when
' only the appearance changes and InvalidateSize when the size may change. The status classes
' subscribe to the shared Status.StatusUpdate event when constructed and push each message into
' the displayed value.
Imports System.Runtime.InteropServices.Marshal
Imports System.ComponentModel
Imports System.Security
Imports System.ComponentModel.Design
Imports System.Drawing.Design

Imports Eltelix.CoreUI.Collections
Imports Eltelix.CoreUI.DrawingResources
Imports Eltelix.Core

Namespace Controls
    Public Class ScheduleEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Stays Nothing when the parameterless constructor is used.
        ''' </summary>
        Private m_ScheduleText As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal ScheduleText As String)
            m_ScheduleText = ScheduleText
        End Sub

        ''' <summary>
        ''' Typed Object although the backing field is a String, so callers must cast to use it as
        ''' text.
        ''' </summary>
        Public ReadOnly Property ScheduleText() As Object
            Get
                Return m_ScheduleText
            End Get
        End Property
    End Class

#Region "Graphics Delegates and Classes"
    ' encapsulation states
    '
    '   "States"
    '   Checked
    '   Enabled
    '   Selected
    '
    ' Created for ownerdraw
    '
    Public Class OwnerDrawState
        Private mEnabled As Boolean
        Private mSelected As Boolean
        Private mChecked As Boolean
        Public ReadOnly Property Enabled() As Boolean
            Get
                Return mEnabled
            End Get
        End Property
        Public ReadOnly Property [Checked]() As Boolean
            Get
                Return mChecked
            End Get
        End Property
        Public ReadOnly Property Selected() As Boolean
            Get
                Return mSelected
            End Get
        End Property
        ''' <summary>
        ''' Checked is not set here, so it keeps its default of False.
        ''' </summary>
        Sub New(ByVal Enabled As Boolean, ByVal Selected As Boolean)
            mEnabled = Enabled
            mSelected = Selected
        End Sub
        Sub New(ByVal Enabled As Boolean, ByVal Selected As Boolean, ByVal [Checked] As Boolean)
            mEnabled = Enabled
            mSelected = Selected
            mChecked = [Checked]
        End Sub
    End Class
    Public Class OwnerDrawFlyOverState
        Inherits OwnerDrawState
        ''' <summary>
        ''' Each member is a distinct bit so states can be combined with Or; for example MouseOver
        ''' Or LeftMouse is 1 + 8 = 9.
        ''' </summary>
        <Flags()> _
        Enum EMouseState
            None = 0
            MouseOver = 1
            MouseDown = 2
            MouseUp = 4
            LeftMouse = 8
            RightMouse = 16
            MiddleMouse = 32
        End Enum
        Private mMouseState As EMouseState
        Private mMouseDown As Boolean
        Public ReadOnly Property MouseState() As EMouseState
            Get
                Return mMouseState
            End Get
        End Property
        Public Sub New(ByVal Enabled As Boolean, ByVal Selected As Boolean, ByVal [Checked] As Boolean, ByVal MouseState As OwnerDrawFlyOverState.EMouseState)
            MyBase.New(Enabled, Selected, [Checked])
            mMouseState = MouseState
        End Sub
        ''' <summary>
        ''' With MouseOver True the state becomes MouseOver Or LeftMouse (9); with False it stays
        ''' None (0), since no other flags are set.
        ''' </summary>
        Public Sub New(ByVal Enabled As Boolean, ByVal Selected As Boolean, ByVal [Checked] As Boolean, ByVal MouseOver As Boolean)
            MyBase.New(Enabled, Selected, [Checked])
            If MouseOver Then
                mMouseState = OwnerDrawFlyOverState.EMouseState.MouseOver Or OwnerDrawFlyOverState.EMouseState.LeftMouse
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Carries everything a draw or measure call needs in one object: target Graphics, bounds,
    ''' optional foreground and background brushes, and optional state.
    ''' </summary>
    Public Class OwnerDrawParameters
        Private mGR As Graphics
        Private mBounds As Rectangle
        Private mFGBrush As Drawing.Brush
        Private mBGBrush As Drawing.Brush
        Private mState As OwnerDrawState
        Public ReadOnly Property State() As OwnerDrawState
            Get
                ' Creates and caches a default state of enabled, not selected and not checked the
                ' first time it is read. Callers such as getColorToUse can therefore read
                ' State.Enabled without a null check, even when a constructor was given Nothing.
                If mState Is Nothing Then mState = New OwnerDrawState(True, False, False)
                Return mState
            End Get
        End Property
        Public ReadOnly Property ForeGroundBrush() As Drawing.Brush
            Get
                Return mFGBrush
            End Get
        End Property
        Public ReadOnly Property BackGroundBrush() As Drawing.Brush
            Get
                Return mBGBrush
            End Get
        End Property

        Public ReadOnly Property Graphics() As Graphics
            Get
                Return mGR
            End Get
        End Property

        ''' <summary>
        ''' Rectangle is a structure, so readers such as RenderImage get a copy and can adjust it
        ''' without changing these stored bounds.
        ''' </summary>
        Public Property Bounds() As Rectangle
            Get
                Return mBounds
            End Get
            Set(ByVal value As Rectangle)
                mBounds = value
            End Set
        End Property
        Sub New(ByVal gr As Graphics, ByVal bounds As rectangle, ByVal ForeGroundBrush As Drawing.Brush, ByVal BackGroundBrush As Drawing.Brush)
            mGR = gr
            mBounds = bounds
            mBGBrush = BackGroundBrush
            mFGBrush = ForeGroundBrush
        End Sub

        Sub New(ByVal gr As Graphics, ByVal bounds As rectangle)
            mGR = gr
            mBounds = bounds
        End Sub

        Sub New(ByVal gr As Graphics, ByVal bounds As rectangle, ByVal ForeGroundBrush As Drawing.Brush, ByVal BackGroundBrush As Drawing.Brush, ByVal State As OwnerDrawState)
            mGR = gr
            mBounds = bounds
            mBGBrush = BackGroundBrush
            mFGBrush = ForeGroundBrush
            mState = State
        End Sub

        Sub New(ByVal gr As Graphics, ByVal bounds As rectangle, ByVal State As OwnerDrawState)
            mGR = gr
            mBounds = bounds
            mState = state
        End Sub
    End Class
    ''' <summary>
    ''' Adds text settings to the base bundle. Constructors that take a single brush store it as the
    ''' foreground brush and leave the background brush Nothing.
    ''' </summary>
    Public Class OwnerDrawTextParams
        Inherits OwnerDrawParameters

        Private mFont As Drawing.Font
        Private mTxtFormat As drawing.StringFormat
        Private mFormat As String
        Private mFmtProv As IFormatProvider

        Public Sub New(ByVal gr As Graphics, ByVal bounds As rectangle, ByVal Fnt As Drawing.Font, ByVal TxtFormat As Drawing.StringFormat)
            MyBase.New(gr, bounds)
            mFont = Fnt
            mTxtFormat = TxtFormat
        End Sub
        Public Sub New(ByVal gr As Graphics, ByVal bounds As rectangle, ByVal Fnt As Drawing.Font, ByVal TxtFormat As Drawing.StringFormat, ByVal br As Drawing.Brush)
            MyBase.New(gr, bounds, br, Nothing)
            mFont = Fnt
            mTxtFormat = TxtFormat
        End Sub
        Public Sub New(ByVal gr As Graphics, ByVal bounds As rectangle, ByVal Fnt As Drawing.Font, ByVal TxtFormat As Drawing.StringFormat, ByVal br As Drawing.Brush, ByVal Format As String, ByVal FormatProvider As IFormatProvider)
            MyBase.New(gr, bounds, br, Nothing)
            mFont = Fnt
            mTxtFormat = TxtFormat
            mFormat = Format
            mFmtProv = FormatProvider
        End Sub
        Public Sub New(ByVal gr As Graphics, ByVal bounds As rectangle, ByVal Fnt As Drawing.Font, ByVal TxtFormat As Drawing.StringFormat, ByVal State As OwnerDrawState)
            MyBase.New(gr, bounds, State)
            mFont = Fnt
            mTxtFormat = TxtFormat
        End Sub
        Public Sub New(ByVal gr As Graphics, ByVal bounds As rectangle, ByVal Fnt As Drawing.Font, ByVal TxtFormat As Drawing.StringFormat, ByVal br As Drawing.Brush, ByVal State As OwnerDrawState)
            MyBase.New(gr, bounds, br, Nothing, State)
            mFont = Fnt
            mTxtFormat = TxtFormat
        End Sub
        Public Sub New(ByVal gr As Graphics, ByVal bounds As rectangle, ByVal Fnt As Drawing.Font, ByVal TxtFormat As Drawing.StringFormat, ByVal br As Drawing.Brush, ByVal Format As String, ByVal FormatProvider As IFormatProvider, ByVal State As OwnerDrawState)
            MyBase.New(gr, bounds, br, Nothing, State)
            mFont = Fnt
            mTxtFormat = TxtFormat
            mFormat = Format
            mFmtProv = FormatProvider
        End Sub
        Public ReadOnly Property Font() As Drawing.Font
            Get
                Return mFont
            End Get
        End Property
        Public ReadOnly Property TextFormat() As Drawing.StringFormat
            Get
                Return mTxtFormat
            End Get
        End Property
        Public ReadOnly Property FormatString() As String
            Get
                Return mFormat
            End Get
        End Property
        Public ReadOnly Property FormatProvider() As IFormatProvider
            Get
                Return mFmtProv
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Describes a single owner-drawn item made of a value shown as text, an optional image looked
    ''' up by key, and optional font, colour and style overrides.
    ''' </summary>
    <Serializable()> _
    Public Class BBGraphicalString
        Implements IBBOwnerDrawnItem, System.IComparable

        Public Event InvalidateSize As IBBOwnerDrawnItem.InvalidateSizeEventHandler Implements IBBOwnerDrawnItem.InvalidateSize

        Public Event Invalidate As IBBOwnerDrawnItem.InvalidateEventHandler Implements IBBOwnerDrawnItem.Invalidate

        ''' <summary>
        ''' Holds any object, not only a string; it becomes text through DrawHelpers.FormatValue
        ''' when drawn and through ToString when compared.
        ''' </summary>
        Private mString As Object       ' value
        ''' <summary>
        ''' The item owns this font: constructors and the Font setter store a clone, and the setter
        ''' disposes the previous one, so the caller's font object is never disposed here.
        ''' </summary>
        Private mFont As drawing.Font   ' font
        ''' <summary>
        ''' Color.Empty, the default, means no override; the brush then comes from the parameters or
        ''' from getColorToUse.
        ''' </summary>
        Private mColor As Drawing.Color  ' color
        ''' <summary>
        ''' The default of 0 is FontStyle.Regular, which Measure and RenderText treat as no style
        ''' override.
        ''' </summary>
        Private mFontStyle As drawing.FontStyle ' fontstyle
        Private mImageKey As String     ' image used for this button

        Public Sub New()
        End Sub
        Public Sub New(ByVal Value As String)
            mString = value
        End Sub
        Public Sub New(ByVal Value As String, ByVal ForeColor As Drawing.Color)
            mString = value
            mColor = ForeColor
        End Sub
        Public Sub New(ByVal Value As String, ByVal ForeColor As Drawing.Color, ByVal FontStyle As FontStyle)
            mString = Value
            mFontStyle = FontStyle
            mColor = ForeColor
        End Sub
        Public Sub New(ByVal Value As String, ByVal Fnt As Drawing.Font)
            mString = Value
            If Not Fnt Is Nothing Then mFont = Fnt.Clone
        End Sub

        Public Sub New(ByVal Value As String, ByVal Fnt As Drawing.Font, ByVal ForeColor As Drawing.Color)
            mString = Value
            mColor = ForeColor
            If Not Fnt Is Nothing Then mFont = Fnt.Clone
        End Sub
        Public Sub New(ByVal Value As String, ByVal Fnt As Drawing.Font, ByVal ForeColor As Drawing.Color, ByVal FontStyle As FontStyle)
            mString = Value
            mColor = ForeColor
            mFontStyle = FontStyle
            If Not Fnt Is Nothing Then mFont = Fnt.Clone
        End Sub
        Public Sub New(ByVal Value As String, ByVal Fnt As Drawing.Font, ByVal ForeColor As Drawing.Color, ByVal ImageKey As String)
            mString = Value
            mColor = ForeColor
            If Not Fnt Is Nothing Then mFont = Fnt.Clone
            mImageKey = ImageKey
        End Sub
        Public Property ForeColor() As Drawing.Color
            Get
                Return mColor
            End Get
            Set(ByVal Value As Drawing.Color)
                ' Only Invalidate is raised, because a colour change cannot alter the measured
                ' size.
                If Not Value.Equals(mColor) Then
                    mColor = Value
                    RaiseEvent Invalidate(Me, New System.EventArgs)
                End If
                mColor = Value
            End Set
        End Property
        Public Property ImageKey() As String
            Get
                Return mImageKey
            End Get
            Set(ByVal Value As String)
                ' InvalidateSize is raised only on a real change, because adding or removing an
                ' image changes the measured width. Assigning the same key again does nothing.
                If Value Is Nothing Then
                    If Not mImageKey Is Nothing Then
                        mImageKey = Nothing
                        RaiseEvent InvalidateSize(Me, New System.EventArgs)
                    End If
                ElseIf Not Value.Equals(mImageKey) Then
                    mImageKey = Value
                    RaiseEvent InvalidateSize(Me, New System.EventArgs)
                End If
            End Set
        End Property

        Public Property Font() As Drawing.Font
            Get
                Return mFont
            End Get
            Set(ByVal Value As Drawing.Font)
                ' Font.Equals compares font attributes, so assigning an equal font is ignored.
                ' Otherwise the old owned font is disposed and a clone of the new one is stored.
                If Value Is Nothing Then
                    If Not mFont Is Nothing Then
                        mFont.Dispose()
                        mFont = Nothing
                        RaiseEvent InvalidateSize(Me, New System.EventArgs)
                    End If
                ElseIf Not Value.Equals(mFont) Then
                    If Not mFont Is Nothing Then mFont.Dispose()
                    mFont = Value.Clone
                    RaiseEvent InvalidateSize(Me, New System.EventArgs)
                End If
            End Set
        End Property

        Public Property Value() As Object
            Get
                Return mString
            End Get
            Set(ByVal newValue As Object)
                ' A value equal to the current one raises no event; any other change raises
                ' InvalidateSize, since new text can change the measured size.
                If newValue Is Nothing Then
                    If Not mString Is Nothing Then
                        mString = Nothing
                        RaiseEvent InvalidateSize(Me, New System.EventArgs)
                    End If
                ElseIf Not newValue.Equals(mString) Then
                    mString = newValue
                    RaiseEvent InvalidateSize(Me, New System.EventArgs)
                End If
                mString = newValue
            End Set
        End Property

        ''' <summary>
        ''' Lets derived items raise the events, which only the declaring class can raise directly.
        ''' </summary>
        Protected Overridable Sub InvokeInvalidate(ByVal args As System.EventArgs)
            RaiseEvent Invalidate(Me, args)
        End Sub
        Protected Overridable Sub InvokeInvalidateSize(ByVal args As System.EventArgs)
            RaiseEvent InvalidateSize(Me, args)
        End Sub

        ''' <summary>
        ''' Overridable so a derived item can decide how a temporary font is released. This
        ''' implementation ignores Container and simply disposes the font.
        ''' </summary>
        Protected Overridable Sub DisposeFont(ByVal Container As Object, ByVal fnt As drawing.Font)
            If Not fnt Is Nothing Then fnt.Dispose()
        End Sub
        ''' <summary>
        ''' Resolves the font in order: the item's own font, then the Font of an
        ''' OwnerDrawTextParams, then the container's font if it is a Control. It can return
        ''' Nothing. The font it returns belongs to one of those owners, so callers compare against
        ''' it before disposing anything.
        ''' </summary>
        Private Function getFontToUse(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As drawing.Font
            Dim Fnt As drawing.Font = Me.Font
            If Fnt Is Nothing AndAlso Not Params Is Nothing AndAlso TypeOf Params Is OwnerDrawTextParams Then Fnt = CType(Params, OwnerDrawTextParams).Font
            If Fnt Is Nothing AndAlso Not Container Is Nothing AndAlso TypeOf Container Is Control Then Fnt = CType(Container, Control).Font
            Return Fnt
        End Function
        ''' <summary>
        ''' Len of Nothing is 0, so an item without a key has no image and Nothing is returned.
        ''' </summary>
        Protected Overridable Function getImage(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As Image
            If Len(ImageKey) > 0 Then
                Return DrawingResources.ResourceImages.GetImage(ImageKey, False)
            End If
            Return Nothing
        End Function
        Protected Overridable Function GetFont(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As drawing.Font
            Return getFontToUse(Container, Params)
        End Function
        Protected Overridable Function GetColor(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As Drawing.Color
            Return getColorToUse(Container, Params)
        End Function
        ''' <summary>
        ''' A disabled state overrides everything with the disabled fancy colour. Otherwise an empty
        ''' ForeColor falls back to the Control container's ForeColor, or to SystemColors.WindowText
        ''' when the container is not a Control.
        ''' </summary>
        Private Function getColorToUse(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As Drawing.Color
            If Not Params.State.Enabled Then Return DrawingResources.DrawHelpers.GetFancyColor(DrawingResources.DrawHelpers.BBFancyColors.Disabled)
            If Me.ForeColor.IsEmpty Then
                If Not Container Is Nothing AndAlso TypeOf Container Is Control Then
                    Return CType(Container, Control).ForeColor
                Else
                    Return SystemColors.WindowText ' default for now
                End If
            End If
            Return Me.ForeColor
        End Function
        ''' <summary>
        ''' Returns Nothing for a Nothing value; CompareTo then passes Nothing to String.Compare,
        ''' which orders it before any string.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Not Me.Value Is Nothing Then
                Return Me.Value.ToString
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Measures the formatted text within the size of Params.Bounds and then widens the result
        ''' for the image. When the text is empty or no font resolves, the text size stays zero and
        ''' only the image counts.
        ''' </summary>
        Public Overridable Function Measure(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As System.Drawing.SizeF Implements IBBOwnerDrawnItem.Measure
            ' Now handle the text
            Dim str As String = DrawingResources.DrawHelpers.FormatValue(Me.Value, Params)
            Dim sz As SizeF
            Dim Fnt As Drawing.Font
            Dim frmt As Drawing.StringFormat
            Dim FntSz As Drawing.Font
            Dim img As Drawing.Image
            If Len(str) > 0 Then
                Fnt = GetFont(Container, Params)
                If Not Fnt Is Nothing Then
                    ' determine is the addition of the specific font style changes the font 
                    If Me.mFontStyle <> FontStyle.Regular AndAlso Me.mFontStyle <> Fnt.Style Then
                        FntSz = New Font(Fnt, mFontStyle)
                        ' Disposes the font only if an overridden GetFont returned something other
                        ' than the shared resolved font; the resolved font belongs to the item,
                        ' the parameters or the control.
                        If Not Fnt Is getFontToUse(Container, Params) Then DisposeFont(Container, Fnt)
                        Fnt = FntSz
                    End If
                    frmt = Nothing
                    If TypeOf Params Is OwnerDrawTextParams Then frmt = CType(Params, OwnerDrawTextParams).TextFormat
                    sz = DrawingResources.DrawHelpers.MeasureDisplayString(Params.Graphics, str, Fnt, New SizeF(Params.Bounds.Width, Params.Bounds.Height), frmt)
                    ' Releases the styled font created above, or any font from an override, once
                    ' measuring is done; the shared resolved font is kept.
                    If Not Fnt Is getFontToUse(Container, Params) Then DisposeFont(Container, Fnt)
                End If
            End If
            img = getImage(Container, Params)
            If Not img Is Nothing Then
                ' Text and image sit side by side with a 2-pixel gap. For example, text of 50x12
                ' with a 16x16 image gives 68x16, while an image alone gives 16x16.
                If sz.Width > 0 Then
                    sz.Width = sz.Width + (2 + img.Width)
                    sz.Height = Math.Max(img.Height, sz.Height)
                Else
                    sz.Width = img.Size.Width
                    sz.Height = img.Size.Height
                End If
            End If
            Return sz
        End Function

        ''' <summary>
        ''' Draws the image at the left edge of the bounds, positioned vertically with
        ''' DrawHelpers.MidPt from the top and the spare height. It then returns the bounds shifted
        ''' right past the image and gap; bounds at X 0 with width 100 and a 16-pixel image become X
        ''' 18 with width 82. Without an image the bounds come back unchanged.
        ''' </summary>
        Protected Overridable Function RenderImage(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As Rectangle
            Dim ImgRect As Rectangle
            Dim newbounds As Rectangle = Params.Bounds
            Dim img As Image = getImage(Container, Params)
            If Not img Is Nothing Then
                ImgRect = New Rectangle(newbounds.X, DrawHelpers.MidPt(newbounds.Y, newbounds.Height - img.Height), img.Width, img.Height)
                Params.Graphics.DrawImage(img, ImgRect)
                newbounds.X += img.Width + 2
                newbounds.Width -= (img.Width + 2)
            End If
            Return newbounds
        End Function
        ''' <summary>
        ''' Draws nothing when no font resolves. The same style override and disposal rules as in
        ''' Measure apply to the font.
        ''' </summary>
        Protected Overridable Sub RenderText(ByVal Container As Object, ByVal Params As OwnerDrawParameters, ByVal bounds As Rectangle, ByVal s As String)
            Dim fnt As Drawing.Font = GetFont(Container, Params)
            Dim fntforeground As Drawing.Brush

            Dim txtFmt As drawing.StringFormat
            If Not fnt Is Nothing Then
                ' determine is the addition of the specific font style changes the font 
                Dim FntSz As Drawing.Font
                If Me.mFontStyle <> FontStyle.Regular AndAlso Me.mFontStyle <> fnt.Style Then
                    FntSz = New Font(Fnt, mFontStyle)
                    If Not fnt Is getFontToUse(Container, Params) Then DisposeFont(Container, fnt)
                    fnt = FntSz
                End If
                fntforeground = Params.ForeGroundBrush
                ' default
                txtFmt = Nothing
                If TypeOf Params Is OwnerDrawTextParams Then
                    txtFmt = CType(Params, OwnerDrawTextParams).TextFormat
                End If
                ' The item's own ForeColor beats the brush in the parameters, even when the state
                ' is disabled. Only when neither supplies a brush does GetColor pick the disabled
                ' or fallback colour.
                If Not Me.ForeColor.IsEmpty Then
                    fntforeground = DrawHelpers.BrushCache.GetSolidBrush(Me.ForeColor)
                End If
                If fntforeground Is Nothing Then fntforeground = DrawHelpers.BrushCache.GetSolidBrush(GetColor(Container, Params))
                ' Without a StringFormat from the parameters, the text is drawn on one line,
                ' centred and trimmed by character.
                If txtFmt Is Nothing Then txtFmt = DrawHelpers.GenericStringFormat(StringFormatFlags.NoWrap, StringAlignment.Center, StringTrimming.Character)

                Params.Graphics.DrawString(s, fnt, fntforeground, DrawHelpers.ToRectF(bounds), txtFmt)
                If Not fnt Is getFontToUse(Container, Params) Then DisposeFont(Container, fnt)
            End If
        End Sub

        ''' <summary>
        ''' Draws the image first so the text receives only the space to its right. It always
        ''' reports True.
        ''' </summary>
        Public Overridable Function Render(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As Boolean Implements IBBOwnerDrawnItem.Render
            Dim Str As String = DrawingResources.DrawHelpers.FormatValue(Me.Value, Params)
            Dim newbounds As Rectangle = RenderImage(Container, Params)
            If Len(Str) > 0 Then
                RenderText(Container, Params, newbounds, str)
            End If

            Return True
        End Function

        ''' <summary>
        ''' The base item does not react to state changes and returns False; derived items can
        ''' override this.
        ''' </summary>
        Public Overridable Function StateChange(ByVal Container As Object, ByVal OldState As OwnerDrawState, ByVal NewState As OwnerDrawState) As Boolean Implements IBBOwnerDrawnItem.StateChange
            ' used to change state
            Return False
        End Function

        ''' <summary>
        ''' Items sort by their ToString text using String.Compare, which is culture-sensitive. A
        ''' Nothing argument sorts after this item.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            If obj Is Nothing Then Return -1
            Return String.Compare(Me.ToString, obj.ToString)
        End Function
    End Class
#End Region

#Region " Status Controls "

    ''' <summary>
    ''' Each instance subscribes to the shared Status.StatusUpdate event when constructed, so every
    ''' status message updates its displayed text.
    ''' </summary>
    Public Class BBStatusText : Inherits BBGraphicalString
        Public Sub New()
            AddHandler Eltelix.Core.Status.StatusUpdate, AddressOf HandleStatusUpdate
        End Sub

        ''' <summary>
        ''' The getter builds a new args object from the current value, with progress fields set to
        ''' -1 and False; it does not return the last args object received.
        ''' </summary>
        Public Property StatusInfo() As Status.StatusUpdateArgs
            Get
                Return New Status.StatusUpdateWithProgressArgs(CStr(Value), False, -1, -1, -1)

            End Get
            Set(ByVal args As Status.StatusUpdateArgs)
                ' Normalises every input to a StatusUpdateWithProgressArgs: Nothing becomes an
                ' empty message, and a plain StatusUpdateArgs keeps its message with progress 0.0.
                If args Is Nothing Then
                    UpdateStatus(New Status.StatusUpdateWithProgressArgs("", 0.0F))
                ElseIf TypeOf args Is Status.StatusUpdateWithProgressArgs Then
                    UpdateStatus(CType(args, Status.StatusUpdateWithProgressArgs))
                Else
                    UpdateStatus(New Status.StatusUpdateWithProgressArgs(args.Message, 0.0F))
                End If
            End Set
        End Property

        Public Sub HandleStatusUpdate(ByVal sender As Object, ByVal args As Status.StatusUpdateArgs)
            StatusInfo = args
        End Sub

        ''' <summary>
        ''' Only the message is shown; assigning Value raises InvalidateSize whenever the text
        ''' actually changes.
        ''' </summary>
        Private Sub UpdateStatus(ByVal info As Status.StatusUpdateWithProgressArgs)
            Me.Value = info.Message
        End Sub
    End Class

    Partial Public Class BBStatusProgBar : Inherits BBProgBar
        Public Sub New()
            AutoHide = True
            AddHandler Eltelix.Core.Status.StatusUpdate, AddressOf HandleStatusUpdate
        End Sub
        Public Sub New(ByVal DrawBorder As Boolean)
            MyBase.New(DrawBorder)
            AutoHide = True
            AddHandler Eltelix.Core.Status.StatusUpdate, AddressOf HandleStatusUpdate
        End Sub
    End Class

#End Region

End Namespace
