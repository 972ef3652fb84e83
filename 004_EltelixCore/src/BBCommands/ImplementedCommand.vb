' Represents one command slot, identified by a category path and an ID, that merges every
' BBCommand registered for it into one command summarizing them. Merged commands are kept in a
' list, and each state change or detach among them recomputes the combined properties through
' SetSettings. Child commands are not stored here but fetched from the provider under
' ChildCategoryName; they drive default-command lookup, shortcut dispatch and grouping. Provider
' changes raised while notifications are suspended are folded into one state change.
Imports System
Imports Eltelix.Core.Collections

Namespace BBCommands
    ' classes that inheirit from this command and overriden commands are not 
    ' initialized unless they are created explicitly.  This is to avoid unncesssary
    ' BBCommand implementations.
    <Serializable()> Public Class ImplementedCommand
        Inherits BBCommand
        ''' <summary>
        ''' Holds the merged commands in merge order, newest last; most methods scan it from the
        ''' end, so later merges take priority. NonSerialized fields come back as Nothing after
        ''' deserialization.
        ''' </summary>
        <NonSerialized()> Private mList As ArrayList
        <NonSerialized()> Private mCatName As String
        ''' <summary>
        ''' Holds the old state for the batched change event, captured while the provider is
        ''' suspended. It is Nothing when no change is pending.
        ''' </summary>
        <NonSerialized()> Private CachedProps As BBCommandProperties


#Region "Public Properties"

        Public ReadOnly Property Provider() As BBCommandProvider
            Get
                Return (MyBase.Provider)
            End Get
        End Property

        ''' <summary>
        ''' True when any child under ChildCategoryName is visible, regardless of its enabled state.
        ''' </summary>
        Public ReadOnly Property ContainsVisibleChild() As Boolean
            Get
                For Each ImpCmd As BBCommand In ImplementedCommands()
                    If ImpCmd.Visible Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        Public ReadOnly Property CategoryName() As String
            Get
                Return mCatName
            End Get
        End Property

        ''' <summary>
        ''' Mirrors the provider's flag and ignores assignments; with no provider the getter falls
        ''' through and returns False.
        ''' </summary>
        Public Overrides Property SuspendNotifications() As Boolean
            Get
                If Not Provider Is Nothing Then
                    Return Provider.SuspendNotifications
                End If
            End Get
            Set(ByVal Value As Boolean)
            End Set
        End Property

        Public ReadOnly Property ChildCategoryName() As String
            Get
                ' The children's category is this command's own path: category MENUROOT with ID
                ' FILE gives MENUROOT.FILE.
                Return (BBComHelper.BuildCategory(New String() {mCatName, ID}))
            End Get
        End Property
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Scans children from last to first, so when several are marked default the last one's ID
        ''' wins. Returns an empty string when none is. Children must be ImplementedCommand
        ''' instances, or the DirectCast throws.
        ''' </summary>
        Public Function DefaultCommandID() As String
            Dim cmd As ImplementedCommand
            Dim imps As ArrayList = ImplementedCommands()

            ' aggressively probing for default commands
            For r As Integer = imps.Count - 1 To 0 Step -1
                cmd = DirectCast(imps(r), ImplementedCommand)
                If cmd.IsDefault Then
                    Return (cmd.ID)
                End If
            Next
            Return ("")
        End Function

        Public Function InvokeDefaultCommand() As Boolean
            Dim cmd As ImplementedCommand
            Dim imps As ArrayList = ImplementedCommands()
            Dim Ret As Boolean = True

            ' aggressively probing for default commands
            For r As Integer = imps.Count - 1 To 0 Step -1
                cmd = DirectCast(imps(r), ImplementedCommand)
                If cmd.IsDefault Then
                    ' Or does not short-circuit and Ret is always True, so the result is True
                    ' whenever the default child is enabled, whatever its click returns. A
                    ' disabled default child is not clicked and yields False, and other default
                    ' children are not tried.
                    Return (cmd.Enabled AndAlso (cmd.InvokeClick() Or Ret))
                End If
            Next
            Return (False)
        End Function

#End Region

#Region "Private Methods"

        Private Sub HandleStateChange(ByVal sender As Object, ByVal args As BBCommandStateChangeArgs)
            SetSettings()
        End Sub

        Private Sub HandleProviderStateChange(ByVal sender As Object, ByVal args As System.EventArgs)
            ' Each provider change during suspension overwrites the snapshot, so the stored props
            ' are those current at the last suspended change.
            If Provider.SuspendNotifications Then
                CachedProps = LocalProps.Clone
                GoTo exit_now
            End If

            ' On the first unsuspended change, the pending snapshot is reported as the old state
            ' and then cleared, so one event covers the whole suspended batch.
            If Not CachedProps Is Nothing Then
                InvokeStateChange(New BBCommandStateChangeArgs(CachedProps, LocalProps))
                CachedProps = Nothing
            End If
exit_now:
        End Sub

        Private Sub HandleDynRemove(ByVal sender As Object, ByVal args As BBCommandDetachArgs)
            ' Detach notices naming another provider are ignored; a Nothing FromProvider is
            ' accepted as well.
            Dim recv As Boolean = (args.FromProvider Is Nothing OrElse args.FromProvider Is Provider)
            If recv Then
                Dim cmd As BBCommand = DirectCast(sender, BBCommand)
                If mList.Contains(cmd) Then
                    RemoveHandler cmd.StateChanged, AddressOf Me.HandleStateChange
                    RemoveHandler cmd.OnDetach, AddressOf Me.HandleDynRemove
                    mList.Remove(cmd)
                    SetSettings()
                End If

                ' This check runs even when the sender was not in the list, so the command
                ' detaches itself whenever no merged commands remain.
                If mList.Count <= 0 Then
                    InvokeDetach(Nothing)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Scanning newest first, it prefers a command that is both visible and enabled, then the
        ''' newest visible one, then the newest non-Nothing one. FirstEnabled holds that last
        ''' fallback without regard to Enabled. Returns Nothing for an empty list.
        ''' </summary>
        Public Function GetActive() As BBCommand
            Dim cmd As BBCommand
            Dim i As Integer
            Dim FirstEnabled As BBCommand
            Dim FirstVisible As BBCommand

            If Not mList Is Nothing Then
                For i = mList.Count - 1 To 0 Step -1
                    cmd = DirectCast(mList(i), BBCommand)
                    If Not cmd Is Nothing Then
                        If FirstEnabled Is Nothing Then FirstEnabled = cmd
                        If cmd.Visible Then
                            If FirstVisible Is Nothing Then FirstVisible = cmd
                            If cmd.Enabled Then
                                FirstVisible = cmd
                                Exit For
                            End If
                        End If
                    End If
                Next
                If FirstVisible Is Nothing Then
                    FirstVisible = FirstEnabled
                End If
            End If
            Return (FirstVisible)
        End Function

        Private Sub SetSettings()
            Dim cmd As BBCommand
            ' Handler is cleared so that it comes from the newest merged command that has one, not
            ' from the local props.
            Dim cmdprops As BBCommandProperties = LocalProps.Clone(True)
            Dim i As Integer
            cmdprops.Handler = Nothing
            If Not mList Is Nothing Then
                For i = mList.Count - 1 To 0 Step -1
                    cmd = DirectCast(mList(i), BBCommand)
                    With cmd
                        ' start with enability and that kind of stuff 
                        If .Enabled Then cmdprops.Enabled = True
                        If .Visible Then cmdprops.Visible = True
                        If .Checked Then cmdprops.Checked = True
                        If .IsDefault Then cmdprops.IsDefault = True

                        ' handle text settings
                        If cmdprops.Text.Length <= 0 Then cmdprops.Text = .Text
                        If Not .Text.Equals(.ShortText) Then
                            If cmdprops.ShortText Is Nothing Then
                                cmdprops.ShortText = .ShortText
                            End If
                        End If
                        If cmdprops.Grouping.Length <= 0 Then cmdprops.Grouping = .Grouping

                        ' handle image key
                        If cmdprops.ImageKey.Length <= 0 Then cmdprops.ImageKey = .ImageKey

                        ' handle info text
                        If cmdprops.InfoText.Length <= 0 Then cmdprops.InfoText = .InfoText

                        If cmdprops.Shortcut = 0 Then cmdprops.Shortcut = .Shortcut

                        If cmdprops.Handler Is Nothing Then cmdprops.Handler = .ClickHandler
                    End With
                Next
            End If

            SetProperties(cmdprops)
        End Sub

#End Region

#Region "Event Handlers"
        ''' <summary>
        ''' Runs whenever this command raises OnDetach, including the self-detach when the list
        ''' empties, and drops every subscription this instance made.
        ''' </summary>
        Private Sub ImplementedCommand_OnDetach(ByVal sender As Object, ByVal args As Eltelix.Core.BBCommands.BBCommandDetachArgs) Handles Me.OnDetach
            Dim cmd As BBCommand
            For Each cmd In mList
                RemoveHandler cmd.StateChanged, AddressOf Me.HandleStateChange
                RemoveHandler cmd.OnDetach, AddressOf Me.HandleDynRemove
            Next
            RemoveHandler Provider.OnStateChange, AddressOf Me.HandleProviderStateChange
            mList.Clear()
        End Sub
#End Region

#Region "Public Methods"

        Public Function InvokeShortcut(ByVal ShortCutKey As System.Windows.Forms.Shortcut) As Boolean
            Dim imp As ImplementedCommand
            ' A None key is rejected before any comparison, so commands without a shortcut are
            ' never triggered by it.
            If ShortCutKey = System.Windows.Forms.Shortcut.None Then
                Return (False)
            End If
            ' A match on this command wins and reports True whatever InvokeClick returns.
            ' Otherwise children are searched depth first, and the first one to handle the key
            ' stops the search.
            If Shortcut = ShortCutKey And Enabled Then
                InvokeClick()
                Return (True)
            End If

            For Each imp In ImplementedCommands()
                If imp.InvokeShortcut(ShortCutKey) Then
                    Return (True)
                End If
            Next
            Return (False)
        End Function

        Public Function ImplementedCommands() As ArrayList
            Dim ChildCat As String = ChildCategoryName
            If Not Provider Is Nothing AndAlso Not ChildCat Is Nothing Then
                Return (Provider.ImplementedCommands(ChildCat))
            End If
            ' With no provider the result is a new empty list rather than Nothing.
            Return (New ArrayList)
        End Function

        ''' <summary>
        ''' Buckets children by the text before the first dot of their Grouping. An ungrouped child
        ''' joins the current default bucket, which starts as DFG1 and, after each grouped child,
        ''' becomes DFG plus that child's position. For example, groupings '', '', 'A.1', '', 'B',
        ''' 'A.2' give buckets DFG1 {1,2}, A {3,6}, DFG3 {4}, B {5}. Inside a bucket children are
        ''' grouped by full Grouping key, and buckets emptied by hidden children are dropped.
        ''' </summary>
        Public Function GroupedVisibleBBCommands(ByVal HiddenCmds As ArrayList) As ArrayList
            Const DefaultPrefix As String = "DFG1"
            Dim ImpList As ArrayList = ImplementedCommands()
            Dim imp As ImplementedCommand
            Dim iCount As Integer = ImpList.Count
            Dim ordgroup As OrderedHash
            Dim groupedhash As New OrderedHash
            Dim fso As Boolean
            Dim ikey As String
            Dim orderkey As String = DefaultPrefix
            Dim indexer As Integer
            Dim ImpOrdered As ArrayList
            Dim ImpOrderedTemp As ArrayList
            Dim ggroup As OrderedHash
            Dim iCounter As Integer
            For Each imp In ImpList
                iCounter += 1
                ikey = imp.Grouping
                If Len(ikey) > 0 Then
                    indexer = ikey.IndexOf(".")
                    If indexer > -1 Then
                        orderkey = ikey.Substring(0, indexer)
                    Else
                        orderkey = ikey
                    End If
                    fso = False
                End If
                If groupedhash.ContainsKey(orderkey) Then
                    ordgroup = DirectCast(groupedhash.Item(orderkey), OrderedHash)
                Else
                    ordgroup = New OrderedHash(iCount)
                    groupedhash.Add(orderkey, ordgroup)
                End If
                If Not ordgroup.ContainsKey(ikey) Then
                    ordgroup.Add(ikey, New OrderedHash())
                End If
                ordgroup = DirectCast(ordgroup.Item(ikey), OrderedHash)
                If imp.Visible OrElse HiddenCmds Is Nothing Then
                    ' The keys are unique running counts, so no child overwrites another within a
                    ' subgroup.
                    ordgroup.Add(ordgroup.Count.ToString, imp)
                Else
                    HiddenCmds.Add(imp)
                End If
                If Not fso Then
                    fso = True
                    orderkey = "DFG" & iCounter.ToString
                End If

            Next
            ImpOrdered = New ArrayList((iCount))

            For Each ordgroup In groupedhash
                ImpOrderedTemp = New ArrayList()
                For Each ggroup In ordgroup
                    ImpOrderedTemp.AddRange(ggroup.List)
                Next
                If ImpOrderedTemp.Count > 0 Then
                    ImpOrdered.Add(ImpOrderedTemp)
                End If
            Next
            Return (ImpOrdered)
        End Function

        Public Function GroupedBBCommands(ByVal IncludeHidden As Boolean) As ArrayList
            If IncludeHidden Then
                Return (GroupedVisibleBBCommands(Nothing))
            End If
            ' A throwaway list collects the hidden children so they are left out; passing Nothing
            ' instead keeps them all.
            Return (GroupedVisibleBBCommands(New ArrayList))
        End Function

        ''' <summary>
        ''' Nothing and already merged commands are ignored, so merging twice does not double the
        ''' event subscriptions.
        ''' </summary>
        Public Sub Merge(ByVal cmd As BBCommand)
            If cmd Is Nothing OrElse mList.Contains(cmd) Then Return
            mList.Add(cmd)

            AddHandler cmd.StateChanged, AddressOf HandleStateChange
            AddHandler cmd.OnDetach, AddressOf HandleDynRemove
            SetSettings()
        End Sub

        Public Overrides Function InvokeClick() As Boolean
            ' mList is Nothing after deserialization, since it is NonSerialized, and the base
            ' click is used then.
            If mList Is Nothing Then
                Return (MyBase.InvokeClick())
            End If
            Dim i As Integer
            Dim cmd As BBCommand
            For i = mList.Count - 1 To 0 Step -1
                cmd = DirectCast(mList(i), BBCommand)
                ' Tries the newest enabled command first and stops at the first whose click
                ' returns True; if none does, the base click runs.
                If cmd.Enabled AndAlso cmd.InvokeClick() Then
                    Return (True)
                End If
            Next
            Return (MyBase.InvokeClick())
        End Function
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Provider must be assigned before the handler is attached, because AddHandler reads
        ''' Me.Provider and would throw on Nothing. Seeding CachedProps makes the first unsuspended
        ''' provider change raise a state change.
        ''' </summary>
        Friend Sub New(ByVal CategoryName As String, ByVal ID As String, ByVal Provider As BBCommandProvider)
            MyBase.New(ID, Nothing)
            mCatName = CategoryName
            MyBase.Provider = Provider
            CachedProps = LocalProps.Clone
            AddHandler Me.Provider.OnStateChange, AddressOf Me.HandleProviderStateChange
            mList = New ArrayList(1)
        End Sub

#End Region

    End Class
End Namespace
