#Region "Namespaces"
Imports System.Windows.Forms
#End Region

Namespace Dialogs
    ''' <summary>Base class for dialogs that contain multiple pages.</summary>
    ''' <remarks>
    ''' <para>To add pages to this dialog simple place a <strong>TabControl</strong> on the dialog at design time,
    ''' delete any pages and add new pages to suit your needs.</para>
    ''' <para>Derrive from this class to your own class and follow the example below to provide new back and next
    ''' buttons with logic that will allow/disallow moving from one page to another.</para>
    ''' <example>
    ''' <para>The following is an example of how to override the Back and Next buttons to provide validation
    ''' to prevent moving to the next tab until you are done on the current tab.</para>
    ''' <code>
    ''' Public Class Dialog
    '''     Inherits BBTabDialog
    '''     
    '''     Protected Overrides Property BackBtn() As System.Windows.Forms.Button
    '''         Get
    '''             Return New Button
    '''         End Get
    '''         Set(ByVal Value As System.Windows.Forms.Button)
    '''             
    '''         End Set
    '''     End Property
    '''     
    '''     Protected Overrides Property NextBtn() As System.Windows.Forms.Button
    '''         Get
    '''             Return New Button
    '''         End Get
    '''         Set(ByVal Value As System.Windows.Forms.Button)
    '''             
    '''         End Set
    '''     End Property
    '''     
    '''     Private Sub OnBack(ByVal sender As Object, ByVal e As BBDialogClickEventArgs) Handles MyBase.BackClick
    '''         'don't allow the user to move to the last tab.
    '''         If MyBase.TabControl.SelectedTab Is MyBase.TabControl.TabPages(MyBase.TabControl.TabPages.Count - 1) Then
    '''             e.Cancel = True
    '''         End If
    '''     End Sub
    '''     
    '''     Private Sub OnNext(ByVal sender As Object, ByVal e As BBDialogClickEventArgs) Handles MyBase.NextClick
    '''         'don't allow the user to move past the "General" tab.
    '''         If MyBase.TabControl.SelectedTab Is MyBase.TabControl.TabPages("General") Then
    '''             e.Cancel = True
    '''         End If
    '''     End Sub
    '''     
    '''     Private Sub OnEnable(ByVal SelectedTab As System.Windows.Forms.TabPage) Handles MyBase.EnableControls
    '''         'don't allow the user to change the page if they have not entered a default field
    '''         MyBase.NextBtn.Enabled = SelectedTab Is MyBase.TabControl.TabPages("General") AndAlso P_AddressType IsNot Nothing
    '''     End Sub
    ''' End Class
    ''' </code>
    ''' </example>
    ''' <seealso cref="BBDialog"/>
    ''' <seealso cref="BBDialog.BBDialogClickEventArgs"/>
    Public Class BBTabDialog
        Inherits BBDialog

        'Move through the tabs
        Private Enum TabMoveDirection
            ''' <summary>
            ''' FirstTab and LastTab scan from an end of the pages. NextTab and PreviousTab start
            ''' beside the current page.
            ''' </summary>
            FirstTab = 0
            NextTab = 1
            PreviousTab = 2
            LastTab = 3
        End Enum

        ''' <summary>
        ''' Raised before the move. Setting Cancel keeps the current page.
        ''' </summary>
        Public Event BackClick As CommandClickEventHandler
        Public Event TabSelected As TabSelectedEventHandler

#Region " Declarations "

#Region " Member Properties "

        Public Event NextClick As CommandClickEventHandler
        Public Delegate Sub EnableControlsEventHandler(ByVal SelectedTab As TabPage)

        Public Event EnableControls As EnableControlsEventHandler
#End Region

        ''' <summary>
        ''' The sender is the TabControl, not the dialog.
        ''' </summary>
        Public Delegate Sub TabSelectedEventHandler(ByVal sender As Object)

#End Region

        Private Sub MoveClick(ByVal sender As Object, ByVal e As EventArgs) Handles BackBtn.Click, NextBtn.Click
            ' One args object per click. A handler that sets Cancel leaves the page unchanged.
            Dim args As New BBDialogClickEventArgs
            If sender Is NextBtn Then
                RaiseEvent NextClick(Me, args)
                If Not args.Cancel Then
                    TabControl.SelectedTab = getTab(TabMoveDirection.NextTab)
                End If
            ElseIf sender Is BackBtn Then
                RaiseEvent BackClick(Me, args)
                If Not args.Cancel Then
                    TabControl.SelectedTab = getTab(TabMoveDirection.PreviousTab)
                End If
            End If
            ' Runs even when the move was cancelled, so handlers re-check on every click.
            SetEnabled()
        End Sub

        ''' <remarks>
        ''' SetEnabled is called when we change tabs. 
        ''' It fires the EnableControlsEvnet so that the tab being left can either allow or 
        ''' disallow moving to the next tab.
        ''' It disables the back button if we are on the first tab.
        ''' It disables the next button if we are in the last tab.
        ''' </remarks>
        Private Sub SetEnabled()
            With Me.TabControl
                ' With no selected page the buttons keep their state and EnableControls is not
                ' raised.
                If Not .SelectedTab Is Nothing Then
                    ' Back and Next are set before EnableControls is raised so a handler can turn
                    ' either one off again. Swapping the order would overwrite the handler's
                    ' choice.
                    MyBase.BackBtn.Enabled = Not (.SelectedTab Is Me.getTab(TabMoveDirection.FirstTab))
                    MyBase.NextBtn.Enabled = Not (.SelectedTab Is Me.getTab(TabMoveDirection.LastTab))
                    RaiseEvent EnableControls(.SelectedTab)
                End If
            End With
        End Sub


        'Helper function for part of SetEnabled
        Private Function getTab(ByVal lDir As TabMoveDirection) As TabPage
            Dim Start As Integer
            Dim Finish As Integer
            Dim Step1 As Integer
            With Me.TabControl
                Select Case lDir
                    Case TabMoveDirection.FirstTab
                        Start = 0
                        Finish = .TabPages.Count - 1
                        Step1 = 1
                    Case TabMoveDirection.NextTab
                        Start = .SelectedIndex + 1
                        Finish = .TabPages.Count - 1
                        Step1 = 1
                    Case TabMoveDirection.PreviousTab
                        Start = .SelectedIndex - 1
                        Finish = 0
                        Step1 = -1
                    Case TabMoveDirection.LastTab
                        Start = .TabPages.Count - 1
                        Finish = 0
                        Step1 = -1
                End Select
                ' Fallback when the loop finds no page. It is Nothing when no page is selected.
                getTab = .SelectedTab

                ' Runs zero times when Start is already past Finish: Next on the last page,
                ' Previous on the first, or no pages at all. The result then stays the current
                ' tab. Example: with 3 pages at index 2, Next gives Start 3 and Finish 2.
                For i As Integer = Start To Finish Step Step1
                    If Not .TabPages(i) Is Nothing Then
                        getTab = .TabPages(i)
                        Exit For
                    End If
                Next
            End With
        End Function

        Private Sub BBTabbedDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            TabControl.SelectedTab = getTab(TabMoveDirection.FirstTab)
            ' Puts the TabControl at the top of the z-order, over any overlapping sibling
            ' controls.
            TabControl.BringToFront()
            SetEnabled()
            ' Raised here directly because the designer already selects index 0, so the selection
            ' above may not change the index.
            RaiseEvent TabSelected(TabControl)
        End Sub

        Private Sub TabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl.SelectedIndexChanged
            SetEnabled()
            RaiseEvent TabSelected(TabControl)
        End Sub
    End Class
End Namespace
