Imports System.Windows.Forms
Imports Eltelix.Core.BBCommands
Imports BBItemCollection = System.Collections.ICollection
Imports System.Collections
Imports System.Drawing
Imports bb = Eltelix.Core
Imports System.Resources
Imports Eltelix.CoreUI.Controls


Namespace BBComHandlers
    ''' <summary>
    ''' A customizable toolbar that builds itself dynamically based on the content of a BBCommandProvider
    ''' </summary>
    Public Class BBComToolbar
        Inherits BBToolbar

        Private Const TBPROV As String = "TBPROVIDER"

        Private mCommands As BBCommandProvider
        Private _SrcProvider As bb.BBCommands.BBCommandProvider
        Private _Cmd As ImplementedCommand

        Private mCat As String
        Private mAlwaysShowText As Boolean
        Private mHideText As New ArrayList
        Private mGroups As New ArrayList
        Private mbSuspend As Boolean
        Private mHiddenCmds As ArrayList
        Private Shared Shadows RectangularSunkenBubble As Image

        Public Sub New(ByVal Provider As BBCommandProvider, ByVal AlwaysShowText As Boolean)
            MyBase.New()
            mAlwaysShowText = AlwaysShowText
            'We want a unique category for this instance
            'and intentionally make the category hash different each time
            mCat = "TB!" & Me.GetHashCode.ToString
            'Keep a pointer to the commandprovider from which we are populating our commands
            _SrcProvider = Provider
            ' Keeps the internal provider's suspend state in step with the source.
            AddHandler _SrcProvider.OnStateChange, AddressOf HandleStateChange
            mCommands = New BBCommandProvider("")
            'Put the categorized version of the toolBar's
            'commands into an internal holding tank (maintain Provider ordering)
            mCommands.AttachProvider(Provider, TBPROV)

            ' Content changes, detaches and provider detaches all funnel into a rebuild or
            ' cleanup.
            AddHandler mCommands.OnNewContent, AddressOf HandleNewContent
            AddHandler mCommands.OnDetach, AddressOf HandleDetach
            AddHandler mCommands.OnProviderDetach, AddressOf HandleProviderDetach
        End Sub

        Public Sub New(ByVal Provider As BBCommandProvider)
            Me.New(Provider, False)
        End Sub

        Public Sub New(ByVal Provider As BBCommandProvider, ByVal CategoryName As String, ByVal AlwaysShowText As Boolean)
            Me.New(Provider, AlwaysShowText)
            AddGroup(CategoryName)
        End Sub

        Public Sub New(ByVal Provider As BBCommandProvider, ByVal CategoryName As String)
            Me.New(Provider)
            AddGroup(CategoryName)
        End Sub


        Public Sub New(ByVal Provider As BBCommandProvider, ByVal CategoryNames() As String, ByVal AlwaysShowText As Boolean)
            Me.New(Provider, AlwaysShowText)
            AddGroup(CategoryNames)
        End Sub

        Public Sub New(ByVal Provider As BBCommandProvider, ByVal CategoryNames() As String)
            Me.New(Provider)
            AddGroup(CategoryNames)
        End Sub

        Public Sub ResetGroups(ByVal NewCategoryName As String)
            mGroups.Clear()
            ' Detach the old provider while it is still mCommands, so HandleDetach's sender check
            ' matches it.
            mCommands.Detach()
            mCommands = New BBCommandProvider("")
            mCommands.AttachProvider(_SrcProvider, TBPROV)
            ' The new internal provider needs the same handlers the constructor attached.
            AddHandler mCommands.OnNewContent, AddressOf HandleNewContent
            AddHandler mCommands.OnDetach, AddressOf HandleDetach
            AddHandler mCommands.OnProviderDetach, AddressOf HandleProviderDetach
            RemoveHandler _SrcProvider.OnStateChange, AddressOf HandleStateChange
            AddHandler _SrcProvider.OnStateChange, AddressOf HandleStateChange
            mGroups.Add(NewCategoryName)
            mCommands.Category(mCat).AliasCategories(TBPROV, NewCategoryName)
        End Sub

        Public Sub ResetGroups(ByVal ParamArray NewCategoryNames() As String)
            mGroups.Clear()
            mCommands.Detach()
            mCommands = New BBCommandProvider("")
            mCommands.AttachProvider(_SrcProvider, TBPROV)
            AddHandler mCommands.OnNewContent, AddressOf HandleNewContent
            AddHandler mCommands.OnDetach, AddressOf HandleDetach
            AddHandler mCommands.OnProviderDetach, AddressOf HandleProviderDetach
            RemoveHandler _SrcProvider.OnStateChange, AddressOf HandleStateChange
            AddHandler _SrcProvider.OnStateChange, AddressOf HandleStateChange
            mGroups.AddRange(NewCategoryNames)
            mCommands.Category(mCat).AliasCategories(TBPROV, NewCategoryNames)
        End Sub

        ''' <summary>
        ''' Adds a new category to the command provider.
        ''' </summary>
        ''' <remarks>Use this to add additional distinct groupings of command.
        ''' Each group is self contained including the grouping separators that are get 
        ''' automatically added.
        ''' </remarks>
        Public Sub AddGroup(ByVal CategoryName As String)
            mGroups.Add(CategoryName)
            ' Groups are aliased into mCat, which BuildToolbars reads back through
            ' ImplementedCommand(mCat).
            mCommands.Category(mCat).AliasCategories(TBPROV, CategoryName)
        End Sub

        Public Sub AddGroup(ByVal ParamArray CategoryNames() As String)
            mGroups.AddRange(CategoryNames)
            mCommands.Category(mCat).AliasCategories(TBPROV, CategoryNames)
        End Sub

        Private Sub HandleClick(ByVal sender As Object, ByVal args As System.Windows.Forms.ToolBarButtonClickEventArgs)
            Dim iButton As BBComTBItem
            Try
                ' A failed cast means the button is not a command item, so the click is ignored.
                iButton = CType(CObj(args.Button), BBComTBItem)
            Catch
                'The toolbarbutton may not be a 'BBComTBItem' during the intial rebuild
                'Checks that look for the default value of nothing may not catch this conditional
                Exit Sub
            End Try
            'SUCCESS: If the button is active then call the commandHandler and let it eat the exceptions
            'FAIL: Swallow the error
            '		If the command is not recognized should not cause a problem
            If iButton Is Nothing OrElse iButton.BBCommand Is Nothing Then Exit Sub
            iButton.BBCommand.InvokeClick()
        End Sub

        ''' <summary>
        ''' Propogate the SuspendNotifications setting. 
        ''' SuspendNotifications is set when the commandObject is performing 
        ''' low level Notification to prevent premature Notification to higher levels.
        ''' </summary>
        ''' <remarks>When the notification state is lifted then notification
        ''' will continue at all levels
        ''' </remarks>
        Private Sub HandleStateChange(ByVal sender As Object, ByVal args As EventArgs)
            ' Mirror the source provider's suspend state onto the internal copy.
            mCommands.SuspendNotifications = _SrcProvider.SuspendNotifications
        End Sub
        Default Friend Overloads ReadOnly Property Suspended(ByVal cmd As bb.BBCommands.BBCommand) As Boolean
            Get
                ' True while a deferred rebuild is pending or the internal provider suspends this
                ' command.
                Return mbSuspend OrElse mCommands.CmdIsSuspended(cmd)
            End Get
        End Property
        Private Sub HandleTurnSuspendOff(ByVal sender As Object, ByVal args As EventArgs)
            ' Unsubscribe first so this runs once per deferral. ForceRebuild also goes through
            ' here, which cancels any pending idle rebuild.
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf HandleTurnSuspendOff
            mbSuspend = False
            BuildToolbars()
        End Sub

        ''' <summary>
        ''' Remove-then-add keeps exactly one Idle subscription, so a burst of change events
        ''' collapses into a single rebuild. While mbSuspend is set, layout is skipped and Suspended
        ''' reports true.
        ''' </summary>
        Private Sub DeferRebuild()
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf HandleTurnSuspendOff
            AddHandler System.Windows.Forms.Application.Idle, AddressOf HandleTurnSuspendOff
            mbSuspend = True
        End Sub

        Private Sub HandleNewContent(ByVal sender As Object, ByVal args As EventArgs)
            'This handler should intercede the CommandProvider event
            'If it is a content change event and is targetted for a relevant category
            'Then redraw the toolbars
            If args IsNot Nothing AndAlso TypeOf args Is BBCommandProvider.ProvCategoryEventArgs Then
                With CType(args, BBCommandProvider.ProvCategoryEventArgs)
                    For Each sGroupName As String In mGroups
                        If .ContainsCategoryOrAbove(sGroupName) Then
                            DeferRebuild()
                            Exit Sub
                        End If
                    Next
                End With
            Else
                ForceRebuild()
            End If
        End Sub

        Private Sub HandleProviderDetach(ByVal sender As Object, ByVal args As EventArgs)
            DeferRebuild()
        End Sub

        Private Sub HandleDetach(ByVal sender As Object, ByVal args As EventArgs)
            ' Only the current internal provider matters. Events from a replaced one are ignored.
            If sender Is mCommands Then
                'Remove OnStateChange handler
                RemoveHandler _SrcProvider.OnStateChange, AddressOf HandleStateChange
                'Handler was added when this object was created
                RemoveHandler mCommands.OnNewContent, AddressOf HandleNewContent
                'Handler was added when this object was created
                RemoveHandler mCommands.OnDetach, AddressOf HandleDetach
                RemoveHandler mCommands.OnProviderDetach, AddressOf HandleProviderDetach
                If mHiddenCmds IsNot Nothing Then
                    For Each ic As bb.BBCommands.ImplementedCommand In mHiddenCmds
                        RemoveHandler ic.StateChanged, AddressOf HandleHiddenItem
                    Next
                    mHiddenCmds.Clear()
                    mHiddenCmds = Nothing
                End If
                mCommands = Nothing
            End If
        End Sub

        Private Sub BuildToolbars()
            Me.SuspendLayout()
            Me.BeginUpdate()
            Dim itbiCnt As Integer
            Dim itbi As Integer

            ' Index of the last existing button, or -1 when there are none. In that case any build
            ' at all takes the first branch.
            itbiCnt = buttons.Count - 1
            ' When mCat yields no command, nothing is written and itbi stays 0.
            BuildToolbar(mCommands.ImplementedCommand(mCat), itbi, itbiCnt)
            ' itbi is how many items the build wrote. Above itbiCnt means every old button was
            ' reused and more were added. Zero means nothing was built. Otherwise the surplus tail
            ' is removed. Example: 5 old buttons (itbiCnt 4) and 3 written leaves indices 4 and 3
            ' to remove.
            Select Case itbi
                Case Is > itbiCnt
                    Me.ResumeLayout(True)
                    Me.calcLayout()
                Case 0
                    buttons.Clear()
                    Me.ResumeLayout()
                Case Else
                    ' Remove from the end downward so lower indices stay valid while removing.
                    For i As Integer = itbiCnt To itbi Step -1
                        buttons.Remove(i)
                    Next
                    Me.ResumeLayout()
            End Select
            EndUpdate()
        End Sub

        Private Sub HandleHiddenItem(ByVal sender As Object, ByVal args As BBCommandStateChangeArgs)
            ' Unlike content changes, this rebuilds immediately rather than waiting for idle.
            If sender IsNot Nothing AndAlso CType(sender, BBCommand).Visible Then BuildToolbars()
        End Sub

        Private Sub BuildToolbar(ByVal curcmd As ImplementedCommand, ByRef itbi As Integer, ByVal itbiCnt As Integer)
            'Builds a toolbar for the cmd specified or the current command
            Dim ic As ImplementedCommand
            Dim al As ArrayList
            Dim cmdid As Integer
            Dim i As Integer
            Dim m As ArrayList
            Dim tbi As BBComTBItem
            Dim sc As Boolean
            If curcmd Is Nothing Then Exit Sub
            ' Drop handlers from the previous build before the list is refilled. Otherwise each
            ' rebuild would stack another StateChanged handler on the same command.
            If mHiddenCmds IsNot Nothing Then
                For Each ic In mHiddenCmds
                    RemoveHandler ic.StateChanged, AddressOf HandleHiddenItem
                Next
                mHiddenCmds.Clear()
            Else : mHiddenCmds = New ArrayList
            End If
            With curcmd
                al = .GroupedVisibleBBCommands(mHiddenCmds)
                ' Commands the call placed in mHiddenCmds are watched so the toolbar rebuilds once
                ' one becomes visible.
                For Each ic In mHiddenCmds
                    AddHandler ic.StateChanged, AddressOf HandleHiddenItem
                Next
                For Each m In al
                    i = 0
                    ' A separator goes before a group only when a command is already placed and
                    ' the group is not empty. So there is never a leading separator, and empty
                    ' groups add nothing.
                    If cmdid > 0 And m.Count > 0 Then 'Grouping
                        If itbi <= itbiCnt Then
                            tbi = CType(buttons.Item(itbi), BBComTBItem)
                        Else
                            'New separator
                            tbi = New BBComTBItem(Nothing, mAlwaysShowText)
                            buttons.Add("ITEM" & itbi.ToString, tbi)
                        End If
                        ' Separators carry no command. HandleClick exits on a Nothing command, so
                        ' clicking one does nothing.
                        tbi.BBCommand = Nothing
                        tbi.Visible = True
                        tbi.TabStop = False
                        itbi += 1
                    End If
                    For Each ic In m
                        ' Ids listed in HideCommandTextOn never show text. Other new buttons
                        ' follow mAlwaysShowText.
                        If HideCommandTextOn.Contains(ic.ID) Then
                            sc = Not HideCommandTextOn.Contains(ic.ID)
                        Else
                            sc = mAlwaysShowText
                        End If
                        cmdid += 1
                        ' Existing buttons are reused in place and only get a new command and text
                        ' flag, which avoids recreating controls on each rebuild.
                        If itbi <= itbiCnt Then
                            tbi = CType(buttons.Item(itbi), BBComTBItem)
                            tbi.BBCommand = ic
                            If HideCommandTextOn.Contains(ic.ID) Then
                                tbi.DisplayStyle = tbi.DisplayStyle And Not BBToolbarItem.BBToolbarItemDisplayStyles.ShowText
                            Else
                                If mAlwaysShowText Then
                                    tbi.DisplayStyle = tbi.DisplayStyle Or BBToolbarItem.BBToolbarItemDisplayStyles.ShowText
                                End If
                            End If
                        Else
                            tbi = New BBComTBItem(ic, sc)
                            buttons.Add("ITEM" & itbi.ToString, tbi)
                        End If
                        tbi.TabStop = False
                        itbi += 1
                    Next
                Next
            End With
        End Sub

        Public ReadOnly Property HideCommandTextOn() As ArrayList
            Get
                ' Recreated on demand, so callers can always add ids to the returned list.
                If mHideText Is Nothing Then mHideText = New ArrayList
                Return mHideText
            End Get
        End Property

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Application.Idle is a static event and would keep this control reachable and rebuild
            ' it after disposal.
            If disposing Then
                RemoveHandler System.Windows.Forms.Application.Idle, AddressOf HandleTurnSuspendOff
                RemoveHandler _SrcProvider.OnStateChange, AddressOf HandleStateChange
                If mCommands IsNot Nothing Then mCommands.Detach()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Public Sub ForceRebuild()
            HandleTurnSuspendOff(Me, EventArgs.Empty)
        End Sub

        Protected Friend Overrides Sub calcLayout()
            'Setting SuspendLayout causes a deadlock on repositioning the toolbar
            'if not a child of the parent form
            If Not mbSuspend Then MyBase.calcLayout()
        End Sub

        Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)
            'Setting SuspendLayout causes a deadlock on repositioning the toolbar
            'if not a child of the parent form
            If Not mbSuspend Then MyBase.OnLayout(levent)
        End Sub
    End Class

End Namespace
