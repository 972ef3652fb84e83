#Region "option"

Option Explicit On 

Imports System.Drawing

Imports Eltelix.CoreUI.Core
Imports Eltelix.CoreUI.DrawingResources.DrawHelpers
Imports Eltelix.CoreUI.DrawingResources

#End Region ' Option

Namespace Controls
''' <summary>
''' The ThreeDString class is an extension of the BBString (graphical) class.
''' In addition to the BBString methods, the ThreeDString will draw
''' 3D text as though it were any other datatype.  This class silently extends
''' the BBString to include text in it's base rendering scheme.  No code or designer
''' changes are necessary to use the ThreeDString.
''' </summary>
Public Class ThreeDString
    Inherits BBGraphicalString

    Private mAlwaysFit As Boolean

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
    Protected Overrides Sub RenderText(ByVal Container As Object, ByVal Params As OwnerDrawParameters, ByVal bounds As System.Drawing.Rectangle, ByVal s As String)
        Dim Fnt As Font

        ' Fnt is only fetched for non-empty text, so empty text draws nothing at all.
        If Len(s) > 0 Then
            Fnt = GetFont(Container, Params)
        End If

        If Fnt IsNot Nothing Then
            Dim uBounds As Rectangle
            Dim foreColor As Color = Me.GetColor(Container, Params)
            ' get background and foreground colors
            Dim backColor As Color = BlendColors(Color.Black, foreColor, 67)
            Dim foreColor2 As Color = BlendColors(Color.White, foreColor, 240)
            Dim sf As StringFormat

            If TypeOf Params Is OwnerDrawTextParams Then

                sf = CType(Params, OwnerDrawTextParams).TextFormat
            End If

            ' draw shadow
            If (foreColor.GetBrightness()) - (backColor.GetBrightness()) > 0.2 Then
                ' different enough to render shadow
                uBounds = bounds
                uBounds.Offset(1, 1)
                ' Halves the alpha. CInt(255 / 2) rounds 127.5 to 128.
                backColor = Color.FromArgb(CInt(backColor.A / 2), backColor)
                Params.Graphics.DrawString(s, Fnt, BrushCache.GetSolidBrush(backColor), ToRectF(uBounds), sf)
            End If

            ' The light highlight goes 1 px up-left, opposite the shadow. Both layers are drawn
            ' before the text, so the text stays on top.
            If (foreColor2.GetBrightness()) - (foreColor.GetBrightness()) > 0.2 Then
                ' different enough to render second light shadow
                uBounds = bounds
                uBounds.Offset(-1, -1)
                foreColor2 = Color.FromArgb(CInt(foreColor2.A / 2), foreColor2)
                Params.Graphics.DrawString(s, Fnt, BrushCache.GetSolidBrush(foreColor2), ToRectF(uBounds), sf)
            End If

            ' draw text
            Params.Graphics.DrawString(s, Fnt, BrushCache.GetSolidBrush(foreColor), ToRectF(bounds), sf)

        End If

    End Sub


End Class

End Namespace
