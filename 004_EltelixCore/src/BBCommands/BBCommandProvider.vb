Option Strict On
Option Explicit On
Imports System.Windows.Forms
Imports Eltelix.Core.BBCommands
Namespace BBCommands
Public Class BBCommandProvider
    Implements IDisposable

    '****************************************************************************
    'Creates and eventually destroys cascading BBCommand Objects and ESCategorizes
    '   them into a category and branch strucutre.
    'Provides mechanism to implement commands that can be used for identical
    '   purposes in separate areas of code.
    'Preserves the "UI - affecting nature" of command objects.
    '****************************************************************************

    Public Event OnProviderDetach(ByVal sender As Object, ByVal args As EventArgs)
    Public Event OnDetach(ByVal sender As Object, ByVal args As EventArgs)
    Public Event OnStateChange(ByVal sender As Object, ByVal args As EventArgs)

    Public Event OnNewContent(ByVal sender As Object, ByVal args As EventArgs)
    '****************************************************************************
    'Provider's unique ID is used when constructing the partial key names
    'and command IDs of any implemented commands.
    Dim msID As String
    Public Property ID() As String
        Get
            Return msID
        End Get
        Set(ByVal Value As String)
            msID = Value
        End Set
    End Property
    '****************************************************************************
    Public Sub New(Optional ByVal ID As String = "")
        mOwnedCommands = New Eltelix.Core.Collections.OrderedHash
        mSetCatAliasCat = New Hashtable
        mAttachedProviders = New Eltelix.Core.Collections.OrderedHash
        mCategories = New Eltelix.Core.Collections.OrderedHash
        msID = ID
    End Sub
    '****************************************************************************
    '****************************************************************************
    '****************************************************************************
    Public Function Category(ByVal ParamArray CategoryNames() As String) As BBCommands.BBCommandCategory
        ' A new BBCommandCategory bound to this provider on every call. Nothing is cached.
        Return New BBCommands.BBCommandCategory(CategoryNames, Me)
    End Function
    '***********************************************************************
    Public Sub ClearCommands()
        'Remove any previously implemened Commands
        If mImpBBCommands IsNot Nothing Then mImpBBCommands.Clear()
        ' The root is detached but kept, so ImplementRoot returns the same instance afterwards.
        If mImpCmdRoot IsNot Nothing Then mImpCmdRoot.InvokeDetach(Nothing)
        ' Snapshot first, then empty the collections, so each InvokeDetach runs against a provider
        ' that no longer lists the command.
        Dim cloneCmds As System.Collections.ArrayList = CType(mOwnedCommands.List.Clone, System.Collections.ArrayList)
        'clear the hash of all owned commands and/or categories
        mOwnedCommands.Clear()
        mCategories.Clear()
        For Each cmd As BBCommands.BBCommand In cloneCmds
            cmd.InvokeDetach(Nothing)
        Next
    End Sub
    '****************************************************************************
    Public Sub Detach()
        'Notify that this Provider is to be completely detached from control environments
        '  (UI only).
        '  Fire the partial detach event which will clean up UI stuff.
        '  Then, clear out the command objects.
        RaiseEvent OnDetach(Me, New System.EventArgs)
        ' Runs after OnDetach, so listeners still see the commands when they react. Parents
        ' subscribed through HandleProviderDetach drop this provider at that point.
        ClearCommands()
        For Each prv As BBCommandProvider In mAttachedProviders
            RemoveHandler prv.OnNewContent, AddressOf HandleNewContent
            RemoveHandler prv.OnProviderDetach, AddressOf HandleDetachContent
            RemoveHandler prv.OnDetach, AddressOf HandleProviderDetach
        Next
        mAttachedProviders.Clear()
        mSetCatAliasCat.Clear()
    End Sub
    '****************************************************************************
    '****************************************************************************
    '****************************************************************************
#Region "Adding New Commands"
    '****************************************************************************
    '****************************************************************************
    'This method can be used by UI-specific extender Providers to create
    '  "template" commands that allow for setting of default Command property
    '  values.
    'Template commands are not actually part of the provider.  A template cmd
    '  is created and then CategorizeBBCommand is called with the TemplateCmd
    '  boolean flag set - causing different code behavior.
    Public Function AddTemplateCommand( _
       ByVal CategoryName As String, _
       ByVal ID As String, _
       ByVal Text As String, _
       ByVal Grouping As String, _
       ByVal Enabled As Boolean, _
       ByVal Visible As Boolean, _
       ByVal Checked As Boolean, _
       ByVal ImageKey As String, _
       ByVal IsDefault As Boolean, _
       ByVal Shortcut As Shortcut) As BBCommands.BBCommand

        Return CategorizeBBCommand(CategoryName, _
                                   New BBCommands.BBCommand(ID, _
                                        Text, Enabled, Visible, Checked, _
                                        Grouping, ImageKey, IsDefault, _
                                        Shortcut, Nothing), _
                                    True)
    End Function
    '****************************************************************************
    Public Function AddTemplateCommand( _
       ByVal CategoryNames() As String, _
       ByVal ID As String, _
       ByVal Text As String, _
       ByVal Grouping As String, _
       ByVal Enabled As Boolean, _
       ByVal Visible As Boolean, _
       ByVal Checked As Boolean, _
       ByVal ImageKey As String, _
       ByVal IsDefault As Boolean, _
       ByVal Shortcut As Shortcut) As BBCommands.BBCommand

        Dim Cmd As New BBCommands.BBCommand(ID, _
                                        Text, Enabled, Visible, Checked, _
                                        Grouping, ImageKey, IsDefault, _
                                        Shortcut, Nothing)
        ' The same instance goes into every category. Notifications are not suspended here, so
        ' each newly added category raises its own event.
        For Each Category As String In CategoryNames
            CategorizeBBCommand(Category, Cmd, True)
        Next
        Return Cmd
    End Function
    '****************************************************************************
    '****************************************************************************
    Public Function CreateCommand( _
    ByVal ID As String, _
    ByVal Text As String, _
    ByVal Grouping As String, _
    ByVal Enabled As Boolean, _
    ByVal Visible As Boolean, _
    ByVal Checked As Boolean, _
    ByVal ImageKey As String, _
    ByVal IsDefault As Boolean, _
    ByVal Shortcut As Shortcut, _
    ByVal Handler As EventHandler) As BBCommands.BBCommand
        'General purpose command creation method.
        Return AddCommand(New BBCommand(ID, Text, _
                          Enabled, Visible, Checked, _
                          Grouping, ImageKey, IsDefault, _
                          Shortcut, Handler))
    End Function
    '****************************************************************************
    Public Function CreateCommand(ByVal ID As String, _
    ByVal Text As String, _
    ByVal Grouping As String, _
    ByVal Enabled As Boolean, _
    ByVal Visible As Boolean, _
    ByVal Checked As Boolean, _
    ByVal Handler As EventHandler) As BBCommands.BBCommand
        ' Defaults: no image key, not default, no shortcut.
        Return CreateCommand(ID, Text, Grouping, Enabled, Visible, Checked, "", False, Shortcut.None, Handler)
    End Function
    Public Function CreateCommand(ByVal ID As String, _
    ByVal Text As String, _
    ByVal Grouping As String, _
    ByVal Enabled As Boolean, _
    ByVal Visible As Boolean, _
    ByVal Handler As EventHandler) As BBCommands.BBCommand
        Return CreateCommand(ID, Text, Grouping, Enabled, Visible, False, Handler)
    End Function
    '****************************************************************************
    Public Function CreateCommand(ByVal ID As String, _
                                     ByVal Text As String, _
                                     ByVal Grouping As String, _
                                       ByVal Enabled As Boolean, _
                                       ByVal Handler As EventHandler) As BBCommands.BBCommand
        Return CreateCommand(ID, Text, Grouping, Enabled, True, False, Handler)
    End Function

    '****************************************************************************
    Public Function CreateCommand(ByVal ID As String, _
                                        ByVal Text As String, _
                                        ByVal Grouping As String, _
                                        ByVal Handler As EventHandler) As BBCommands.BBCommand
        Return CreateCommand(ID, Text, Grouping, True, True, False, Handler)
    End Function
    '****************************************************************************
    Public Function CreateCommand(ByVal ID As String, _
                                        ByVal Text As String, _
                                        ByVal Handler As EventHandler) As BBCommands.BBCommand
        Return CreateCommand(ID, Text, "", True, True, False, Handler)
    End Function

    '****************************************************************************
    Public Function CreateCommand(ByVal ID As String, _
                                        ByVal Handler As EventHandler) As BBCommands.BBCommand
        ' Text is Nothing here, not "".
        Return CreateCommand(ID, Nothing, "", True, True, False, Handler)
    End Function
    '****************************************************************************
    '****************************************************************************
#End Region
    '****************************************************************************
    Public Function Item(ByVal ID As String) As BBCommand
        'Format is:  "CategoryName.CommandID"
        Return CType(mOwnedCommands.Item(ID), BBCommand)
    End Function
    '****************************************************************************
    Private Function OneOfMyCommands(ByVal cmd As BBCommand) As Boolean
        '  Check if this is one of MY Commands.
        If cmd Is Nothing Then Return False
        ' Falls through to False for commands owned by another provider or by none.
        If cmd.Provider Is Me Then Return True
    End Function
    '****************************************************************************
    Public Function AddCommand(ByVal cmd As BBCommand) As BBCommand
        'Ensure that command belongs to this provider:
        If cmd.Provider Is Nothing Or cmd.Provider Is Me Then
            ' Added before Provider is set, so a failing Add leaves the command's Provider
            ' unchanged.
            mOwnedCommands.Add(cmd.ID, cmd)
            cmd.Provider = Me
        Else
            'This command is already owned by another provider.
            'Do Not modify or store the command.
            Throw New ArgumentException("Command objects cannot belong to more than one Provider")
        End If
        Return cmd
    End Function
    '****************************************************************************
    Public Function IDExists(ByVal ID As String) As Boolean
        ' Keys are exactly the cmd.ID values used by AddCommand.
        Return mOwnedCommands.ContainsKey(ID)
    End Function
    '****************************************************************************
    'This function makes this provider the command's owner provider
    'AND makes the command belong to the specified category. Its
    'primary mission is to allow categorization of multi-category commands
    Private Function CategorizeBBCommand(ByVal CategoryName As String, ByVal cmd As BBCommand, ByVal TemplateCmd As Boolean) As BBCommand
        If cmd Is Nothing Then Return Nothing
        '  Check if this is one of MY Commands.  If it's not
        '   ADD it to the list (add invokes our categorization if needed as well)
        If TemplateCmd = False AndAlso Not OneOfMyCommands(cmd) Then
            '  Is it someone else's?  If so, bail
            If Not cmd.Provider Is Nothing Then Return Nothing
            '  We own it now...
            AddCommand(cmd)
        End If
        Dim bNewContent As Boolean
        ' With a Nothing category the command is only owned, not categorized.
        If Not CategoryName Is Nothing Then
            Dim lCmds As ArrayList
            '  Assign it to the category
            If mCategories.ContainsKey(CategoryName) Then
                lCmds = CType(mCategories.Item(CategoryName), ArrayList)
            Else
                lCmds = New ArrayList(1)
                mCategories.Add(CategoryName, lCmds)
            End If
            If Not lCmds.Contains(cmd) Then
                lCmds.Add(cmd)
                bNewContent = True
            End If
        End If
        ' The event is raised only when the command is new to that category.
        If bNewContent Then
            InvokeNewContentEvent(New String() {CategoryName})
        End If
        Return cmd
    End Function
    '****************************************************************************
    Protected Friend Function CategorizeBBCommand(ByVal CategoryNames As String(), ByVal cmd As BBCommand) As BBCommand
        If cmd Is Nothing Then Return Nothing
        ' Suspended so categorizing into several names produces one combined event when
        ' notifications resume.
        SuspendNotifications = True
        For Each Category As String In CategoryNames
            CategorizeBBCommand(Category, cmd, False)
        Next
        SuspendNotifications = False
        Return cmd
    End Function
    '****************************************************************************
    '****************************************************************************
    Private Function BuildPrvKey(ByVal Prv As BBCommandProvider) As String
        If Prv Is Nothing Then Return Nothing
        ' Default attach key built from the hash code, for example a hash code of 12345 gives
        ' "@hash12345".
        Return "@hash" + Prv.GetHashCode.ToString
    End Function
    '****************************************************************************
    Public Function ContainsProvider(ByVal Provider As BBCommandProvider) As Boolean
        ' Checks this provider, the default key, the attached values, then recurses depth-first
        ' into each attached provider. Falls through to False.
        If Provider Is Nothing Then Return False
        If Provider Is Me Then Return True
        'Might require a performance upgrade.
        If mAttachedProviders.ContainsKey(BuildPrvKey(Provider)) Then Return True
        If mAttachedProviders.Contains(Provider) Then Return True
        For Each PossParent As BBCommandProvider In mAttachedProviders
            If PossParent.ContainsProvider(Provider) Then Return True
        Next
    End Function
    '****************************************************************************
    '****************************************************************************
    '****************************************************************************
    Default Protected Friend ReadOnly Property AttachedProvider(ByVal Key As String) As BBCommandProvider
        Get
            ' Returns Nothing for an unknown key.
            If mAttachedProviders.ContainsKey(Key) Then
                Return CType(mAttachedProviders.Item(Key), BBCommandProvider)
            End If
        End Get
    End Property
    '****************************************************************************
    Public Sub AttachProvider(ByVal Provider As BBCommandProvider)
        'Ensure that the specified provider is included,
        'But if the specified provider is already included as a kid or grandkid, then 
        '     NO need to include it.
        'NEEDS to invoke NewContentEvent unless SuspendNotification is True
        AttachProvider(Provider, BuildPrvKey(Provider))
    End Sub
    Public Sub AttachProvider(ByVal Provider As BBCommandProvider, ByVal Key As String)
        'Ensure that the specified provider is included,
        'But if the specified provider is already included as a kid or grandkid, then 
        '     NO need to include it.
        'NEEDS to invoke NewContentEvent unless SuspendNotification is True
        If Provider Is Nothing Then Return
        ' Searches the whole attach tree, so a provider already present as a grandchild is not
        ' added again and its commands are not merged twice.
        If ContainsProvider(Provider) OrElse Provider.ContainsProvider(Me) Then Return
        CoreAttachProvider(False, Provider, Key)
        '  Raise a NewContentEvent
        If Not (Provider Is Nothing) Then
            ' mAffectedCats is passed ByRef and is created if it is Nothing. The new provider's
            ' categories, including those of its own attached providers, are listed in the event.
            ' Duplicates are removed by ProvCategoryEventArgs.
            Provider.GetAllCategories(mAffectedCats)
        End If
        InvokeNewContentEvent()
    End Sub
    ''' <summary>
    ''' Adds this provider's categories, then those of every attached provider. Duplicates are kept.
    ''' </summary>
    Friend Sub GetAllCategories(ByRef list As ArrayList)
        If list Is Nothing Then
            list = New ArrayList
        End If
        list.AddRange(mCategories.Keys)
        For Each attprv As BBCommandProvider In mAttachedProviders
            attprv.GetAllCategories(list)
        Next
    End Sub
    '****************************************************************************
    Public Sub DetachProvider(ByVal Provider As BBCommandProvider)
        'Tell the provider to shut down its controls/menus of OTHER providers.
        'Provider should require another "AttacProvider" method to be called to reattach it.
        CoreAttachProvider(True, Provider, Nothing)
    End Sub
    '****************************************************************************
    Public Sub DetachProvider(ByVal Key As String)
        'Tell the provider to shut down its controls/menus of OTHER providers.
        'Provider should require another "AttacProvider" method to be called to reattach it.
        If mAttachedProviders.ContainsKey(Key) Then
            DetachProvider(CType(mAttachedProviders.Item(Key), BBCommandProvider))
        End If
    End Sub
    '****************************************************************************
    'This is used in cases where "Me.Me" is needed.
    'Namely, during setting of CategoryMap locations
    Public ReadOnly Property Self() As BBCommandProvider
        Get
            Return Me
        End Get
    End Property
    '****************************************************************************
    Public Sub ClearAttachedProviders()
        'Might need performance boost here.
        For CountDown As Integer = mAttachedProviders.Count - 1 To 0 Step -1
            DetachProvider(CType(mAttachedProviders.Item(CountDown), BBCommandProvider))
        Next
        mAttachedProviders.Clear()
        mSetCatAliasCat.Clear()
    End Sub
    '****************************************************************************
    Protected Friend Sub SetCategoryAlias(ByVal ProviderKey As String, ByVal LocalCategoryName As String, _
                                ByVal MapToCategoryName As String)
        If mAttachedProviders.ContainsKey(ProviderKey) Then
            SetCategoryAlias(CType(mAttachedProviders.Item(ProviderKey), BBCommandProvider), LocalCategoryName, MapToCategoryName)
        End If
    End Sub
    '****************************************************************************
    Private Function CoreAttachProvider(ByVal bRemove As Boolean, _
                     ByVal prv As BBCommandProvider, ByVal Key As String) As Boolean
        '---------------------------------------------------------
        'Manages all outside Providers by adding self as a subscriber.
        If prv Is Nothing Then Return False
        ' Always unsubscribe first, so attaching again never leaves a duplicate subscription.
        ' Removing a handler that was never added is a no-op.
        Try
            RemoveHandler prv.OnNewContent, AddressOf HandleNewContent
            RemoveHandler prv.OnProviderDetach, AddressOf HandleDetachContent
            RemoveHandler prv.OnDetach, AddressOf HandleProviderDetach
        Catch

        End Try
        If bRemove Then
            'Don't remove from hash if key was included, because
            'Another object might be counting on it for making the menu.
            If mAttachedProviders.Contains(prv) Then
                prv.InvokePartialDetach(Me)
                RaiseEvent OnProviderDetach(prv, New System.EventArgs)
                mAttachedProviders.Remove(prv)
                If mSetCatAliasCat.ContainsKey(prv) Then
                    mSetCatAliasCat.Remove(prv)
                End If
                Return True
            End If
        Else
            If Key Is Nothing Then Key = BuildPrvKey(prv)
            mAttachedProviders.Add(Key, prv)
            AddHandler prv.OnNewContent, AddressOf HandleNewContent
            AddHandler prv.OnProviderDetach, AddressOf HandleDetachContent
            AddHandler prv.OnDetach, AddressOf HandleProviderDetach
            Return True
        End If
    End Function
    '****************************************************************************
    Protected Friend Sub SetCategoryAlias(ByVal Provider As BBCommandProvider, _
                                    ByVal LocalCategoryName As String, ByVal MapToCategoryName As String)
        'Sets aliases for attached providers (and for self)
        'Duplicate aliases are not added to the list (namely for multi-command cats)
        'Also, if the category is set to Map to an EMPTY STRING, then it will ONLY return
        'commands in that category.  Otherwise, any commands OWNED by this provider that
        'are set to point to the REAL category will be displayed with the created Alias
        'Relationship Information:
        'Hash#1 - Provider>Hash#2
        'Hash#2 - LocalCategoryName>List#1
        'List#1 - List of CategoryNames to Include Commands For
        '****************************************************************************
        If Provider IsNot Nothing AndAlso Not Me.ContainsProvider(Provider) AndAlso Not Provider.ContainsProvider(Me) Then CoreAttachProvider(False, Provider, Nothing)
        ' Aliases are kept only for directly attached providers or for this provider itself. A
        ' provider reachable only deeper in the tree gets no alias.
        If Not mAttachedProviders.Contains(Provider) AndAlso Not Provider Is Me Then Exit Sub
        ' mSetCatAliasCat(Provider)(LocalCategoryName) holds the list of that provider's category
        ' names to show under LocalCategoryName. For example, SetCategoryAlias(p, "File", "Edit")
        ' makes a request for "File" include p's "Edit" commands. Repeated targets are stored
        ' once.
        Dim PrvCatMaps As Hashtable
        If mSetCatAliasCat.ContainsKey(Provider) Then
            PrvCatMaps = CType(mSetCatAliasCat.Item(Provider), Hashtable)
        Else
            'If a hashtable exists for this provider, an alias has already
            'been set.  If it is not set, then it needs to be added...
            PrvCatMaps = New Hashtable(1)
            mSetCatAliasCat.Add(Provider, PrvCatMaps)
        End If
        Dim mapToList As ArrayList
        If PrvCatMaps.ContainsKey(LocalCategoryName) Then
            'If the map catname is not already in there, add it...
            mapToList = CType(PrvCatMaps.Item(LocalCategoryName), ArrayList)
        Else
            mapToList = New ArrayList(1)
            PrvCatMaps.Add(LocalCategoryName, mapToList)
        End If
        If Not mapToList.Contains(MapToCategoryName) Then
            mapToList.Add(MapToCategoryName)
        End If
        InvokeNewContentEvent(New String() {MapToCategoryName, LocalCategoryName})
    End Sub
    '****************************************************************************
    '****************************************************************************
    '****************************************************************************
    Public Function ImplementedCommands(ByVal CategoryName As String) As ArrayList
        'Return the merging of the previously implemented command properties
        '  the requested CategoryName represents the command/category to merge
        '  After collecting them up, Create IMPLEMENTED BBCommands with the neat data
        Dim MergeCats As New Eltelix.Core.Collections.OrderedHash(mCategories.Count)
        ' The result is only looked up under CategoryName. An empty list is returned when nothing
        ' merged.
        MergeCategories(MergeCats, CategoryName, Nothing, CategoryName, Nothing)
        If MergeCats.ContainsKey(CategoryName) Then
            Return GetImplementedCommands(CType(MergeCats.Item(CategoryName), ArrayList), CategoryName)
        End If
        Return New ArrayList
    End Function
    '****************************************************************************
    Public Function CmdIsSuspended(ByVal cmd As BBCommand) As Boolean
        ' Commands without a provider are never suspended. Otherwise suspended when this provider
        ' or any provider below it is suspended. Providers above it are not consulted.
        If cmd.Provider Is Nothing Then Return False
        If SuspendNotifications Then Return True
        For Each prv As BBCommandProvider In mAttachedProviders
            If prv.CmdIsSuspended(cmd) Then Return True
        Next
    End Function
    '****************************************************************************
    Public Property SuspendNotifications() As Boolean
        Get
            Return Me.mSuspendNotification.Value
        End Get
        Set(ByVal Value As Boolean)
            ' The pending event is sent only when ValueWillCauseChange reports a real change. It
            ' runs after the new value is stored, so it is raised if notifications are now off,
            ' and simply marked as pending again if they are still on.
            If mSuspendNotification.ValueWillCauseChange(Value) Then
                mSuspendNotification.Value = Value
                If mNeedNotifyNewContent Then InvokeNewContentEvent()
                RaiseEvent OnStateChange(Me, New EventArgs)
            Else
                mSuspendNotification.Value = Value
            End If
        End Set
    End Property
    '****************************************************************************
    '****************************************************************************
    Public ReadOnly Property Count() As Integer
        Get
            Return mOwnedCommands.Count
        End Get
    End Property
    '****************************************************************************
    Public ReadOnly Property ImplementRoot() As ImplementedCommand
        '****************************************************************************
        Get
            If mImpCmdRoot Is Nothing Then
                ' Created on first use, with a Nothing category and the ID "MENUROOT".
                mImpCmdRoot = New ImplementedCommand(Nothing, "MENUROOT", Me)
            End If
            Return mImpCmdRoot
        End Get
        '****************************************************************************
    End Property
    '****************************************************************************
    Public ReadOnly Property ImplementedCommand(ByVal CategoryPlusID As String) As ImplementedCommand
        Get
            Dim CategoryName, ID As String
            ID = BBComHelper.SplitIDFromCategory(CategoryPlusID, CategoryName)
            Dim MergeCats As New Eltelix.Core.Collections.OrderedHash(mCategories.Count)
            ' A top-level name (no category part) stands for that category, as ImplementRoot does.
            If CategoryName Is Nothing Then
                Return New ImplementedCommand(Nothing, ID, Me)
            Else
                MergeCategories(MergeCats, CategoryName, ID, CategoryName, ID)
                If MergeCats.ContainsKey(CategoryName) Then
                    Dim cmds As ArrayList = GetImplementedCommands(CType(MergeCats.Item(CategoryName), ArrayList), CategoryName)
                    If cmds.Count > 0 Then
                        '  then create composite implemented command
                        Return CType(cmds.Item(0), ImplementedCommand)
                    End If
                End If
                ' No matching command: a fresh ImplementedCommand is returned and it is not cached
                ' in mImpBBCommands.
                Return New ImplementedCommand(CategoryName, ID, Me)
            End If
        End Get
    End Property
    '****************************************************************************
    Private Sub doMergeCat(ByVal MergedCategories As Eltelix.Core.Collections.OrderedHash, ByVal CategoryName As String, _
                    ByVal ID As String, ByVal SrcCat As String, ByVal SrcID As String)
        If CategoryName Is Nothing Then
            '  Walk throug all categories, calling merge for each command
            Dim index As Integer
            ' index runs in step with the For Each, so the key is found by position. This relies
            ' on mCategories enumerating values in the same order as Keys.
            For Each cats As ArrayList In mCategories
                ' Empty categories are skipped, so no empty bucket is added to the result.
                If cats.Count > 0 Then
                    Dim key As String = CType(mCategories.Keys(index), String)
                    Dim mergedCats As ArrayList
                    If MergedCategories.ContainsKey(key) Then
                        mergedCats = CType(MergedCategories.Item(key), ArrayList)
                        mergedCats.Capacity = mergedCats.Count + cats.Count
                    Else
                        mergedCats = New ArrayList(cats.Count)
                        MergedCategories.Add(key, mergedCats)
                    End If
                    If ID Is Nothing Then
                        mergedCats.AddRange(cats)
                    Else
                        For Each cmd As BBCommand In cats
                            If cmd.ID = ID Then
                                mergedCats.Add(cmd)
                            End If
                        Next
                    End If
                End If
                index += 1
            Next
        Else
            '  walk through only that category
            '  merging the same category name from all contributors
            If mCategories.ContainsKey(CategoryName) Then
                Dim cmds As ArrayList = CType(mCategories.Item(CategoryName), ArrayList)
                If cmds.Count > 0 Then
                    Dim mergedCats As ArrayList
                    ' Stored under SrcCat, not CategoryName, so alias targets merge into the
                    ' requested bucket.
                    If MergedCategories.ContainsKey(SrcCat) Then
                        mergedCats = CType(MergedCategories.Item(SrcCat), ArrayList)
                        mergedCats.Capacity = mergedCats.Count + cmds.Count
                    Else
                        mergedCats = New ArrayList(cmds.Count)
                        MergedCategories.Add(SrcCat, mergedCats)
                    End If
                    If ID Is Nothing Then
                        mergedCats.AddRange(cmds)
                    Else
                        For Each cmd As BBCommand In cmds
                            If cmd.ID = ID Then
                                mergedCats.Add(cmd)
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub
    '****************************************************************************
    Friend Sub MergeCategories(ByVal MergedCategories As Eltelix.Core.Collections.OrderedHash, ByVal CategoryName As String, _
                   ByVal ID As String, ByVal SrcCat As String, ByVal SrcID As String)
        'Recursively bubbles up to the top merging all categories (or one?)
        doMergeCat(MergedCategories, CategoryName, ID, SrcCat, SrcID)
        '****************************************************************************
        '  Handle own remapped cats:
        If CategoryName IsNot Nothing AndAlso CategoryName.Length > 0 Then
            If mSetCatAliasCat.ContainsKey(Me) AndAlso CType(mSetCatAliasCat.Item(Me), Hashtable).ContainsKey(CategoryName) Then
                '  If REMAPPED TO BLANK CATEGORYNAME, then merge commands from other providers but NOT our not-remapped ones.
                '  that is merge based on the command map
                For Each MapToCat As String In CategoryMaps(Me, CategoryName)
                    doMergeCat(MergedCategories, MapToCat, ID, SrcCat, SrcID)
                Next
            End If
        ElseIf ID IsNot Nothing AndAlso mSetCatAliasCat.ContainsKey(Me) AndAlso CType(mSetCatAliasCat.Item(Me), Hashtable).ContainsKey(ID) Then
            '  Remapped our commands in the first place, SO merge via command name
            For Each MapToCat As String In CategoryMaps(Me, ID)
                doMergeCat(MergedCategories, CategoryName, MapToCat, SrcCat, SrcID)
            Next
        End If
        '****************************************************************************
        '  Handle other providers:
        For Each prv As BBCommandProvider In mAttachedProviders
            If CategoryName IsNot Nothing AndAlso CategoryName.Length > 0 Then
                If Not CategoryIsReMapped(prv, CategoryName) Then
                    '  If REMAPPED TO BLANK CATEGORYNAME, then don't merge their commands since
                    '  this provider intends NOT to display them.
                    For Each MapToCat As String In CategoryMaps(prv, CategoryName)
                        ' Recursion depth follows the attach tree. AttachProvider refuses
                        ' providers already reachable below this one.
                        prv.MergeCategories(MergedCategories, MapToCat, ID, SrcCat, SrcID)
                    Next
                End If
            ElseIf Not CategoryIsReMapped(prv, ID) Then
                For Each MapToCat As String In CategoryMaps(prv, ID)
                    prv.MergeCategories(MergedCategories, CategoryName, MapToCat, SrcCat, SrcID)
                Next
            End If
        Next
    End Sub
    '****************************************************************************
    '  Returns a list of mapped categors for the specified cat on
    '  the processed provider.  Uses the map and, if not actually mapped
    '  returns a one item array list with the same catname.
    Private Function CategoryMaps(ByVal prv As BBCommandProvider, ByVal CategoryName As String) As ArrayList
        '  Cat maps are stored in terms of the calling outer world.
        '  aka the cat map provider stores the map in terms of its own
        '       providers, NOT this providers names.
        If CategoryName IsNot Nothing AndAlso mSetCatAliasCat.ContainsKey(prv) Then
            Dim CatMaps As Hashtable = CType(mSetCatAliasCat.Item(prv), Hashtable)
            If CatMaps.ContainsKey(CategoryName) Then
                ' This is the stored alias list itself, not a copy. Callers only iterate it and
                ' must not change it.
                Return CType(CatMaps.Item(CategoryName), ArrayList)
            Else
                Dim sepPos As Integer = CategoryName.LastIndexOf(".")
                If sepPos > 0 Then
                    Dim strBase As String = CategoryName.Substring(0, sepPos)
                    Dim strEnd As String = CategoryName.Substring(sepPos)
                    ' Walks up one dotted level per pass. The loop ends when no further '.' is
                    ' found at a position above 0.
                    While sepPos >= 1
                        If CatMaps.ContainsKey(strBase) Then
                            If CategoryMaps Is Nothing Then CategoryMaps = New ArrayList
                            For Each item As String In CType(CatMaps.Item(strBase), ArrayList)
                                If item.Length > 0 Then
                                    CategoryMaps.Add(item + strEnd)
                                Else
                                    CategoryMaps.Add(strEnd.Substring(1))
                                End If
                            Next
                            Exit While
                        Else
                            sepPos = strBase.LastIndexOf(".")
                            If sepPos > 0 Then
                                strBase = CategoryName.Substring(0, sepPos)
                                strEnd = CategoryName.Substring(sepPos)
                            End If
                        End If
                    End While
                End If
            End If
        End If
        If CategoryMaps Is Nothing Then
            CategoryMaps = New ArrayList(1)
            CategoryMaps.Add(CategoryName)
        End If
        Return CategoryMaps
    End Function
    '****************************************************************************
    Private Function CategoryIsReMapped(ByVal prv As BBCommandProvider, ByVal CategoryName As String) As Boolean
        ' Always False, so every attached provider is merged in MergeCategories.
        Return False
    End Function
    '****************************************************************************
    Friend Sub InvokePartialDetach(ByVal SourceProvider As BBCommandProvider)
        'Each command will call the DetachCommand method.
        For Each prv As BBCommandProvider In mAttachedProviders
            prv.InvokePartialDetach(SourceProvider)
        Next
        For Each cmd As BBCommand In mOwnedCommands
            cmd.InvokeDetach(SourceProvider)
        Next
    End Sub
    '****************************************************************************
    Private Function GetImplementedCommands(ByVal BBCommandList As ArrayList, _
                  ByVal CategoryName As String) As ArrayList
        '****************************************************************************
        Dim cmdMergeHash As New Hashtable(BBCommandList.Count)
        Dim cmd As BBCommand, icmd As ImplementedCommand
        Dim BBCommandListAlias As New ArrayList(BBCommandList.Count)
        Dim ImpKey As String
        If mImpBBCommands Is Nothing Then mImpBBCommands = New Hashtable(10)
        For Each cmd In BBCommandList
            If cmdMergeHash.ContainsKey(cmd.ID) Then
                '  Merge this form with our other one...
                icmd = CType(cmdMergeHash.Item(cmd.ID), ImplementedCommand)
            Else
                ImpKey = String.Join(".", New String() {CategoryName, cmd.ID})
                If mImpBBCommands.ContainsKey(ImpKey) Then
                    '  Previously Implemented
                    icmd = CType(mImpBBCommands.Item(ImpKey), ImplementedCommand)
                Else
                    '  Implement It!
                    icmd = New ImplementedCommand(CategoryName, cmd.ID, Me)
                    mImpBBCommands.Add(ImpKey, icmd)
                End If
                cmdMergeHash.Add(cmd.ID, icmd)
                BBCommandListAlias.Add(icmd)
            End If
            ' Runs for the first contributor too, not only for duplicates.
            icmd.Merge(cmd)
        Next
        Return BBCommandListAlias
    End Function
    '****************************************************************************
    Private Sub HandleNewContent(ByVal sender As System.Object, ByVal args As System.EventArgs)
        ' Only providers still in this tree are relayed. Category names are passed on as the
        ' sender reported them, with no aliases applied. Without a category list, all of the
        ' sender's categories are reported.
        If ContainsProvider(CType(sender, BBCommandProvider)) And sender IsNot Me Then
            If TypeOf args Is ProvCategoryEventArgs Then
                InvokeNewContentEvent(CType(args, ProvCategoryEventArgs).Categories)
            Else
                CType(sender, BBCommandProvider).GetAllCategories(mAffectedCats)
                InvokeNewContentEvent()
            End If
        End If
    End Sub
    '****************************************************************************
    '****************************************************************************
    '****************************************************************************
    Private mNeedNotifyNewContent As Boolean
    ''' <summary>
    ''' Names waiting for the next OnNewContent. Nothing until first needed.
    ''' </summary>
    Private mAffectedCats As ArrayList
    Private mSuspendNotification As New NestedBoolean
    ''' <summary>
    ''' Per-provider guard: a VB Static local in an instance method is kept per instance. A
    ''' new-content request made while OnNewContent is being raised is dropped completely, including
    ''' its category names. When notifications are suspended, names build up in mAffectedCats and
    ''' mNeedNotifyNewContent is set, so the SuspendNotifications setter can send one combined event
    ''' later.
    ''' </summary>
    Private Sub InvokeNewContentEvent(ByVal sCats As IList)
        Static bRunning As Boolean
        If bRunning Then Exit Sub
        bRunning = True
        Try
            If mAffectedCats Is Nothing Then mAffectedCats = New ArrayList
            If sCats IsNot Nothing Then
                mAffectedCats.AddRange(sCats)
            End If
            If Not SuspendNotifications Then
                mNeedNotifyNewContent = False
                ' Swap in a fresh list before raising, so names added during the event start a new
                ' batch. Clearing args afterwards is harmless because ProvCategoryEventArgs copies
                ' the names into its own hash.
                Dim args As ArrayList = mAffectedCats
                mAffectedCats = New ArrayList
                RaiseEvent OnNewContent(Me, New ProvCategoryEventArgs(args))
                args.Clear()
            Else
                mNeedNotifyNewContent = True
            End If
        Finally
            bRunning = False
        End Try
    End Sub
    '****************************************************************************
    Private Sub InvokeNewContentEvent()
        InvokeNewContentEvent(Nothing)
    End Sub
    '****************************************************************************
    Private Sub HandleDetachContent(ByVal sender As System.Object, ByVal args As System.EventArgs)
        ' Passes a child's detach up the tree after detaching the sender's commands that came from
        ' this provider.
        If sender IsNot Me AndAlso ContainsProvider(CType(sender, BBCommandProvider)) Then
            CType(sender, BBCommandProvider).InvokePartialDetach(Me)
            RaiseEvent OnProviderDetach(sender, New System.EventArgs)
        End If
    End Sub
    '****************************************************************************
    Private Sub HandleProviderDetach(ByVal sender As System.Object, ByVal args As System.EventArgs)
        If sender IsNot Me Then
            ' A provider that fully detaches is dropped from this one.
            DetachProvider(CType(sender, BBCommandProvider))
        End If
    End Sub
    '****************************************************************************
    Private Sub HandleOnIdle(ByVal sender As System.Object, ByVal args As System.EventArgs)
        ' Suspended so content changes caused by the updates go out as one event afterwards.
        SuspendNotifications = True
        For Each cmd As BBCommand In mOwnedCommands
            cmd.InvokeUpdate()
        Next
        SuspendNotifications = False
    End Sub
    '****************************************************************************
    Public Class ProvCategoryEventArgs
        Inherits EventArgs
        Private mHash As New Hashtable
        Public ReadOnly Property Categories() As IList
            Get
                ' Returns a copy, so callers cannot change the stored names.
                Return New ArrayList(mHash.Values)
            End Get
        End Property
        Public Sub New(ByVal Categories As IList)
            ' Nothing entries are skipped by AddCategory.
            For Each catname As String In Categories
                AddCategory(catname)
            Next
        End Sub
        Public Sub New(ByVal Category As String)
            AddCategory(Category)
        End Sub
        Public Sub AddCategory(ByVal sCategory As String)
            If sCategory Is Nothing Then Exit Sub
            sCategory = sCategory.ToUpper
            If Not mHash.ContainsKey(sCategory) Then
                mHash.Add(sCategory, sCategory)
            End If
        End Sub
        Public Function ContainsExactCategory(ByVal sCategory As String) As Boolean
            If sCategory Is Nothing Then Return False
            If mHash.ContainsKey(sCategory.ToUpper) Then Return True
        End Function
        Public Function ContainsCategoryOrAbove(ByVal sCategory As String) As Boolean
            'Does the provided sCategory string necessitate an
            'Update of the AFFECTED category name (as passed in eventargs)
            If sCategory Is Nothing Then Return False
            sCategory = sCategory.ToUpper
            If mHash.ContainsKey(sCategory) Then Return True
            ' The trailing '.' keeps "FILEX" from matching "FILE". "FILE" does match
            ' "FILE.RECENT".
            sCategory &= "."
            For Each catname As String In mHash.Keys
                If catname.IndexOf(sCategory) = 0 Then Return True
            Next
        End Function
        Public Function ContainsCategoryOrBelow(ByVal sCategory As String) As Boolean
            'Check if any of the categories that have been passed back
            'for this notification are relevant to the sCategory string passed in
            'including at or below the relevant category specified.
            If sCategory Is Nothing Then Return False
            'Because it wasn't JUST a direct match, we need the base
            'cat of the last item in terms of bbcommand categories
            If mHash.ContainsKey(sCategory.ToUpper) Then Return True
            ' sCategory is replaced by its category part from SplitIDFromCategory, and the check
            ' repeats on that parent.
            BBComHelper.SplitIDFromCategory(sCategory, sCategory)
            Return ContainsCategoryOrBelow(sCategory)
        End Function
    End Class

#Region "IDisposable Support"
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        '----------------------------------------------------
        'This routine executes in its own thread context.
        'Any objects it prods that belong to a separate thread may throw an InvalidOperationException.
        'Therefore, do NOT call RaiseEvent since there may be a cross-thread interaction
        '   with object destruction.
        'MUST catch all errors since we CAN'T have cross thread exceptions
        '   or it may kill the app.  Therefore, all code CANNOT assume
        '   any other objects are still in memory since they may be disposing of another
        '   thread as well.
        Try
            Detach()
        Catch

        End Try
    End Sub
#End Region
#Region "Member Variables"
    '*****************************************************
    '*****************************************************
    'Members pertaining to 'this' Provider
    Private mOwnedCommands As Eltelix.Core.Collections.OrderedHash
    ''' <summary>
    ''' "Category.ID" to ImplementedCommand cache, Nothing until first use.
    ''' </summary>
    Private mImpBBCommands As Hashtable
    '*****************************************************
    'Members pertaining to 'other' Attached Providers
    Private mAttachedProviders As Eltelix.Core.Collections.OrderedHash
    '*****************************************************
    'Members pertaining to Both
    '  This hash's keys are the other objects in mAttachedProviders
    '  The hash's values are another Hashtable
    '    The second hash's keys are Category strings that COULD be in mCategories
    '    The second Hash's values are lists of category strings
    '  If the Value list from the second hash is NOT empty, it represents
    '  all category names (for this provider obviously) that are to appear under
    '  the called category name stated in the second hash's key.
    Private mSetCatAliasCat As Hashtable
    ''' <summary>
    ''' Category name to ArrayList of BBCommand, in insertion order. Template commands are included.
    ''' </summary>
    Private mCategories As Eltelix.Core.Collections.OrderedHash
    Private mImpCmdRoot As ImplementedCommand
#End Region

End Class '****************************************************************************
End Namespace
