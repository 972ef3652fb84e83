' Stand-in for the Animation control of MSCOMCT2.OCX (coclass Animation, ProgId
' MSComCtl2.Animation.2), which cannot run here; 001's AxAnimation hosts it. Open takes the AVI
' file but shows no frames: while it plays, a dot circles a ring as a moving placeholder.
Imports System.Runtime.InteropServices

Namespace Microsoft.PIA.MSComCtl2
    <ProgId("MSComCtl2.Animation.2"), ComVisible(True), ClassInterface(ClassInterfaceType.None)>
    Public Class AnimationClass
        Inherits Control
        Implements IAnimation

        Private WithEvents frameTimer As New Windows.Forms.Timer With {.Interval = 100}
        Private fileName As String
        Private frame As Integer
        Private autoPlayOn As Boolean

        Public Sub New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        End Sub

        Public Sub Open(bstrFilename As String) Implements IAnimation.Open
            If Not IO.File.Exists(bstrFilename) Then Throw New IO.FileNotFoundException(Nothing, bstrFilename)
            fileName = bstrFilename
            frame = 0
            If autoPlayOn Then Play()
            Invalidate()
        End Sub

        ''' <summary>Plays until Stop or Close (the placeholder has no frames to count).</summary>
        Public Sub Play(Optional varRepeatCount As Object = Nothing, Optional varStartFrame As Object = Nothing, Optional varEndFrame As Object = Nothing) Implements IAnimation.Play
            If fileName Is Nothing Then Throw New InvalidOperationException("No animation is open.")
            frameTimer.Start()
        End Sub

        Public Sub [Stop]() Implements IAnimation.Stop
            frameTimer.Stop()
        End Sub

        Public Sub Close() Implements IAnimation.Close
            frameTimer.Stop()
            fileName = Nothing
            Invalidate()
        End Sub

        ''' <summary>True plays the open file (and each file opened later); False stops it.</summary>
        Public Property AutoPlay As Boolean Implements IAnimation.AutoPlay
            Get
                Return autoPlayOn
            End Get
            Set(value As Boolean)
                autoPlayOn = value
                If Not value Then
                    [Stop]()
                ElseIf fileName IsNot Nothing Then
                    Play()
                End If
            End Set
        End Property

        Public Property BackStyle As BackStyleConstants Implements IAnimation.BackStyle
        Public Property Center As Boolean Implements IAnimation.Center
        ''' <summary>
        ''' OLEDropMode is only stored, and this stub raises no OLE drag events at any setting,
        ''' whereas the OCX raises them under cc2OLEDropManual.
        ''' </summary>
        Public Property OLEDropMode As OLEDropConstants Implements IAnimation.OLEDropMode

        Private Property OcxEnabled As Boolean Implements IAnimation.Enabled
            Get
                Return Enabled
            End Get
            Set(value As Boolean)
                Enabled = value
            End Set
        End Property

        Private ReadOnly Property hWnd As Integer Implements IAnimation.hWnd
            Get
                Return Handle.ToInt32()
            End Get
        End Property

        Private Property OleBackColor As UInteger Implements IAnimation.BackColor
            Get
                Return BitConverter.ToUInt32(BitConverter.GetBytes(ColorTranslator.ToOle(BackColor)), 0)
            End Get
            Set(value As UInteger)
                BackColor = ColorTranslator.FromOle(BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        ''' <summary>
        ''' OLEDrag and AboutBox both throw in this stub, whereas the OCX starts an OLE drag and
        ''' shows its About box.
        ''' </summary>
        Public Sub OLEDrag() Implements IAnimation.OLEDrag
            Throw New NotSupportedException()
        End Sub

        Public Sub AboutBox() Implements IAnimation.AboutBox
            Throw New NotSupportedException()
        End Sub

        ''' <summary>Transparent shows the container's colour, opaque the control's own.</summary>
        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            e.Graphics.Clear(If(BackStyle = BackStyleConstants.cc2Transparent AndAlso Parent IsNot Nothing, Parent.BackColor, BackColor))
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            If fileName Is Nothing Then Return
            Dim side As Integer = Math.Min(32, Math.Min(ClientSize.Width, ClientSize.Height)) - 8
            Dim ring As New Rectangle(4, 4, side, side)
            If Center Then ring.Offset((ClientSize.Width - side) \ 2 - 4, (ClientSize.Height - side) \ 2 - 4)
            e.Graphics.DrawEllipse(SystemPens.ControlDark, ring)
            Dim angle As Double = frame * Math.PI / 6
            e.Graphics.FillEllipse(SystemBrushes.Highlight, CSng(ring.X + side / 2 * (1 + Math.Cos(angle)) - 3), CSng(ring.Y + side / 2 * (1 + Math.Sin(angle)) - 3), 6, 6)
        End Sub

        Private Sub frameTimer_Tick(sender As Object, e As EventArgs) Handles frameTimer.Tick
            frame = (frame + 1) Mod 12
            Invalidate()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then frameTimer.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
