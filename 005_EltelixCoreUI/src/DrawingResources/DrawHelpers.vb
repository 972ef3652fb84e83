' Shared drawing utilities for owner-drawn Windows Forms controls. They cover resource extraction
' to temp files, word packing, HSL and blended colors, system-color lookup, image effects,
' bitmap-to-region conversion, and text formatting, measuring and rendering. The only shared state
' is a lazily created BrushCacher; DrawText and DrawSelectedBackground take their brushes and pens
' from it, often passing BBFancyColors values that GetFancyColor turns into colors derived from
' system colors. DrawImage dispatches on item state to DrawShadowImage, DrawFadedImage and
' DrawMonoImage, which build ImageAttributes color matrices and remap tables. RenderObject and
' MeasureObject first let the object, or an owner-drawn format provider, handle itself, and only
' then fall back to FormatValue and to DrawString or MeasureDisplayString, while every
' StringFormat overload starts from a fresh clone made by the parameterless GenericStringFormat.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.IO
Imports System.Resources
Imports System.Reflection
Imports System.Runtime.serialization
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports Microsoft.VisualBasic
Imports Eltelix.CoreUI.Controls
Imports System.Drawing.Imaging

Namespace DrawingResources

#Region " DrawHelpers Class "

    ''' <summary>
    ''' Every member is Shared, so callers never create an instance; the brush cache field below is
    ''' the only state kept between calls.
    ''' </summary>
    Public Class DrawHelpers

        Private Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer
        ''' <summary>
        ''' Takes an Integer index and is picked by overload resolution from the public enum-typed
        ''' GetSysColor, which passes CInt of the enum; the value returned is a Win32 COLORREF that
        ''' ColorTranslator.FromWin32 unpacks.
        ''' </summary>
        Private Declare Function GetSysColor Lib "user32" Alias "GetSysColor" (ByVal nIndex As Integer) As Integer
        Private Declare Function GetDC Lib "user32" Alias "GetDC" (ByVal hwnd As IntPtr) As IntPtr
        Private Declare Function ReleaseDC Lib "user32" Alias "ReleaseDC" (ByVal hwnd As IntPtr, ByVal hdc As IntPtr) As Integer
        Private Declare Function GetCurrentObject Lib "gdi32" Alias "GetCurrentObject" (ByVal hdc As IntPtr, ByVal uObjectType As Integer) As IntPtr
        Private Declare Function DeleteObject Lib "gdi32" Alias "DeleteObject" (ByVal hObject As IntPtr) As Integer

        ''' <summary>
        ''' Backing field for BrushCache(); stays Nothing until the first call, then holds the one
        ''' BrushCacher handed out to every later caller.
        ''' </summary>
        Private Shared mBrushCache As BrushCacher

        ''' <summary>
        ''' Chooses how DrawImage paints an enabled image: Raised adds a drop shadow, Normal fades
        ''' it, Sunken draws it unchanged.
        ''' </summary>
        Public Enum BBItemStates
            Normal = 0
            Raised = 1
            Sunken = 2
        End Enum

        ''' <summary>
        ''' Chooses the fill color in DrawSelectedBackground: Normal uses Selection, Depressed uses
        ''' Pressed, Checked uses Checked.
        ''' </summary>
        Public Enum BBSelectedState
            Normal = 0
            Depressed = 1
            Checked = 2
        End Enum

        ''' <summary>
        ''' Keys for GetFancyColor, which derives each color by blending system colors; the same
        ''' keys are passed to BrushCache when asking for brushes and pens.
        ''' </summary>
        Public Enum BBFancyColors
            Background = 0
            Control = 1
            Selection = 2
            Pressed = 3
            Border = 4
            Checked = 5
            Disabled = 6
            Menu = 7
        End Enum

        ''' <summary>
        ''' Copies an embedded resource into a new temporary file and returns its path, or "" on any
        ''' failure. The manifest name is the assembly's simple name, a dot, then sFileName, so
        ''' sFileName must match the rest of that name exactly. Nothing here deletes the file, so
        ''' the caller owns it.
        ''' </summary>
        Public Shared Function ExtractFileFromResource(ByVal sFileName As String, ByVal oAssembly As Reflection.Assembly, ByVal sTmpFileExt As String) As String
            ' Declared outside the Try so the Finally block can close it whether the copy
            ' succeeded or threw.
            Dim resstream As Stream
            Try

                Dim bytes() As Byte
                Dim tempfilename As String
                Dim appname As String

                ' A Nothing assembly falls back to GetExecutingAssembly, which is the assembly
                ' holding this class, not the caller's.
                If oAssembly Is Nothing Then
                    oAssembly = System.Reflection.Assembly.GetExecutingAssembly
                End If

                appname = oAssembly.GetName.Name

                'Get stream from embedded resource
                resstream = oAssembly.GetManifestResourceStream(appname & "." & sFileName)

                ' GetManifestResourceStream returns Nothing for an unknown name, so this line then
                ' throws and the Catch turns that into the "" result.
                resstream.Position = 0

                ' Sizes the buffer to the whole resource: a 1,024-byte stream gives indices 0 to
                ' 1023, filled by one Read call.
                ReDim bytes(resstream.Length - 1)
                resstream.Read(bytes, 0, bytes.Length)

                'Make sure that the temp file extension is not empty
                If Len(sTmpFileExt) <= 0 Then
                    ' Len of Nothing is 0, so both Nothing and "" become ".tmp"; "png" becomes
                    ' ".png", while ".png" passes through unchanged.
                    sTmpFileExt = ".tmp"            'If we have no file extension specified, use the default one
                ElseIf Not sTmpFileExt.StartsWith(".") Then
                    sTmpFileExt = "." & sTmpFileExt
                End If

                'Create temp file
                tempfilename = Eltelix.Core.UtilityCode.UniqueFileNameGenerator.UniqueFileName("bb", sTmpFileExt, "")
                ' The path comes from UniqueFileNameGenerator with prefix "bb" and the normalised
                ' extension; File.Create replaces any file already at that path and uses the byte
                ' count as its buffer size.
                Dim fs As FileStream = File.Create(tempfilename, bytes.Length)
                fs.Write(bytes, 0, bytes.Length)
                fs.Close()
                fs = Nothing

                Return tempfilename

            Catch ex As Exception
                ' Any failure, whether a missing resource, a stream error or a file I/O error,
                ' yields "" instead of an exception, so callers must test for an empty path.
                Return ""
            Finally
                If Not resstream Is Nothing Then
                    resstream.Close()
                    resstream = Nothing
                End If
            End Try

        End Function

        ''' <summary>
        ''' Searches the executing assembly.
        ''' </summary>
        Public Shared Function ExtractFileFromResource(ByVal sFileName As String, ByVal sTmpFileExt As String) As String
            Return ExtractFileFromResource(sFileName, Nothing, sTmpFileExt)
        End Function

        ''' <summary>
        ''' Searches the executing assembly and uses the ".tmp" extension.
        ''' </summary>
        Public Shared Function ExtractFileFromResource(ByVal sFileName As String) As String
            Return ExtractFileFromResource(sFileName, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Mirrors the point through the origin: (3, -4) becomes (-3, 4).
        ''' </summary>
        Public Shared Function NegativePt(ByVal Pt As Point) As Point

            'Return a new point with the coordinates negated
            NegativePt = New Point(-Pt.X, -Pt.Y)

        End Function

        ''' <summary>
        ''' Packs two halves by arithmetic in Int32, since 65536 is an Integer literal: HiWord 2 and
        ''' LoWord 5 give 2 * 65536 + 5 = 131077 (&amp;H20005).
        ''' </summary>
        Public Shared Function BuildInt32(ByVal LoWord As Int16, ByVal HiWord As Int16) As Int32

            Return HiWord * 65536 + LoWord

        End Function

        ''' <summary>
        ''' IntPtr.ToInt32 throws OverflowException in a 64-bit process when the value does not fit
        ''' in 32 bits.
        ''' </summary>
        Public Shared Function GetHiWord(ByVal Value As IntPtr) As Integer

            Return GetHiWord(Value.ToInt32)

        End Function

        ''' <summary>
        ''' &amp;HFFFF0000 is an Integer literal (-65536), so the mask keeps the sign and the exact
        ''' division gives a signed high word: &amp;H20005 gives 2, while &amp;HFFFF0005 gives -1.
        ''' </summary>
        Public Shared Function GetHiWord(ByVal Value As Int32) As Integer

            Return ((Value And &HFFFF0000) \ 65536)

        End Function

        ''' <summary>
        ''' Same 32-bit limit as the IntPtr overload of GetHiWord.
        ''' </summary>
        Public Shared Function GetLoWord(ByVal Value As IntPtr) As Integer

            Return GetLoWord(Value.ToInt32)

        End Function

        ''' <summary>
        ''' Returns the low word sign-extended. When bit 15 is set, ORing with &amp;HFFFF0000 fills
        ''' the top half with ones, so &amp;H1FFFE gives &amp;HFFFFFFFE = -2; otherwise the top half
        ''' is masked off, so &amp;H20005 gives 5.
        ''' </summary>
        Public Shared Function GetLoWord(ByVal Value As Int32) As Integer

            If CBool(Value And &H8000&) Then
                Return Value Or &HFFFF0000
            Else
                Return (Value And &HFFFF&)
            End If

        End Function

        ''' <summary>
        ''' Converts a GDI+ StringFormat into BBThemeMgr DrawText flags by ORing one flag for
        ''' horizontal alignment, one for vertical alignment, and one each for right-to-left,
        ''' no-clip and no-wrap when those format flags are set. A Nothing format returns Nothing,
        ''' meaning no flags at all.
        ''' </summary>
        Public Shared Function StringFormatToDTFlags(ByVal sFormat As StringFormat) As BBThemeMgr.EDrawTextFlags

            If sFormat Is Nothing Then
                Return Nothing
            End If

            Dim dtFlags As BBThemeMgr.EDrawTextFlags
            With sFormat

                Select Case .Alignment
                    Case StringAlignment.Near
                        dtFlags = dtFlags Or BBThemeMgr.EDrawTextFlags.DT_LEFT
                    Case StringAlignment.Center
                        dtFlags = dtFlags Or BBThemeMgr.EDrawTextFlags.DT_CENTER
                    Case StringAlignment.Far
                        dtFlags = dtFlags Or BBThemeMgr.EDrawTextFlags.DT_RIGHT
                End Select

                Select Case .LineAlignment
                    Case StringAlignment.Center
                        dtFlags = dtFlags Or BBThemeMgr.EDrawTextFlags.DT_VCENTER
                    Case StringAlignment.Far
                        dtFlags = dtFlags Or BBThemeMgr.EDrawTextFlags.DT_BOTTOM
                    Case StringAlignment.Near
                        dtFlags = dtFlags Or BBThemeMgr.EDrawTextFlags.DT_TOP
                End Select

                ' Each format flag is tested on its own by masking, so several can combine:
                ' RightToLeft together with NoWrap adds both DT_RTLREADING and DT_SINGLELINE.
                If (.FormatFlags And StringFormatFlags.DirectionRightToLeft) <> 0 Then
                    dtFlags = dtFlags Or BBThemeMgr.EDrawTextFlags.DT_RTLREADING
                End If

                If (.FormatFlags And StringFormatFlags.NoClip) <> 0 Then
                    dtFlags = dtFlags Or BBThemeMgr.EDrawTextFlags.DT_NOCLIP
                End If

                If (.FormatFlags And StringFormatFlags.NoWrap) <> 0 Then
                    dtFlags = dtFlags Or BBThemeMgr.EDrawTextFlags.DT_SINGLELINE
                End If

                Select Case .Trimming
                    Case StringTrimming.EllipsisCharacter
                        dtFlags = dtFlags Or BBThemeMgr.EDrawTextFlags.BF_MONO
                    Case StringTrimming.EllipsisPath
                        dtFlags = dtFlags Or BBThemeMgr.EDrawTextFlags.BF_FLAT
                    Case StringTrimming.EllipsisWord
                        dtFlags = dtFlags Or BBThemeMgr.EDrawTextFlags.DT_WORD_ELLIPSIS
                    Case StringTrimming.Word
                        dtFlags = dtFlags Or BBThemeMgr.EDrawTextFlags.BF_DIAGONAL
                End Select

            End With

            Return dtFlags

        End Function

        ''' <summary>
        ''' Converts hue, saturation and lightness, each clamped to 0..1, into an RGB color with the
        ''' given alpha. Hue covers the whole color circle, so h = 0 and h = 1 both come out as pure
        ''' red.
        ''' </summary>
        Public Shared Function ColorFromHSL(ByVal alpha As Integer, ByVal h As Single, ByVal s As Single, ByVal l As Single) As System.Drawing.Color

            Dim dr As Double
            Dim dg As Double
            Dim db As Double

            If h < 0 Then h = 0
            If h > 1 Then h = 1
            If s < 0 Then s = 0
            If s > 1 Then s = 1
            If l < 0 Then l = 0
            If l > 1 Then l = 1

            ' A lightness of 0 skips all the work and leaves dr, dg and db at 0, giving black
            ' whatever h and s are.
            If l > 0 Then

                ' Zero saturation is a gray with every channel equal to l; l = 0.5 scales to
                ' 127.5, which CInt rounds to the even value 128.
                If s = 0 Then

                    dr = l
                    dg = l
                    db = l

                Else

                    Dim t1, t2 As Double

                    ' t2 is the largest channel value and t1 = 2l - t2 the smallest; for h = 0, s
                    ' = 1, l = 0.5 they are 1 and 0.
                    If l <= 0.5 Then
                        t2 = l * (1.0 + s)
                    Else
                        t2 = l + s - (l * s)
                    End If

                    t1 = 2 * l - t2

                    Dim colors(2) As Double
                    Dim tc(2) As Double
                    ' Red, green and blue read the hue shifted by +1/3, 0 and -1/3; the loop wraps
                    ' shifted values back into 0..1.
                    tc(0) = h + 1.0 / 3
                    tc(1) = h
                    tc(2) = h - 1.0 / 3

                    Dim i As Integer

                    For i = 0 To 2
                        If tc(i) < 0 Then tc(i) = tc(i) + 1.0
                        If tc(i) > 1 Then tc(i) = tc(i) - 1.0

                        ' Piecewise ramp: it rises from t1 to t2 over the first sixth, stays at t2
                        ' until one half, falls back until two thirds, then stays at t1. For h =
                        ' 0, s = 1, l = 0.5, red's 1/3 lands on the flat part (1), green's 0 gives
                        ' t1 (0), and blue's wrapped 2/3 reaches the last branch (0), so the
                        ' result is pure red.
                        If 6.0 * tc(i) < 1 Then
                            colors(i) = t1 + (t2 - t1) * tc(i) * 6.0
                        ElseIf 2.0 * tc(i) < 1 Then
                            colors(i) = t2
                        ElseIf 3.0 * tc(i) < 2 Then
                            colors(i) = t1 + (t2 - t1) * ((2.0 / 3.0) - tc(i)) * 6.0
                        Else
                            colors(i) = t1
                        End If
                    Next

                    dr = colors(0)
                    dg = colors(1)
                    db = colors(2)

                End If

            End If

            ' Channels are scaled to bytes before clamping. Alpha is clamped as well, so no
            ' out-of-range value reaches Color.FromArgb, which throws on one.
            dr *= 255
            dg *= 255
            db *= 255

            'Protect against out of range values
            If alpha < 0 Then alpha = 0
            If alpha > &HFF Then alpha = &HFF

            If dr < 0 Then dr = 0
            If dr > &HFF Then dr = &HFF

            If dg < 0 Then dg = 0
            If dg > &HFF Then dg = &HFF

            If db < 0 Then db = 0
            If db > &HFF Then db = &HFF

            ' CInt rounds halves to the even integer.
            Return System.Drawing.Color.FromArgb(alpha, CInt(dr), CInt(dg), CInt(db))

        End Function

        ''' <summary>
        ''' Draws a one-pixel control-colored frame together with a light 3D edge, and draws nothing
        ''' when the width or height is zero. Outset draws the flat frame outside and a raised inner
        ''' edge one pixel in; inset draws a sunken outer edge first and the flat frame one pixel
        ''' in.
        ''' </summary>
        Public Shared Sub DrawLightEtchedBorder(ByVal gr As Graphics, ByVal r As Rectangle, Optional ByVal bOutset As Boolean = True)

            If gr Is Nothing Then Exit Sub

            If r.Width = 0 Then Exit Sub
            If r.Height = 0 Then Exit Sub

            If bOutset Then
                gr.DrawRectangle(SystemPens.Control, r)
                r.Inflate(-1, -1)
                ControlPaint.DrawBorder3D(gr, r, Border3DStyle.RaisedInner)
            Else
                ControlPaint.DrawBorder3D(gr, r, Border3DStyle.SunkenOuter)
                r.Inflate(-1, -1)
                ' Shrinking the width and height by one more keeps the DrawRectangle outline,
                ' which covers Width+1 by Height+1 pixels, inside the sunken edge.
                r.Width -= 1
                r.Height -= 1
                gr.DrawRectangle(SystemPens.Control, r)
            End If

        End Sub

        ''' <summary>
        ''' Finds the middle of a span that starts at i. Math.Round rounds halves to even, so
        ''' MidPt(10, 5) is 12 and MidPt(10, 7) is 14.
        ''' </summary>
        Public Shared Function MidPt(ByVal i As Integer, ByVal ln As Integer) As Integer

            Return i + (Math.Round((ln / 2)))

        End Function

        ''' <summary>
        ''' Reseeds from the system timer on each call, then sets each channel to Int(Rnd * 255),
        ''' which ranges from 0 to 254; alpha is always 255.
        ''' </summary>
        Public Shared Function RandomColor() As System.Drawing.Color

            Randomize()
            Return System.Drawing.Color.FromArgb(255, Int(Rnd() * 255), Int(Rnd() * 255), Int(Rnd() * 255))

        End Function

        ''' <summary>
        ''' Values are the Win32 COLOR_ indices. Aliases share their base value, and implicit
        ''' numbering continues from the member before, so ACTIVECAPTION is 2 after DESKTOP = 1.
        ''' HOTLIGHT is set to 26, leaving 25 unused, and MENUBAR ends at 30.
        ''' </summary>
        Public Enum GetSysColorConstants
            COLOR_SCROLLBAR
            COLOR_BACKGROUND
            COLOR_DESKTOP = COLOR_BACKGROUND
            COLOR_ACTIVECAPTION
            COLOR_INACTIVECAPTION
            COLOR_MENU
            COLOR_WINDOW
            COLOR_WINDOWFRAME
            COLOR_MENUTEXT
            COLOR_WINDOWTEXT
            COLOR_CAPTIONTEXT
            COLOR_ACTIVEBORDER
            COLOR_INACTIVEBORDER
            COLOR_APPWORKSPACE
            COLOR_HIGHLIGHT
            COLOR_HIGHLIGHTTEXT
            COLOR_BTNFACE
            COLOR_3DFACE = COLOR_BTNFACE
            COLOR_BTNSHADOW
            COLOR_3DSHADOW = COLOR_BTNSHADOW
            COLOR_GRAYTEXT
            COLOR_BTNTEXT
            COLOR_INACTIVECAPTIONTEXT
            COLOR_BTNHIGHLIGHT
            COLOR_BTNHILIGHT = COLOR_BTNHIGHLIGHT
            COLOR_3DHIGHLIGHT = COLOR_BTNHIGHLIGHT
            COLOR_3DHILIGHT = COLOR_BTNHIGHLIGHT
            COLOR_3DDKSHADOW
            COLOR_3DLIGHT
            COLOR_INFOTEXT
            COLOR_INFOBK
            COLOR_HOTLIGHT = 26
            COLOR_GRADIENTACTIVECAPTION
            COLOR_GRADIENTINACTIVECAPTION
            COLOR_MENUHILIGHT
            COLOR_MENUBAR
        End Enum

        ''' <summary>
        ''' Reads a system color by index after swapping in older equivalents when the reported OS
        ''' version is low. Below 5.1, menu bar and menu highlight fall back to menu and highlight;
        ''' below 5, the gradient caption and hot-track colors fall back to the plain caption and
        ''' highlight colors.
        ''' </summary>
        Public Shared Function GetSysColor(ByVal SysColorConst As GetSysColorConstants) As Color

            If Environment.OSVersion.Version.Major < 5 OrElse (Environment.OSVersion.Version.Major = 5 AndAlso Environment.OSVersion.Version.Minor < 1) Then
                Select Case SysColorConst
                    Case GetSysColorConstants.COLOR_MENUBAR
                        SysColorConst = GetSysColorConstants.COLOR_MENU
                    Case GetSysColorConstants.COLOR_MENUHILIGHT
                        SysColorConst = GetSysColorConstants.COLOR_HIGHLIGHT
                End Select
            End If

            ' Both blocks can apply in turn: on major version 4, COLOR_HOTLIGHT becomes
            ' COLOR_HIGHLIGHT here, and an index the first block already remapped passes through
            ' unchanged.
            If Environment.OSVersion.Version.Major < 5 Then
                Select Case SysColorConst
                    Case GetSysColorConstants.COLOR_GRADIENTACTIVECAPTION
                        SysColorConst = GetSysColorConstants.COLOR_ACTIVECAPTION
                    Case GetSysColorConstants.COLOR_GRADIENTINACTIVECAPTION
                        SysColorConst = GetSysColorConstants.COLOR_INACTIVECAPTION
                    Case GetSysColorConstants.COLOR_HOTLIGHT
                        SysColorConst = GetSysColorConstants.COLOR_HIGHLIGHT
                End Select
            End If

            ' CInt makes the argument an Integer, so this calls the private declaration rather
            ' than recursing; the COLORREF keeps red in its low byte, and
            ' ColorTranslator.FromWin32 unpacks it.
            Return ColorTranslator.FromWin32(GetSysColor(CInt(SysColorConst)))

        End Function

        ''' <summary>
        ''' Captures the full bounds of the primary screen into a new Bitmap that the caller must
        ''' dispose; the Graphics used for the copy is released before returning, and other monitors
        ''' are not included.
        ''' </summary>
        Public Shared Function DeskTopImage() As Image

            Dim rScreen As Rectangle = Screen.PrimaryScreen.Bounds
            Dim Bmp As Bitmap = New Bitmap(rScreen.Width, rScreen.Height)
            Dim bmpGr As Graphics = Graphics.FromImage(Bmp)
            bmpGr.CopyFromScreen(rScreen.Location, Point.Empty, rScreen.Size)
            bmpGr.Dispose()

            DeskTopImage = Bmp

        End Function

        ''' <summary>
        ''' Captures the whole primary screen, scales its SourceRect part into DestRect in pixel
        ''' units, then disposes the capture. A Nothing target or any zero or negative size draws
        ''' nothing.
        ''' </summary>
        Public Shared Sub CopyDesktopToGraphics(ByVal DestGraphics As Graphics, ByVal SourceRect As Rectangle, ByVal DestRect As Rectangle)

            If DestGraphics Is Nothing Then Exit Sub

            If DestRect.Width <= 0 Then Exit Sub
            If DestRect.Height <= 0 Then Exit Sub

            If SourceRect.Width <= 0 Then Exit Sub
            If SourceRect.Height <= 0 Then Exit Sub

            Dim Img As Image

            'Get the desk top image
            Img = DeskTopImage()

            'Draw it onto the parent graphics object
            DestGraphics.DrawImage(Img, DestRect, SourceRect, GraphicsUnit.Pixel)
            Img.Dispose()

        End Sub

        ''' <summary>
        ''' Clears the background of a bitmap in place, taking the most common corner color as that
        ''' background. An image that is not a Bitmap fails the cast and, like any other error here,
        ''' is silently ignored.
        ''' </summary>
        Public Shared Sub MakeImageTransparent(ByVal Img As Image)

            If Img Is Nothing Then Exit Sub

            Try
                Dim Bmp As Bitmap = CType(Img, Bitmap)
                Bmp.MakeTransparent(GetTransparencyColor(Bmp))
            Catch
            End Try

        End Sub

        ''' <summary>
        ''' Guesses a background color from the four corner pixels, with the top-left corner as the
        ''' default. Another color replaces it only when it is seen at least twice, is not ARGB 0
        ''' (fully transparent black), and its count beats the current best. Corners A, B, A, B give
        ''' A: the third corner raises A to 2, and B's second hit only ties at 2.
        ''' </summary>
        Public Shared Function GetTransparencyColor(ByVal bmp As Bitmap) As Color

            Dim CornerPixels(3) As Integer
            Dim PixelCount As System.Collections.Hashtable = New System.Collections.Hashtable()
            Dim DominantColor As Integer

            'Get an estemate of what the background color of the button is
            CornerPixels(0) = bmp.GetPixel(0, 0).ToArgb
            CornerPixels(1) = bmp.GetPixel(bmp.Width - 1, 0).ToArgb
            CornerPixels(2) = bmp.GetPixel(bmp.Width - 1, bmp.Height - 1).ToArgb
            CornerPixels(3) = bmp.GetPixel(0, bmp.Height - 1).ToArgb

            'A dominant color of 0 is very unlikely
            DominantColor = CornerPixels(0)
            Dim HighestCount As Integer = 1

            'Look for the most common corner color
            Dim i As Integer
            For i = 0 To 3

                ' A color's first sighting only records a count of 1, so a lone corner never wins.
                ' Corners 0, 0, 0, X return 0, because repeats of 0 are ignored and X occurs once.
                If PixelCount.ContainsKey(CornerPixels(i)) Then
                    PixelCount.Item(CornerPixels(i)) += 1
                    If CornerPixels(i) <> 0 AndAlso PixelCount.Item(CornerPixels(i)) > HighestCount Then
                        DominantColor = CornerPixels(i)
                        HighestCount = PixelCount.Item(CornerPixels(i))
                    End If
                Else
                    PixelCount.Add(CornerPixels(i), 1)
                End If

            Next

            Return System.Drawing.Color.FromArgb(DominantColor)

        End Function

        ''' <summary>
        ''' Renders a menu glyph into a new cx by cy Bitmap at the resolution of gr, then clears the
        ''' background so only the glyph is left; the caller owns the bitmap. Because VB is
        ''' case-insensitive, bmp and Bmp are the same variable.
        ''' </summary>
        Public Shared Function GetMenuGlyphImage(ByVal gr As System.Drawing.Graphics, ByVal cx As Integer, ByVal cy As Integer, ByVal glyph As MenuGlyph) As Image

            Dim Bmp As Bitmap = New Bitmap(cx, cy, gr)
            Dim bmpGr As Graphics = Graphics.FromImage(Bmp)
            ' Windows draws the glyph on white; Mono leaves the ground transparent, and MakeTransparent below then cleared the glyph too.
            bmpGr.Clear(Color.White)
            ControlPaint.DrawMenuGlyph(bmpGr, New Rectangle(0, 0, cx, cy), glyph)
            bmpGr.Dispose()
            ' On the white ground the corners are white unless the glyph reaches them, so white is
            ' the color made transparent.
            bmp.MakeTransparent(GetTransparencyColor(Bmp))
            Return Bmp

        End Function

        ''' <summary>
        ''' Draws a caption button, then repaints its outer two pixel rings in the control color,
        ''' replacing the button's own frame with a flat edge. Nothing is made transparent, and the
        ''' caller owns the bitmap.
        ''' </summary>
        Public Shared Function GetCaptionGlyphImage(ByVal gr As System.Drawing.Graphics, ByVal cx As Integer, ByVal cy As Integer, ByVal glyph As CaptionButton, ByVal state As ButtonState) As Image

            Dim Bmp As Bitmap = New Bitmap(cx, cy, gr)
            Dim bmpGr As Graphics = Graphics.FromImage(Bmp)

            ControlPaint.DrawCaptionButton(bmpGr, 0, 0, cx, cy, glyph, state)
            bmpGr.DrawRectangle(SystemPens.Control, New Rectangle(0, 0, cx - 1, cy - 1))
            bmpGr.DrawRectangle(SystemPens.Control, New Rectangle(1, 1, cx - 3, cy - 3))
            bmpGr.Dispose()

            Return Bmp

        End Function

        ''' <summary>
        ''' Draws the combo button two pixels larger than the bitmap on every side, so its outer two
        ''' pixels are clipped away. The color found at the corners is then made transparent, and
        ''' the caller owns the bitmap.
        ''' </summary>
        Public Shared Function GetComboArrowImage(ByVal gr As System.Drawing.Graphics, ByVal cx As Integer, ByVal cy As Integer, ByVal state As ButtonState) As Image

            Dim Bmp As Bitmap = New Bitmap(cx, cy, gr)
            Dim bmpGr As Graphics = Graphics.FromImage(Bmp)
            ControlPaint.DrawComboButton(bmpGr, New Rectangle(-2, -2, cx + 4, cy + 4), state)
            bmpGr.Dispose()
            bmp.MakeTransparent(GetTransparencyColor(Bmp))
            Return Bmp

        End Function

        ''' <summary>
        ''' Same as the four-argument overload with no offset, since Nothing converts to 0 for the
        ''' Integer offsets.
        ''' </summary>
        Public Shared Function GetBitmapRegion(ByVal bmp As Bitmap, ByVal TransparentColor As Color) As Region

            Return GetBitmapRegion(bmp, TransparentColor, Nothing, Nothing)

        End Function

        ''' <summary>
        ''' Adds each pixel of bmp that differs from TransparentColor to an existing region, shifted
        ''' by the offsets. Pixels already inside rgn are skipped by the IsVisible test, so each new
        ''' pixel costs one Union. rgn must not be Nothing; only bmp is checked.
        ''' </summary>
        Public Shared Sub AddBitmapRegion(ByVal bmp As Bitmap, ByVal TransparentColor As Color, ByVal rgn As Region, ByVal offsetX As Integer, ByVal offsetY As Integer)

            If bmp Is Nothing Then Exit Sub

            Dim sz As Size = bmp.Size
            Dim y As Integer

            For y = 0 To sz.Height - 1

                Dim x As Integer
                For x = 0 To sz.Width - 1

                    If Not rgn.IsVisible(x + offsetX, y + offsetY) Then

                        Dim PixelColor As Color = bmp.GetPixel(x, y)

                        ' Color.Equals also compares known-color and name state, so
                        ' TransparentColor should be made with Color.FromArgb, as GetPixel results
                        ' are; a named color such as Color.White will not match a pixel with the
                        ' same ARGB.
                        If Not PixelColor.Equals(TransparentColor) Then
                            rgn.Union(New Rectangle(x + offsetX, y + offsetY, 1, 1))
                        End If

                    End If

                Next

            Next

        End Sub

        ''' <summary>
        ''' Builds a region from every non-transparent pixel by scanning each row for horizontal
        ''' runs and unioning one rectangle, one pixel high, per run, which takes far fewer unions
        ''' than one per pixel. The region starts empty, a Nothing bitmap returns Nothing, and the
        ''' same Color.Equals rule as in AddBitmapRegion applies to TransparentColor.
        ''' </summary>
        Public Shared Function GetBitmapRegion(ByVal bmp As Bitmap, ByVal TransparentColor As Color, ByVal offsetX As Integer, ByVal offsetY As Integer) As Region

            If bmp Is Nothing Then Return Nothing

            Dim sz As Size = bmp.Size

            Dim r As Rectangle = New Rectangle(0, 0, 0, 0)
            Dim rgn As Region = New Region(r)

            Dim y As Integer
            For y = 0 To sz.Height - 1

                ' sx is the first column of the open run, or -1 when no run is open; ex is the
                ' exclusive end column.
                Dim sx As Integer = -1, ex As Integer = -1
                Dim x As Integer

                For x = 0 To sz.Width - 1
                    Dim PixelColor As Color = bmp.GetPixel(x, y)

                    ' For a row T X X T X (width 5), columns 1 and 2 open a run that column 3
                    ' closes as x = 1, width 2; column 4 opens a run that is still open when the
                    ' row ends.
                    If Not PixelColor.Equals(TransparentColor) Then
                        If sx = -1 Then sx = x
                    ElseIf sx <> -1 Then
                        'End of a region
                        ex = x
                        rgn.Union(New Rectangle(sx, y, ex - sx, 1))
                        sx = -1
                        ex = -1
                    End If
                Next

                'Check to see if there's a region at the end of the row
                If sx <> -1 Then
                    ' After the For loop ends, x equals the bitmap width, so the trailing run in
                    ' that example becomes x = 4, width 5 - 4 = 1.
                    ex = x
                    rgn.Union(New Region(New Rectangle(sx, y, ex - sx, 1)))
                End If

            Next

            ' The finished region is shifted once here instead of adding the offsets to each
            ' rectangle.
            rgn.Translate(offsetX, offsetY)
            Return rgn

        End Function

        ''' <summary>
        ''' Draws a line of length radius from origin. The path starts as (0,0) to (-radius,0);
        ''' Matrix.Translate and Rotate prepend by default, so points are rotated by angle degrees
        ''' first and then moved to origin. Angle 0 points left, and angle 90 turns (-radius,0) into
        ''' (0,-radius), which points up on screen: origin (50,50) with radius 10 ends at (50,40).
        ''' </summary>
        Public Shared Sub DrawAngleLine(ByVal gr As Graphics, ByVal pn As Pen, ByVal angle As Single, ByVal radius As Single, ByVal origin As Point)

            Dim tmx As Drawing.Drawing2D.Matrix = New Drawing2D.Matrix
            Dim tmp As Drawing.Drawing2D.GraphicsPath = New Drawing.Drawing2D.GraphicsPath

            tmx.Translate(origin.X, origin.Y)
            tmx.Rotate(angle)
            tmp.AddLine(0.0!, 0.0!, -radius, 0.0!)
            tmp.Transform(tmx)
            gr.DrawPath(pn, tmp)
            tmp.Dispose()
            tmx.Dispose()

        End Sub

        Public Shared Sub DebugLastError(ByVal e As Integer, ByVal sDesc As String)

            ' An error code of 0 returns at once without any message lookup.
            If e = 0 Then
                Exit Sub
            End If

            Dim sBuf As String = New String(Chr(0), 255)
            Dim cch As Integer
            cch = FormatMessage(4096&, 0&, e, 0&, sBuf, 255, 0&)

        End Sub

        ''' <summary>
        ''' Mixes two colors per channel, with Alpha (0 to 255) as the weight of ForeColor and the
        ''' remainder as the weight of BackColor; the inputs' own alpha is ignored and the result is
        ''' opaque. White back, black fore and Alpha 70 give 0 * 70/255 + 255 * 185/255 = 185 in
        ''' each channel.
        ''' </summary>
        Public Shared Function BlendColors(ByVal BackColor As Color, ByVal ForeColor As Color, ByVal Alpha As Integer) As Color

            Dim R, G, B As Integer
            Dim fAlpha As Double = Alpha / 255
            Dim fBackAlpha As Double = (255 - Alpha) / 255

            ' Assigning the Double sum to an Integer rounds it, halves to even, before CByte.
            R = ForeColor.R * fAlpha + BackColor.R * fBackAlpha
            G = ForeColor.G * fAlpha + BackColor.G * fBackAlpha
            B = ForeColor.B * fAlpha + BackColor.B * fBackAlpha

            Return System.Drawing.Color.FromArgb(255, CByte(R), CByte(G), CByte(B))

        End Function

        ''' <summary>
        ''' Moves the rectangle diagonally by the same amount on both axes and keeps its size:
        ''' (10,10,16,16) offset by 1 starts at (11,11).
        ''' </summary>
        Public Shared Function OffsetRect(ByVal r As Rectangle, ByVal iOffset As Integer) As Rectangle
            Return New Rectangle(r.Left + iOffset, r.Top + iOffset, r.Width, r.Height)
        End Function

        ''' <summary>
        ''' Enabled and Raised draws a shadow one pixel down-right and the image one pixel up-left,
        ''' two pixels apart. Normal draws the image at 190/255 opacity, and Sunken draws it
        ''' unchanged. Disabled draws a ControlDark silhouette at opacity 195 whatever the State.
        ''' </summary>
        Public Shared Sub DrawImage(ByVal gr As Graphics, ByVal Image As System.Drawing.Image, ByVal r As Rectangle, ByVal State As BBItemStates, ByVal Enabled As Boolean)

            If Image Is Nothing Then Exit Sub

            If Enabled Then

                If State = BBItemStates.Raised Then
                    DrawShadowImage(gr, Image, OffsetRect(r, 1))
                    gr.DrawImage(Image, OffsetRect(r, -1))
                ElseIf State = BBItemStates.Normal Then
                    DrawFadedImage(gr, Image, r, 190)
                Else
                    gr.DrawImage(Image, r)
                End If

            Else

                DrawMonoImage(gr, Image, r, SystemColors.ControlDark, 195)

            End If

        End Sub

        ''' <summary>
        ''' Builds ImageAttributes whose color matrix replaces R, G and B with their average and
        ''' scales alpha by Alpha/255. A pixel (90,120,150) becomes (120,120,120), and Alpha 128
        ''' gives about half opacity; the caller owns the result.
        ''' </summary>
        Public Shared Function GetGrayScaleImageAttr(Optional ByVal Alpha As Integer = 255) As Imaging.ImageAttributes

            Dim ia As ImageAttributes = New ImageAttributes
            Dim cm As ColorMatrix = New ColorMatrix

            ' Change to gray-scale using the matrix
            With cm
                ' In a ColorMatrix the row is the source channel and the column the target, so
                ' filling the top-left 3x3 block with 1/3 makes each output channel a third of
                ' every input channel; Matrix33 scales alpha to alpha.
                .Matrix00 = 1 / 3
                .Matrix01 = 1 / 3
                .Matrix02 = 1 / 3
                .Matrix10 = 1 / 3
                .Matrix11 = 1 / 3
                .Matrix12 = 1 / 3
                .Matrix20 = 1 / 3
                .Matrix21 = 1 / 3
                .Matrix22 = 1 / 3
                .Matrix33 = CType(Alpha, Single) / 255
            End With

            ia.SetColorMatrix(cm)
            Return ia

        End Function

        ''' <summary>
        ''' Returns a new grayscale copy at the image's pixel size, owned by the caller. The canvas
        ''' is cleared to white first, so transparent source pixels, and any fading from Alpha,
        ''' blend toward white instead of staying transparent.
        ''' </summary>
        Public Shared Function CreateGrayScaleImage(ByVal Image As Image, Optional ByVal Alpha As Integer = 255) As Image

            If Image Is Nothing Then Return Nothing

            Dim Bmp As Bitmap = New Drawing.Bitmap(Image.Size.Width, Image.Size.Height)
            Dim Graphic As Graphics = Drawing.Graphics.FromImage(Bmp)
            Dim ia As ImageAttributes

            Graphic.Clear(Color.White)

            ia = GetGrayScaleImageAttr(Alpha)

            'Draw the grayscale image
            Graphic.DrawImage(Image, New Rectangle(Point.Empty, Image.Size), 0, 0, Image.Size.Width, Image.Size.Height, Drawing.GraphicsUnit.Pixel, ia)

            Graphic.Dispose()

            Return Bmp

        End Function

        ''' <summary>
        ''' Draws the image in grayscale straight onto gr, stretched into r, keeping the source
        ''' transparency and using no intermediate bitmap.
        ''' </summary>
        Public Shared Sub DrawGrayScaleImage(ByVal gr As Graphics, ByVal Image As Image, ByVal r As Rectangle, ByVal Alpha As Integer)

            If Image Is Nothing Then Exit Sub
            If gr Is Nothing Then Exit Sub

            gr.DrawImage(Image, r, 0, 0, Image.Size.Width, Image.Size.Height, GraphicsUnit.Pixel, GetGrayScaleImageAttr(Alpha))

        End Sub

        ''' <summary>
        ''' Full opacity.
        ''' </summary>
        Public Shared Sub DrawGrayScaleImage(ByVal gr As Graphics, ByVal Image As Image, ByVal r As Rectangle)

            DrawGrayScaleImage(gr, Image, r, 255)

        End Sub

        ''' <summary>
        ''' Draws text into r with the given format, and draws nothing for a Nothing text, graphics
        ''' or font, an empty rectangle or an empty string. Enabled text uses TextColor; disabled
        ''' text ignores it and uses the Disabled fancy color, with the brush taken from the shared
        ''' BrushCache.
        ''' </summary>
        Public Shared Sub DrawText(ByVal gr As Graphics, ByVal Text As String, ByVal Font As Font, ByVal TextColor As Color, ByVal r As Rectangle, ByVal State As BBItemStates, ByVal Enabled As Boolean, ByVal oFormat As StringFormat)

            If Text Is Nothing Then Exit Sub
            If gr Is Nothing Then Exit Sub
            If Font Is Nothing Then Exit Sub
            If r.IsEmpty Then Exit Sub
            If Text.Length <= 0 Then Exit Sub

            If Enabled Then
                gr.DrawString(Text, Font, BrushCache.GetSolidBrush(TextColor), ToRectF(r), oFormat)
            Else
                gr.DrawString(Text, Font, BrushCache.GetSolidBrush(BBFancyColors.Disabled), ToRectF(r), oFormat)
            End If

        End Sub

        ''' <summary>
        ''' Integer coordinates convert exactly to Single.
        ''' </summary>
        Public Shared Function ToRectF(ByVal r As Rectangle) As RectangleF

            Return New RectangleF(r.Left, r.Top, r.Width, r.Height)

        End Function

        ''' <summary>
        ''' Adds the requested flags to the typographic base format. GenericTypographic includes
        ''' NoClip, so NoClip is removed unless Flags asks for it: Flags = NoWrap gives NoWrap set
        ''' and NoClip cleared, while NoWrap Or NoClip keeps both.
        ''' </summary>
        Public Shared Function GenericStringFormat(ByVal Flags As StringFormatFlags) As StringFormat

            GenericStringFormat = GenericStringFormat()
            With GenericStringFormat
                .FormatFlags = .FormatFlags Or Flags
                If (Flags And StringFormatFlags.NoClip) = 0 Then .FormatFlags = .FormatFlags And Not StringFormatFlags.NoClip
            End With

        End Function

        ''' <summary>
        ''' Handles flags as above, then maps a ContentAlignment onto the two StringFormat axes. Top
        ''' rows and left columns match neither Select and keep the base's Near: MiddleRight gives
        ''' LineAlignment Center and Alignment Far, while TopLeft leaves both Near.
        ''' </summary>
        Public Shared Function GenericStringFormat(ByVal Flags As StringFormatFlags, ByVal Alignment As ContentAlignment) As StringFormat

            GenericStringFormat = GenericStringFormat()
            With GenericStringFormat
                .FormatFlags = .FormatFlags Or Flags
                If (Flags And StringFormatFlags.NoClip) = 0 Then .FormatFlags = .FormatFlags And Not StringFormatFlags.NoClip
            End With

            Select Case Alignment
                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                    GenericStringFormat.LineAlignment = StringAlignment.Center
                Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                    GenericStringFormat.LineAlignment = StringAlignment.Far
            End Select

            Select Case Alignment
                Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                    GenericStringFormat.Alignment = StringAlignment.Center
                Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                    GenericStringFormat.Alignment = StringAlignment.Far
            End Select

        End Function

        ''' <summary>
        ''' Builds on the flags-only overload, so NoClip handling is the same; the overloads below
        ''' add alignment, hotkey prefix or trimming in the same way.
        ''' </summary>
        Public Shared Function GenericStringFormat(ByVal Flags As StringFormatFlags, ByVal LineAlignment As StringAlignment) As StringFormat

            GenericStringFormat = GenericStringFormat(Flags)
            GenericStringFormat.LineAlignment = LineAlignment

        End Function

        Public Shared Function GenericStringFormat(ByVal Flags As StringFormatFlags, ByVal LineAlignment As StringAlignment, ByVal TextAlignment As StringAlignment) As StringFormat

            GenericStringFormat = GenericStringFormat(Flags, LineAlignment)
            GenericStringFormat.Alignment = TextAlignment

        End Function

        ''' <summary>
        ''' HotkeyPrefix Show underlines the character after an ampersand, Hide drops the ampersand
        ''' without underlining, and None draws it literally.
        ''' </summary>
        Public Shared Function GenericStringFormat(ByVal Flags As StringFormatFlags, ByVal HotKeyPrefix As Drawing.Text.HotkeyPrefix) As StringFormat

            GenericStringFormat = GenericStringFormat(Flags)
            GenericStringFormat.HotkeyPrefix = HotKeyPrefix

        End Function

        Public Shared Function GenericStringFormat(ByVal Flags As StringFormatFlags, ByVal HotKeyPrefix As Drawing.Text.HotkeyPrefix, ByVal Trimming As StringTrimming) As StringFormat

            GenericStringFormat = GenericStringFormat(Flags, HotKeyPrefix)
            GenericStringFormat.Trimming = Trimming

        End Function

        Public Shared Function GenericStringFormat(ByVal Flags As StringFormatFlags, ByVal LineAlignment As StringAlignment, ByVal Trimming As StringTrimming) As StringFormat

            GenericStringFormat = GenericStringFormat(Flags, LineAlignment)
            GenericStringFormat.Trimming = Trimming

        End Function

        ''' <summary>
        ''' Clones GenericTypographic so that each caller gets its own StringFormat to change and
        ''' dispose.
        ''' </summary>
        Public Shared Function GenericStringFormat() As StringFormat

            Return CType(StringFormat.GenericTypographic.Clone, StringFormat)

        End Function

        ''' <summary>
        ''' Default format: no wrapping, no clipping, and the hotkey prefix shown, so "&amp;File"
        ''' draws as File with the F underlined.
        ''' </summary>
        Public Shared Sub DrawText(ByVal gr As Graphics, ByVal Text As String, ByVal Font As Font, ByVal TextColor As Color, ByVal r As Rectangle, ByVal State As BBItemStates, ByVal Enabled As Boolean)

            DrawText(gr, Text, Font, TextColor, r, State, Enabled, GenericStringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.NoClip, Drawing.Text.HotkeyPrefix.Show))

        End Sub

        ''' <summary>
        ''' Uses the same no-wrap, no-clip flags as the default DrawText but hides the hotkey
        ''' prefix, so "&amp;File" measures as "File"; single lines are measured inside a 10000 by
        ''' 1000 box.
        ''' </summary>
        Public Shared Function MeasureDisplayString(ByVal gr As Graphics, ByVal text As String, ByVal fnt As Font) As SizeF

            Return MeasureDisplayString(gr, text, fnt, New SizeF(10000, 1000), GenericStringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.NoClip, Drawing.Text.HotkeyPrefix.Hide))

        End Function

        ''' <summary>
        ''' Measures one character range covering the whole text and returns the size of that
        ''' range's region bounds. A Nothing graphics, text or font, or an empty string, returns an
        ''' empty SizeF, since Exit Function returns the default value.
        ''' </summary>
        Public Shared Function MeasureDisplayString(ByVal gr As Graphics, ByVal text As String, ByVal fnt As Font, ByVal layoutArea As SizeF, ByVal format As StringFormat) As SizeF

            If gr Is Nothing Then Exit Function
            If text Is Nothing Then Exit Function
            If fnt Is Nothing Then Exit Function
            If text.Length <= 0 Then Exit Function

            ' A Nothing format becomes a NoWrap-only generic format with NoClip cleared. A
            ' supplied format is changed in place: NoClip is added and its measurable ranges are
            ' replaced, and the caller's StringFormat keeps both changes.
            If format Is Nothing Then
                format = DrawHelpers.GenericStringFormat(StringFormatFlags.NoWrap)
            Else
                format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoClip
            End If

            ' A single range from 0 for text.Length, so the one region returned at index 0 covers
            ' every character.
            Dim cr() As Drawing.CharacterRange = {New Drawing.CharacterRange(0, text.Length)}

            format.SetMeasurableCharacterRanges(cr)

            ' The layout size is converted into an Integer Rectangle, so fractional widths and
            ' heights are rounded to whole pixels before measuring.
            Return gr.MeasureCharacterRanges(text, fnt, ToRectF(New Rectangle(0, 0, layoutArea.Width, layoutArea.Height)), format)(0).GetBounds(gr).Size

        End Function

        ''' <summary>
        ''' With no format and no provider, IFormattable values use their general format and the
        ''' current culture, other objects use ToString, and Nothing gives "".
        ''' </summary>
        Public Shared Function FormatValue(ByVal Value As Object) As String

            Return FormatValue(Value, Nothing, Nothing)

        End Function

        ''' <summary>
        ''' Only text params carry a format string and provider; any other params, including
        ''' Nothing, format with neither.
        ''' </summary>
        Public Shared Function FormatValue(ByVal Value As Object, ByVal Params As Controls.OwnerDrawParameters) As String

            If TypeOf Params Is OwnerDrawTextParams Then
                Dim PT As OwnerDrawTextParams = CType(Params, OwnerDrawTextParams)
                Return FormatValue(Value, PT.FormatString, PT.FormatProvider)
            End If

            Return FormatValue(Value, Nothing, Nothing)

        End Function

        ''' <summary>
        ''' IFormattable values honour Format and FormatProv, so 3.5 with "0.00" gives "3.50"; other
        ''' objects use ToString, and Nothing gives "".
        ''' </summary>
        Public Shared Function FormatValue(ByVal Value As Object, ByVal Format As String, ByVal FormatProv As IFormatProvider) As String

            If Not Value Is Nothing AndAlso TypeOf Value Is IFormattable Then
                Return CType(Value, IFormattable).ToString(Format, FormatProv)
            Else
                If Not Value Is Nothing Then Return Value.ToString
            End If

            Return ""

        End Function

        ''' <summary>
        ''' Tries each renderer in turn and returns True once one draws: the object itself if it is
        ''' an IBBOwnerDrawnItem, then a format provider that is an IBBOwnerDrawnFormatter, then the
        ''' FormatValue text drawn with ForeGroundBrush. It returns False when Params, the object or
        ''' Params.Graphics is Nothing, when Params are not text params, when there is no foreground
        ''' brush, or when a step throws.
        ''' </summary>
        Public Shared Function RenderObject(ByVal ObjectToRender As Object, ByVal Container As Object, ByVal Params As OwnerDrawParameters) As Boolean

            If Params Is Nothing Then Exit Function
            If ObjectToRender Is Nothing Then Exit Function
            If Params.Graphics Is Nothing Then Exit Function

            ' An item whose Render returns False falls through to the text path.
            If TypeOf ObjectToRender Is IBBOwnerDrawnItem Then
                If CType(ObjectToRender, IBBOwnerDrawnItem).Render(Container, Params) Then Return True
            End If

            If TypeOf Params Is OwnerDrawTextParams Then

                Try
                    Dim PT As OwnerDrawTextParams = CType(Params, OwnerDrawTextParams)
                    Dim fmt As IBBOwnerDrawnFormatter = Nothing
                    ' The provider's Value is set to the object before it renders, so the provider
                    ' keeps a reference to the last object it handled. The provider must also
                    ' implement IBBOwnerDrawnItem; otherwise the cast throws and the Catch returns
                    ' False.
                    If TypeOf PT.FormatProvider Is IBBOwnerDrawnFormatter Then
                        fmt = CType(PT.FormatProvider, IBBOwnerDrawnFormatter)
                        fmt.Value = ObjectToRender
                        If CType(fmt, IBBOwnerDrawnItem).Render(Container, Params) Then Return True
                        fmt = Nothing
                    End If
                    Dim sResult As String = FormatValue(ObjectToRender, Params)

                    ' Without a foreground brush nothing is drawn, and the function falls through
                    ' to its default of False.
                    If Not PT.ForeGroundBrush Is Nothing Then
                        PT.Graphics.DrawString(sResult, PT.Font, PT.ForeGroundBrush, ToRectF(PT.Bounds), PT.TextFormat)
                        Return True
                    End If

                    PT = Nothing

                Catch ex As Exception
                    Return False
                End Try
            End If

        End Function

        ''' <summary>
        ''' Packs loose drawing arguments into an OwnerDrawTextParams for the main RenderObject; a
        ''' Nothing graphics or object returns False before any params are built.
        ''' </summary>
        Public Shared Function RenderObject(ByVal gr As Graphics, ByVal ObjectToRender As Object, ByVal fnt As Font, ByVal bounds As Rectangle, ByVal txtformat As StringFormat, ByVal Container As Object, ByVal br As Brush, ByVal Format As String, ByVal FormatProv As IFormatProvider) As Boolean

            If gr Is Nothing Then Exit Function
            If ObjectToRender Is Nothing Then Exit Function

            Return RenderObject(ObjectToRender, Container, New OwnerDrawTextParams(gr, bounds, fnt, txtformat, br, Format, FormatProv))

        End Function

        ''' <summary>
        ''' Uses the same priority as RenderObject: the item measures itself, else an
        ''' IBBOwnerDrawnFormatter provider measures with its Value set to the object, else the
        ''' formatted text goes to MeasureDisplayString. The layout size becomes the params' bounds
        ''' at (0,0), no brush is passed, and a Nothing graphics or object returns an empty SizeF.
        ''' </summary>
        Public Shared Function MeasureObject(ByVal gr As Graphics, ByVal ObjectToMeasure As Object, ByVal fnt As Font, ByVal layoutArea As SizeF, ByVal txtFormat As StringFormat, ByVal Container As Object, ByVal Format As String, ByVal FormatProv As IFormatProvider) As SizeF

            If gr Is Nothing Then Exit Function
            If ObjectToMeasure Is Nothing Then Exit Function

            If TypeOf ObjectToMeasure Is IBBOwnerDrawnItem Then
                Return CType(ObjectToMeasure, IBBOwnerDrawnItem).Measure(Container, New OwnerDrawTextParams(gr, New Rectangle(0, 0, layoutArea.Width, layoutArea.Height), fnt, txtFormat, Nothing, Format, FormatProv))
            End If

            If Not FormatProv Is Nothing AndAlso TypeOf FormatProv Is IBBOwnerDrawnFormatter Then
                Dim fmt As IBBOwnerDrawnFormatter = CType(FormatProv, IBBOwnerDrawnFormatter)
                fmt.Value = ObjectToMeasure
                Return CType(fmt, IBBOwnerDrawnItem).Measure(Container, New OwnerDrawTextParams(gr, New Rectangle(0, 0, layoutArea.Width, layoutArea.Height), fnt, txtFormat, Nothing, Format, FormatProv))
            End If

            Dim result As String

            ' A formatting failure leaves result Nothing, which MeasureDisplayString treats as
            ' nothing to measure, so the size is empty.
            Try
                result = FormatValue(ObjectToMeasure, Format, FormatProv)
            Catch ex As Exception
                result = Nothing
            End Try

            Return MeasureDisplayString(gr, result, fnt, layoutArea, txtFormat)

        End Function

        ''' <summary>
        ''' Fills r with the state's fancy color at the given alpha, then outlines it with the
        ''' Border color; a Nothing graphics or an empty rectangle draws nothing.
        ''' </summary>
        Public Shared Sub DrawSelectedBackground(ByVal gr As Graphics, ByVal r As Rectangle, ByVal State As BBSelectedState, Optional ByVal Alpha As Integer = 255)

            If gr Is Nothing Then Exit Sub
            If r.IsEmpty Then Exit Sub

            Dim vFancyColor As BBFancyColors = BBFancyColors.Selection
            If State = BBSelectedState.Depressed Then
                vFancyColor = BBFancyColors.Pressed
            ElseIf State = BBSelectedState.Checked Then
                vFancyColor = BBFancyColors.Checked
            End If

            gr.FillRectangle(BrushCache.GetSolidBrush(gr, vFancyColor, Alpha), r)

            With r
                ' DrawRectangle covers Width+1 by Height+1 pixels, so subtracting one puts the
                ' outline on r's last row and column instead of just outside them.
                gr.DrawRectangle(BrushCache.GetPen(gr, BBFancyColors.Border), .Left, .Top, .Width - 1, .Height - 1)
            End With

        End Sub

        ''' <summary>
        ''' Creates the BrushCacher on the first call and returns that same instance on every later
        ''' call.
        ''' </summary>
        Public Shared Function BrushCache() As BrushCacher

            If mBrushCache Is Nothing Then

                mBrushCache = New BrushCacher

            End If

            Return mBrushCache

        End Function

        ''' <summary>
        ''' Derives each fancy color from the current system colors on every call; nothing is stored
        ''' here. Control blends with Background, Pressed deepens Selection, and Border depends on
        ''' Control and Selection. With a white window and a highlight of (0,120,215), Selection
        ''' comes out as (185,218,244).
        ''' </summary>
        Public Shared Function GetFancyColor(ByVal FancyColor As BBFancyColors) As Color

            ' A value outside the enumeration matches no case and returns an empty Color.
            Select Case FancyColor

                Case BBFancyColors.Background
                    Return BlendColors(SystemColors.Window, SystemColors.Control, 210)

                Case BBFancyColors.Control
                    Return BlendColors(SystemColors.Control, GetFancyColor(BBFancyColors.Background), 195)

                Case BBFancyColors.Selection
                    Return BlendColors(SystemColors.Window, SystemColors.Highlight, 70)

                Case BBFancyColors.Pressed
                    Return BlendColors(GetFancyColor(BBFancyColors.Selection), SystemColors.Highlight, 70)

                Case BBFancyColors.Border
                    ' When the control tone and the highlight are within 0.3 brightness of each
                    ' other, a darker blend of ControlDark and Selection is used as the border;
                    ' otherwise the border is the plain highlight.
                    If Math.Abs(GetFancyColor(BBFancyColors.Control).GetBrightness - SystemColors.Highlight.GetBrightness) < 0.3 Then
                        Return BlendColors(SystemColors.ControlDark, GetFancyColor(BBFancyColors.Selection), 70)
                    Else
                        Return SystemColors.Highlight
                    End If

                Case BBFancyColors.Checked
                    Return BlendColors(SystemColors.Window, SystemColors.Highlight, 30)

                Case BBFancyColors.Disabled
                    ' Disabled keeps ControlDark's color at alpha 195, the only fancy color here
                    ' that is not opaque.
                    Return Color.FromArgb(195, SystemColors.ControlDark)

                Case BBFancyColors.Menu
                    Return BlendColors(SystemColors.Menu, SystemColors.Window, 220)

            End Select

        End Function

        ''' <summary>
        ''' Draws the image as a flat single-color silhouette. A faint grayscale copy is made over
        ''' white, its white pixels are cleared, every remaining pixel is turned black, and black is
        ''' then remapped to MonoColor with Opacity as alpha while drawing into r.
        ''' </summary>
        Public Shared Sub DrawMonoImage(ByVal gr As Graphics, ByVal Image As System.Drawing.Image, ByVal r As Rectangle, ByVal MonoColor As Color, ByVal Opacity As Integer)

            If gr Is Nothing Or Image Is Nothing Or r.Width <= 0 Or r.Height <= 0 Then Exit Sub

            ' Alpha 2 draws the grayscale almost invisibly over white, so very light pixels end up
            ' pure white and become transparent below, while darker ones stay just off-white and
            ' are kept.
            Dim imgMono As Bitmap = CType(CreateGrayScaleImage(Image, 2), Bitmap)
            Dim imgAttr As ImageAttributes = New ImageAttributes
            Dim cm As ColorMatrix = New ColorMatrix
            Dim rmap(0) As ColorMap

            imgAttr.ClearColorMatrix()

            'Create the color remapping table for drawing in the disabled states
            rmap(0) = New ColorMap
            rmap(0).OldColor = Color.Black                          'Color value to replace
            rmap(0).NewColor = Color.FromArgb(Opacity, MonoColor)   'Color value to replace it with

            With cm
                .Matrix00 = 0                                       'Red scale factor
                .Matrix11 = 0                                       'Green scale factor
                .Matrix22 = 0                                       'Blue scale factor
                .Matrix33 = 1                                       'Alpha scale factor
            End With

            imgAttr.SetColorMatrix(cm)

            imgMono.MakeTransparent(Color.White)

            ' Drawing the bitmap onto itself through the zeroed matrix keeps alpha but turns the
            ' color of every opaque pixel to black, so each kept pixel matches the remap entry.
            Dim gr1 As Graphics = Graphics.FromImage(imgMono)

            gr1.DrawImage(imgMono, New Rectangle(0, 0, Image.Size.Width, Image.Size.Height), 0, 0, Image.Size.Width, Image.Size.Height, GraphicsUnit.Pixel, imgAttr)
            gr1.Dispose()

            ' The matrix is cleared before the remap is set, so the final draw only swaps black
            ' for MonoColor instead of blacking everything again.
            imgAttr.ClearColorMatrix()
            imgAttr.SetRemapTable(rmap)

            gr.DrawImage(imgMono, r, 0, 0, Image.Size.Width, Image.Size.Height, GraphicsUnit.Pixel, imgAttr)

            imgMono.Dispose()

        End Sub

        ''' <summary>
        ''' Draws a soft shadow: a clone of the image, with white made transparent, is drawn with R,
        ''' G and B zeroed and alpha at 0.25, giving black at quarter opacity. The image must be a
        ''' Bitmap for the Clone cast, and working on the clone keeps MakeTransparent from changing
        ''' the caller's image.
        ''' </summary>
        Public Shared Sub DrawShadowImage(ByVal gr As Graphics, ByVal Image As System.Drawing.Image, ByVal r As Rectangle)

            If gr Is Nothing Or Image Is Nothing Or r.Width <= 0 Or r.Height <= 0 Then Exit Sub

            Dim imgMono As Bitmap = CType(Image.Clone, Bitmap)
            Dim imgAttr As ImageAttributes = New ImageAttributes
            Dim cm As ColorMatrix = New ColorMatrix

            With cm
                .Matrix00 = 0                                       'Red scale factor
                .Matrix11 = 0                                       'Green scale factor
                .Matrix22 = 0                                       'Blue scale factor
                .Matrix33 = 0.25                                    'Alpha scale factor
            End With

            imgAttr.SetColorMatrix(cm)

            imgMono.MakeTransparent(Color.White)

            gr.DrawImage(imgMono, r, 0, 0, Image.Size.Width, Image.Size.Height, GraphicsUnit.Pixel, imgAttr)
            imgMono.Dispose()

        End Sub

        ''' <summary>
        ''' Draws the image with its colors untouched and its alpha scaled by Opacity/255; DrawImage
        ''' passes 190, about 75% opacity.
        ''' </summary>
        Public Shared Sub DrawFadedImage(ByVal gr As Graphics, ByVal Image As System.Drawing.Image, ByVal r As Rectangle, ByVal Opacity As Integer)

            If gr Is Nothing Or Image Is Nothing Or r.Width <= 0 Or r.Height <= 0 Then Exit Sub

            Dim imgAttr As ImageAttributes = New ImageAttributes
            Dim cm As ColorMatrix = New ColorMatrix

            With cm
                .Matrix00 = 1                                       'Red scale factor
                .Matrix11 = 1                                       'Green scale factor
                .Matrix22 = 1                                       'Blue scale factor
                .Matrix33 = Opacity / 255                           'Alpha scale factor
            End With

            imgAttr.SetColorMatrix(cm)

            gr.DrawImage(Image, r, 0, 0, Image.Size.Width, Image.Size.Height, GraphicsUnit.Pixel, imgAttr)

        End Sub

        ''' <summary>
        ''' Draws an embossed disabled look. The non-white pixels of a clone become a black
        ''' silhouette, which is drawn twice through a black remap: first in ControlLightLight one
        ''' pixel down and right, then in ControlDark at r on top. The image must be a Bitmap, and
        ''' because r is ByVal the offsets change only the local copy.
        ''' </summary>
        Public Shared Sub DrawImageDisabled(ByVal gr As Graphics, ByVal Image As System.Drawing.Image, ByVal r As Rectangle)

            If gr Is Nothing Or Image Is Nothing Or r.Width <= 0 Or r.Height <= 0 Then Exit Sub

            Dim imgMono As Bitmap = CType(Image.Clone, Bitmap)
            Dim imgAttr As ImageAttributes = New ImageAttributes
            Dim cm As ColorMatrix = New ColorMatrix
            Dim rmap(0) As ColorMap

            'Create the color remapping table for drawing in the disabled states
            rmap(0) = New ColorMap
            rmap(0).OldColor = Color.Black
            rmap(0).NewColor = SystemColors.ControlLightLight

            With cm
                .Matrix00 = 0                                       'Red scale factor
                .Matrix11 = 0                                       'Green scale factor
                .Matrix22 = 0                                       'Blue scale factor
                .Matrix33 = 1                                       'Alpha scale factor
            End With

            imgAttr.SetColorMatrix(cm)

            imgMono.MakeTransparent(Color.White)

            'The graphics for the mono bitmap
            Dim gr1 As Graphics = Graphics.FromImage(imgMono)

            'Draw a version of the image that is all black except for it's transparent areas
            gr1.DrawImage(imgMono, New Rectangle(0, 0, Image.Size.Width, Image.Size.Height), 0, 0, Image.Size.Width, Image.Size.Height, GraphicsUnit.Pixel, imgAttr)
            gr1.Dispose()

            'Remap all the black pixels to the white ControlLight color
            imgAttr.ClearColorMatrix()
            imgAttr.SetRemapTable(rmap)

            'Draw the image on the background
            r.Offset(1, 1)
            gr.DrawImage(imgMono, r, 0, 0, Image.Size.Width, Image.Size.Height, GraphicsUnit.Pixel, imgAttr)

            'Remap the black pixels to the ControlDark Color
            imgAttr.ClearRemapTable()
            rmap(0).NewColor = SystemColors.ControlDark
            imgAttr.SetRemapTable(rmap)

            'Draw the dim image
            r.Offset(-1, -1)
            ' Drawn last, the ControlDark copy covers most of the light one, leaving only the
            ' light fringe along the lower-right edge visible.
            gr.DrawImage(imgMono, r, 0, 0, Image.Size.Width, Image.Size.Height, GraphicsUnit.Pixel, imgAttr)

            imgMono.Dispose()

        End Sub

    End Class

#End Region

End Namespace
