Namespace Controls

    ''' <summary>
    ''' Overrides the OnPaint property so that the XP themed labels align properly in RTL aware applications.
    ''' </summary>
    ''' <remarks>
    ''' I'm not including any formal property replacement and am making the code nonspecific so that
    ''' it will not work on .Net RTL Aware applications if the developer overrides with new.
    ''' </remarks>
    Public Class BBLabelBase
        Inherits System.Windows.Forms.Label

        Private Declare Function DrawText Lib "user32" Alias "DrawTextA" (ByVal hdc As IntPtr, ByVal lpStr As IntPtr, ByVal nCount As Integer, ByRef lpRect As DrawingResources.BBThemeMgr.API_RECT_STRUCT, ByVal wFormat As DrawingResources.BBThemeMgr.EDrawTextFlags) As Integer

        ''' <summary>
        ''' Returns True only for BottomRight (the ContentAlignment value &amp;H400), TopRight or
        ''' MiddleRight; any other value falls through and returns the Boolean default, False.
        ''' </summary>
        Private Function HasRightAlignBit(ByVal Align As System.Drawing.ContentAlignment) As Boolean
            If CInt(Align) = &H400 OrElse _
                Align = ContentAlignment.TopRight OrElse _
                Align = ContentAlignment.MiddleRight Then
                Return True
            End If
        End Function

        ''' <summary>
        ''' Matches the three bottom-row ContentAlignment values, BottomLeft (&amp;H100),
        ''' BottomCenter (&amp;H200) and BottomRight (&amp;H400); every other alignment returns
        ''' False by default.
        ''' </summary>
        Private Function HasBottomAlignBit(ByVal Align As System.Drawing.ContentAlignment) As Boolean
            If CInt(Align) = &H400 OrElse _
                CInt(Align) = &H200 OrElse _
                CInt(Align) = &H100 Then
                Return True
            End If
        End Function

        ''' <summary>
        ''' Custom drawing runs only when TextFormat yields flags other than DT_LEFT. For example,
        ''' TopLeft text gets DT_LEFT and is painted by the base Label, while MiddleRight text is
        ''' drawn through GDI DrawText with right and vertical-center flags.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            Dim intTextLen As Integer = Len(Me.Text)
            If TextFormat() = DrawingResources.BBThemeMgr.EDrawTextFlags.DT_LEFT OrElse intTextLen <= 0 OrElse Type.GetType("Mono.Runtime") IsNot Nothing Then ' Mono has no user32 DrawText
                MyBase.OnPaint(e)
                Exit Sub
            End If
            Dim str As String = Me.Text
            Dim cr As Color = Me.ForeColor
            Dim hDC As DrawingResources.BBhDC
            Dim hAnsiText As IntPtr
            Try
                Dim rect As DrawingResources.BBThemeMgr.API_RECT_STRUCT
                ' If the ControlPaint.DrawStringDisabled method fails to draw label
                ' text properly, then add an "OrElse True" to the preceding If
                ' statement.  This will cause the pre-1.1 behavior to be used to 
                ' draw disabled text.
                If False AndAlso Not Me.Enabled Then
                    Dim fmt As System.Drawing.StringFormat
                    fmt = DrawingResources.DrawHelpers.GenericStringFormat(System.Drawing.StringFormatFlags.NoClip)
                    ApplyFormat(fmt)
                    cr = SystemColors.GrayText
                    ControlPaint.DrawStringDisabled(e.Graphics, str, Font, cr, New RectangleF(ClientRectangle.X, ClientRectangle.Y, ClientRectangle.Width, ClientRectangle.Height), fmt)
                    Exit Sub
                End If
                ' The wrapper is set up from the paint Graphics and given the control font before
                ' any DrawText call, because DrawText measures and draws with whatever font the
                ' device context holds.
                hDC = New DrawingResources.BBhDC(e.Graphics)
                hDC.SetFont(Font)
                rect = New DrawingResources.BBThemeMgr.API_RECT_STRUCT(ClientRectangle)
                ' The text is copied to unmanaged ANSI memory because the DrawTextA import takes a
                ' pointer; the length of -1 passed below tells DrawText that the string is
                ' null-terminated.
                hAnsiText = System.Runtime.InteropServices.Marshal.StringToHGlobalAnsi(str)
                ' Disabled text is drawn twice for an embossed look: first a light blend one pixel
                ' down and right, then the rectangle is moved back so the darker blend is drawn at
                ' the normal position on top of it.
                If Not Enabled Then
                    rect.Offset(1, 1)
                    cr = DrawingResources.DrawHelpers.BlendColors(SystemColors.ControlLightLight, SystemColors.Control, 75)
                    hDC.SetForeColor(cr)
                    DrawText(hDC.getDC(), hAnsiText, -1, rect, TextFormat)
                    cr = DrawingResources.DrawHelpers.BlendColors(Color.Black, SystemColors.Control, 75)
                    rect.Offset(-1, -1)
                End If
                hDC.SetForeColor(cr)
                DrawText(hDC.getDC(), hAnsiText, -1, rect, TextFormat)
            Catch
            Finally
                ' The Finally block runs on every path, including the early Exit Sub and swallowed
                ' exceptions, so the device-context wrapper and the ANSI buffer are released
                ' exactly once per paint.
                If Not hDC Is Nothing Then hDC.Dispose()
                If hAnsiText <> IntPtr.Zero Then System.Runtime.InteropServices.Marshal.FreeHGlobal(hAnsiText)
            End Try
        End Sub

        ''' <summary>
        ''' Note that this does not replicate the horizontal alignment property very well.
        ''' </summary>
        ''' <param name="fmt"></param>
        ''' <remarks></remarks>
        Private Sub ApplyFormat(ByVal fmt As System.Drawing.StringFormat)
            ' Top-row alignments match neither Case, so the format's existing line and horizontal
            ' alignment stay as they were.
            Select Case Me.TextAlign
                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                    fmt.LineAlignment = StringAlignment.Center
                Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                    fmt.LineAlignment = StringAlignment.Far
            End Select

            Select Case Me.TextAlign
                Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                    fmt.Alignment = StringAlignment.Center
                Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                    fmt.Alignment = StringAlignment.Far
            End Select
            ' When UseMnemonic is set, the prefix character is shown as an underline, as the base
            ' Label does.
            fmt.HotkeyPrefix = If(Me.UseMnemonic, System.Drawing.Text.HotkeyPrefix.Show, System.Drawing.Text.HotkeyPrefix.None)
        End Sub

        ''' <summary>
        ''' Cached DrawText flags, valid while mbOffsetcalcd is True; any text, alignment, font or
        ''' parent change clears the flag so the next paint rebuilds them.
        ''' </summary>
        Private mTextFormat As Eltelix.CoreUI.DrawingResources.BBThemeMgr.EDrawTextFlags
        Private mbOffsetcalcd As Boolean

        Private Function TextFormat() As DrawingResources.BBThemeMgr.EDrawTextFlags
            If Not mbOffsetcalcd Then
                mbOffsetcalcd = True
                mTextFormat = Eltelix.CoreUI.DrawingResources.BBThemeMgr.EDrawTextFlags.DT_LEFT
                ' Flags are built only for right-aligned, non-empty text on a control whose handle
                ' exists. If the handle is not yet created on the first call, DT_LEFT stays cached
                ' until one of the change handlers resets the flag.
                If HasRightAlignBit(Me.TextAlign) AndAlso Len(Me.Text) > 0 AndAlso Me.IsHandleCreated Then
                    Try
                        ' Building a StringFormat from the same alignment rules lets one
                        ' conversion turn it into DrawText flags. Any failure keeps DT_LEFT, which
                        ' sends painting back to the base class.
                        Dim fmt As New System.Drawing.StringFormat(System.Drawing.StringFormatFlags.NoClip)
                        ApplyFormat(fmt)
                        mTextFormat = DrawingResources.DrawHelpers.StringFormatToDTFlags(fmt)
                    Catch
                    Finally
                    End Try
                End If
            End If
            Return mTextFormat
        End Function

        Private mbRenderring As Boolean

        ''' <summary>
        ''' Each change override clears the cached flags unless mbRenderring is set, then calls the
        ''' base handler so the normal Label behavior and events still run.
        ''' </summary>
        Protected Overrides Sub OnTextAlignChanged(ByVal e As System.EventArgs)
            If Not mbRenderring Then mbOffsetcalcd = False
            MyBase.OnTextAlignChanged(e)
        End Sub
        Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
            If Not mbRenderring Then mbOffsetcalcd = False
            MyBase.OnTextChanged(e)
        End Sub
        Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
            If Not mbRenderring Then mbOffsetcalcd = False
            MyBase.OnFontChanged(e)
        End Sub
        Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
            If Not mbRenderring Then mbOffsetcalcd = False
            MyBase.OnParentChanged(e)
        End Sub

    End Class

End Namespace
