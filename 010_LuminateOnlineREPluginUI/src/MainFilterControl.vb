' Shows one of two filter panels, for constituents or for gifts, chosen by the current transaction
' type, and forwards filter queries to whichever panel is showing. SetTransactionType swaps the
' designer's filterControl for one of two panel instances created with this control. Those
' instances persist across swaps but are reset on each switch. The Apply and Reset buttons act on
' the current panel, then raise SlideMe(False) and ApplyFilters; the hide link only reloads and
' slides.
Imports Eltelix.WebServices.Adapter.RE.LO.Data

Friend Class MainFilterControl
    Implements ISlidable

    ''' <summary>
    ''' Both panels are created once per instance and reused, so swapping back does not create a new
    ''' panel.
    ''' </summary>
    Public ReadOnly Property GiftControl As GiftFilterControl = New GiftFilterControl
    Public ReadOnly Property ConstitControl As ConstituentFilterControl = New ConstituentFilterControl

    ''' <summary>
    ''' Starts as Nothing, so the first call with any non-null type always performs a swap.
    ''' </summary>
    Dim oldTransType As BuiltinTransactionType

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub SetTransactionType(trans As BuiltinTransactionType)
        ' This is a reference comparison: passing the same type object again leaves the current
        ' panel and its filter settings untouched.
        If (trans IsNot oldTransType) Then
            oldTransType = trans

            Dim size = filterControl.Size
            Dim location = filterControl.Location

            Me.Controls.Remove(filterControl)
            ' A constituent type selects the constituent panel, and every other type falls back to
            ' the gift panel.
            If TypeOf trans Is ConstituentTransactionType Then
                filterControl = ConstitControl
            Else
                filterControl = GiftControl
            End If

            filterControl.Size = size
            filterControl.Location = New System.Drawing.Point(8, 74)
            filterControl.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left))
            filterControl.AutoScroll = True
            ' Reset runs on every switch, so filters set during an earlier display do not carry
            ' over.
            filterControl.Reset()
            Me.Controls.Add(filterControl)
            Refresh()

        End If
    End Sub

    Public Function StartDate() As String
        Return "1/1/2011"
    End Function

    Protected Overrides Sub OnResize(e As System.EventArgs) Implements ISlidable.OnResize
        MyBase.OnResize(e)
    End Sub

    Public Event SlideMe(ByVal okay As Boolean) Implements ISlidable.SlideMe
    Public Event Toggle() Implements ISlidable.Toggle
    Public Event ApplyFilters()

    Sub ButtonApply_click() Handles ButtonApply.Click
        filterControl.Apply_Click()
        RaiseEvent SlideMe(False)
        RaiseEvent ApplyFilters()
    End Sub

    Sub Hide_Click() Handles LinkLabelHide.Click
        ' Hiding raises no ApplyFilters, so listeners keep their current filtering.
        filterControl.Reload()
        RaiseEvent SlideMe(False)
    End Sub

    Sub Reset_Click() Handles ButtonReset.Click
        filterControl.Reset()
        RaiseEvent SlideMe(False)
        RaiseEvent ApplyFilters()
    End Sub

    Public Function GetNumActiveFilters() As Integer
        Return filterControl.GetNumActiveFilters()
    End Function

    Public Function Passes(trans As Object) As Boolean
        Return filterControl.Passes(trans)
    End Function

End Class
