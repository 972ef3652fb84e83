' Draws a group frame around child controls, either through a BBThemeMgr theme part or, when no
' defined part is found, with plain lines or a sunken 3D border, and places the caption at the
' top. OnThemesChanged decides whether a theme is held in moTheme and records border margins in
' mThemeClient. OnLayout turns those margins plus the caption height into dock padding for the
' children. Painting goes through doPaint, called from RenderBackground when a theme is held and
' from OnPaintBackground otherwise. The caption size is measured by getTextRect and cached in
' mTextRect until the Text or Font setter clears it.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Eltelix.CoreUI.DrawingResources

Namespace Controls
    Public Class BBGroupBox
        Inherits BBSizeGroup
        Private mThemeClass As BBThemeMgr.EThemeClass = BBThemeMgr.EThemeClass.Button
        Private mThemePart As BBThemeMgr.EThemePart = BBThemeMgr.EThemePart.ButtonGroupBox
        Private moTheme As BBThemeMgr
        ''' <summary>
        ''' Border margins stored with Rectangle.FromLTRB, so X, Y, Right and Bottom read back the
        ''' left, top, right and bottom padding; e.g. FromLTRB(2, 2, 2, 2) is a zero-size rectangle
        ''' whose Right and Bottom are both 2.
        ''' </summary>
        Private mThemeClient As Rectangle
        ''' <summary>
        ''' Cached caption size with X fixed at 9; Rectangle.Empty means it must be measured again.
        ''' </summary>
        Private mTextRect As Rectangle
        Public Sub New()
            MyBase.New()
        End Sub
        Public Property UseThemeClass() As BBThemeMgr.EThemeClass
            Get
                Return mThemeClass
            End Get
            Set(ByVal value As BBThemeMgr.EThemeClass)
                If Not mThemeClass.Equals(value) Then
                    mThemeClass = value
                    InvokeThemeChanged()
                End If
            End Set
        End Property
        Public Property UseThemePart() As BBThemeMgr.EThemePart
            Get
                Return mThemePart
            End Get
            Set(ByVal value As BBThemeMgr.EThemePart)
                If Not mThemePart.Equals(value) Then
                    mThemePart = value
                    ' Changing only the part has no visible effect while the class is None, so no
                    ' theme refresh is requested then.
                    If UseThemeClass <> BBThemeMgr.EThemeClass.None Then
                        InvokeThemeChanged()
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' The old theme is released first, and a new one is kept only if the chosen part is
        ''' defined in its Normal state. Margins come from that part's client rectangle, or from
        ''' fixed values otherwise, and layout is redone so the dock padding follows them.
        ''' </summary>
        Protected Overrides Sub OnThemesChanged(ByVal e As System.Windows.Forms.PaintEventArgs)
            If moTheme IsNot Nothing Then moTheme.Dispose()
            moTheme = Nothing

            Dim rect As Rectangle = BGBrushRectangle
            Dim moTvTheme As BBThemeMgr.ThemePartWithState

            Dim moGrpTheme As BBThemeMgr = New BBThemeMgr(Handle, UseThemeClass)
            If moGrpTheme.IsPartDefined(UseThemePart, BBThemeMgr.EGenericThemePartStates.Normal) Then
                moTheme = moGrpTheme.[Self]
                moTvTheme = moGrpTheme(e.Graphics, rect, UseThemePart)
                Dim rClient As Rectangle = moTvTheme.ClientRect
                ' Left and top are the client offsets; right and bottom are the gaps to the
                ' background edges, e.g. a background right of 200 and a client right of 197 give
                ' a right margin of 3.
                mThemeClient = Rectangle.FromLTRB(rClient.X, rClient.Y, BGBrushRectangle.Right - rClient.Right, BGBrushRectangle.Bottom - rClient.Bottom)
                moTvTheme.Dispose()
                moTvTheme = Nothing
            Else
                ' The manager is disposed here only when it is not kept; when kept it is reached
                ' through moTheme, which is disposed on the next change or in OnReleaseThemes.
                moGrpTheme.Dispose()
            End If
            moGrpTheme = Nothing

            ' Without a theme, Button and TreeView get 2 pixel margins to fit their drawn borders,
            ' any other class gets 1, and None gets none.
            If moTheme Is Nothing Then
                Select Case UseThemeClass
                    Case BBThemeMgr.EThemeClass.None
                        mThemeClient = Rectangle.Empty
                    Case BBThemeMgr.EThemeClass.Button, BBThemeMgr.EThemeClass.TreeView
                        mThemeClient = Rectangle.FromLTRB(2, 2, 2, 2)
                    Case Else
                        mThemeClient = Rectangle.FromLTRB(1, 1, 1, 1)
                End Select
            End If

            Me.PerformLayout()

            MyBase.OnThemesChanged(e)
        End Sub


        ''' <summary>
        ''' The caption area is clipped out while the frame is filled, then the clip is reset and
        ''' the caption drawn on top, so the border never runs through the text.
        ''' </summary>
        Private Sub doPaint(ByVal gr As Graphics, ByVal rClip As Rectangle)
            Dim rect As Rectangle = BGBrushRectangle
            Dim rText As Rectangle = getTextRect()

            ' The caption sits 9 pixels in from each side, so its width is capped at the frame
            ' width minus 18; e.g. a 100 pixel frame with a 95 pixel caption draws the caption 82
            ' wide.
            If rText.Width > rect.Width - 18 Then
                rText.Width = rect.Width - 18
            End If
            If Len(Text) > 0 Then
                ' With a caption, the frame top is lowered via DrawHelpers.MidPt using the caption
                ' height and shortened by the same amount, so the top border lies within the
                ' caption band.
                rect.Height = rect.Height - DrawHelpers.MidPt(0, rText.Height)
                rect.Y = DrawHelpers.MidPt(rect.Y, rText.Height)
                ' If this paint's clip does not touch the caption, the caption is dropped and
                ' neither the clip exclusion nor the text draw happens.
                If Not rText.IntersectsWith(rClip) Then
                    rText = Rectangle.Empty
                End If
            Else
                rText = Rectangle.Empty
            End If

            If Not rText.IsEmpty Then
                ' Exclude the text from being drawn (text will be drawn after theme or 3d effect)
                gr.ExcludeClip(rText)
            End If
            If moTheme IsNot Nothing Then
                Dim state As BBThemeMgr.EGenericThemePartStates = BBThemeMgr.EGenericThemePartStates.Normal
                If Not Me.Enabled Then
                    state = BBThemeMgr.EGenericThemePartStates.Disabled
                End If

                Dim moTvTheme As BBThemeMgr.ThemePartWithState
                moTvTheme = moTheme(gr, rect, UseThemePart, state)
                moTvTheme.FillBackground()
                moTvTheme.Dispose()
                moTvTheme = Nothing

                If Not rText.IsEmpty Then
                    ' Paint the group text, font, etc.
                    gr.ResetClip()
                    moTvTheme = moTheme(gr, rText, UseThemePart, state)
                    moTvTheme.Font = Me.Font
                    moTvTheme.DrawText(Me.Text)
                    moTvTheme.Dispose()
                    moTvTheme = Nothing
                End If
            Else
                Select Case UseThemeClass
                    Case BBThemeMgr.EThemeClass.Button
                        With gr
                            ' Button fallback: light lines along the inner top and left and the
                            ' outer bottom and right, then a dark rectangle one pixel smaller,
                            ' giving an etched frame.
                            .DrawLine(SystemPens.ControlLightLight, rect.X + 1, rect.Y + 1, rect.Right - 2, rect.Y + 1)
                            .DrawLine(SystemPens.ControlLightLight, rect.X + 1, rect.Y + 1, rect.X + 1, rect.Bottom - 1)

                            .DrawLine(SystemPens.ControlLightLight, rect.X, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                            .DrawLine(SystemPens.ControlLightLight, rect.Right - 1, rect.Y, rect.Right - 1, rect.Bottom - 1)

                            .DrawRectangle(SystemPens.ControlDark, New Rectangle(rect.X, rect.Y, rect.Width - 2, rect.Height - 2))
                        End With
                    Case BBThemeMgr.EThemeClass.TreeView
                        ControlPaint.DrawBorder3D(gr, rect, Border3DStyle.Sunken)
                End Select
                If Not rText.IsEmpty Then
                    ' Paint the group text, font, etc.
                    gr.ResetClip()
                    DrawHelpers.RenderObject(Me.Text, Me, New OwnerDrawTextParams(gr, rText, Font, DrawHelpers.GenericStringFormat(StringFormatFlags.NoWrap), DrawHelpers.BrushCache.GetSolidBrush(Me.ForeColor)))
                End If
            End If

        End Sub

        ''' <summary>
        ''' With a theme the frame is drawn as part of background rendering; without one,
        ''' OnPaintBackground paints it instead.
        ''' </summary>
        Protected Friend Overrides Sub RenderBackground(ByVal gr As System.Drawing.Graphics, ByVal rClip As System.Drawing.Rectangle, ByVal bCaching As Boolean)
            MyBase.RenderBackground(gr, rClip, bCaching)

            If moTheme IsNot Nothing Then
                doPaint(gr, rClip)
            End If
        End Sub
        ''' <summary>
        ''' Measuring is skipped, returning Empty, while there is no text or no window handle. A
        ''' failed measurement also stores Empty, so the next call tries again. The theme's text
        ''' extent is used when a theme is held, otherwise DrawHelpers.MeasureObject with a large
        ''' no-wrap layout area.
        ''' </summary>
        Private Function getTextRect() As Rectangle
            ' Get the text rectangle of the theme
            If mTextRect.IsEmpty AndAlso Len(Me.Text) > 0 AndAlso Me.IsHandleCreated Then
                Dim rBG As Rectangle = BGBrushRectangle
                Dim rText As Rectangle
                Dim gr As Graphics
                rText.X = 9
                Try
                    'Added try catch to prevent error
                    gr = Me.CreateGraphics
                    If moTheme IsNot Nothing Then
                        Dim gs As BBThemeMgr.EGenericThemePartStates = BBThemeMgr.EGenericThemePartStates.Normal
                        If Not Me.Enabled Then
                            gs = BBThemeMgr.EGenericThemePartStates.Disabled
                        End If

                        With moTheme(gr, rBG, UseThemePart, gs)
                            .Font = Me.Font
                            Dim rExtent As Rectangle = .ThemeTextExtent(Text, DrawHelpers.GenericStringFormat(System.Drawing.StringFormatFlags.NoWrap))
                            rText.Size = rExtent.Size
                            .Dispose()
                        End With
                    Else
                        rText.Size = DrawHelpers.MeasureObject(gr, Me.Text, Me.Font, New SizeF(10000, 10000), DrawHelpers.GenericStringFormat(System.Drawing.StringFormatFlags.NoWrap), Me, Nothing, Nothing).ToSize
                    End If

                Catch ex As Exception
                    rText = Rectangle.Empty
                Finally
                    If gr IsNot Nothing Then
                        gr.Dispose()
                    End If
                End Try

                mTextRect = rText
            End If

            Return mTextRect

        End Function
        ''' <summary>
        ''' Only the unthemed path paints here; a held theme returns early because RenderBackground
        ''' already drew it, and class None draws nothing beyond the base background.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
            ' If this control is destined to be painted with a theme...
            If Not RenderringFrozen Then
                MyBase.OnPaintBackground(pevent)

                If UseThemeClass <> BBThemeMgr.EThemeClass.None Then
                    If moTheme IsNot Nothing Then
                        Return
                    End If

                    doPaint(pevent.Graphics, pevent.ClipRectangle)
                End If
            End If
        End Sub

        Public Overrides Property [Text]() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                ' Nothing is checked first so Equals is never called on a null value; any real
                ' change clears the cached caption size and redoes layout, since the top padding
                ' depends on whether text exists.
                If value Is Nothing Then
                    If MyBase.Text IsNot Nothing Then
                        MyBase.Text = value
                        mTextRect = Rectangle.Empty
                        Me.PerformLayout()
                    End If
                Else
                    If Not value.Equals(MyBase.Text) Then
                        MyBase.Text = value
                        mTextRect = Rectangle.Empty
                        Me.PerformLayout()
                    End If
                End If
            End Set
        End Property

        Public Overrides Property Font() As System.Drawing.Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal value As System.Drawing.Font)
                ' Reference comparison, so assigning a different Font object clears the cache even
                ' if it has the same settings.
                If value IsNot MyBase.Font Then
                    mTextRect = Rectangle.Empty
                    MyBase.Font = value
                    Me.PerformLayout()
                End If
            End Set
        End Property

        Protected Overrides Sub OnReleaseThemes(ByVal e As System.EventArgs)
            If moTheme IsNot Nothing Then
                moTheme.Dispose()
            End If
            moTheme = Nothing
        End Sub

        ''' <summary>
        ''' The font height is added to the top padding when a caption exists, so docked children
        ''' sit below it; e.g. a top margin of 2 and a 13 pixel font give top padding 15. Layout is
        ''' suspended so the four padding changes apply together.
        ''' </summary>
        Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)
            If UseThemeClass <> BBThemeMgr.EThemeClass.None Then
                Me.SuspendLayout()
                Me.DockPadding.Left = mThemeClient.X
                If Len(Me.Text) > 0 Then
                    Me.DockPadding.Top = mThemeClient.Y + Me.Font.Height
                Else
                    Me.DockPadding.Top = mThemeClient.Y
                End If
                Me.DockPadding.Right = mThemeClient.Right
                Me.DockPadding.Bottom = mThemeClient.Bottom
                MyBase.OnLayout(levent)
                Me.ResumeLayout()
            Else
                MyBase.OnLayout(levent)
            End If
        End Sub

        ''' <summary>
        ''' User sizing is disallowed for whichever child control the size information is requested.
        ''' </summary>
        Protected Overrides Sub OnGetSizeInfo(ByVal Ctl As System.Windows.Forms.Control, ByVal e As BBSizeGroup.GetSizeInfoArgs)
            e.AllowUserSizing = False
        End Sub
    End Class
End Namespace
