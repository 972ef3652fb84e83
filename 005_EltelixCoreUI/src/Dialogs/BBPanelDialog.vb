' Runs a wizard-style form that shows one registered Panel at a time and moves between them with
' Back and Next buttons. Pages are kept in order in a list of BBDialogPanel wrappers. The visible
' page marks the current selection, and disabled pages are skipped. On load, AddPanels registers
' the pages, the form is optionally sized to the largest page, and every page is hidden and docked
' before the first enabled one is shown. Each move raises a cancellable click event first. The
' button states are then refreshed from the new position.
Option Explicit On 
Option Strict On

Namespace Dialogs
Public Class BBPanelDialog

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private mcolDialogPanels As ArrayList

    ''' <summary>
    ''' Created on first use, so AddPanel can be called before anything else touches the list.
    ''' </summary>
    Private ReadOnly Property DialogPanels() As ArrayList
        Get
            If mcolDialogPanels Is Nothing Then
                mcolDialogPanels = New ArrayList
            End If
            Return mcolDialogPanels
        End Get
    End Property

    ''' <summary>
    ''' When True, the Load handler sizes the client area to fit the largest registered panel.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True)> _
    <System.ComponentModel.DefaultValue(True)> _
    <System.ComponentModel.Category("Dialog")> _
    Public Property AutoSize() As Boolean
        Get
            Return mbAutoSize
        End Get
        Set(ByVal Value As Boolean)
            mbAutoSize = Value
        End Set
    End Property
    Private mbAutoSize As Boolean = True

    ''' <summary>
    ''' A Nothing argument adds nothing and returns Nothing. Adding the same panel twice creates two
    ''' entries.
    ''' </summary>
    Public Function AddPanel(ByVal DialogPanel As Panel) As BBDialogPanel
        If Not DialogPanel Is Nothing Then
            Dim dlgPanel As New BBDialogPanel(DialogPanel)
            DialogPanels.Add(dlgPanel)
            Return dlgPanel
        End If
    End Function

    ''' <summary>
    ''' A disabled page stays registered but is skipped by navigation and by the first and last page
    ''' checks, so it drops out of the sequence.
    ''' </summary>
    Public Sub HidePanel(ByVal DialogPanel As Panel)
        DialogPanel.Enabled = False
    End Sub
    Public Sub ShowPanel(ByVal DialogPanel As Panel)
        DialogPanel.Enabled = True
    End Sub
    ''' <summary>
    ''' The loop exits right after removing the entry, so enumeration never continues over the
    ''' changed list. Only the first matching entry is removed.
    ''' </summary>
    Public Sub RemovePanel(ByVal DialogPanel As Panel)
        Try
            For Each vPanel As BBDialogPanel In DialogPanels
                If vPanel.Panel Is DialogPanel Then
                    DialogPanels.Remove(vPanel)
                    Exit For
                End If
            Next
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Compares by reference and returns False for Nothing or an unregistered panel.
    ''' </summary>
    Public Function PanelIsHandled(ByVal DialogPanel As Panel) As Boolean
        If DialogPanel Is Nothing = False Then
            For Each vPanel As BBDialogPanel In DialogPanels
                If vPanel.Panel Is DialogPanel Then
                    Return True
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Returns the wrapper for a registered panel so callers can set its title, description, image
    ''' or band flags. It returns Nothing when the panel is not found.
    ''' </summary>
    Public Function DialogPanel(ByVal Panel As Panel) As BBDialogPanel
        For Each vPanel As BBDialogPanel In DialogPanels
            If vPanel.Panel Is Panel Then
                Return vPanel
            End If
        Next
    End Function

    Public Event NextClick As BBDialog.CommandClickEventHandler
    Public Event BackClick As BBDialog.CommandClickEventHandler
    ''' <summary>
    ''' Matches panel names without regard to case. An empty name returns False.
    ''' </summary>
    Public Function PanelIsHandled(ByVal sPanelName As String) As Boolean
        Dim vPanel As BBDialogPanel
        If sPanelName.Length > 0 Then
            sPanelName = sPanelName.ToUpper
            For Each vPanel In DialogPanels
                If vPanel.Panel.Name.ToUpper.Equals(sPanelName) Then
                    Return True
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' The handler receives the current page and can set Cancel on the event args to keep the
    ''' dialog on that page. SetEnabled runs either way.
    ''' </summary>
    Private Sub MoveClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackBtn.Click, NextBtn.Click

        Dim vE As New BBDialog.BBDialogClickEventArgs

        If sender Is NextBtn Then
            RaiseEvent NextClick(SelectedPanel(), vE)
            If vE.Cancel = False Then
                SelectPanel(PanelMoveDirection.NextPanel)
            End If
        ElseIf sender Is BackBtn Then
            RaiseEvent BackClick(SelectedPanel(), vE)
            If vE.Cancel = False Then
                SelectPanel(PanelMoveDirection.PreviousPanel)
            End If
        End If

        SetEnabled()

    End Sub

    ''' <summary>
    ''' Does nothing when no page is visible. Back is disabled on the first enabled page and Next on
    ''' the last one. For the Back/Next styles, Finish takes Next's size and place on the last page.
    ''' </summary>
    Public Sub SetEnabled()

        If SelectedIndex() > 0 Then
            BackBtn.Enabled = Not (SelectedPanel() Is firstPanel())
            NextBtn.Enabled = Not (SelectedPanel() Is lastPanel())

            Select Case ButtonStyle
                Case BBDialog.BBDialogButtons.BackNextCancel, BBDialog.BBDialogButtons.BackNext
                    If SelectedPanel() Is lastPanel() Then
                        NextBtn.Visible = False
                        FinishBtn.Size = NextBtn.Size
                        FinishBtn.Location = NextBtn.Location
                        FinishBtn.Visible = True
                    Else
                        NextBtn.Visible = True
                        FinishBtn.Visible = False
                    End If
            End Select
            RaiseEvent EnableControls(SelectedPanel())
        End If
    End Sub

    ''' <summary>
    ''' Uses 1-based positions to match SelectedIndex. It returns Nothing outside 1 to Count.
    ''' </summary>
    Private Function getBBDialogPanel(ByVal Index As Integer) As BBDialogPanel
        If Index >= 1 AndAlso Index <= DialogPanels.Count Then
            Return DirectCast(DialogPanels.Item(Index - 1), BBDialogPanel)
        End If
    End Function

    Public Enum PanelMoveDirection As Integer
        FirstPanel
        NextPanel
        PreviousPanel
        LastPanel
    End Enum
    ''' <summary>
    ''' Scans from a start position toward one end of the list and takes the first enabled page. For
    ''' example, with 4 pages, page 2 selected and page 3 disabled, NextPanel scans 3 to 4 and
    ''' selects page 4. At either end the range is empty, for example 5 To 4 Step 1, so nothing
    ''' changes. The result is never assigned.
    ''' </summary>
    Public Function SelectPanel(ByVal lDir As PanelMoveDirection) As Object

        Dim lO, lLoop, lStart, lStep As Integer
        Dim lSelected As Integer = SelectedIndex()
        Dim vPanel As BBDialogPanel
        Dim lActivated As Integer

        Select Case lDir
            Case PanelMoveDirection.FirstPanel
                lStart = 1
                lO = DialogPanels.Count
                lStep = 1
            Case PanelMoveDirection.NextPanel
                lStart = lSelected + 1
                lO = DialogPanels.Count
                lStep = 1
            Case PanelMoveDirection.PreviousPanel
                lStart = lSelected - 1
                lO = 1
                lStep = -1
            Case PanelMoveDirection.LastPanel
                lStart = DialogPanels.Count
                lO = 1
                lStep = -1
        End Select

        For lLoop = lStart To lO Step lStep
            vPanel = getBBDialogPanel(lLoop)
            If vPanel.Panel.Enabled Then
                lActivated = lLoop
                Exit For
            Else
                vPanel = Nothing
            End If
        Next

        ' The new page is shown before the old one is hidden. SelectedIndex takes the first
        ' visible page in list order, so the selection only settles once the old page is hidden.
        If lActivated > 0 AndAlso lActivated <> lSelected Then
            If Not getBBDialogPanel(lActivated) Is Nothing Then
                With getBBDialogPanel(lActivated)
                    .Panel.Visible = True
                    SetTabStops(.Panel)
                    If Len(.Title) > 0 Then
                        TitleLabel.Text = .Title
                    End If
                    If Len(.Description) > 0 Then
                        DescriptionLabel.Text = .Description
                    End If
                    If Not .Image Is Nothing Then
                        PictureBox.Image = .Image
                    End If
                    ' Copies the page's band flags onto the dialog, and OnLayout uses them to size
                    ' ParentPanel.
                    ShowTopPanel = .ShowTopPanel
                    ShowBottomPanel = .ShowBottomPanel
                End With
            End If

            If Not getBBDialogPanel(lSelected) Is Nothing Then
                getBBDialogPanel(lSelected).Panel.Visible = False
            End If
        End If

        If SelectedPanel Is Nothing = False Then
            RaiseEvent PanelSelected(SelectedPanel)
        End If

        SetEnabled()

    End Function
    ''' <summary>
    ''' Walks up from the panel to the form, turning TabStop on for each container so keyboard focus
    ''' can reach the newly shown page.
    ''' </summary>
    Private Sub SetTabStops(ByVal ctl As Control)
        While Not ctl Is Nothing AndAlso Not TypeOf (ctl) Is Form
            Try
                ctl.TabStop = True
                ctl = ctl.Parent
            Catch
                Exit Sub
            End Try
        End While
    End Sub
    ''' <summary>
    ''' Returns the 1-based position of the first visible page, or 0 when none is visible.
    ''' </summary>
    Private Function SelectedIndex() As Integer
        Dim lCount, lSelected As Integer
        For Each vPanel As BBDialogPanel In DialogPanels
            lCount += 1
            If vPanel.Panel.Visible Then
                lSelected = lCount
                Exit For
            End If
        Next
        Return lSelected
    End Function
    Public Function SelectedPanel() As Windows.Forms.Panel
        'return the visible panel, if any

        For Each vPanel As BBDialogPanel In DialogPanels
            If vPanel.Panel.Visible Then
                Return vPanel.Panel
            End If
        Next

    End Function

    Private Function firstPanel() As Panel
        For Each vPanel As BBDialogPanel In DialogPanels
            If vPanel.Panel.Enabled Then
                Return vPanel.Panel
            End If
        Next
    End Function
    ''' <summary>
    ''' Scans the list backward with 0-based indexes, unlike getBBDialogPanel.
    ''' </summary>
    Private Function lastPanel() As Panel
        For lLoop As Integer = DialogPanels.Count - 1 To 0 Step -1
            Dim vPanel As BBDialogPanel = DirectCast(DialogPanels.Item(lLoop), BBDialogPanel)
            If vPanel.Panel.Enabled Then
                Return vPanel.Panel
            End If
        Next
    End Function

    Public Event EnableControls As EnableControlsEventHandler
    Public Delegate Sub EnableControlsEventHandler(ByVal SelectedPanel As Panel)

    ''' <summary>
    ''' Subclasses override this to register their pages with AddPanel. The Load handler calls it
    ''' before sizing and showing pages.
    ''' </summary>
    Public Overridable Sub AddPanels()

    End Sub

    Public Shadows Event PanelSelected As PanelSelectedEventHandler
    Public Delegate Sub PanelSelectedEventHandler(ByVal sender As Object)

    ''' <summary>
    ''' Hiding every page first leaves SelectedIndex at 0, so FirstPanel selects from the start of
    ''' the list. Dock Fill then sizes each page to ParentPanel.
    ''' </summary>
    Private Sub InitPanels()
        For Each vPanel As BBDialogPanel In DialogPanels
            With vPanel.Panel
                .Visible = False
                .Location = Point.Empty
                .Dock = DockStyle.Fill
            End With
        Next

        SelectPanel(PanelMoveDirection.FirstPanel)

    End Sub
    ''' <summary>
    ''' Takes the widest width and the tallest height separately, then adds padding and band
    ''' heights. For example, pages of 300x200 and 250x260 give 300x260. A padding of 8 on each side
    ''' makes 316x276, and a 40-pixel bottom band makes 316x316.
    ''' </summary>
    Private Sub AutoSizeForm()

        Dim lSize As Size = New Size
        Dim lPanelSize As Size

        For Each vPanel As BBDialogPanel In DialogPanels
            lPanelSize = vPanel.Panel.Size
            If lPanelSize.Width > lSize.Width Then
                lSize.Width = lPanelSize.Width
            End If
            If lPanelSize.Height > lSize.Height Then
                lSize.Height = lPanelSize.Height
            End If
        Next

        lSize.Width += ParentPanel.DockPadding.Left + ParentPanel.DockPadding.Right
        lSize.Height += ParentPanel.DockPadding.Top + ParentPanel.DockPadding.Bottom

        If ShowBottomPanel Then
            lSize.Height += BottomPanel.Height
        End If
        If ShowTopPanel Then
            lSize.Height += TopPanel.Height
        End If

        ClientSize = lSize

    End Sub
    ''' <summary>
    ''' The panels are measured before InitPanels docks them, because docking makes every page take
    ''' ParentPanel's size.
    ''' </summary>
    Private Sub BBPanelbedDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ParentPanel.BringToFront()
        AddPanels()
        If mbAutoSize Then
            AutoSizeForm()
        End If
        InitPanels()
        SetEnabled()
    End Sub

    Private Sub BBPanelDialog_SetPanelVisible( _
               ByVal sender As Object, _
               ByRef e As BBDialog.BBPanelChangeEventArgs _
           ) Handles Me.SetPanelVisible


    End Sub

    ''' <summary>
    ''' Pins the top band to the top edge and the bottom band to the bottom edge across the full
    ''' width. ParentPanel fills the space between them. A band that is switched off gives its area
    ''' to ParentPanel.
    ''' </summary>
    Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)
        If Not TopPanel Is Nothing Then
            Dim vTopPanel As Panel = TopPanel
            vTopPanel.Bounds = New Rectangle(0, 0, ClientSize.Width, TopPanel.Height)
        End If
        If Not BottomPanel Is Nothing Then
            Dim vBottomPanel As Panel = BottomPanel
            vBottomPanel.Bounds = New Rectangle(0, ClientSize.Height - BottomPanel.Height, ClientSize.Width, BottomPanel.Height)
        End If
        Dim lPanelRect As Rectangle = Me.ClientRectangle
        If ShowTopPanel Then
            lPanelRect = Rectangle.FromLTRB(lPanelRect.X, TopPanel.Bounds.Bottom, lPanelRect.Right, lPanelRect.Bottom)
        End If
        If ShowBottomPanel Then
            lPanelRect = Rectangle.FromLTRB(lPanelRect.X, lPanelRect.Y, lPanelRect.Right, BottomPanel.Bounds.Y)
        End If
        ParentPanel.Bounds = lPanelRect
    End Sub


    ''' <summary>
    ''' The initial button style shows Back, Next and Cancel.
    ''' </summary>
    Private mDialogButtonStyle As BBDialogButtons = BBDialogButtons.BackNextCancel

End Class
End Namespace
