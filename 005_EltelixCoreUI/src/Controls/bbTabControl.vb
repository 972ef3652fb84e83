Option Strict On
Imports Eltelix.CoreUI.Controls.bbTabControl
Imports System.Runtime.InteropServices

Namespace Controls
    ''' <summary>
    ''' Extends the TabControl class to allow canceling a tab change.
    ''' </summary>
	Public Class bbTabControl
		Inherits System.Windows.Forms.TabControl

#Region "Inner classes"

		Public Class BBTabControlEventArgs
			Inherits System.EventArgs
			Private m_bCancel As Boolean
            Public Property Cancel() As Boolean
                Get
                    Return m_bCancel
                End Get
                Set(ByVal Value As Boolean)
                    m_bCancel = Value
                End Set
            End Property
		End Class

#End Region

#Region "Constants and events"

        Private Const TCN_KEYDOWN As Integer = -550
        Private Const TCN_SELCHANGE As Integer = -551
        Private Const TCN_SELCHANGING As Integer = -552
        Private Const WM_REFLECT As Integer = &H2000
        Private Const WM_NOTIFY As Integer = &H4E
        Private Const WM_PARENTNOTIFY As Integer = &H210
        Private Const WM_CREATE As Integer = &H210

        Private Const VK_TAB As Integer = &H9
        Private Const VK_SHIFT As Integer = &H10
        Private Const VK_CONTROL As Integer = &H11
        Public Event BeforeSelectedIndexChanged(ByVal sender As System.Object, ByVal e As BBTabControlEventArgs)

#End Region

		''' <summary>
		''' Sequential layout keeps the fields in declared order when the header is read from
		''' lParam.
		''' </summary>
		<StructLayout(LayoutKind.Sequential)> Public Structure NMHDR
			Dim hwndFrom As System.IntPtr
			Dim idFrom As Int32
			Dim code As Int32
        End Structure

		<StructLayout(LayoutKind.Sequential)> Public Structure NMTCKEYDOWN
            Dim hdr As NMHDR
            Dim wVKey As Short
            Dim flags As Int32
        End Structure

        Private Declare Function GetKeyState Lib "User32" (ByVal nVirtKey As Long) As Integer

        ''' <summary>
        ''' Restricts certain messages to enable cancelation
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            ' Both the reflected form of WM_NOTIFY and the plain one are handled, so the check
            ' works whichever value arrives.
            Select Case m.Msg
                ' for some reason, the TCN_SELCHANGING comes across with a different 
                ' message value that has changed after .NET 1.1... The original value,
                ' TCN_SELCHANGING or WM_NOTIFY + WM_REFLECT, is now 0x204E which does 
                ' not exist in VS2003 (.NET 1.1). We do, however, want to leave the
                ' original message there in case something changes with this later.
                Case WM_NOTIFY + WM_REFLECT, WM_NOTIFY
                    Dim nmtc As NMHDR
                    ' The notification header is read from lParam; only its code field decides
                    ' whether this is a pending tab change.
                    nmtc = DirectCast(m.GetLParam(nmtc.GetType), NMHDR)
                    Select Case nmtc.code
                        Case TCN_SELCHANGING
                            Dim bbtcea As New BBTabControlEventArgs
                            ' Fresh args start with Cancel False, so with no handler, or none that
                            ' cancels, the switch goes ahead.
                            RaiseEvent BeforeSelectedIndexChanged(Me, bbtcea)
                            If bbtcea.Cancel Then
                                ' A nonzero result for TCN_SELCHANGING keeps the current tab, and
                                ' Exit Sub skips the base handler so the switch is never
                                ' processed.
                                m.Result = New System.IntPtr(1)
                                Exit Sub
                            End If
                    End Select
            End Select
            ' Every other message, and any change not canceled, reaches the base control, which
            ' then completes the selection as usual.
            MyBase.WndProc(m)
        End Sub

	End Class

    ''' <summary>
    ''' Extends the TabPage class.
    ''' </summary>
    Public Class bbTabPage
        Inherits System.Windows.Forms.TabPage

        ''' <summary>
        ''' Default constructor
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Creates a tab page with the given title.
        ''' </summary>
        ''' <param name="title">The text shown on the tab.</param>
        Public Sub New(ByVal title As String)
            MyBase.New()
            MyBase.Text = title
        End Sub
    End Class
End Namespace
