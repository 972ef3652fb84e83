' Wraps one or more category paths and a BBCommandProvider so that commands can be registered
' under all of those paths in one call. Each add, create and alias method forwards to the
' provider, either passing the whole path array or looping over the paths. SubCategory derives a
' new wrapper whose paths are the held paths extended by further segments.
Imports System.Windows.Forms

Namespace BBCommands
    Public Class BBCommandCategory
        ''' <summary>
        ''' These are the category paths this wrapper targets. The array is shared with callers of
        ''' CategoryNames, not copied.
        ''' </summary>
        Private mCategories() As String
        Private mProvider As BBCommandProvider
        Private mImpCmdRoot As ImplementedCommand
        Public Sub New(ByVal CategoryName As String, ByVal Provider As BBCommandProvider)
            mCategories = New String() {CategoryName}
            mProvider = Provider
        End Sub

        Public Sub New(ByVal CategoryNames As String(), ByVal Provider As BBCommandProvider)
            mCategories = CategoryNames
            mProvider = Provider
        End Sub

        ''' <summary>
        ''' Returns the held array itself, so changing its elements changes where later Add and
        ''' CreateCommand calls register commands.
        ''' </summary>
        Public ReadOnly Property CategoryNames() As String()
            Get
                Return (mCategories)
            End Get
        End Property

        ''' <summary>
        ''' The provider receives the whole path array, so the command is categorized under every
        ''' held path in one call; the provider's return value is passed back.
        ''' </summary>
        Public Function Add(ByVal cmd As BBCommand) As BBCommand
            Return (mProvider.CategorizeBBCommand(mCategories, cmd))
        End Function

        Public Sub AddRange(ByVal cmds() As BBCommand)
            ' Notifications are suspended for the whole batch and re-enabled once after the last
            ' command, instead of once per command.
            mProvider.SuspendNotifications = True
            Dim cmd As BBCommand
            For Each cmd In cmds
                mProvider.CategorizeBBCommand(mCategories, cmd)
            Next
            mProvider.SuspendNotifications = False
        End Sub

        Public Function AddTemplateCommand(ByVal ID As String, ByVal Text As String, ByVal Grouping As String, ByVal Enabled As Boolean, ByVal Visible As Boolean, ByVal Checked As Boolean, ByVal ImageKey As String, ByVal IsDefault As Boolean, ByVal Shortcut As Shortcut) As BBCommand
            Return (mProvider.AddTemplateCommand(mCategories, ID, Text, Grouping, Enabled, Visible, Checked, ImageKey, IsDefault, Shortcut))
        End Function

        ''' <summary>
        ''' Creates the command through the provider first, then categorizes that new command under
        ''' every held path.
        ''' </summary>
        Public Function CreateCommand(ByVal ID As String, ByVal Text As String, ByVal Grouping As String, ByVal Enabled As Boolean, ByVal Visible As Boolean, ByVal Checked As Boolean, ByVal ImageKey As String, ByVal IsDefault As Boolean, ByVal Shortcut As Shortcut, ByVal Handler As System.EventHandler) As BBCommand
            Return (mProvider.CategorizeBBCommand(mCategories, mProvider.CreateCommand(ID, Text, Grouping, Enabled, Visible, Checked, ImageKey, IsDefault, Shortcut, Handler)))
        End Function

        ''' <summary>
        ''' The shorter CreateCommand overloads all fill in defaults and end in the full overload.
        ''' The defaults are enabled, visible, unchecked, no image key, not default and Shortcut 0,
        ''' with Text and Grouping empty when not given.
        ''' </summary>
        Public Function CreateCommand(ByVal ID As String, ByVal Text As String, ByVal Grouping As String, ByVal Enabled As Boolean, ByVal Visible As Boolean, ByVal Checked As Boolean, ByVal Handler As System.EventHandler) As BBCommand
            Return (CreateCommand(ID, Text, Grouping, Enabled, Visible, Checked, "", False, 0, Handler))
        End Function

        Public Function CreateCommand(ByVal ID As String, ByVal Text As String, ByVal Grouping As String, ByVal Enabled As Boolean, ByVal Visible As Boolean, ByVal Handler As System.EventHandler) As BBCommand
            Return (CreateCommand(ID, Text, Grouping, Enabled, Visible, False, "", False, 0, Handler))
        End Function

        Public Function CreateCommand(ByVal ID As String, ByVal Text As String, ByVal Grouping As String, ByVal Enabled As Boolean, ByVal Handler As System.EventHandler) As BBCommand
            Return (CreateCommand(ID, Text, Grouping, Enabled, True, False, "", False, 0, Handler))
        End Function

        Public Function CreateCommand(ByVal ID As String, ByVal Text As String, ByVal Grouping As String, ByVal Handler As System.EventHandler) As BBCommand
            Return (CreateCommand(ID, Text, Grouping, True, True, False, "", False, 0, Handler))
        End Function

        Public Function CreateCommand(ByVal ID As String, ByVal Text As String, ByVal Handler As System.EventHandler) As BBCommand
            Return (CreateCommand(ID, Text, "", True, True, False, "", False, 0, Handler))
        End Function

        Public Function CreateCommand(ByVal ID As String, ByVal Handler As System.EventHandler) As BBCommand
            Return (CreateCommand(ID, "", "", True, True, False, "", False, 0, Handler))
        End Function

        ''' <summary>
        ''' Builds the cross product of held paths and new segments. For example, paths
        ''' MENUROOT.FILE and CONTEXTMENU with SubCategory(NEW) give MENUROOT.FILE.NEW and
        ''' CONTEXTMENU.NEW. With no segments the new wrapper holds an empty array.
        ''' </summary>
        Public Function SubCategory(ByVal ParamArray CategoryNames() As String) As BBCommandCategory
            Dim NewCategories() As String
            Dim NewCatList As New ArrayList((mCategories.Length * CategoryNames.Length))
            Dim ExistingCat As String
            Dim NewCatName As String
            For Each ExistingCat In mCategories
                For Each NewCatName In CategoryNames
                    NewCatList.Add(BBComHelper.BuildCategory(ExistingCat, NewCatName))
                Next
            Next

            ' Count minus one is the upper bound, so the array has exactly Count slots for the
            ' built paths.
            NewCategories = New String(NewCatList.Count - 1) {}
            NewCatList.CopyTo(NewCategories)

            Return (New BBCommandCategory(NewCategories, mProvider))
        End Function

        ''' <summary>
        ''' Aliases every held path to every given path of the attached provider, one
        ''' SetCategoryAlias call per pair. Notifications stay suspended until all pairs are set.
        ''' </summary>
        Public Sub AliasCategories(ByVal AttachedProvider As BBCommandProvider, ByVal ProvidersCategoryNames() As String)
            mProvider.SuspendNotifications = True
            Dim ThisCat As String
            Dim ThatCat As String

            For Each ThisCat In mCategories
                For Each ThatCat In ProvidersCategoryNames
                    mProvider.SetCategoryAlias(AttachedProvider, ThisCat, ThatCat)
                Next
            Next
            mProvider.SuspendNotifications = False
        End Sub

        Public Sub AliasCategories(ByVal AttachedProviderKey As String, ByVal ProvidersCategoryNames() As String)
            ' Looks the attached provider up by key through this provider's default indexer before
            ' aliasing.
            AliasCategories(mProvider(AttachedProviderKey), ProvidersCategoryNames)
        End Sub

        Public Sub AliasCategories(ByVal AttachedProviderKey As String, ByVal ProvidersCategoryName As String)
            AliasCategories(mProvider(AttachedProviderKey), New String() {ProvidersCategoryName})
        End Sub

        Public Sub AliasCategories(ByVal AttachedProvider As BBCommandProvider, ByVal ProvidersCategoryName As String)
            AliasCategories(AttachedProvider, New String() {ProvidersCategoryName})
        End Sub
    End Class
End Namespace
