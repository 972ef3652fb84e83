' A base Windows Forms dialog that shows a row of command buttons in CommandPanel, picked by a
' button style, and turns their clicks into events that handlers can cancel. Each button click
' goes through CommandClick or MoveClick to an overridable On...Click method. That method raises
' the public event and, unless the handler cancels, sets DialogResult and closes the form.
' setupButtons runs on Load, whenever ButtonStyle changes and on every size change. It lines the
' buttons up leftward from the form's right edge and can raise MinimumSize so they all fit.
Option Strict On
Option Explicit On 

Namespace Dialogs
Public Class BBDialog
    Inherits System.Windows.Forms.Form

#Region "Enums"
    Public Enum BBDialogButtons
        OKCancel = 0
        OKCancelApply = 1
        OKOnly = 2
        BackNext = 3
        BackNextCancel = 4
        BackNextFinishCancel = 5
    End Enum
#End Region

#Region "Event Argument Classes"
    Public Class BBDialogClickEventArgs
        Inherits System.EventArgs
        ''' <summary>
        ''' Handlers set this to True to keep the dialog open after OK or Finish. For CancelClick it
        ''' starts as True, and its final value becomes the Cancelled state, but the form closes
        ''' either way.
        ''' </summary>
        Public Cancel As Boolean
    End Class

    Public Class BBPanelChangeEventArgs
        Inherits System.EventArgs
        Public Panel As System.Windows.Forms.Panel
    End Class
#End Region

#Region "Delegates"
    Public Delegate Sub CommandClickEventHandler(ByVal sender As Object, ByRef e As BBDialogClickEventArgs)
    Public Delegate Sub MoveClickEventHandler(ByVal sender As Object, ByRef e As BBDialogClickEventArgs)
    Public Delegate Sub PanelChangeEventHandler(ByVal sender As Object, ByRef e As BBPanelChangeEventArgs)
#End Region

#Region "Fields"
    ''' <summary>
    ''' Gap in pixels between neighbouring buttons, and between the rightmost button and the
    ''' client's right edge.
    ''' </summary>
    Private Const BUTTON_SPACER As Integer = 2
    Friend Const DIALOG_CATEGORY As String = "Dialog"
    Private mbShowPictureBox As Boolean = True
    Private mbShowTopPanel As Boolean = True
    Private mbShowBottomPanel As Boolean = True
    Private mbShowCustomButton As Boolean = False
    ''' <summary>
    ''' Set to True only by OnFinishClick or by the property setter; the class never resets it to
    ''' False.
    ''' </summary>
    Private mbFinished As Boolean = False
    Private mbAutoAdjustMinimum As Boolean = True
    Private msTitle As String
    Private msDescription As String
    Private miImage As Image
    Private mDialogButtonStyle As BBDialogButtons = BBDialogButtons.OKCancel
    ''' <summary>
    ''' This field and mlImageWidth record the last value set, but the getters read the live control
    ''' sizes instead.
    ''' </summary>
    Private mlTopPanelHeight As Integer
    Private mlImageWidth As Integer
#End Region

#Region "Events"
    Public Event SetPanelVisible As PanelChangeEventHandler
    Public Event OKClick As CommandClickEventHandler
    Public Event FinishClick As CommandClickEventHandler
    Public Event ApplyClick As CommandClickEventHandler
    Public Event CancelClick As CommandClickEventHandler
    Public Event CustomClick As CommandClickEventHandler
    Public Event BackClick As MoveClickEventHandler
    Public Event NextClick As MoveClickEventHandler
#End Region

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "Code"

#Region "Public Properties"
    Public Property Finished() As Boolean
        Get
            Return mbFinished
        End Get
        Set(ByVal Value As Boolean)
            mbFinished = Value
        End Set
    End Property

    ''' <summary>
    ''' Mapped onto DialogResult: True means Cancel and False means OK. Reading it gives True only
    ''' for Cancel, so None or any other result reads as False. On a modal form, assigning
    ''' DialogResult already ends the dialog.
    ''' </summary>
    Public Property Cancelled() As Boolean
        Get
            Return DialogResult.Equals(DialogResult.Cancel)
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                DialogResult = System.Windows.Forms.DialogResult.Cancel
            Else
                DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        End Set
    End Property

    <System.ComponentModel.Category(DIALOG_CATEGORY)> _
    <System.ComponentModel.Browsable(True)> _
    Public Property Title() As String
        Get
            Return TitleLabel.Text
        End Get
        Set(ByVal Value As String)
            TitleLabel.Text = Value
        End Set
    End Property
    <System.ComponentModel.Category(DIALOG_CATEGORY)> _
    <System.ComponentModel.Browsable(True)> _
    Public Property Description() As String
        Get
            Return DescriptionLabel.Text
        End Get
        Set(ByVal Value As String)
            DescriptionLabel.Text = Value
        End Set
    End Property
    <System.ComponentModel.Category(DIALOG_CATEGORY)> _
    <System.ComponentModel.Browsable(True)> _
    Public Property Image() As System.Drawing.Image
        Get
            Return PictureBox.Image
        End Get
        Set(ByVal Value As System.Drawing.Image)
            PictureBox.Image = Value
        End Set
    End Property
    <System.ComponentModel.Category(DIALOG_CATEGORY)> _
    <System.ComponentModel.Browsable(True)> _
    Public Property TopPanelHeight() As Integer
        Get
            Return TopPanel.Height
        End Get
        Set(ByVal Value As Integer)
            mlTopPanelHeight = Value
            TopPanel.Height = Value
        End Set
    End Property
    <System.ComponentModel.Category(DIALOG_CATEGORY)> _
    <System.ComponentModel.Browsable(True)> _
    Public Property ImageWidth() As Integer
        Get
            Return PictureBox.Width
        End Get
        Set(ByVal Value As Integer)
            mlImageWidth = Value
            PictureBox.Width = Value
        End Set
    End Property
    <System.ComponentModel.Category(DIALOG_CATEGORY)> _
    <System.ComponentModel.Browsable(True)> _
    Public Property ShowPictureBox() As Boolean
        Get
            Return mbShowPictureBox
        End Get
        Set(ByVal Value As Boolean)
            mbShowPictureBox = Value
            PictureBox.Visible = mbShowPictureBox
        End Set
    End Property
    <System.ComponentModel.Category(DIALOG_CATEGORY)> _
    <System.ComponentModel.Browsable(True)> _
    Public ReadOnly Property CustomButton() As System.Windows.Forms.Button
        Get
            Return CustomBtn
        End Get
    End Property
    <System.ComponentModel.Category(DIALOG_CATEGORY)> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.DefaultValue(BBDialogButtons.OKCancel)> _
    Public Property ButtonStyle() As BBDialogButtons
        Get
            Return mDialogButtonStyle
        End Get
        Set(ByVal Value As BBDialogButtons)
            mDialogButtonStyle = Value
            ' Passing True hides the old style's buttons and shows only the new style's set.
            setupButtons(True)
        End Set
    End Property
    <System.ComponentModel.Category(DIALOG_CATEGORY)> _
    <System.ComponentModel.Browsable(True)> _
    Public Property ShowTopPanel() As Boolean
        Get
            Return mbShowTopPanel
        End Get
        Set(ByVal Value As Boolean)
            mbShowTopPanel = Value
            TopPanel.Visible = mbShowTopPanel
        End Set
    End Property

    <System.ComponentModel.Category(DIALOG_CATEGORY)> _
    <System.ComponentModel.Browsable(True)> _
    Public Property ShowBottomPanel() As Boolean
        Get
            Return mbShowBottomPanel
        End Get
        Set(ByVal Value As Boolean)
            mbShowBottomPanel = Value
            BottomPanel.Visible = mbShowBottomPanel
        End Set
    End Property
    <System.ComponentModel.Category(DIALOG_CATEGORY)> _
    <System.ComponentModel.Browsable(True)> _
    Public Property AutoAdjustMinimum() As Boolean
        Get
            Return mbAutoAdjustMinimum
        End Get
        Set(ByVal Value As Boolean)
            mbAutoAdjustMinimum = Value
        End Set
    End Property
#End Region

#Region "Handlers"
    ''' <summary>
    ''' Raises OKClick, and if no handler set Cancel, records an OK result and closes. The close is
    ''' skipped while the form is being disposed or is already disposed.
    ''' </summary>
    Protected Overridable Sub OnOKClick()
        Dim eArgs As New BBDialogClickEventArgs
        RaiseEvent OKClick(Me, eArgs)
        If Not eArgs.Cancel Then
            Me.Cancelled = False
            If Not Me.Disposing AndAlso Not Me.IsDisposed Then Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Same as OK, but Finished is set before the result so it already reads True when the form
    ''' closes.
    ''' </summary>
    Protected Overridable Sub OnFinishClick()
        Dim eArgs As New BBDialogClickEventArgs
        RaiseEvent FinishClick(Me, eArgs)
        If Not eArgs.Cancel Then
            Me.Finished = True
            Me.Cancelled = False
            If Not Me.Disposing AndAlso Not Me.IsDisposed Then Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' The event args are discarded, so an Apply handler cannot stop the dialog from closing with
    ''' an OK result.
    ''' </summary>
    Protected Overridable Sub OnApplyClick()
        RaiseEvent ApplyClick(Me, New BBDialogClickEventArgs)
        Me.Cancelled = False
        If Not Me.Disposing AndAlso Not Me.IsDisposed Then Me.Close()
    End Sub
    ''' <summary>
    ''' Only raises the event; the custom button never closes the form or changes DialogResult.
    ''' </summary>
    Protected Overridable Sub OnCustomClick()
        RaiseEvent CustomClick(Me, New BBDialogClickEventArgs)
    End Sub

    ''' <summary>
    ''' Handlers may clear Cancel to turn the close into an OK result, but they cannot keep the form
    ''' open.
    ''' </summary>
    Protected Overridable Sub OnCancelClick()
        Dim eArgs As New BBDialogClickEventArgs
        eArgs.Cancel = True
        RaiseEvent CancelClick(Me, eArgs)
        Me.Cancelled = eArgs.Cancel

        If Not Me.Disposing AndAlso Not Me.IsDisposed Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Picks the handler by comparing sender with each button instance, so one shared handler
    ''' covers all five buttons.
    ''' </summary>
    Private Sub CommandClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CustomBtn.Click, CancelBtn.Click, OKBtn.Click, FinishBtn.Click, ApplyBtn.Click
        If sender Is OKBtn Then
            OnOKClick()
        ElseIf sender Is FinishBtn Then
            OnFinishClick()
        ElseIf sender Is CancelBtn Then
            OnCancelClick()
        ElseIf sender Is ApplyBtn Then
            OnApplyClick()
        ElseIf sender Is CustomBtn Then
            OnCustomClick()
        End If
    End Sub
    ''' <summary>
    ''' Cancel on these args is never read. Back and Next never close the form or change its result,
    ''' so any page switching is left to the handlers.
    ''' </summary>
    Private Sub MoveClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextBtn.Click, BackBtn.Click
        Dim eArgs As New BBDialogClickEventArgs
        If sender Is NextBtn Then
            RaiseEvent NextClick(Me, eArgs)
        ElseIf sender Is BackBtn Then
            RaiseEvent BackClick(Me, eArgs)
        End If
    End Sub

    Private Sub handleSizeChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged, MyBase.MinimumSizeChanged, MyBase.MaximumSizeChanged
        ' Static re-entrancy guard. setupButtons may change MinimumSize, which raises
        ' MinimumSizeChanged and may grow the form and raise SizeChanged. Those nested events
        ' would otherwise call setupButtons again while it is still running.
        Static bFiringResize As Boolean
        If Not bFiringResize Then
            bFiringResize = True
            setupButtons(False)
            bFiringResize = False
        End If
    End Sub

    Private Sub handlePanelVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopPanel.VisibleChanged, BottomPanel.VisibleChanged
        Dim eArgs As New BBPanelChangeEventArgs
        eArgs.Panel = DirectCast(sender, System.Windows.Forms.Panel)
        ' The panel itself is passed as sender, not the dialog.
        RaiseEvent SetPanelVisible(sender, eArgs)
    End Sub

    Private Sub setupButtons(ByVal bSetVisible As Boolean)
        Dim ctlButton As System.Windows.Forms.Button
        Dim ctlReference As System.Windows.Forms.Button = Nothing
        Dim collButtons As New Collection
        Dim ctlTempControl As System.Windows.Forms.Control
        ' On the True path, every Button in CommandPanel except CustomBtn is hidden so that only
        ' this style's buttons reappear. On the resize path (False), the buttons are only moved
        ' and their visibility is left alone.
        If bSetVisible Then
            For Each ctlTempControl In Me.CommandPanel.Controls
                If Not ctlTempControl Is CustomBtn Then
                    If TypeOf ctlTempControl Is System.Windows.Forms.Button Then
                        ctlTempControl.Visible = False
                    End If
                End If
            Next
        End If
        ' Buttons are added from right to left: the first one added is placed at the right edge.
        ' BackNextFinishCancel adds Cancel, Finish, Next, Back, so the screen shows Back Next
        ' Finish Cancel. OKCancelApply shows OK Cancel Apply.
        Select Case mDialogButtonStyle
            Case BBDialogButtons.BackNext, BBDialogButtons.BackNextCancel, BBDialogButtons.BackNextFinishCancel
                If mDialogButtonStyle = BBDialogButtons.BackNextCancel Or _
                    mDialogButtonStyle = BBDialogButtons.BackNextFinishCancel Then
                    collButtons.Add(CancelBtn)
                    If mDialogButtonStyle = BBDialogButtons.BackNextFinishCancel Then
                        collButtons.Add(FinishBtn)
                    End If
                End If
                collButtons.Add(NextBtn)
                collButtons.Add(BackBtn)
            Case BBDialogButtons.OKCancel, BBDialogButtons.OKCancelApply, BBDialogButtons.OKOnly

                If mDialogButtonStyle = BBDialogButtons.OKCancel Or _
                    mDialogButtonStyle = BBDialogButtons.OKCancelApply Then
                    If mDialogButtonStyle = BBDialogButtons.OKCancelApply Then
                        collButtons.Add(ApplyBtn)
                    End If
                    collButtons.Add(CancelBtn)
                End If
                collButtons.Add(OKBtn)
        End Select
        For Each ctlButton In collButtons
            ' Collection indexes start at 1, so this is the first button added, and it is anchored
            ' to the right edge. With a client width of 400 and buttons 75 wide, the first Left is
            ' 400-75-2=323 and the next is 323-75-2=246. CustomBtn is never placed here and keeps
            ' its designer position.
            If ctlButton Is collButtons(1) Then
                ctlButton.Left = ClientSize.Width - ctlButton.Width - BUTTON_SPACER
            Else
                ' ctlReference is always set here because the first pass takes the other branch.
                ctlButton.Left = ctlReference.Left - ctlButton.Width - BUTTON_SPACER
            End If
            If bSetVisible Then ctlButton.Visible = True
            ctlReference = ctlButton
        Next
        If mbAutoAdjustMinimum Then
            ' Replaces the minimum width with the button area, even if that makes it smaller, and
            ' keeps the existing minimum height.
            Me.MinimumSize = New System.Drawing.Size(getButtonArea(), Me.MinimumSize.Height)
        End If
    End Sub
    ''' <summary>
    ''' Adds up the width plus spacer of every visible Button in CommandPanel, CustomBtn included,
    ''' and adds a 10-pixel margin. For example, three visible buttons 75 wide give 3*(75+2)+10=241.
    ''' </summary>
    Private Function getButtonArea() As Integer
        Dim ctlTempControl As System.Windows.Forms.Control
        Dim lButtonWidth As Integer
        For Each ctlTempControl In Me.CommandPanel.Controls
            If TypeOf ctlTempControl Is System.Windows.Forms.Button Then
                If ctlTempControl.Visible Then
                    lButtonWidth += ctlTempControl.Width + BUTTON_SPACER
                End If
            End If
        Next
        Return lButtonWidth + 10
    End Function

    Private Sub BBDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' WinForms docks controls from the back of the z-order forward, so when these panels are
        ' docked, sending them back gives them first claim on their edges. setupButtons then
        ' applies the style once all controls exist.
        TopPanel.SendToBack()
        BottomPanel.SendToBack()
        setupButtons(True)
    End Sub

#End Region
#End Region

End Class
End Namespace
