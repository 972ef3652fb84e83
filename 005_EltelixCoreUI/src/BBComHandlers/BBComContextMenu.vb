' Context menu whose items a BBMenuHandler builds from one command category of a
' BBCommandProvider. The handler fills the menu each time it pops up and reports the item under
' the pointer. The menu passes that item on as OverMenuItem and shows it on the UI status line.
Option Strict On
Option Explicit On 

Imports Eltelix.Core.BBCommands

Namespace BBComHandlers

    Public Class BBComContextMenu
        Inherits ContextMenu

        Public Delegate Sub OverMenuItemEventHandler(ByVal sender As Object, ByVal args As BBComOverMenuItemArgs)
        Public Event OverMenuItem As OverMenuItemEventHandler

        Private WithEvents mHandler As BBMenuHandler

        Friend ReadOnly Property Handler() As BBMenuHandler
            Get
                Return mHandler
            End Get
        End Property
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                Try
                    ' The field is cleared after disposing, so the Disposed handler below, which
                    ' runs the same cleanup, finds Nothing and does not dispose the handler twice.
                    If Not mHandler Is Nothing Then mHandler.Dispose()
                    mHandler = Nothing
                Catch
                End Try
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub mHandler_MenuItemSelected(ByVal sender As Object, ByVal args As BBComOverMenuItemArgs) Handles mHandler.MenuItemSelected
            RaiseEvent OverMenuItem(Me, args)
            ' Subscribers are raised first. Then the status line shows the hovered command's
            ' InfoText, or is cleared with an empty string when no command is under the pointer.
            If Not Handler.LastSelected Is Nothing AndAlso _
                Not Handler.LastSelected.BBCommand Is Nothing Then
                Core.Status.UpdateUIStatus(CType(Handler.LastSelected.BBCommand, BBCommand).InfoText)
            Else
                Core.Status.UpdateUIStatus("")
            End If
        End Sub
        Protected Overrides Sub OnPopup(ByVal e As System.EventArgs)
            MyBase.OnPopup(e)
            ' The items are rebuilt every time the menu opens, after the base class has raised
            ' Popup.
            If Not Handler Is Nothing Then Handler.Populate()
        End Sub
        Public Sub New(ByVal Provider As BBCommandProvider, ByVal CategoryName As String)
            MyBase.New()
            mHandler = New BBMenuHandler(Me, SourceControl, Provider, CategoryName)
        End Sub

        Private Sub BBComContextMenu_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
            If Not mHandler Is Nothing Then mHandler.Dispose()
            mHandler = Nothing
        End Sub
    End Class
End Namespace
