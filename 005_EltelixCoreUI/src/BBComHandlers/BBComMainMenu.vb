' Main-menu counterpart of the context menu, plus the event-argument type that both menus use to
' report a menu item. A BBMenuHandler built over the whole provider, with no category, drives the
' items. Before normal key processing, the menu routes keyboard shortcuts to the provider's
' command root. It also gives the handler its current form when the native menu handle is created,
' and re-renders top-level items as they are activated and deactivated.
Option Strict On
Option Explicit On 

Imports Eltelix.Core.BBCommands

Namespace BBComHandlers

    ''' <summary>
    ''' Carries the menu item an event refers to; the handlers here check it for Nothing before use.
    ''' </summary>
    Public Class BBComOverMenuItemArgs
        Inherits System.EventArgs
        Private mMenuItem As BBComMenuItem

        Public ReadOnly Property MenuItem() As BBComMenuItem
            Get
                Return mMenuItem
            End Get
        End Property

        Public Sub New(ByVal MenuItem As BBComMenuItem)
            mMenuItem = MenuItem
        End Sub
    End Class
    Public Class BBComMainMenu
        Inherits MainMenu

        Public Delegate Sub OverMenuItemEventHandler(ByVal sender As Object, ByVal args As BBComOverMenuItemArgs)
        Public Event OverMenuItem As OverMenuItemEventHandler

        Private WithEvents mHandler As BBMenuHandler
        Friend ReadOnly Property Handler() As BBMenuHandler
            Get
                Return mHandler
            End Get
        End Property

        Public Sub New(ByVal Provider As BBCommandProvider)
            mHandler = New BBMenuHandler(Me, GetForm, Provider, Nothing)
        End Sub
        Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
            ' The key combination is cast to a Shortcut and offered to the provider's command
            ' root, with each link in the chain checked for Nothing. Returning True consumes the
            ' key, so the base class does not process it further.
            If Not mHandler Is Nothing AndAlso Not mHandler.Provider Is Nothing AndAlso Not mHandler.Provider.ImplementRoot Is Nothing AndAlso mHandler.Provider.ImplementRoot.InvokeShortcut(CType(keyData, Shortcut)) Then
                Return True
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        Protected Overrides Function CreateMenuHandle() As System.IntPtr
            If Not mHandler Is Nothing Then
                ' GetForm is read again here because it answers Nothing until the menu is attached
                ' to a form, which may not be the case when the constructor runs; creating the
                ' handle hands the handler the current owner.
                mHandler.Form = GetForm()
            End If
            Return MyBase.CreateMenuHandle()
        End Function
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                Try
                    If Not mHandler Is Nothing Then mHandler.Dispose()
                    mHandler = Nothing
                Catch
                End Try
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub mHandler_TopMenuActivated(ByVal sender As Object, ByVal args As BBComOverMenuItemArgs) Handles mHandler.TopMenuActivated
            If Not args.MenuItem Is Nothing Then Handler.RenderTopMenuItem(args.MenuItem)
        End Sub

        Private Sub mHandler_TopMenuDeactivated(ByVal sender As Object, ByVal args As BBComOverMenuItemArgs) Handles mHandler.TopMenuDeactivated
            If Not args.MenuItem Is Nothing Then
                ' Skips re-rendering while the handler still records an open menu.
                If Handler.LastOpenMenu Is Nothing Then Handler.RenderTopMenuItem(args.MenuItem)
            End If
        End Sub

        Private Sub mHandler_MenuItemSelected(ByVal sender As Object, ByVal args As BBComOverMenuItemArgs) Handles mHandler.MenuItemSelected
            RaiseEvent OverMenuItem(Me, args)
            If Not Handler.LastSelected Is Nothing AndAlso _
                Not Handler.LastSelected.BBCommand Is Nothing Then
                Core.Status.UpdateUIStatus(CType(Handler.LastSelected.BBCommand, BBCommand).InfoText)
            Else
                Core.Status.UpdateUIStatus("")
            End If
        End Sub
    End Class

End Namespace
