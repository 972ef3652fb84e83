''' <summary>
''' Animates its own width between zero and a hosted child's width with two timers. Initialize or
''' SetChild records that width and collapses the control to zero. Toggle picks a direction, opening
''' only from Collapsed when no argument is given, then enables one timer and disables the other.
''' Each show tick adds up to 30 pixels until the recorded width is reached, so 100 goes 30, 60, 90,
''' 100, then the state becomes Expanded and the control takes focus. Each hide tick subtracts 30
''' until the width is zero or less. Losing focus starts a collapse, and an ISlidable child can
''' trigger Toggle through its events.
''' </summary>
Public Class SliderControl
#Region "enums"
    Private Enum DisplayState
        Collapsed
        Sliding
        Expanded
    End Enum
#End Region 'enums

#Region "fields"
    Private _widthWhenExpanded As Integer
    Const CONTROL_WIDTH_TICK_DELTA As Integer = 30

    Private _state As DisplayState = DisplayState.Collapsed


    WithEvents _child As ISlidable

#End Region 'fields

#Region "ctors"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Initialize()
    End Sub

    Public Sub New(ByVal childControl As Control)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        _child = TryCast(childControl, ISlidable)

        Controls.Add(childControl)
        Width = childControl.Width
        Height = childControl.Height
        childControl.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right

        ' Add any initialization after the InitializeComponent() call.
        Initialize()
    End Sub

#End Region 'ctors

    Private Sub SlideForChild(ByVal show As Boolean) Handles _child.SlideMe
        Toggle(show)
    End Sub

    Private Sub ToggleForChild() Handles _child.Toggle
        Toggle()
    End Sub

    Private Sub Initialize()
        _widthWhenExpanded = Width
        Width = 0
        Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
    End Sub

    Friend Sub Toggle(Optional ByVal show As Boolean? = Nothing)
        If Not show.HasValue Then show = (_state = DisplayState.Collapsed)
        _state = DisplayState.Sliding
        If show Then
            ShowTimer.Enabled = True
            HideTimer.Enabled = False
        Else
            HideTimer.Enabled = True
            ShowTimer.Enabled = False
        End If
    End Sub

    Private Sub ShowTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ShowTimer.Tick
        If Width >= _widthWhenExpanded Then
            ShowTimer.Enabled = False
            _state = DisplayState.Expanded
            Focus()
        Else
            Dim delta = _widthWhenExpanded - Width
            Width = Width + Math.Min(delta, CONTROL_WIDTH_TICK_DELTA)
        End If
    End Sub

    Private Sub HideTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles HideTimer.Tick
        If Width <= 0 Then
            HideTimer.Enabled = False
            _state = DisplayState.Collapsed
        Else
            Width = Width - CONTROL_WIDTH_TICK_DELTA
        End If
    End Sub

    Private Sub UserControl1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        Toggle(False)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        If _child IsNot Nothing Then
            _child.OnResize(e)
        End If
    End Sub

    Public Sub SetChild(ByVal child As Control)
        _child = TryCast(child, ISlidable)
        _widthWhenExpanded = child.Width
        Width = 0
        Controls.Clear()
        Controls.Add(child)
    End Sub
End Class
