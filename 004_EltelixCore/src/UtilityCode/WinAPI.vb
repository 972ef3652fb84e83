' Wraps Windows native calls for two jobs: picking network users through the user browser dialog
' in netui2.dll, and locating and driving child windows through user32. SelectNetworkUserNames
' runs a fixed sequence of calls: open the dialog, which blocks until the user closes it,
' enumerate the selections one by one, then close the browser handle. Each selection becomes a
' NetworkUserInfo. FindChildWindow, WindowClassName and SendCommand work on window handles so
' callers can find a control by class and send it a WM_COMMAND.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text


Namespace UtilityCode
    Public Module WinAPI

        ''' <summary>
        ''' The struct is passed ByRef, so it is copied in and back out, which is how fCanceled
        ''' shows whether the user dismissed the dialog.
        ''' </summary>
        <DllImport("netui2.dll", EntryPoint:="OpenUserBrowser", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Private Function OpenUserBrowser(ByRef lpOpenUserBrowser As OPENUSERBROWSER_STRUCT) As IntPtr
        End Function

        ''' <summary>
        ''' Returns nonzero while a selection was copied into lpEnumUserBrowser; the caller loops
        ''' until it returns zero.
        ''' </summary>
        <DllImport("netui2.dll", EntryPoint:="EnumUserBrowserSelection", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Private Function EnumUserBrowserSelection(ByVal hBrowser As IntPtr, ByRef lpEnumUserBrowser As ENUMUSERBROWSER_STRUCT, ByRef cbSize As Integer) As Integer
        End Function

        <DllImport("netui2.dll", EntryPoint:="CloseUserBrowser", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Private Function CloseUserBrowser(ByVal hBrowser As IntPtr) As Integer
        End Function

        Private Const NERR_SUCCESS As Integer = 0
        Private Const WM_COMMAND As Integer = &H111
        Private Const GW_CHILD As Integer = 5
        Private Const GW_HWNDNEXT As Integer = 2

        ''' <summary>
        ''' SendMessage waits until the target window has processed the message and returns that
        ''' window's result.
        ''' </summary>
        <DllImport("user32", EntryPoint:="SendMessageA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
        Private Function SendMessage(ByVal hwnd As IntPtr, _
                                            ByVal wMsg As Integer, _
                                            ByVal wParam As Integer, _
                                            ByVal lParam As Integer) As Integer
        End Function

        ''' <summary>
        ''' With VBByRefStr a String is passed as a writable buffer; FindChildWindow passes Nothing
        ''' for the window name so that only the class is matched.
        ''' </summary>
        <DllImport("user32", EntryPoint:="FindWindowExA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
        Private Function FindWindowEx( _
                                            ByVal hwndParent As IntPtr, _
                                            ByVal hwndChildAfter As IntPtr, _
                                            <MarshalAs(UnmanagedType.VBByRefStr)> _
                                            ByRef lpszClass As String, _
                                            <MarshalAs(UnmanagedType.VBByRefStr)> _
                                            ByRef lpszWindow As String _
                                            ) As IntPtr
        End Function

        <DllImport("user32", EntryPoint:="GetWindow", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Private Function GetWindow(ByVal hWnd As IntPtr, ByVal wCmd As Integer) As IntPtr
        End Function

        <DllImport("user32", EntryPoint:="GetClassNameA", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> Private Function GetClassName(ByVal hWnd As IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Integer) As Integer
        End Function

        ''' <summary>
        ''' Returns an ArrayList of NetworkUserInfo, one per selected user; the list is empty when
        ''' the handle is invalid, the dialog is cancelled or nothing was picked.
        ''' </summary>
        Public Function SelectNetworkUserNames(ByVal ParentFormHandle As IntPtr, ByVal sDomain As String, ByVal sTitle As String, ByVal iDialogFlags As OpenUserBrowserFlags, _
                                                      Optional ByVal lHelpID As Integer = 0, _
                                                      Optional ByVal sHelpFile As String = "" _
                                                      ) As ICollection
            Dim UserInfo As OPENUSERBROWSER_STRUCT
            Dim SelectedUserInfo As ENUMUSERBROWSER_STRUCT
            Dim cbSize As Integer
            Dim hBrowser As IntPtr
            Dim colUsers As New ArrayList

            ' Handles of zero or less are rejected before any native call, so no dialog is shown
            ' without a parent window.
            If ParentFormHandle.ToInt32 <= 0 Then
                Return colUsers
            End If


            ' The native side reads cbSize to learn the struct size, so it must be the marshaled
            ' size, not the managed one.
            cbSize = Marshal.SizeOf(UserInfo)
            UserInfo.cbSize = cbSize
            UserInfo.fCanceled = 0
            UserInfo.Unknown = 0
            UserInfo.hWndParent = ParentFormHandle.ToInt32
            UserInfo.szTitle = sTitle
            UserInfo.szDomainName = sDomain
            UserInfo.dwFlags = CInt(iDialogFlags)
            UserInfo.dwHelpID = lHelpID
            UserInfo.szHelpFile = sHelpFile
            hBrowser = OpenUserBrowser(UserInfo)


            ' The browser handle is closed on both branches, whether or not the user cancelled.
            If UserInfo.fCanceled = 0 Then
                Try
                    ' The size argument is an expression, so the value the native call writes back
                    ' is dropped; the string pointers are read as Unicode right after each call,
                    ' before the next call refills the struct.
                    Do While EnumUserBrowserSelection(hBrowser, SelectedUserInfo, Marshal.SizeOf(SelectedUserInfo) + 1) <> 0
                        Dim userInfo1 As New NetworkUserInfo( _
                                Marshal.PtrToStringUni(SelectedUserInfo.szFullName), _
                                Marshal.PtrToStringUni(SelectedUserInfo.szUserName), _
                                Marshal.PtrToStringUni(SelectedUserInfo.szDisplayName), _
                                Marshal.PtrToStringUni(SelectedUserInfo.szDomainName), _
                                Marshal.PtrToStringUni(SelectedUserInfo.szDescription))
                        colUsers.Add(userInfo1)
                    Loop
                Catch ex As Exception
                Finally
                    ' Any exception during enumeration ends the loop; the users gathered so far
                    ' are still returned, after the handle is closed.
                    CloseUserBrowser(hBrowser)
                End Try
            Else
                CloseUserBrowser(hBrowser)
            End If
            Return colUsers
        End Function


        ''' <summary>
        ''' Fields are laid out in declaration order, so their order and types must match the native
        ''' structure exactly.
        ''' </summary>
        Private Structure OPENUSERBROWSER_STRUCT
            Public cbSize As Integer
            Public fCanceled As Integer
            Public Unknown As Integer
            Public hWndParent As Integer
            <MarshalAs(UnmanagedType.LPWStr)> Public szTitle As String
            <MarshalAs(UnmanagedType.LPWStr)> Public szDomainName As String
            Public dwFlags As Integer
            Public dwHelpID As Integer
            <MarshalAs(UnmanagedType.LPWStr)> Public szHelpFile As String
        End Structure


        ''' <summary>
        ''' The five IntPtr fields point to strings that are read with PtrToStringUni; sBuffer
        ''' reserves a fixed 1000-element area at the end of the structure.
        ''' </summary>
        Private Structure ENUMUSERBROWSER_STRUCT
            Public SidType As Integer
            Public Sid1 As Integer
            Public Sid2 As Integer
            Public szFullName As IntPtr
            Public szUserName As IntPtr
            Public szDisplayName As IntPtr
            Public szDomainName As IntPtr
            Public szDescription As IntPtr
            <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1000)> Public sBuffer As Char()
        End Structure
#Region "Declarations"
        Public Enum OpenUserBrowserFlags As Integer
            OPENUSERBROWSER_INCLUDE_SYSTEM = &H10000
            OPENUSERBROWSER_SINGLE_SELECTION = &H1000
            OPENUSERBROWSER_NO_LOCAL_DOMAIN = &H100
            OPENUSERBROWSER_INCLUDE_CREATOR_OWNER = &H80
            OPENUSERBROWSER_INCLUDE_EVERYONE = &H40
            OPENUSERBROWSER_INCLUDE_INTERACTIVE = &H20
            OPENUSERBROWSER_INCLUDE_NETWORK = &H10
            OPENUSERBROWSER_INCLUDE_USERS = &H8
            OPENUSERBROWSER_INCLUDE_USER_BUTTONS = &H4
            OPENUSERBROWSER_INCLUDE_GROUPS = &H2
            OPENUSERBROWSER_INCLUDE_ALIASES = &H1
            ''' <summary>
            ''' Combines 0x40, 0x20, 0x10, 0x08, 0x04 and 0x01 into 0x7D, which leaves out groups
            ''' (0x02) and creator owner (0x80).
            ''' </summary>
            OPENUSERBROWSER_ALL_USER_FLAGS = &H7D
        End Enum
#End Region

        ''' <summary>
        ''' Searches direct children only; returns IntPtr.Zero when no child matches.
        ''' </summary>
        Public Function FindChildWindow(ByVal iParentHwnd As IntPtr, _
                                                ByVal szClass As String, _
                                                ByVal bExactMatch As Boolean) As IntPtr
            Dim iRetHwnd As IntPtr
            If bExactMatch Then
                Dim lpszWindow As String = Nothing
                iRetHwnd = FindWindowEx(iParentHwnd, IntPtr.Zero, szClass, lpszWindow)
            Else
                Dim i As Integer
                iRetHwnd = GetWindow(iParentHwnd, GW_CHILD)
                While Not iRetHwnd.Equals(IntPtr.Zero)
                    ' The match is a case-insensitive substring test, so "edit" also matches a
                    ' class such as "RichEdit20W"; the first child in window order wins.
                    i = InStr(1, WindowClassName(iRetHwnd).ToUpper(), szClass.ToUpper)
                    If i <> 0 Then Exit While
                    iRetHwnd = GetWindow(iRetHwnd, GW_HWNDNEXT)
                End While
            End If

            Return iRetHwnd
        End Function

        Public Function WindowClassName(ByVal lHwnd As IntPtr) As String
            ' GetClassName is limited to this capacity, so longer class names come back cut short.
            Dim szClassName As StringBuilder = New _
                    StringBuilder(255)
            Dim iRet As Integer
            iRet = GetClassName(lHwnd, _
                    szClassName, szClassName.Capacity)
            If iRet > 0 Then
                Return szClassName.ToString
            Else
                Return ""
            End If
        End Function


        Public Function SendCommand(ByVal lHwnd As IntPtr, _
                                           ByVal wParam As Integer, _
                                           ByVal lParam As Integer) As Integer

            ' In WM_COMMAND, the low word of wParam usually carries a control or menu identifier
            ' and the high word a notification code; both values pass through unchanged.
            Return SendMessage(lHwnd, WM_COMMAND, wParam, lParam)
        End Function

    End Module

End Namespace
