' Runs a step-by-step page sequence over the controls that share this control's parent. Reset or
' ResetWithFocus collects those siblings, plus the tab pages of any bbTabControl sibling, into a
' list ordered by TabIndex, and Back and Next move an active pointer through that list, skipping
' hidden entries. Each button click disables every button, raises a Before event whose Cancel flag
' can stop the step, raises the matching After event if not cancelled, then displayControl shows
' the active entry and re-enables the buttons. Tab changes made directly on a bbTabControl are
' routed into the same MoveNext events.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Controls
    Public Class BBWizardButtons

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

        End Sub

        Private mbWizardMode As Boolean = True

        'Class having arguments from events
        Public Class BBWizardButtonsEventArgs
            Inherits EventArgs

            ''' <summary>
            ''' Set by a Before handler to stop the matching After event and, for Back and Next, the
            ''' move itself.
            ''' </summary>
            Private m_bCancel As Boolean
            ''' <summary>
            ''' True for OK, Finish, and for Next pressed on the last visible entry, so handlers can
            ''' treat all three as completion.
            ''' </summary>
            Private m_bFinishClicked As Boolean
            ''' <summary>
            ''' The entry that was active when the event started; for AfterMoveBack and
            ''' AfterMoveNext it is updated to the newly active entry.
            ''' </summary>
            Private m_oControl As Control

            Public Property Cancel() As Boolean
                Get
                    Return m_bCancel
                End Get
                Set(ByVal Cancel As Boolean)
                    m_bCancel = Cancel
                End Set
            End Property

            Public Property FinishClicked() As Boolean
                Get
                    Return m_bFinishClicked
                End Get
                Set(ByVal Value As Boolean)
                    m_bFinishClicked = Value
                End Set
            End Property

            Public Property ActiveControl() As Control
                Get
                    Return m_oControl
                End Get
                Set(ByVal ctrl As Control)
                    m_oControl = ctrl
                End Set
            End Property
        End Class

        Public Delegate Sub BBWizardButtonsDelegate(ByVal sender As Object, ByVal e As BBWizardButtonsEventArgs)

        Public Event AfterHelp As BBWizardButtonsDelegate
        Public Event BeforeHelp As BBWizardButtonsDelegate

        Public Event AfterOK As BBWizardButtonsDelegate
        Public Event AfterCancel As BBWizardButtonsDelegate
        Public Event AfterMoveBack As BBWizardButtonsDelegate
        Public Event AfterMoveNext As BBWizardButtonsDelegate

        Public Event BeforeOK As BBWizardButtonsDelegate
        Public Event BeforeCancel As BBWizardButtonsDelegate
        Public Event BeforeMoveBack As BBWizardButtonsDelegate
        Public Event BeforeMoveNext As BBWizardButtonsDelegate

        Public Event AfterFinish As BBWizardButtonsDelegate
        Public Event BeforeFinish As BBWizardButtonsDelegate

        ''' <summary>
        ''' The flag is read only by BeforeTabClick and AfterTabClick, so button clicks still raise
        ''' their events while suspended.
        ''' </summary>
        Public Sub SuspendEvents()
            mbSuspendEvents = True
        End Sub

        Public Sub ResumeEvents()
            mbSuspendEvents = False
        End Sub

        ''' <summary>
        ''' Hidden entries are keyed by TabIndex, so any listed entry with the same TabIndex is
        ''' treated as hidden; hiding twice is ignored, and button states change only at the next
        ''' displayControl.
        ''' </summary>
        Public Sub HideControl(ByVal Control As Control)
            If moHiddenControls.ContainsKey(Control.TabIndex) Then
                Return
            End If
            moHiddenControls.Add(Control.TabIndex, Control)
            Control.Visible = False
        End Sub

        ''' <summary>
        ''' Does nothing for a control that was never hidden; a non-tab entry shown here is hidden
        ''' again by displayControl unless it is the active one.
        ''' </summary>
        Public Sub ShowControl(ByVal Control As Control)
            If Not moHiddenControls.ContainsKey(Control.TabIndex) Then
                Return
            End If
            moHiddenControls.Remove(Control.TabIndex)
            Control.Visible = True
        End Sub

        <DefaultValue(True), Browsable(True)> _
        Public Property WizardMode() As Boolean
            Get
                Return mbWizardMode
            End Get
            Set(ByVal Value As Boolean)
                mbWizardMode = Value
                ' Wizard layout shows Back, Next, Finish and Cancel, with Help anchored top-right.
                If mbWizardMode Then
                    FinishButton.Visible = True
                    NextButton.Visible = True
                    BackButton.Visible = True
                    CancelButton.Visible = True
                    OKButton.Visible = False
                    HelpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
                Else
                    ' Dialog layout keeps only OK and Cancel, puts OK where Finish was, and
                    ' anchors Help top-left.
                    FinishButton.Visible = False
                    NextButton.Visible = False
                    BackButton.Visible = False
                    CancelButton.Visible = True
                    OKButton.Visible = True
                    OKButton.Left = FinishButton.Left
                    HelpButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
                End If
            End Set
        End Property

        Private mbShowHelp As Boolean
        <DefaultValue(False), Browsable(True)> _
        Public Property ShowHelp() As Boolean
            Get
                Return mbShowHelp
            End Get
            Set(ByVal fShowHelp As Boolean)
                mbShowHelp = fShowHelp
                If mbShowHelp = True Then
                    HelpButton.Visible = True
                    ' Gives Help the same margin from the left edge that Cancel has from the
                    ' right, e.g. width 400 and Cancel.Right 390 put Help at Left 10.
                    HelpButton.Left = (Me.Width - CancelButton.Right)
                Else
                    HelpButton.Visible = False
                End If
            End Set
        End Property

        ''' <summary>
        ''' Follows the same pattern as the other click handlers, but the active entry never
        ''' changes.
        ''' </summary>
        Private Sub HelpClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpButton.Click
            Dim eArgs As New BBWizardButtonsEventArgs
            eArgs.ActiveControl = moActiveControl

            freezeButtons()

            RaiseEvent BeforeHelp(Me, eArgs)

            If Not eArgs.Cancel Then
                RaiseEvent AfterHelp(Me, eArgs)
            End If

            displayControl()
        End Sub

        Private Sub OKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKButton.Click
            Dim eArgs As New BBWizardButtonsEventArgs
            eArgs.ActiveControl = moActiveControl

            freezeButtons()

            ' Flagged as a completion so OK and Finish handlers can share logic.
            eArgs.FinishClicked = True

            RaiseEvent BeforeOK(Me, eArgs)

            If Not eArgs.Cancel Then
                RaiseEvent AfterOK(Me, eArgs)
            End If

            displayControl()
        End Sub

        Private Sub CancelClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
            Dim eArgs As New BBWizardButtonsEventArgs
            eArgs.ActiveControl = moActiveControl

            freezeButtons()

            RaiseEvent BeforeCancel(Me, eArgs)

            If Not eArgs.Cancel Then
                RaiseEvent AfterCancel(Me, eArgs)
            End If

            displayControl()
        End Sub

        ''' <summary>
        ''' The move happens only when BeforeMoveBack is not cancelled, and the args are refreshed
        ''' so AfterMoveBack sees the new entry.
        ''' </summary>
        Private Sub BackClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackButton.Click
            Dim eArgs As New BBWizardButtonsEventArgs
            eArgs.ActiveControl = moActiveControl

            freezeButtons()

            RaiseEvent BeforeMoveBack(Me, eArgs)

            If Not eArgs.Cancel Then
                Me.moveBack()
                eArgs.ActiveControl = moActiveControl

                RaiseEvent AfterMoveBack(Me, eArgs)
            End If

            displayControl()
        End Sub

        Private Sub NextClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextButton.Click
            Dim eArgs As New BBWizardButtonsEventArgs
            eArgs.ActiveControl = moActiveControl

            freezeButtons()


            ' Next on the last visible entry raises the Finish events instead of moving.
            If moActiveControl Is lastControl() Then
                eArgs.FinishClicked = True

                RaiseEvent BeforeFinish(Me, eArgs)

                If Not eArgs.Cancel Then
                    RaiseEvent AfterFinish(Me, eArgs)
                End If

            Else
                eArgs.FinishClicked = False

                RaiseEvent BeforeMoveNext(Me, eArgs)

                If Not eArgs.Cancel Then
                    ' moveNext must run before ActiveControl is refreshed, so AfterMoveNext
                    ' reports the destination rather than the origin.
                    Me.moveNext()
                    eArgs.ActiveControl = moActiveControl

                    RaiseEvent AfterMoveNext(Me, eArgs)
                End If
            End If

            displayControl()
        End Sub

        Private Sub FinishClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FinishButton.Click

            Dim eArgs As New BBWizardButtonsEventArgs
            eArgs.ActiveControl = moActiveControl

            freezeButtons()

            eArgs.FinishClicked = True

            RaiseEvent BeforeFinish(Me, eArgs)

            If Not eArgs.Cancel Then
                RaiseEvent AfterFinish(Me, eArgs)
            End If

            displayControl()
        End Sub

        ''' <summary>
        ''' Any tab change requested on the tab control, whichever direction, is reported as
        ''' BeforeMoveNext. If it is not cancelled, the buttons stay frozen until AfterTabClick
        ''' calls displayControl.
        ''' </summary>
        Private Overloads Sub BeforeTabClick(ByVal sender As Object, ByVal e As bbTabControl.BBTabControlEventArgs)
            If mbSuspendEvents Then
                Return
            End If

            Dim eArgs As New BBWizardButtonsEventArgs
            eArgs.ActiveControl = moActiveControl

            freezeButtons()

            RaiseEvent BeforeMoveNext(Me, eArgs)

            ' Copying Cancel back to the tab control's args lets a wizard handler veto the tab
            ' switch.
            e.Cancel = eArgs.Cancel

            If e.Cancel Then
                displayControl()
            End If
        End Sub

        Private Overloads Sub AfterTabClick(ByVal sender As Object, ByVal e As System.EventArgs)

            If mbSuspendEvents Then
                Return
            End If

            Dim eArgs As New BBWizardButtonsEventArgs

            ' The new active entry is read from the tab control's SelectedTab, reached through the
            ' parent of the current active entry.
            moActiveControl = CType(moActiveControl.Parent, bbTabControl).SelectedTab

            eArgs.ActiveControl = moActiveControl

            RaiseEvent AfterMoveNext(Me, eArgs)

            displayControl()
        End Sub

        Private mbSuspendEvents As Boolean

        ''' <summary>
        ''' Entries are keyed by TabIndex, so navigation order is ascending TabIndex, and
        ''' SortedList.Add throws on a duplicate key.
        ''' </summary>
        Private moControls As New SortedList
        ''' <summary>
        ''' Not cleared by Reset, so hidden keys carry over when the list is rebuilt.
        ''' </summary>
        Private moHiddenControls As New SortedList

        Private moActiveControl As Control

        ''' <summary>
        ''' Scans in TabIndex order and takes the first non-hidden entry after the current one. For
        ''' keys 0, 1, 2 with 1 hidden and 0 active, the result is 2. If nothing follows, the
        ''' pointer stays put; if no entry was active, the last visible one is used.
        ''' </summary>
        Private Sub moveNext()
            Dim bFound As Boolean

            For Each oControl As Control In moControls.Values
                If bFound AndAlso Not moHiddenControls.ContainsKey(oControl.TabIndex) Then
                    moActiveControl = oControl
                    Exit For
                ElseIf moActiveControl Is oControl Then
                    bFound = True
                End If
            Next
            If moActiveControl Is Nothing Then
                moActiveControl = lastControl()
            End If
        End Sub

        ''' <summary>
        ''' Remembers the last non-hidden entry seen before reaching the current one. For keys 0, 1,
        ''' 2 with 1 hidden and 2 active, the result is 0. On the first entry oLastControl is still
        ''' Nothing, so the fallback below picks firstControl.
        ''' </summary>
        Private Sub moveBack()
            Dim oLastControl As Control
            Dim bFound As Boolean

            For Each oControl As Control In moControls.Values
                If moActiveControl Is oControl Then
                    bFound = True
                End If

                ' The found check comes before oLastControl is updated, so the current entry never
                ' becomes its own predecessor.
                If bFound Then
                    moActiveControl = oLastControl
                    Exit For
                End If
                If Not moHiddenControls.ContainsKey(oControl.TabIndex) Then oLastControl = oControl
            Next
            If moActiveControl Is Nothing Then
                moActiveControl = firstControl()
            End If
        End Sub


        ''' <summary>
        ''' Rebuilds the list from the parent's current children. Without a parent it returns,
        ''' leaving the list empty and no entry active.
        ''' </summary>
        Public Sub Reset()

            moActiveControl = Nothing

            moControls.Clear()

            If Me.Parent Is Nothing Then
                Return
            End If

            For Each oControl As Control In Me.Parent.Controls
                If Not oControl Is Me Then
                    If TypeOf oControl Is bbTabControl Then
                        For Each oTabPage As TabPage In CType(oControl, bbTabControl).TabPages
                            moControls.Add(oTabPage.TabIndex, oTabPage)
                        Next
                        ' Removing before adding keeps repeated resets from subscribing the
                        ' handlers more than once.
                        RemoveHandler CType(oControl, bbTabControl).BeforeSelectedIndexChanged, AddressOf BeforeTabClick
                        RemoveHandler CType(oControl, bbTabControl).SelectedIndexChanged, AddressOf AfterTabClick
                        AddHandler CType(oControl, bbTabControl).BeforeSelectedIndexChanged, AddressOf BeforeTabClick
                        AddHandler CType(oControl, bbTabControl).SelectedIndexChanged, AddressOf AfterTabClick
                    Else
                        ' Toolbars are excluded, so they stay visible and are never navigation
                        ' steps.
                        If Not (TypeOf oControl Is BBToolbar) Then
                            moControls.Add(oControl.TabIndex, oControl)
                        End If
                    End If
                End If
            Next

            ' The first visible entry becomes active and is announced through AfterMoveNext, as if
            ' the wizard had just moved onto it.
            moActiveControl = firstControl()

            Dim eArgs As New BBWizardButtonsEventArgs
            eArgs.ActiveControl = moActiveControl

            RaiseEvent AfterMoveNext(Me, eArgs)
            displayControl()
        End Sub

        ''' <summary>
        ''' Rebuilds the list like Reset, but makes the given tab page active without raising
        ''' AfterMoveNext and without checking that the page is listed or hidden.
        ''' </summary>
        Public Sub ResetWithFocus(ByVal oTabToFocus As TabPage)
            moActiveControl = Nothing

            moControls.Clear()

            If Me.Parent Is Nothing Then
                Return
            End If

            For Each oControl As Control In Me.Parent.Controls
                If Not oControl Is Me Then
                    If TypeOf oControl Is bbTabControl Then
                        For Each oTabPage As TabPage In CType(oControl, bbTabControl).TabPages
                            moControls.Add(oTabPage.TabIndex, oTabPage)
                        Next
                        RemoveHandler CType(oControl, bbTabControl).BeforeSelectedIndexChanged, AddressOf BeforeTabClick
                        RemoveHandler CType(oControl, bbTabControl).SelectedIndexChanged, AddressOf AfterTabClick
                        AddHandler CType(oControl, bbTabControl).BeforeSelectedIndexChanged, AddressOf BeforeTabClick
                        AddHandler CType(oControl, bbTabControl).SelectedIndexChanged, AddressOf AfterTabClick
                    Else
                        If Not (TypeOf oControl Is BBToolbar) Then
                            moControls.Add(oControl.TabIndex, oControl)
                        End If
                    End If
                End If
            Next

            moActiveControl = oTabToFocus

            Dim eArgs As New BBWizardButtonsEventArgs
            eArgs.ActiveControl = moActiveControl

            displayControl()
        End Sub

        ''' <summary>
        ''' Applies the active pointer to the screen and re-enables the buttons that freezeButtons
        ''' disabled.
        ''' </summary>
        Private Sub displayControl()
            ' Set Back and Next state
            Dim oControl As Control

            For Each oControl In moControls.Values
                If TypeOf oControl Is TabPage Then
                    If oControl Is moActiveControl Then
                        ' The suspend flag is raised while the tab is selected so the change does
                        ' not loop back through BeforeTabClick and AfterTabClick, then restored to
                        ' its earlier value rather than cleared.
                        Dim bSuspended As Boolean = mbSuspendEvents
                        mbSuspendEvents = True
                        CType(oControl.Parent, TabControl).SelectedTab = CType(oControl, TabPage)
                        mbSuspendEvents = bSuspended
                    End If
                Else
                    ' Non-tab entries act as pages: only the active one stays visible.
                    oControl.Visible = moActiveControl Is oControl
                End If
            Next

            ' Next and Back are disabled at the ends of the visible sequence; OK, Finish, Cancel
            ' and Help are always re-enabled.
            NextButton.Enabled = Not (moActiveControl Is lastControl())
            BackButton.Enabled = Not (moActiveControl Is firstControl())

            OKButton.Enabled = True
            FinishButton.Enabled = True
            CancelButton.Enabled = True
            HelpButton.Enabled = True
        End Sub

        ''' <summary>
        ''' Disables every button while handlers run, so a second click cannot start another step
        ''' before displayControl re-enables them.
        ''' </summary>
        Private Sub freezeButtons()
            NextButton.Enabled = False
            OKButton.Enabled = False
            FinishButton.Enabled = False
            BackButton.Enabled = False
            CancelButton.Enabled = False
            HelpButton.Enabled = False
        End Sub

        ''' <summary>
        ''' Returns the non-hidden entry with the lowest TabIndex, or Nothing when the list is empty
        ''' or every entry is hidden.
        ''' </summary>
        Private Function firstControl() As Control
            For Each oControl As Control In moControls.Values
                If Not moHiddenControls.ContainsKey(oControl.TabIndex) Then
                    Return oControl
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the non-hidden entry with the highest TabIndex, or Nothing when the list is
        ''' empty or every entry is hidden.
        ''' </summary>
        Private Function lastControl() As Control
            Dim oLastControl As Control
            For Each oControl As Control In moControls.Values
                If Not moHiddenControls.ContainsKey(oControl.TabIndex) Then
                    oLastControl = oControl
                End If
            Next
            Return oLastControl
        End Function

        ''' <summary>
        ''' Reapplies the Help position from ShowHelp on each layout pass, so the mirrored margin
        ''' holds after a resize.
        ''' </summary>
        Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)
            MyBase.OnLayout(levent)
            If mbShowHelp Then
                HelpButton.Left = (Me.Width - CancelButton.Right)
            End If
        End Sub
    End Class
End Namespace
