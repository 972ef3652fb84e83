' Supplies the standard editing commands (Undo, Cut, Copy, Paste, Delete, Select All) and applies
' them to whichever control currently has focus. The target is found anew on each use through
' TargetControl. It starts from an explicit control or form if one was given, otherwise the active
' form, and follows nested containers down to the innermost active control. TextBoxBase controls
' are driven through their own methods, other controls through Win32 edit messages sent to their
' handle. Enabled states are recomputed on every Application.Idle pass until the provider
' detaches, which also happens when the target form closes or the target control's handle is
' destroyed.
Option Strict On
Option Explicit On 

Imports Eltelix.Core.BBCommands

Namespace BBComHandlers

    Public Class EditComMenu
        Inherits BBCommandProvider

        Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

        Private Const EM_CANUNDO As Integer = &HC6
        Private Const EM_UNDO As Integer = &HC7
        Private Const WM_CUT As Integer = &H300
        Private Const WM_COPY As Integer = &H301
        Private Const WM_PASTE As Integer = &H302
        Private Const WM_CLEAR As Integer = &H303
        Private Const WM_UNDO As Integer = &H304
        ''' <summary>
        ''' EM_GETSEL with both pointer arguments zero answers with the selection start in the low
        ''' word and the end in the high word, which selLength unpacks.
        ''' </summary>
        Private Const EM_GETSEL As Integer = &HB0
        Private Const ES_READONLY As Long = &H800

        Public Shared Function ContextMenuCategory() As String
            Return "EDITCOMMENU"
        End Function

        Public Shared Function ToolbarCategory() As String
            Return "EDITCOMTB"
        End Function

        Private Sub doUndo(ByVal sender As Object, ByVal args As EventArgs)
            Dim ctrl As Control = TargetControl()
            ' canUndo is False for anything IsReadonly rejects, including every control that is
            ' not a TextBoxBase.
            If Me.canUndo(ctrl) Then
                If TypeOf ctrl Is TextBoxBase Then
                    CType(ctrl, TextBoxBase).Undo()
                ElseIf canUndo(ctrl) Then
                    Dim hwnd As IntPtr = ctrl.Handle
                    If hwnd.Equals(IntPtr.Zero) Then Return
                    SendMessage(hwnd, WM_UNDO, 0, 0)
                End If
            End If
        End Sub

        'is delete enabled?
        Private Function canDelete(ByVal Cntrl As Control) As Boolean
            ' Deletion needs a writable TextBoxBase with a non-empty selection; WM_CLEAR then
            ' removes the selected text.
            If Me.IsReadonly(Cntrl) Then Return False
            Return Me.selLength(Cntrl) > 0
        End Function

        Private Sub doDelete(ByVal sender As Object, ByVal args As EventArgs)
            Dim ctrl As Control = Me.TargetControl()
            If Me.canDelete(ctrl) Then
                Dim hwnd As IntPtr = ctrl.Handle
                If hwnd.Equals(IntPtr.Zero) Then Return
                If SendMessage(hwnd, WM_CLEAR, 0, 0) <> 0 Then
                End If
            End If
        End Sub

        Private Function ValidControl(ByVal cntrl As Control) As Boolean
            ' A missing or disabled control is treated as no target at all.
            If cntrl Is Nothing OrElse Not cntrl.Enabled Then Return False
            Return True
        End Function

        'do select all
        Private Sub doSelect(ByVal sender As Object, ByVal args As EventArgs)
            Dim ctrl As Control = Me.TargetControl()
            If Not ValidControl(ctrl) Then Return
            ' Only TextBoxBase controls support select-all; for any other control the command does
            ' nothing.
            If TypeOf ctrl Is TextBoxBase Then
                CType(ctrl, TextBoxBase).SelectAll()
            End If
        End Sub

        Private Function IsReadonly(ByVal Cntrl As Control) As Boolean
            If Not ValidControl(Cntrl) Then Return True
            ' Anything that is not a TextBoxBase counts as read-only, as does a missing or
            ' disabled control, so the Undo, Cut, Paste and Delete checks all reject such
            ' controls.
            If Not TypeOf Cntrl Is TextBoxBase Then Return True
            Return DirectCast(Cntrl, TextBoxBase).ReadOnly
        End Function

        Private Function LoWord(ByVal dw As Integer) As Short
            ' Sign-extends the low 16 bits: when bit 15 is set the upper bits are filled with
            ' ones, so the cast to Short keeps the negative value instead of overflowing; e.g.
            ' &H0000FFFF becomes -1.
            If ((dw And &H8000&) <> 0&) Then
                LoWord = CType(dw Or &HFFFF0000, Short)
            Else
                LoWord = CType(dw And &HFFFF&, Short)
            End If
        End Function

        Private Function HiWord(ByVal dw As Integer) As Short
            ' Masks the high 16 bits and divides by 65536, so &H00080003 gives 8.
            HiWord = CType((dw And &HFFFF0000) \ &H10000, Short)
        End Function

        'the length of the selected text
        Private Function selLength(ByVal Cntrl As Control) As Integer

            If Cntrl Is Nothing Then Return 0

            If TypeOf Cntrl Is TextBoxBase Then
                Return DirectCast(Cntrl, TextBoxBase).SelectionLength
            End If

            Dim hwnd As IntPtr = Cntrl.Handle
            If hwnd.Equals(IntPtr.Zero) Then Return 0

            Dim lr As Integer

            lr = SendMessage(hwnd, EM_GETSEL, 0, 0)

            If (lr = -1) Then
                'notification had failed, we assume all text is selected.
                selLength = 65535
            Else
                'result is the start and end offsets
                If (lr = 0) Then
                    selLength = 0
                Else
                    ' Start and end come from the low and high words: for lr = &H00080003 the
                    ' start is 3, the end is 8 and the length is |3 - 8| = 5.
                    selLength = Math.Abs(CType(LoWord(lr) - HiWord(lr), Short))
                End If
            End If

        End Function

        Private Function canPaste(ByVal Cntrl As Control) As Boolean
            'If Not clipboard contains text data, return false
            If Me.IsReadonly(Cntrl) Then Return False
            ' This reads the clipboard on every idle pass through HandleIdle. Mono answers Nothing for an empty clipboard.
            Return If(Clipboard.GetDataObject()?.GetDataPresent(DataFormats.Text), False)
        End Function

        'has sel?
        Private Function hasSel(ByVal Cntrl As Control) As Boolean
            Return Me.selLength(Cntrl) > 0
        End Function

        Private Sub doCut(ByVal sender As Object, ByVal args As EventArgs)
            Dim ctrl As Control = TargetControl()
            ' Nothing, read-only or empty-selection targets end here, so the TextBoxBase branch
            ' below only runs on a writable box with selected text.
            If Not Me.hasSel(ctrl) OrElse Me.IsReadonly(ctrl) Then Return
            If TypeOf ctrl Is TextBoxBase Then
                CType(ctrl, TextBoxBase).Cut()
            Else
                Dim hwnd As IntPtr = ctrl.Handle
                If hwnd.Equals(IntPtr.Zero) Then Return
                If SendMessage(hwnd, WM_CUT, 0, 0) <> 0 Then
                End If
            End If
        End Sub

        Private Sub doCopy(ByVal sender As Object, ByVal args As EventArgs)
            Dim ctrl As Control = TargetControl()
            ' A TextBoxBase is copied even with no selection; other controls need a selection, and
            ' a Nothing target fails both tests.
            If Me.hasSel(ctrl) OrElse TypeOf ctrl Is TextBoxBase Then
                If TypeOf ctrl Is TextBoxBase Then
                    CType(ctrl, TextBoxBase).Copy()
                Else
                    Dim hwnd As IntPtr = ctrl.Handle
                    If hwnd.Equals(IntPtr.Zero) Then Return
                    If SendMessage(hwnd, WM_COPY, 0, 0) <> 0 Then
                    End If
                End If
            End If

        End Sub
        Private Sub doPaste(ByVal sender As Object, ByVal args As EventArgs)

            Dim ctrl As Control = TargetControl()
            If Me.canPaste(ctrl) Then
                If TypeOf ctrl Is TextBoxBase Then
                    CType(ctrl, TextBoxBase).Paste()
                Else
                    Dim hwnd As IntPtr = ctrl.Handle
                    If hwnd.Equals(IntPtr.Zero) Then Return
                    If SendMessage(hwnd, WM_PASTE, 0, 0) <> 0 Then
                    End If
                End If
            End If
        End Sub
        Private Function canUndo(ByVal Cntrl As Control) As Boolean

            If Cntrl Is Nothing Then Return False
            If Me.IsReadonly(Cntrl) Then Return False


            If TypeOf Cntrl Is TextBoxBase Then
                Return DirectCast(Cntrl, TextBoxBase).CanUndo
            End If

            Dim hwnd As IntPtr = Cntrl.Handle
            If hwnd.Equals(IntPtr.Zero) Then Return False
            If SendMessage(hwnd, EM_CANUNDO, 0, 0) <> 0 Then
                Return True
            Else
                Return False
            End If

        End Function
        Private Function GetActiveControl(ByVal frm As Form) As Control
            If Not frm Is Nothing AndAlso Not frm.Disposing AndAlso Not frm.IsDisposed Then
                ' Forms that are closing or already disposed yield Nothing; otherwise the search
                ' continues from the form's active control.
                Return GetActiveControl(DirectCast(frm, ContainerControl).ActiveControl)
            End If
            Return Nothing
        End Function

        Private Function GetActiveControl(ByVal cntrl As Control) As Control
            ' Descends through nested containers until it reaches a control that is not a
            ' ContainerControl, or one with no active child. A form whose active control is a
            ' UserControl holding a focused TextBox resolves to that TextBox, and a Nothing
            ' argument comes back as Nothing.
            If TypeOf cntrl Is ContainerControl Then
                If DirectCast(cntrl, ContainerControl).ActiveControl Is Nothing Then
                    Return cntrl
                Else
                    Return GetActiveControl(DirectCast(cntrl, ContainerControl).ActiveControl)
                End If
            End If
            Return cntrl
        End Function


        Public Property TargetControl() As Control
            Get
                Dim targ As Control
                ' An explicit control takes precedence over any form; the form path uses
                ' TargetForm, which falls back to the active form.
                If Not mTarget Is Nothing Then
                    targ = GetActiveControl(mTarget)

                ElseIf Not Me.TargetForm Is Nothing Then
                    targ = GetActiveControl(Me.TargetForm)
                End If
                If Not targ Is Nothing Then
                    ' Controls that are disposing or disposed are reported as Nothing, so no
                    ' command or idle check touches them.
                    If targ.Disposing OrElse targ.IsDisposed Then targ = Nothing
                End If
                Return targ
            End Get
            Set(ByVal Value As Control)
                ' Because mTarget is WithEvents, assigning it also moves the HandleDestroyed
                ' subscription to the new control.
                mTarget = Value
            End Set
        End Property

        Private WithEvents mTarget As Control
        Private WithEvents mTargetForm As Form

        Public Property TargetForm() As Form
            Get
                If Not mTargetForm Is Nothing Then Return mTargetForm
                ' Without an explicit form the application's active form is used, which is Nothing
                ' while no form of the application is active.
                Return Form.ActiveForm
            End Get
            Set(ByVal Value As Form)
                mTargetForm = Value
            End Set
        End Property

        Private Sub HandleIdle(ByVal sender As Object, ByVal args As EventArgs)
            Dim Control As Control = Me.TargetControl()
            With Me
                ' Returns early when the UNDO command is not registered, so the Item lookups below
                ' only run while the commands exist.
                If Not .IDExists("UNDO") Then Return
                Dim hasSelection As Boolean = hasSel(Control)
                Dim ro As Boolean = Me.IsReadonly(Control)
                ' Each command's Enabled flag is recomputed on every idle pass from the current
                ' target; Copy only needs a selection, while Cut also needs a writable control.
                .Item("UNDO").Enabled = canUndo(Control)
                .Item("CUT").Enabled = Not ro AndAlso hasSelection
                .Item("COPY").Enabled = hasSelection
                .Item("PASTE").Enabled = canPaste(Control)
                .Item("EDITDELETE").Enabled = Me.canDelete(Control)
                ' Select All also requires the target to be the form's active control, so an
                ' explicit target that has lost focus disables it.
                .Item("EDITSELALL").Enabled = ValidControl(Control) AndAlso TypeOf Control Is TextBoxBase AndAlso Me.IsActiveControl(Control)
            End With
        End Sub

        Public Sub New(ByVal TargetControl As Control)
            ' The parameterless constructor runs first, registering the commands and the idle
            ' handler before the target is stored.
            Me.New()
            mTarget = TargetControl
        End Sub

        Public Sub New(ByVal TargetForm As Form)
            Me.New()
            mTargetForm = TargetForm
        End Sub

        Public Sub New()
            MyBase.new("")
            With Me
                ' Undo, Cut, Copy and Paste are created in a category registered under both the
                ' context-menu and toolbar names, each with its usual Ctrl shortcut. Delete and
                ' Select All go to the context-menu category only and have no shortcut.
                Dim mcatId As BBCommandCategory = .Category(ContextMenuCategory(), ToolbarCategory())
                mcatId.CreateCommand("UNDO", "&Undo", "UNDOOPT", False, True, False, "", False, Shortcut.CtrlZ, AddressOf doUndo)
                mcatId.CreateCommand("CUT", "Cu&t", "CLIPOPT", False, True, False, "", False, Shortcut.CtrlX, AddressOf doCut)
                mcatId.CreateCommand("COPY", "&Copy", "CLIPOPT", False, True, False, "", False, Shortcut.CtrlC, AddressOf doCopy)
                mcatId.CreateCommand("PASTE", "&Paste", "CLIPOPT", False, True, False, "", False, Shortcut.CtrlV, AddressOf doPaste)

                mcatId = .Category(ContextMenuCategory())
                mcatId.CreateCommand("EDITDELETE", "&Delete", "DELOPT", False, True, False, "DELETE", False, Shortcut.None, AddressOf doDelete)
                mcatId.CreateCommand("EDITSELALL", "Select &All", "SELOPT", False, True, False, "", False, Shortcut.None, AddressOf doSelect)
                ' Application.Idle is a static event, so this subscription keeps the provider
                ' alive until OnDetach removes it.
                AddHandler Application.Idle, AddressOf HandleIdle
            End With
        End Sub

        Private Function IsActiveControl(ByVal Cntrl As Control) As Boolean
            If Cntrl Is Nothing OrElse Me.TargetForm Is Nothing Then Return False

            ' When the control is not the form's active control, the function ends without a
            ' Return and yields False, the Boolean default.
            If Cntrl Is Me.GetActiveControl(Me.TargetForm) Then Return True

        End Function

        Private Sub EditComMenu_OnDetach(ByVal sender As Object, ByVal args As EventArgs) Handles MyBase.OnDetach
            Try
                ' Removal runs inside Try so that a failure there still lets the targets be
                ' cleared. Clearing the WithEvents fields also drops their Closed and
                ' HandleDestroyed subscriptions.
                RemoveHandler Application.Idle, AddressOf HandleIdle
            Catch
            End Try
            mTarget = Nothing
            mTargetForm = Nothing
        End Sub

        Private Sub mTargetForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mTargetForm.Closed
            ' Runs the same cleanup as OnDetach before calling Detach, so the idle handler and the
            ' targets are released as soon as the form closes.
            Me.EditComMenu_OnDetach(Me, EventArgs.Empty)
            Me.Detach()
        End Sub

        Private Sub mTarget_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mTarget.HandleDestroyed
            Me.EditComMenu_OnDetach(Me, EventArgs.Empty)
            Me.Detach()
        End Sub
    End Class
End Namespace
