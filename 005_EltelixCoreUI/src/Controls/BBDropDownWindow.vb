Imports Eltelix.CoreUI.Controls ' prevent the long name problem

Namespace Controls

    ''' <summary>
    ''' Eltelix.CoreUI.Controls.BBDropDownWindow is used by the BBMenuButton when it is in BBMB_Dropdown mode.
    ''' </summary>
    ''' <remarks>
    ''' This was necessary because there appear to be bugs in VB.NET when using ContextMenus when
    ''' a form that is activated and does not have a mainmenu.  It has something to do with the exception
    ''' handling blocks in the IDE that prevents us from working around the problem with HOT patches.
    ''' </remarks>
    Public Class BBDropDownWindow
        Inherits Form

#Region " Windows API "
        Private Declare Function GetDesktopWindow Lib "user32" Alias "GetDesktopWindow" () As System.IntPtr
        Private Declare Function SetParent Lib "user32" Alias "SetParent" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
        Private Declare Function SetCapture Lib "user32" Alias "SetCapture" (ByVal hwnd As IntPtr) As IntPtr
        Private Declare Function SetFocus Lib "user32" Alias "SetFocus" (ByVal hwnd As IntPtr) As IntPtr
        Private Declare Function ReleaseCapture Lib "user32" Alias "ReleaseCapture" () As Boolean
#End Region

        Event CloseUp(ByVal sender As Object, ByVal args As EventArgs)
#Region " Prevent anything from working "

        ''' <remarks>If we have any kind of new() based, then MdiParent.set blows this up</remarks>
        Public Sub New()
            FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
            BackColor = SystemColors.Window
            CreateControl()
        End Sub

        Private Function GetActiveControl(ByVal frm As Form) As Control
            If Not frm Is Nothing AndAlso Not frm.Disposing AndAlso Not frm.IsDisposed Then
                Return GetActiveControl(frm.ActiveControl)
            End If
            Return Nothing
        End Function

        Private Function GetActiveControl(ByVal cntrl As Control) As Control
            If TypeOf cntrl Is ContainerControl AndAlso Not CType(cntrl, ContainerControl).ActiveControl Is Nothing Then
                Return GetActiveControl(CType(cntrl, ContainerControl).ActiveControl)
            End If
            Return cntrl
        End Function

        Private Sub HandleIdle(ByVal sender As Object, ByVal args As EventArgs)
        End Sub

        Private OldParent As Control
        Private OldIndex As Integer
        Private OldBounds As Rectangle
        Private OldVisible As Boolean
        Public Sub ShowDropdown(ByVal HostedControl As Control, ByVal OwnerScreenRectangle As Rectangle)
            OldParent = HostedControl.Parent
            OldVisible = HostedControl.Visible
            OldBounds = HostedControl.Bounds
            If Not OldParent Is Nothing Then
                OldIndex = OldParent.Controls.IndexOf(HostedControl)
                OldParent.Controls.Remove(HostedControl)
            End If
            Controls.Add(HostedControl)
            HostedControl.Location = New System.Drawing.Point(1, 1)
            HostedControl.Visible = True
            Dim NewBounds As Rectangle = OldBounds
            NewBounds.Inflate(1, 1)

            NewBounds.X = OwnerScreenRectangle.X
            NewBounds.Y = OwnerScreenRectangle.Bottom
            Bounds = NewBounds
            Visible = True ' Show calls SetActive
            BringToFront()
            If HostedControl.CanFocus Then HostedControl.Focus()
            If HostedControl.CanSelect Then HostedControl.Select()
            SetFocus(Handle) ' set the window focus
            SetFocus(HostedControl.Handle) ' set the control focus
            SetCapture(HostedControl.Handle) ' set the window to capture the mouse
            mShown = True
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf HandleIdle
            AddHandler System.Windows.Forms.Application.Idle, AddressOf HandleIdle
        End Sub

        Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
            Get
                If BBControlBase.IsDisposedControl(Me) Then Return Nothing
                Dim ret As CreateParams = MyBase.CreateParams
                ret.ExStyle = ret.ExStyle Or &H80 ' (&H80 is A toolwindow does not dominate the desktop)
                ret.ExStyle = ret.ExStyle And Not &H40000 ' remove WS_EX_APPWINDOW
                Return ret
            End Get
        End Property

        Protected Overrides Sub CreateHandle()
            MyBase.CreateHandle()
            Dim parent As IntPtr = GetDesktopWindow()
            SetParent(Handle, parent)
        End Sub

        Private mShown As Boolean

        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            Select Case m.Msg
                Case &H1C ' WM_ACTIVATEAPP
                    Me.CloseDropDown()
            End Select
            MyBase.WndProc(m)
        End Sub

        Public Sub CloseDropDown()
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf HandleIdle
            If mShown Then
                mShown = False
                ReleaseCapture()
                Hide()
                If Controls.Count > 0 Then
                    Dim HostedControl As Control = Controls(0)
                    Controls.Clear()
                    If Not OldParent Is Nothing Then
                        OldParent.Controls.Add(HostedControl)
                        HostedControl.Bounds = OldBounds
                        HostedControl.Visible = OldVisible
                        OldParent.Controls.SetChildIndex(HostedControl, OldIndex)
                    End If
                End If
                RaiseEvent CloseUp(Me, EventArgs.Empty)
            End If
        End Sub

        Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
            MyBase.OnLeave(e)
            Me.CloseDropDown()
        End Sub

#End Region

    End Class 'BBDropDownWindow

End Namespace 'Eltelix.CoreUI.Controls
