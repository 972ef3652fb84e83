' Draws three-dimensional text that reacts to the mouse: hovering underlines the text, and
' hovering, pressing, selection or checked state tint a bubble drawn behind an optional image to
' the left of the text. StateChange compares the old and new owner-draw states to decide whether a
' repaint is needed. The private MouseIsOver and MouseIsDown tests feed that decision and also
' GetFont and RenderImage. Measure and RenderImage use the same layout rule, the bubble or image
' width plus a 2-pixel gap before the text, so the measured size and the drawn size agree.
' ForceDisabled is combined with the state's Enabled flag, so the text color and image are grayed
' even when the state itself is enabled.
Imports System.Drawing
Imports System.Windows.Forms

Imports Eltelix.CoreUI.Core
Imports Eltelix.CoreUI.DrawingResources.DrawHelpers
Imports Eltelix.CoreUI.DrawingResources

Namespace Controls
''' <summary>
''' The FlyOverThreeDString is an extension of the ThreeDString.  This class
''' adds the ability to support hilighting when the mouse is over the item.
''' </summary>
Public Class FlyOverThreeDString
    Inherits ThreeDString

    ''' <summary>
    ''' Extra disable switch kept separate from the owner-draw state; MouseIsOver, MouseIsDown,
    ''' GetColor and RenderImage all treat True here like a disabled state.
    ''' </summary>
    Private mForceDisabled As Boolean

    Sub New(ByVal Text As String)
        MyBase.New(Text)
    End Sub

    Sub New(ByVal Value As String, ByVal ForeColor As Color)
        MyBase.New(Value, ForeColor)
    End Sub

    Sub New(ByVal Value As String, ByVal Fnt As Font)
        MyBase.New(Value, Fnt)
    End Sub
    Sub New(ByVal Value As String, ByVal Fnt As Font, ByVal ForeColor As Color)
        MyBase.New(Value, Fnt, ForeColor)
    End Sub


    Sub New(ByVal Value As String, ByVal Fnt As Font, ByVal ForeColor As Color, ByVal ImageKey As String)
        MyBase.New(Value, Fnt, ForeColor, ImageKey)
    End Sub

    Public Property ForceDisabled() As Boolean
        Get
            Return Me.mForceDisabled
        End Get
        Set(ByVal Value As Boolean)
            ' Invalidates only on a real change, so assigning the same value repeatedly causes no
            ' redraws.
            If Value <> Me.mForceDisabled Then
                Me.mForceDisabled = Value
                MyBase.InvokeInvalidate(New EventArgs)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Returns True when the hover result or the pressed result differs between the old and new
    ''' state, meaning the item must be repainted. Changes to other parts of the state do not
    ''' trigger a repaint here.
    ''' </summary>
    Public Overrides Function StateChange(ByVal Container As Object, ByVal OldState As OwnerDrawState, ByVal NewState As OwnerDrawState) As Boolean
        Dim EnteringMouse As Boolean
        Dim LeavingMouse As Boolean

        EnteringMouse = MouseIsOver(Container, OldState)
        LeavingMouse = MouseIsOver(Container, NewState)
        Return EnteringMouse <> LeavingMouse OrElse MouseIsDown(Container, OldState) <> MouseIsDown(Container, NewState)

    End Function

    ''' <summary>
    ''' Hover requires an enabled state, ForceDisabled off, and both the MouseOver and LeftMouse
    ''' flags set in MouseState; any other combination gives False.
    ''' </summary>
    Private Function MouseIsOver(ByVal Container As Object, ByVal State As OwnerDrawState) As Boolean
        If TypeOf State Is OwnerDrawFlyOverState Then
            With CType(State, OwnerDrawFlyOverState)
                If (Not (State.Enabled And (Not Me.ForceDisabled))) OrElse ((.MouseState And (OwnerDrawFlyOverState.EMouseState.MouseOver Or OwnerDrawFlyOverState.EMouseState.LeftMouse)) <> (OwnerDrawFlyOverState.EMouseState.MouseOver Or OwnerDrawFlyOverState.EMouseState.LeftMouse)) Then
                    Return False
                Else
                    Return True
                End If
            End With
        Else
            ' Returning Nothing from a Boolean function yields False, so states that are not
            ' fly-over states never count as hovered.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same test as MouseIsOver but with the MouseDown flag: True only when enabled, not
    ''' force-disabled, and both MouseDown and LeftMouse are set.
    ''' </summary>
    Private Function MouseIsDown(ByVal Container As Object, ByVal State As OwnerDrawState) As Boolean
        If TypeOf State Is OwnerDrawFlyOverState Then
            With CType(State, OwnerDrawFlyOverState)
                If (Not (State.Enabled And (Not Me.ForceDisabled))) OrElse ((.MouseState And (OwnerDrawFlyOverState.EMouseState.MouseDown Or OwnerDrawFlyOverState.EMouseState.LeftMouse)) <> (OwnerDrawFlyOverState.EMouseState.MouseDown Or OwnerDrawFlyOverState.EMouseState.LeftMouse)) Then
                    Return False
                Else
                    Return True
                End If
            End With
        Else
            Return Nothing
        End If
    End Function

    Private Function MouseIsChecked(ByVal Container As Object, ByVal State As OwnerDrawState) As Boolean
        If State.Checked Then
            Return True
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Adds underline while hovered and removes it otherwise, building a new Font only when the
    ''' style must change. If the base font already matches, it is returned unchanged, so callers
    ''' must not assume the result is a fresh font.
    ''' </summary>
    Protected Overrides Function GetFont(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As System.Drawing.Font
        Dim _Font As Font
        Dim FlyOver As Boolean

        _Font = MyBase.GetFont(Container, Params)

        FlyOver = MouseIsOver(Container, Params.State)

        If _Font IsNot Nothing Then
            If _Font.Underline AndAlso Not FlyOver Then
                Return New Font(_Font, _Font.Style And Not FontStyle.Underline)
            ElseIf Not _Font.Underline Then
                If FlyOver Then
                    Return New Font(_Font, _Font.Style Or FontStyle.Underline)
                End If
            End If
        End If

        Return _Font

    End Function
    ''' <summary>
    ''' Renders the image bubble and returns the bounds that remain for the text.
    ''' </summary>
    Protected Overloads Overrides Function RenderImage(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As Rectangle
        ' b is the whole item area; after drawing, it is narrowed to the area left over for the
        ' text.
        Dim b As Rectangle
        Dim w As Rectangle
        ' Image opacity at rest; raised to 255 when pressed, hovered or selected.
        Dim _Alpha As Integer = 180

        b = Params.Bounds
        If ImageKey IsNot Nothing Then
            Dim accent As Drawing.Image

            accent = ResourceImages.GetImage("NOMANGLEGLASSBUBBLE", False)
            Dim img As Drawing.Image = getImage(Container, Params)

            'get background for bubble
            Dim b_background As Rectangle
            Dim back_bubble As RectangleF
            ' Nearly transparent white used as the bubble fill when no hover, press, selection or
            ' checked state applies.
            Dim b_color As Color = Color.FromArgb(10, Color.White)
            If accent IsNot Nothing Then
                Dim b_unclipped As Rectangle

                b_unclipped = b
                b_unclipped.X = b.X
                ' Bubble keeps the accent image's natural size at the left edge and is then
                ' clipped to the item bounds, so a short item cuts the bubble off rather than
                ' scaling it.
                b_unclipped.Y = MidPt(b.Y, b.Height - accent.Height)
                b_unclipped.Height = accent.Height
                b_unclipped.Width = accent.Width
                b_background = Rectangle.Intersect(b_unclipped, b)
                ' Ellipse is inset inside the accent: a 24x24 background at (0,y) gives a fill
                ' rectangle of (1, y+2, 21, 21).
                back_bubble = New RectangleF(b_background.X + 1, b_background.Y + 2, b_background.Width - 3, b_background.Height - 3)
            End If
           
            'get foreground for bubble
            Dim b_foreground As Rectangle
            If img IsNot Nothing Then
                ' With a bubble, the image is positioned inside the bubble and clipped to the
                ' bubble shrunk by 3 pixels on every side.
                If Not b_background.IsEmpty Then
                    Dim midground As Rectangle = b_background
                    midground.Inflate(-3, -3)
                    Dim b_unclipped As Rectangle
                    b_unclipped = midground
                    b_unclipped.X = MidPt(b_background.X, b_background.Width - img.Width)
                    b_unclipped.Y = MidPt(b_background.Y, b_background.Height - img.Height)
                    b_unclipped.Height = img.Height
                    b_unclipped.Width = img.Width
                    b_foreground = Rectangle.Intersect(midground, b_unclipped)
                Else
                    ' Without a bubble, the image sits 3 pixels in from the left edge and is
                    ' clipped to the item bounds.
                    Dim b_unclipped As Rectangle
                    b_unclipped = Params.Bounds
                    b_unclipped.X = Params.Bounds.X + 3
                    b_unclipped.Y = MidPt(b.Y, b.Height - img.Height)
                    b_unclipped.Height = img.Height
                    b_unclipped.Width = img.Width
                    b_foreground = Rectangle.Intersect(Params.Bounds, b_unclipped)
                End If
            End If
            ' Priority order is pressed, then hovered or selected, then checked; only the first
            ' matching case sets the bubble color.
            If MouseIsDown(Container, Params.State) Then
                _Alpha = 255
                b_color = Color.FromArgb(255, DrawHelpers.BlendColors(SystemColors.Highlight, Color.White, 127))
            ElseIf MouseIsOver(Container, Params.State) Or Params.State.Selected Then
                _Alpha = 255
                b_color = Color.FromArgb(245, DrawHelpers.BlendColors(SystemColors.Highlight, Color.White, 67))
            ElseIf Params.State.Checked Then
                b_color = Color.FromArgb(255, DrawHelpers.BlendColors(SystemColors.Highlight, Color.White, 127))
            End If

            If Not b_background.IsEmpty AndAlso Not b_color.IsEmpty Then
                Params.Graphics.FillEllipse(BrushCache.GetSolidBrush(b_color), back_bubble)
            End If
            If Not img Is Nothing AndAlso Not b_foreground.IsEmpty Then
                ' Disabled or force-disabled images are drawn in grayscale at level 127 instead of
                ' with the fade alpha.
                If Params.State.Enabled AndAlso Not ForceDisabled Then
                    DrawFadedImage(Params.Graphics, img, b_foreground, _Alpha)
                Else
                    DrawGrayScaleImage(Params.Graphics, img, b_foreground, 127)
                End If
            End If
            ' The accent is drawn last so it lies over both the fill and the image.
            If accent IsNot Nothing Then
                If Params.State.Enabled Then
                    Params.Graphics.DrawImage(accent, ToRectF(b_background))
                Else
                    DrawFadedImage(Params.Graphics, accent, b_background, 127)
                End If
            End If
            ' Shifts the text area past the wider of bubble and image plus a 2-pixel gap: with
            ' widths 24 and 16 and bounds 200 wide, X moves by 26 and Width becomes 174.
            b.X = b.X + (Math.Max(b_background.Width, b_foreground.Width) + 2)
            b.Width = b.Width - (Math.Max(b_background.Width, b_foreground.Width) + 2)

        End If

        Return b

    End Function

    ''' <summary>
    ''' Measures the formatted text in the current font, including any hover underline, then widens
    ''' the size for the bubble or image in the same way RenderImage lays it out.
    ''' </summary>
    Public Overrides Function Measure(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As System.Drawing.SizeF
        ' this default method computes the size of the text
        Dim retSize As SizeF
        Dim sText As String
        Dim fnt As System.Drawing.Font
        Dim sf As StringFormat
        Dim img As Image
        Dim accent As Image

        sText = FormatValue(Me.Value, Params)

        If Len(sText) > 0 Then
            fnt = GetFont(Container, Params)

            ' measure the string
            If fnt IsNot Nothing Then
                If TypeOf Params Is OwnerDrawTextParams Then
                    sf = CType(Params, OwnerDrawTextParams).TextFormat
                End If
                retSize = MeasureDisplayString(Params.Graphics, sText, fnt, New SizeF(Params.Bounds.Width, Params.Bounds.Height), sf)
                ' GetFont may have built a new underlined or plain font, which is disposed here; a
                ' font that is the same object the base returns is left alone.
                If fnt IsNot MyBase.GetFont(Container, Params) Then
                    DisposeFont(Container, fnt)
                End If
            End If
        End If

        If ImageKey IsNot Nothing Then
            img = getImage(Container, Params)
            accent = ResourceImages.GetImage("NOMANGLEGLASSBUBBLE", False)

            ' The accent size takes precedence over the image size, matching RenderImage, where
            ' the bubble fixes the layout when present. Example: text 80x15 with a 24x24 accent
            ' gives 106x24.
            If accent IsNot Nothing Then
                If retSize.Width > 0 Then
                    retSize.Width += accent.Width + 2
                    retSize.Height = Math.Max(accent.Height, retSize.Height)
                Else
                    ' With no text, the size is just the accent size, with no 2-pixel gap.
                    retSize.Width = accent.Width
                    retSize.Height = accent.Height
                End If
            ElseIf img IsNot Nothing Then
                If retSize.Width > 0 Then
                    retSize.Width += img.Width + 2
                    retSize.Height = Math.Max(img.Height, retSize.Height)
                Else
                    retSize.Width = img.Width
                    retSize.Height = img.Height
                End If
            End If

        End If

        Return retSize

    End Function

    Protected Overrides Function GetColor(ByVal Container As Object, ByVal Params As OwnerDrawParameters) As System.Drawing.Color
        ' Disabled or force-disabled items ignore the base color and use the shared disabled
        ' color.
        If Not (Params.State.Enabled And (Not Me.ForceDisabled)) Then
            Return GetFancyColor(BBFancyColors.Disabled)
        End If

        Return MyBase.GetColor(Container, Params)

    End Function


End Class

End Namespace
