' Paints a control background that can be a solid colour, a linear gradient, or a background image
' with its own opacity, alignment and tiling, and lets translucent controls show the backgrounds
' of their ancestors of the same type. OnPaintBackground and FillWithbackground enter
' RecursivelyRenderBG. That method first has the nearest ancestor of this type paint its
' background into the same Graphics at a converted offset, then RenderBackground draws this
' control's own layers on top. An optional cached TextureBrush (mBrush) short-cuts
' RenderBackground, and the appearance properties discard it through flushBrush when they change.
' A frozen-rendering flag, inherited down the ancestor chain, suppresses painting during bounds
' changes, system colour changes and fade updates, and unfreezing invalidates the whole subtree;
' BeginFadeUpdate must precede EndFadeUpdate to cross-fade from a snapshot to the new content.
Imports System.Drawing
Imports System.ComponentModel
Imports Eltelix.Core
Imports System.Drawing.Drawing2D
Imports Eltelix.CoreUI.DrawingResources

Namespace Controls

    <Serializable()> Public Class BBTranslucentControlBase
        Inherits BBControlBase

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitCom call

        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub


#Region " Component Designer generated code "

        'Required by the Control Designer
        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' Disposes the designer container and releases the cached brush and stretched image;
        ''' flushBrush is called with False so a control that is being torn down is not invalidated.
        ''' </summary>
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If

                flushBrush(False)
            End If
            MyBase.Dispose(disposing)
        End Sub

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Name = "BBTranslucentControlBase"
        End Sub

#End Region


        ''' <summary>
        ''' Flags that control how RenderBackground places the background image; several members
        ''' share the value zero, so combine the non-zero bits. For example Right Or CenterY
        ''' (&amp;H24) anchors the image to the right edge and centres it vertically.
        ''' </summary>
        <Flags()> _
        Public Enum EImageAlignment
            'Tiling
            Tile = 0       'Simply tiles the image
            ''' <summary>
            ''' Left and Top equal Tile (zero), so they are the default and cannot be tested with
            ''' And; any placement without Right, Bottom or the centre flags starts at the left and
            ''' top.
            ''' </summary>
            Left = 0       'Anchors the image to the left while tiling to the left
            Top = 0        'Anchors the image to the top while tiling upwards
            'flip tiling...
            TileFlipX = &H1
            ''' <summary>
            ''' When TileFlipX and TileFlipY are both set, RenderBackground uses
            ''' WrapMode.TileFlipXY.
            ''' </summary>
            TileFlipY = &H2
            '"alignments"
            Right = &H4    'Anchors the image to the right while tiling to the right
            ''' <summary>
            ''' Bottom takes precedence over CenterY, and Right over CenterX, because
            ''' RenderBackground tests them first in an If/ElseIf.
            ''' </summary>
            Bottom = &H8   'Anchors the image to the bottom while tiling downwards
            'Only tile once, and position relative to center
            CenterX = &H10
            ''' <summary>
            ''' CenterX and CenterY only choose the image origin; the image still tiles from there
            ''' unless FixedPosition is also set.
            ''' </summary>
            CenterY = &H20
            'Only tile once, and postion relative to the bounds of this object
            FixedPosition = &H40 'Does *not* position as expected with Alignment.  Offsets (below) are ignored, and alignment property acts as an offset value
            'Force stretch
            Stretch = &H80 'Forces the image to stretch and fill the background.  Combine with TileImage property to stretch and tile if needed
        End Enum

        ''' <summary>
        ''' Defaults to zero, which is Tile: the image tiles from the top-left of BGBrushRectangle.
        ''' </summary>
        Private mBGAlign As EImageAlignment
        Property BackgroundImageOffset() As Point
            Get
                Return mBGOffset
            End Get
            Set(value As Point)
                ' Point equality compares both coordinates, so only an actual move drops the
                ' cached brush and repaints.
                If Not value.Equals(mBGOffset) Then
                    mBGOffset = value
                    flushBrush(True)
                End If
            End Set
        End Property


        Property BackgroundImageAlignment() As EImageAlignment
            Get
                Return mBGAlign
            End Get
            Set(ByVal value As EImageAlignment)
                ' Any alignment change alters where the image lands, so the cached brush is
                ' dropped and the control repainted.
                If Not value.Equals(mBGAlign) Then
                    mBGAlign = value
                    flushBrush(True)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Released by flushBrush together with mBrush.
        ''' </summary>
        Private mCacheStretchedBG As Image
        Private mGradientMode As LinearGradientMode
        Property GradientMode() As LinearGradientMode
            Get
                Return mGradientMode
            End Get
            Set(ByVal value As System.Drawing.Drawing2D.LinearGradientMode)
                If Not mGradientMode.Equals(value) Then
                    mGradientMode = value
                    ' The mode matters only when a gradient is actually drawn, with or without an
                    ' image.
                    If Not BackColor.Equals(GradientEndColor) Then
                        flushBrush(True)
                    End If
                End If
            End Set
        End Property

        Private mBGImage As Image
        Private mEndGradientColor As Color
        ''' <summary>
        ''' An unset (empty) end colour reads as BackColor; the gradient checks elsewhere compare
        ''' the two colours, so an empty value means no gradient is drawn.
        ''' </summary>
        Property GradientEndColor() As Color
            Get
                If mEndGradientColor.IsEmpty Then
                    Return BackColor
                Else
                    Return mEndGradientColor
                End If
            End Get
            Set(ByVal value As System.Drawing.Color)
                ' The gradient is drawn with or without an image, so a new colour always drops
                ' the cache.
                If Not mEndGradientColor.Equals(value) Then
                    mEndGradientColor = value
                    flushBrush(True)
                End If

            End Set
        End Property

        Private mBackColor As Color
        ''' <summary>
        ''' When True, RecursivelyRenderBG renders the whole background once into a bitmap and
        ''' reuses it as mBrush until flushBrush discards it.
        ''' </summary>
        Private mCacheBGBrush As Boolean
        ''' <summary>
        ''' Opacity of the background image from 0 (invisible) to 255 (opaque); the property setter
        ''' clamps into that range.
        ''' </summary>
        Private mBGImageAlpha As Integer = 255
        Private mBGOffset As Point
        <NonSerialized()> Private mOverrideOpacity As Boolean = True
        ''' <summary>
        ''' While True, RecursivelyRenderBG skips building the cached brush; HandleSizeIdle clears
        ''' it on the next idle.
        ''' </summary>
        <NonSerialized()> Private mbNoAllowCache As Boolean
        ''' <summary>
        ''' Cached full-size background as a texture brush. Its tile origin matches this control's
        ''' client origin, so it is valid only until size or appearance changes.
        ''' </summary>
        <NonSerialized()> Private mBrush As TextureBrush
        ''' <summary>
        ''' Changing this flag does not flush an existing cached brush; it only decides whether a
        ''' new one is built on the next render.
        ''' </summary>
        Property CacheBGBrush() As Boolean
            Get
                Return mCacheBGBrush
            End Get
            Set(ByVal value As Boolean)
                mCacheBGBrush = value
            End Set
        End Property

        ''' <summary>
        ''' Disposes and clears both caches so the next render rebuilds the background from the
        ''' current properties; pass True to also request a repaint.
        ''' </summary>
        Private Sub flushBrush(Optional ByVal bInvalidate As Boolean = False)
            If mBrush IsNot Nothing Then
                mBrush.Dispose()
            End If
            mBrush = Nothing
            If mCacheStretchedBG IsNot Nothing Then
                mCacheStretchedBG.Dispose()
            End If
            mCacheStretchedBG = Nothing
            If bInvalidate Then
                Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Values are clamped before comparison, for example 300 becomes 255 and -5 becomes 0. The
        ''' cache is only dropped when an image exists, because opacity affects nothing else.
        ''' </summary>
        Property BackgroundImageOpacity() As Integer
            Get
                Return mBGImageAlpha
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then
                    value = 0
                End If
                If value > 255 Then
                    value = 255
                End If
                If Not value = mBGImageAlpha Then
                    mBGImageAlpha = value
                    If BackgroundImage IsNot Nothing Then
                        flushBrush(True)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' mUseBGP and mBGP pin the background provider for the duration of one RecursivelyRenderBG
        ''' call, so repeated BGProvider calls during rendering return the same ancestor without
        ''' walking the tree.
        ''' </summary>
        <NonSerialized()> Private mUseBGP As Boolean
        <NonSerialized()> Private mBGP As BBTranslucentControlBase
        ''' <summary>
        ''' Walks up the Parent chain to the nearest ancestor that is also a
        ''' BBTranslucentControlBase and returns Nothing if there is none. Outside a render pass the
        ''' result is computed fresh on each call.
        ''' </summary>
        Private Function BGProvider() As BBTranslucentControlBase
            If mUseBGP Then Return mBGP
            Dim pTContainer As BBTranslucentControlBase
            Dim pbbP As Control
            pbbP = Parent
            Do Until pbbP Is Nothing
                If TypeOf pbbP Is BBTranslucentControlBase Then Exit Do
                pbbP = pbbP.Parent
            Loop
            If Not pbbP Is Nothing Then Return CType(pbbP, BBTranslucentControlBase)
            Return pTContainer
        End Function

        ''' <summary>
        ''' Turns on user painting with double buffering, and skips WM_ERASEBKGND handling, so all
        ''' background drawing goes through OnPaintBackground.
        ''' </summary>
        Private Sub SetPaintStyles(ByVal bOn As Boolean)
            SetStyle(ControlStyles.AllPaintingInWmPaint, bOn)
            SetStyle(ControlStyles.DoubleBuffer, bOn)
            SetStyle(ControlStyles.UserPaint, bOn)
        End Sub

        Protected Overrides Sub OnCreateControl()
            If IsDisposedControl(Me) Then Return
            SetPaintStyles(True)
            MyBase.OnCreateControl()
        End Sub

        <NonSerialized()> Private mPDC As BBControlBase
        <NonSerialized()> Private mUsePDC As Boolean
        ''' <summary>
        ''' During a render pass the value captured by RecursivelyRenderBG is returned instead of
        ''' the base lookup, so the parent stays fixed while the background is drawn.
        ''' </summary>
        Protected Overrides Function ParentBBControl() As BBControlBase
            If IsDisposedControl(Me) Then Return Nothing
            If mUsePDC Then Return mPDC
            Return MyBase.ParentBBControl()
        End Function

        ''' <summary>
        ''' Area the gradient and image placement are computed against; by default it is the full
        ''' control size starting at 0,0. Overrides can enlarge or move it, for example to follow
        ''' scrolled content.
        ''' </summary>
        Protected Overridable ReadOnly Property BGBrushRectangle() As Rectangle
            Get
                Return New Rectangle(0, 0, Size.Width, Size.Height)
            End Get
        End Property

        ''' <summary>
        ''' Returns a tiled gradient brush when there is no image and the two colours differ, or a
        ''' tiled texture brush of the image at its opacity. With no image and equal colours nothing
        ''' is assigned, so the result is Nothing.
        ''' </summary>
        Private Function CreateDefaultBrush() As Brush
            If BackgroundImage Is Nothing Then
                If Not BackColor.Equals(GradientEndColor) Then

                    CreateDefaultBrush = New LinearGradientBrush(BGBrushRectangle, BackColor, _
                        GradientEndColor, GradientMode)

                    DirectCast(CreateDefaultBrush, LinearGradientBrush).WrapMode = WrapMode.Tile
                    Return CreateDefaultBrush
                End If
            Else
                CreateDefaultBrush = CreateTranslucentTextureBrush(BackgroundImage, BackgroundImageOpacity)
                DirectCast(CreateDefaultBrush, TextureBrush).WrapMode = WrapMode.Tile
                Return CreateDefaultBrush
            End If
        End Function

        ''' <summary>
        ''' Builds an identity colour matrix whose alpha scale is Alpha/255, so every pixel's alpha
        ''' is multiplied by that factor; Alpha 128 gives about 0.502 and halves the image's
        ''' opacity.
        ''' </summary>
        Private Function getImgAttrs(ByVal Alpha As Integer) As Imaging.ImageAttributes
            Dim mtrx As Imaging.ColorMatrix
            getImgAttrs = New Imaging.ImageAttributes()
            mtrx = New Imaging.ColorMatrix()
            With mtrx
                .Matrix00 = 1.0F
                .Matrix11 = 1.0F
                .Matrix22 = 1.0F
                .Matrix33 = Alpha / 255
            End With
            getImgAttrs.SetColorMatrix(mtrx)
            Return getImgAttrs
        End Function

        Protected Friend Function CreateTranslucentTextureBrush(ByVal Img As Image, ByVal Alpha As Integer) As TextureBrush

            ' Only a partly opaque image needs the colour matrix; at 255 or above the image is
            ' wrapped directly.
            If Alpha < 255 Then
                Return New TextureBrush(Img, New RectangleF(0.0F, _
                0.0F, Img.Width, Img.Height), _
                getImgAttrs(Alpha))
            Else
                Return New TextureBrush(Img)
            End If
        End Function

        ''' <summary>
        ''' Called by HasTranslucentQualities only when the computed answer differs from the stored
        ''' one.
        ''' </summary>
        Protected Overridable Sub OnTranslucencyChange(ByVal bHasTranslucency As Boolean)
            'Override this in inheriting classes to respond to translucency changes
        End Sub
        ''' <summary>
        ''' Last result of HasTranslucentQualities, also returned by re-entrant calls made while it
        ''' is still computing.
        ''' </summary>
        <NonSerialized()> Private mHasTranslucentQualities As Boolean


        ''' <summary>
        ''' Decides whether something behind this control can show through its own background. With
        ''' no image, either colour below full alpha counts. With a partly opaque image, or an
        ''' opaque image drawn only once via FixedPosition, only a translucent BackColor counts,
        ''' because RenderBackground fills BackColor underneath the image. An opaque tiled or
        ''' stretched image never counts.
        ''' </summary>
        Protected Friend Overridable Function HasTranslucentQualities() As Boolean

            ' Re-entrancy guard: if this is reached again while computing, for example from an
            ' OnTranslucencyChange override or a property getter, the previous stored answer is
            ' returned instead of recursing.
            If v Then Return mHasTranslucentQualities
            v = True
            Try

                Dim bHas As Boolean

                If BackgroundImage Is Nothing Then
                    ' Both colours fully opaque means a solid or gradient fill covers everything;
                    ' the empty branch leaves bHas False.
                    If BackColor.A >= 255 AndAlso GradientEndColor.A >= 255 Then
                    Else
                        bHas = True
                    End If
                ElseIf BackgroundImageOpacity < 255 Then
                    If BackColor.A < 255 Then
                        bHas = True
                    End If
                ElseIf (BackgroundImageAlignment And EImageAlignment.FixedPosition) <> 0 Then
                    If BackColor.A < 255 Then
                        bHas = True
                    End If
                End If

                If Not mHasTranslucentQualities.Equals(bHas) Then
                    mHasTranslucentQualities = bHas
                    OnTranslucencyChange(bHas)
                End If
                Return bHas
            Catch ex As Exception
                Throw ex
            Finally
                ' Always clears the guard, even when an exception escapes, so later calls compute
                ' again.
                v = False
            End Try
        End Function
        Private v As Boolean
        ''' <summary>
        ''' Returns True when nothing visible lies behind this control. That is the case when there
        ''' is no provider, or when every provider up the chain has no image and fully transparent
        ''' colours. RenderBackground then paints a solid base colour instead of leaving the area
        ''' unpainted.
        ''' </summary>
        Protected Friend Function IgnoreTransparency() As Boolean
            If BGProvider() Is Nothing Then Return True
            Dim sc As BBTranslucentControlBase
            sc = BGProvider()
            If sc.BackgroundImage Is Nothing Then
                If sc.BackColor.A = 0 Then
                    If sc.GradientEndColor.A = 0 Then
                        ' A fully transparent provider shows nothing itself, so the decision
                        ' passes on to its own provider; the chain ends at the first one that
                        ' paints something or has no provider.
                        If sc.BGProvider() Is Nothing Then
                            Return True
                        Else
                            Return sc.IgnoreTransparency
                        End If
                    Else
                        Return False 'gradient
                    End If
                Else
                    Return False 'backcolor
                End If
            Else
                Return False 'background image coverage or not...
            End If

        End Function
        ''' <summary>
        ''' Tells SetBoundsCore whether the background depends on the control size; when True, the
        ''' cache is flushed before the bounds change instead of after.
        ''' </summary>
        Protected Friend Overridable Function HasSizeBasedBackGround() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' False when drawing would be invisible: an image at zero opacity, or no image with both
        ''' colours at zero alpha.
        ''' </summary>
        Private Function WillRenderBG() As Boolean
            If BackgroundImage IsNot Nothing Then
                If BackgroundImageOpacity <= 0 Then Return False
            Else
                If BackColor.A <= 0 AndAlso GradientEndColor.A <= 0 Then Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Paints the background for rClip, given in this control's client coordinates, into gr.
        ''' offset is the point in this control's coordinates that maps to gr's origin. Translucent
        ''' controls first recurse into their provider, so ancestors paint before descendants, and
        ''' each level converts the offset into its own coordinates.
        ''' </summary>
        Protected Friend Sub RecursivelyRenderBG(ByVal gr As Graphics, ByVal offset As Point, ByVal rClip As Rectangle)
            If rClip.Width <= 0 OrElse rClip.Height <= 0 Then Exit Sub
            ' Pins the parent and provider lookups for the rest of this pass; they are released at
            ' the end of the method.
            mPDC = ParentBBControl()
            mUsePDC = True

            mBGP = BGProvider()
            mUseBGP = True

            If BGProvider() IsNot Nothing AndAlso HasTranslucentQualities() Then
                With BGProvider()
                    ' Converts the offset to the provider's client coordinates through screen
                    ' space. For example, a child at 30,40 inside its provider with an empty
                    ' offset passes 30,40, so the provider draws the part of its background lying
                    ' under the child.
                    .RecursivelyRenderBG(gr, .PointToClient(PointToScreen(offset)), rClip)
                End With
            End If
            ' Builds the cache only on request, when allowed, when none exists and when the size
            ' is positive. The whole client area is rendered into a bitmap from offset 0,0 and
            ' wrapped as a brush, so later renders fill from it directly.
            If Not mbNoAllowCache AndAlso mBrush Is Nothing AndAlso CacheBGBrush AndAlso Width > 0 AndAlso Height > 0 Then
                Dim zimg As New Bitmap(Width, Height)
                Dim tgr As Graphics
                tgr = Graphics.FromImage(zimg)
                doOffsetBGRender(tgr, New Point(0, 0), New Rectangle(0, 0, Width, Height), True)
                tgr.Dispose()
                ' The brush is created from the bitmap before the bitmap is disposed, so it holds
                ' its own copy of the image.
                mBrush = New TextureBrush(zimg)
                zimg.Dispose()
            End If
            ' Draws this control's own layers after any provider content, so they composite on
            ' top.
            doOffsetBGRender(gr, offset, rClip, False)
            mUseBGP = False
            mBGP = Nothing
            mUsePDC = False
            mPDC = Nothing

        End Sub
        ''' <summary>
        ''' One-shot Application.Idle handler: it unhooks itself, then re-enables brush caching.
        ''' </summary>
        Private Sub HandleSizeIdle(ByVal sender As Object, ByVal args As EventArgs)
            RemoveHandler Application.Idle, AddressOf HandleSizeIdle
            mbNoAllowCache = False
        End Sub

        ''' <summary>
        ''' Shifts drawing so the point offset in this control's coordinates lands at gr's origin,
        ''' and moves the clip into this control's coordinates to match. For example, offset 10,5
        ''' with r at 0,0,20,20 renders the control area 10,5,20,20 at the surface's 0,0.
        ''' ResetTransform leaves gr with an identity transform afterwards.
        ''' </summary>
        Private Sub doOffsetBGRender(ByVal gr As Graphics, ByVal offset As Point, ByVal r As Rectangle, ByVal bCaching As Boolean)
            If Not offset.IsEmpty Then
                gr.ResetTransform()
                gr.TranslateTransform(-offset.X, -offset.Y)
                r.Offset(offset)
                RenderBackground(gr, r, bCaching)
                gr.ResetTransform()
            Else
                RenderBackground(gr, r, bCaching)
            End If
        End Sub

        ''' <summary>
        ''' screenbounds is given in screen coordinates and converted to this control's client
        ''' coordinates; nothing is drawn for a null Graphics or an empty area.
        ''' </summary>
        Public Sub FillWithbackground(ByVal gr As Graphics, ByVal screenbounds As Rectangle)
            If gr Is Nothing OrElse screenbounds.Width <= 0 OrElse screenbounds.Height <= 0 Then Exit Sub
            RecursivelyRenderBG(gr, Point.Empty, RectangleToClient(screenbounds))
        End Sub


        ''' <summary>
        ''' Same as the other overload, but gr's origin corresponds to offset in this control's
        ''' client coordinates.
        ''' </summary>
        Public Sub FillWithbackground(ByVal gr As Graphics, ByVal screenbounds As Rectangle, ByVal offset As Point)
            If gr Is Nothing OrElse screenbounds.Width <= 0 OrElse screenbounds.Height <= 0 Then Exit Sub
            RecursivelyRenderBG(gr, offset, RectangleToClient(screenbounds))
        End Sub

        ''' <summary>
        ''' Draws this control's own background into rClip without touching ancestors. A cached
        ''' brush is used when present. Otherwise the layers are drawn in order: an optional solid
        ''' base, BackColor, the image placed per BackgroundImageAlignment, and a gradient from
        ''' transparent to GradientEndColor. Without an image, a plain gradient or solid fill is
        ''' drawn instead.
        ''' </summary>
        Protected Friend Overridable Sub RenderBackground(ByVal gr As Graphics, ByVal rClip As Rectangle, ByVal bCaching As Boolean)
            If rClip.Width <= 0 OrElse rClip.Height <= 0 Then Exit Sub

            Dim bmp As Rectangle = BGBrushRectangle
            Dim clr1, clr2 As Color
            Dim gbrush As LinearGradientBrush
            clr1 = BackColor
            clr2 = GradientEndColor

            If mBrush IsNot Nothing Then
                gr.FillRectangle(mBrush, rClip)
            Else
                Dim bHas As Boolean = HasTranslucentQualities()
                Dim bIgnore As Boolean = IgnoreTransparency()
                ' A translucent control with nothing behind it gets a solid fill in the base
                ' class's BackColor. The BackColor property overridden here stores its value
                ' separately, so the two colours can differ.
                If bHas Then
                    If bIgnore Then
                        gr.FillRectangle(DrawingResources.DrawHelpers.BrushCache().GetSolidBrush(gr, MyBase.BackColor), rClip)
                    End If
                End If
                ' The base fill above still happens even when nothing of this control's own will
                ' be visible.
                If Not WillRenderBG() Then Return
                If BackgroundImage IsNot Nothing Then
                    ' BackColor is laid under the image so transparent or partly opaque image
                    ' pixels show it.
                    gr.FillRectangle(DrawingResources.DrawHelpers.BrushCache().GetSolidBrush(gr, clr1), rClip)
                    Dim r As Rectangle
                    r = New Rectangle(0, 0, BackgroundImage.Width, BackgroundImage.Height)
                    Dim rClipped As Rectangle


                    ' Stretch draws the whole image once, scaled into BGBrushRectangle shifted by
                    ' BackgroundImageOffset, and ignores the other alignment bits.
                    If (BackgroundImageAlignment And EImageAlignment.Stretch) <> 0 Then
                        bmp.Offset(BackgroundImageOffset)
                        gr.DrawImage(BackgroundImage, bmp, 0, 0, r.Width, r.Height, GraphicsUnit.Pixel, getImgAttrs(BackgroundImageOpacity))
                    Else
                        If (BackgroundImageAlignment And EImageAlignment.Right) <> 0 Then
                            ' Right anchoring places the image's right edge at the area's right
                            ' edge; a 200-wide area and a 50-wide image give X = 150.
                            r.X = bmp.Right - r.Width
                        ElseIf (BackgroundImageAlignment And EImageAlignment.CenterX) <> 0 Then
                            r.X = DrawingResources.DrawHelpers.MidPt(bmp.Left, bmp.Width - r.Width)
                        End If
                        If (BackgroundImageAlignment And EImageAlignment.Bottom) <> 0 Then
                            r.Y = bmp.Bottom - r.Height
                        ElseIf (BackgroundImageAlignment And EImageAlignment.CenterY) <> 0 Then
                            r.Y = DrawingResources.DrawHelpers.MidPt(bmp.Top, bmp.Height - r.Height)
                        End If
                        ' FixedPosition draws the image once at the aligned position plus the
                        ' offset. Only the part inside the clip is drawn, with a source rectangle
                        ' shifted by the same amount. For example, r 150,0,50,50 and clip
                        ' 160,10,100,100 give destination 160,10,40,40 and source 10,10,40,40.
                        If (BackgroundImageAlignment And EImageAlignment.FixedPosition) <> 0 Then
                            r.Offset(BackgroundImageOffset)
                            If r.IntersectsWith(rClip) Then
                                rClipped = Rectangle.Intersect(r, rClip)
                                If rClipped.Width > 0 AndAlso rClipped.Height > 0 Then
                                    gr.DrawImage(BackgroundImage, rClipped, _
                                        rClipped.X - r.X, rClipped.Y - r.Y, _
                                        rClipped.Width, rClipped.Height, GraphicsUnit.Pixel, getImgAttrs(BackgroundImageOpacity))
                                End If
                            End If
                        Else
                            ' Tiled modes build a fresh brush for each call; it is disposed after
                            ' the fill.
                            Dim ib As TextureBrush = CreateTranslucentTextureBrush(BackgroundImage, BackgroundImageOpacity)
                            If (BackgroundImageAlignment And EImageAlignment.TileFlipX) <> 0 AndAlso (BackgroundImageAlignment And EImageAlignment.TileFlipY) <> 0 Then
                                ib.WrapMode = Drawing2D.WrapMode.TileFlipXY
                            ElseIf (BackgroundImageAlignment And EImageAlignment.TileFlipX) <> 0 Then
                                ib.WrapMode = Drawing2D.WrapMode.TileFlipX
                            ElseIf (BackgroundImageAlignment And EImageAlignment.TileFlipY) <> 0 Then
                                ib.WrapMode = Drawing2D.WrapMode.TileFlipY
                            Else
                                ib.WrapMode = Drawing2D.WrapMode.Tile
                            End If
                            ' Moves the tile grid so a tile starts at the aligned image position
                            ' plus the offset, and the fill then repeats outward from there.
                            ib.TranslateTransform(BackgroundImageOffset.X + r.Left, BackgroundImageOffset.Y + r.Top)
                            gr.FillRectangle(ib, rClip)
                            ib.Dispose()
                        End If

                    End If
                    If Not clr2.Equals(clr1) Then
                        ' Over an image, the gradient starts fully transparent so the image stays
                        ' visible at the start and blends into the end colour towards the other
                        ' side.
                        gbrush = New LinearGradientBrush(bmp, Color.Transparent, clr2, GradientMode)
                        gr.FillRectangle(gbrush, rClip)
                        gbrush.Dispose()
                        gbrush = Nothing
                    End If
                ElseIf Not clr2.Equals(clr1) Then
                    gbrush = New LinearGradientBrush(bmp, clr1, clr2, GradientMode)
                    gr.FillRectangle(gbrush, rClip)
                    gbrush.Dispose()
                    gbrush = Nothing
                Else
                    gr.FillRectangle(DrawingResources.DrawHelpers.BrushCache().GetSolidBrush(gr, clr1), rClip)
                End If
            End If

        End Sub
        ''' <summary>
        ''' Set only while OnPaintBackground is running.
        ''' </summary>
        <NonSerialized()> Private mbPainting As Boolean
        ''' <summary>
        ''' Skips painting while rendering is frozen. Otherwise the Graphics origin offset reported
        ''' by GetGROrigin is removed by translating the Graphics and the clip the other way, then
        ''' the translation is restored after the background is drawn.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
            If IsDisposedControl(Me) Then Return
            If RenderringFrozen Then Return
            mbPainting = True
            Dim ptOff As Point = DrawingResources.BBhDC.GetGROrigin(pevent.Graphics)
            Dim rClip As Rectangle = pevent.ClipRectangle
            If Not ptOff.IsEmpty Then
                pevent.Graphics.TranslateTransform(-ptOff.X, -ptOff.Y)
                rClip.Offset(ptOff)
                RecursivelyRenderBG(pevent.Graphics, Point.Empty, rClip)
                pevent.Graphics.TranslateTransform(ptOff.X, ptOff.Y)
            Else
                RecursivelyRenderBG(pevent.Graphics, Point.Empty, rClip)
            End If
            mbPainting = False
        End Sub
        Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Return
            ' A new parent changes which provider paints behind this control, so the cache is
            ' dropped and the control repainted.
            flushBrush(True)
            MyBase.OnParentChanged(e)
        End Sub

        ''' <summary>
        ''' Drops this control's cache and invalidates it without its children, then walks the child
        ''' controls so each translucent descendant does the same; with bUpdate, every level paints
        ''' synchronously.
        ''' </summary>
        Private Sub NotifyInvalidBG(Optional ByVal bUpdate As Boolean = False)
            flushBrush()
            Invalidate(False)
            If bUpdate Then Update()
            Dim ctl As Control
            For Each ctl In Controls
                If TypeOf ctl Is BBTranslucentControlBase Then
                    CType(ctl, BBTranslucentControlBase).NotifyInvalidBG(bUpdate)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Invalidates this control and all its children once rendering resumes, so anything
        ''' skipped while frozen is painted.
        ''' </summary>
        Protected Overridable Sub OnRenderringUnfrozen()
            InvalidateFrozenRgn()
        End Sub
        Private Sub InvalidateFrozenRgn()
            Invalidate(True)
        End Sub
        ''' <summary>
        ''' Created lazily by RenderringFrozen; its own state does not include freezes inherited
        ''' from providers.
        ''' </summary>
        <NonSerialized()> Private mRenderringFrozen As Eltelix.Core.BBCommands.NestedBoolean
        ''' <summary>
        ''' True when this control is frozen or any provider up the chain is; a control with no
        ''' frozen ancestor and its own flag clear falls through to False.
        ''' </summary>
        Protected Friend Property RenderringFrozen() As Boolean
            Get
                If mRenderringFrozen Is Nothing Then
                    mRenderringFrozen = New Eltelix.Core.BBCommands.NestedBoolean(False)
                End If
                If mRenderringFrozen.Value Then
                    Return mRenderringFrozen.Value
                ElseIf Not BGProvider() Is Nothing Then
                    Return BGProvider().RenderringFrozen
                End If
            End Get
            Set(ByVal value As Boolean)
                If mRenderringFrozen Is Nothing Then mRenderringFrozen = _
                        New Eltelix.Core.BBCommands.NestedBoolean(False)
                ' Only an unfreeze that actually changes the stored state discards the fade
                ' snapshot and triggers the repaint through OnRenderringUnfrozen; freezing, or an
                ' unfreeze that changes nothing, just stores the value.
                If Not value AndAlso mRenderringFrozen.ValueWillCauseChange(value) Then
                    mRenderringFrozen.Value = value
                    If mFadeOut IsNot Nothing Then mFadeOut.Dispose()
                    mFadeOut = Nothing
                    OnRenderringUnfrozen()
                Else
                    mRenderringFrozen.Value = value
                End If
            End Set
        End Property
        <NonSerialized()> Private mbDelayedInvalidate As Boolean
        ''' <summary>
        ''' Freezes rendering around the base handler so the colour change does not repaint
        ''' piecemeal; the final unfreeze then invalidates the whole subtree once. If already
        ''' frozen, it only drops the cache.
        ''' </summary>
        Protected Overrides Sub OnSystemColorsChanged(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Return
            If RenderringFrozen Then
                flushBrush()
                MyBase.OnSystemColorsChanged(e)
                Return
            End If
            RenderringFrozen = True
            flushBrush()

            MyBase.OnSystemColorsChanged(e)
            RenderringFrozen = False
        End Sub
        ''' <summary>
        ''' The BackColor setter here does not pass values to the base property, so this runs only
        ''' when the base class raises BackColorChanged.
        ''' </summary>
        Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Return
            flushBrush()
            MyBase.OnBackColorChanged(e)
        End Sub
        Protected Overrides Sub OnBackgroundImageChanged(ByVal e As System.EventArgs)
            If IsDisposedControl(Me) Then Return
            flushBrush()
            MyBase.OnBackgroundImageChanged(e)
        End Sub
        ''' <summary>
        ''' Keeps its own colour field. The first read copies the base colour into it, and reads
        ''' while disposing return an empty colour.
        ''' </summary>
        Public Overrides Property BackColor() As Color
            Get
                If IsDisposed OrElse Disposing Then
                    Return Nothing
                Else
                    If mBackColor.IsEmpty Then
                        mBackColor = MyBase.BackColor
                    End If
                    Return mBackColor
                End If
            End Get
            Set(ByVal value As Color)
                If Me.IsDisposed Then
                    Exit Property
                End If
                If Me.Disposing Then
                    Exit Property
                End If
                ' Only a different colour drops the cache and repaints. The base property is not
                ' updated by this setter.
                If Not value.Equals(mBackColor) Then
                    mBackColor = value
                    flushBrush(True)
                End If
            End Set
        End Property

        Public Overrides Property BackgroundImage() As System.Drawing.Image
            Get
                If IsDisposed OrElse Disposing Then
                    Return Nothing
                Else
                    Return MyBase.BackgroundImage
                End If
            End Get
            Set(ByVal value As System.Drawing.Image)
                If Me.IsDisposed Then
                    Exit Property
                End If
                If Me.Disposing Then
                    Exit Property
                End If
                ' Assigning the same image instance does nothing, so the cache survives.
                If value Is MyBase.BackgroundImage Then Exit Property
                flushBrush()
                MyBase.BackgroundImage = value
            End Set
        End Property

        Private Declare Ansi Function InvalidateRgn Lib "user32" (ByVal hwnd As IntPtr, ByVal hRgn As IntPtr, ByVal bErase As Integer) As Integer
        Private Declare Ansi Function ValidateRgn Lib "user32" (ByVal hwnd As IntPtr, ByVal hRgn As IntPtr) As Integer

        ''' <summary>
        ''' Marks the client area for repainting through user32 without an erase request (bErase 0);
        ''' under Mono an ordinary Invalidate is used instead.
        ''' </summary>
        Protected Friend Sub BeginDelayedClearAndUpdate()
            Dim rg As New Region(ClientRectangle)
            Dim g As Graphics

            g = CreateGraphics()
            If Type.GetType("Mono.Runtime") Is Nothing Then InvalidateRgn(Handle, rg.GetHrgn(g), 0) Else Invalidate() ' Mono has no user32
            g.Dispose()
            rg.Dispose()
        End Sub

        ''' <summary>
        ''' Marks the client area as already valid, so pending paint requests for it are dropped.
        ''' Then one Invalidate is scheduled for the next idle; mbDelayedInvalidate keeps repeated
        ''' calls from adding more than one handler.
        ''' </summary>
        Protected Friend Sub EndDelayedClearAndUpdate()
            Dim rg As New Region(ClientRectangle)
            Dim g As Graphics

            g = CreateGraphics()
            If Type.GetType("Mono.Runtime") Is Nothing Then ValidateRgn(Handle, rg.GetHrgn(g)) ' Mono has no user32
            g.Dispose()
            rg.Dispose()
            If Not mbDelayedInvalidate Then
                mbDelayedInvalidate = True
                AddHandler Application.Idle, AddressOf HandleDelayedInv
            End If
        End Sub
        ''' <summary>
        ''' One-shot idle handler: it unhooks itself and clears the flag before invalidating, so a
        ''' later EndDelayedClearAndUpdate can schedule again.
        ''' </summary>
        Private Sub HandleDelayedInv(ByVal sender As Object, ByVal args As EventArgs)
            RemoveHandler Application.Idle, AddressOf HandleDelayedInv
            mbDelayedInvalidate = False
            Invalidate()
        End Sub

        ''' <summary>
        ''' Unchanged bounds pass straight through. Otherwise, when not already frozen, rendering is
        ''' frozen for the move and unfrozen afterwards, and the unfreeze repaints the subtree once.
        ''' </summary>
        Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)
            If IsDisposedControl(Me) Then Exit Sub
            Dim bFlush As Boolean
            Dim rNew As New Rectangle(x, y, width, height)
            Dim rCurr As Rectangle = rNew
            Dim rComp As Rectangle = Bounds
            If Not rNew.Equals(rComp) Then
                If Not RenderringFrozen Then
                    RenderringFrozen = True

                    ' Works out to: flush when translucent, or when the size changes and the
                    ' background is size-based or cached. An opaque control that only moves keeps
                    ' its cache; a resize with HasSizeBasedBackGround True flushes.
                    bFlush = Not (Not HasTranslucentQualities() _
                        AndAlso (rCurr.Size.Equals(rComp.Size) _
                        OrElse (Not HasSizeBasedBackGround() AndAlso Not CacheBGBrush)))

                    ' A size-based background is flushed before the bounds change; otherwise it is
                    ' flushed after, so the repaint reflects the new position.
                    If bFlush AndAlso HasSizeBasedBackGround() Then

                        flushBrush(True)
                        MyBase.SetBoundsCore(x, y, width, height, specified)
                    ElseIf bFlush Then
                        MyBase.SetBoundsCore(x, y, width, height, specified)
                        flushBrush(True)
                    Else
                        MyBase.SetBoundsCore(x, y, width, height, specified)
                    End If
                    RenderringFrozen = False
                Else
                    ' Already frozen: the cache is dropped without invalidating, since the
                    ' eventual unfreeze repaints.
                    flushBrush()
                    MyBase.SetBoundsCore(x, y, width, height, specified)
                End If

            Else
                MyBase.SetBoundsCore(x, y, width, height, specified)
            End If
        End Sub
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            If IsDisposedControl(Me) Then Return
            ' Foreground painting is skipped while frozen, the same as the background.
            If RenderringFrozen Then Return

            MyBase.OnPaint(e)
        End Sub

        Protected Overridable Sub OnAfterScrollBG(ByVal m As Message)

        End Sub

        ''' <summary>
        ''' Invalidates when the scrolled content area (scroll position plus the larger of the
        ''' remaining client size and AutoScrollMinSize) differs from BGBrushRectangle. No result is
        ''' assigned, so the default False is returned and WndProc passes the message on normally;
        ''' only a True result from an override routes through OnAfterScrollBG.
        ''' </summary>
        Protected Overridable Function OnBeforeScrollBG(ByVal m As Message) As Boolean
            Dim pt As Rectangle = BGBrushRectangle
            Dim pt2 As New Rectangle(AutoScrollPosition.X, AutoScrollPosition.Y, Math.Max(ClientSize.Width - AutoScrollPosition.X, AutoScrollMinSize.Width), Math.Max(ClientSize.Height - AutoScrollPosition.Y, AutoScrollMinSize.Height))
            If Not pt.Equals(pt2) Then
                Invalidate()
            End If
        End Function

        ''' <summary>
        ''' Windows scroll and wheel message numbers: WM_VSCROLL &amp;H115, WM_HSCROLL &amp;H114
        ''' (276) and WM_MOUSEWHEEL &amp;H20A (522).
        ''' </summary>
        Private Const WM_VSCROLL As Integer = &H115
        Private Const WM_HSCROLL As Integer = 276
        Private Const WM_MOUSEWHEEL As Integer = 522
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            If IsDisposedControl(Me) Then Exit Sub
            If AutoScroll Then
                ' Scroll messages are only intercepted when AutoScroll content is larger than the
                ' client area in at least one direction.
                If AutoScrollMinSize.Width > ClientSize.Width OrElse AutoScrollMinSize.Height > ClientSize.Height Then
                    Select Case m.Msg
                        Case WM_VSCROLL, WM_MOUSEWHEEL, WM_HSCROLL
                            If OnBeforeScrollBG(m) Then
                                MyBase.WndProc(m)
                                OnAfterScrollBG(m)
                                Exit Sub
                            End If
                    End Select
                End If
            End If
            MyBase.WndProc(m)
        End Sub
        Private mFadeOut As Image
        ''' <summary>
        ''' Captures the current background and foreground into mFadeOut as the starting frame, then
        ''' freezes rendering so later changes are not painted until EndFadeUpdate. If already
        ''' frozen or empty, no snapshot is taken, but the freeze still applies.
        ''' </summary>
        Sub BeginFadeUpdate()
            Dim r As Rectangle = ClientRectangle
            Dim gr As Graphics
            If mFadeOut IsNot Nothing Then mFadeOut.Dispose()
            mFadeOut = Nothing
            If r.Width > 0 AndAlso r.Height > 0 Then
                If Not RenderringFrozen Then
                    mFadeOut = New Bitmap(r.Width, r.Height)
                    gr = Graphics.FromImage(mFadeOut)
                    OnPaintBackground(New PaintEventArgs(gr, r))
                    OnPaint(New PaintEventArgs(gr, r))
                    gr.Dispose()
                End If
            End If
            RenderringFrozen = True
        End Sub

        ''' <summary>
        ''' Runs only when unfreezing would change this control's own state and the client area is
        ''' not empty. It briefly unfreezes to render the new foreground (on transparent) and the
        ''' new background into separate bitmaps, then refreezes while it animates straight onto the
        ''' screen.
        ''' </summary>
        Sub EndFadeUpdate()
            Dim r As Rectangle = ClientRectangle
            If r.Width > 0 AndAlso r.Height > 0 AndAlso mRenderringFrozen.ValueWillCauseChange(False) Then
                Dim imgTemp As New Bitmap(r.Width, r.Height)
                Dim imgFadeout As New Bitmap(r.Width, r.Height)
                Dim imgTempFade As New Bitmap(r.Width, r.Height)
                Dim gr As Graphics
                Dim imgAttr As Imaging.ImageAttributes
                Dim mtrx As Imaging.ColorMatrix
                mRenderringFrozen.Value = False
                gr = Graphics.FromImage(imgTemp)
                gr.Clear(Color.Transparent)
                OnPaint(New PaintEventArgs(gr, r))
                gr.Dispose()
                gr = Graphics.FromImage(imgFadeout)
                OnPaintBackground(New PaintEventArgs(gr, r))
                gr.Dispose()
                mRenderringFrozen.Value = True

                gr = CreateGraphics
                imgAttr = New Imaging.ImageAttributes()
                mtrx = New Imaging.ColorMatrix()
                With mtrx
                    .Matrix00 = 1.0F
                    .Matrix11 = 1.0F
                    .Matrix22 = 1.0F

                    .Matrix33 = 0.0F
                End With
                Dim iAlpha As Integer = 10
                Dim iCount As Integer = 10
                ' Small areas get finer steps: 199x200 (39800 pixels) uses 50 steps, while 200x200
                ' (exactly 40000) uses 10.
                If r.Width * r.Height < 40000 Then iCount = 50
                ' A snapshot from a different size cannot be blended pixel for pixel, so it is
                ' dropped and the fade starts from the new background instead.
                If mFadeOut IsNot Nothing AndAlso mFadeOut.Size.Equals(imgFadeout.Size) Then
                Else
                    If mFadeOut IsNot Nothing Then mFadeOut.Dispose()
                    mFadeOut = Nothing
                End If
                Dim grTemp As Graphics
                Dim iInner As Integer
                Do
                    iInner += 1
                    grTemp = Graphics.FromImage(imgTempFade)
                    mtrx.Matrix33 = iAlpha / 255
                    imgAttr.SetColorMatrix(mtrx)

                    ' Each frame redraws the old snapshot fully, then the new background and the
                    ' new foreground at the current alpha, so the new content gradually covers the
                    ' old.
                    If mFadeOut IsNot Nothing Then
                        grTemp.DrawImage(mFadeOut, r, 0, 0, r.Width, r.Height, GraphicsUnit.Pixel)
                        grTemp.DrawImage(imgFadeout, r, 0, 0, r.Width, r.Height, GraphicsUnit.Pixel, imgAttr)
                    Else
                        grTemp.DrawImage(imgFadeout, r, 0, 0, r.Width, r.Height, GraphicsUnit.Pixel)
                    End If
                    grTemp.DrawImage(imgTemp, r, 0, 0, r.Width, r.Height, GraphicsUnit.Pixel, imgAttr)
                    grTemp.Dispose()

                    gr.DrawImage(imgTempFade, r, 0, 0, r.Width, r.Height, GraphicsUnit.Pixel)

                    If iAlpha >= 255 Then
                        Exit Do
                    Else
                        ' iAlpha is an Integer, so the fractional step is rounded. With 10 steps
                        ' (25.5 each) alpha goes 10, 36, 62 and so on up to 244, then is capped at
                        ' 255, giving eleven frames; the loop exits after drawing the 255 frame.
                        iAlpha += ((255) / (iCount))
                        If iAlpha >= 255 Then iAlpha = 255
                    End If


                Loop
                imgTempFade.Dispose()
                imgTempFade = Nothing
                imgFadeout.Dispose()
                imgFadeout = Nothing
                imgTemp.Dispose()
                imgTemp = Nothing
                gr.Dispose()
            End If
            If mFadeOut IsNot Nothing Then mFadeOut.Dispose()
            mFadeOut = Nothing
            ' Going through the property clears the freeze and, when that changes the state,
            ' invalidates the subtree so normal painting replaces the fade frames.
            RenderringFrozen = False
        End Sub

    End Class

End Namespace
