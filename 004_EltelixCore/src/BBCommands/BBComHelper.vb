' Defines the string IDs used to name menu, toolbar and context commands, plus helpers that join
' and split dotted category paths built from them. A command's full path is its parent IDs joined
' with comDelim, for example MENUROOT.FILE.NEW. SplitIDFromCategory undoes what BuildCategory does
' by cutting at the last delimiter.
Namespace BBCommands
    Public Class BBComHelper
        ' command delimiter
        Public Const comDelim As String = "."

        ''' <summary>
        ''' MENUROOT is the first segment of every MENUROOT.* path below. Those combined constants
        ''' are spelled out as literals, so renaming a segment means editing both the segment and
        ''' the combined constant.
        ''' </summary>
        Public Const comMenuRoot As String = "MENUROOT"
        ' Root File Menu Commands
        Public Const comFile As String = "FILE"
        Public Const comMenuRootFile As String = "MENUROOT.FILE"
        ' Root Edit Menu Commands
        Public Const comEdit As String = "EDIT"
        Public Const comMenuRootEdit As String = "MENUROOT.EDIT"
        ' Root Record Menu Commands
        Public Const comRecord As String = "RECORD"
        Public Const comMenuRootRecord As String = "MENUROOT.RECORD"
        ' Root Tools Menu Commands
        Public Const comTools As String = "TOOLS"
        ''' <summary>
        ''' The LINKTANK family share a prefix but are separate single-segment IDs, not dotted
        ''' paths; only comMenuRootLinkTank is a path.
        ''' </summary>
        Public Const comLinkTank As String = "LINKTANK"
        Public Const comLinkTankAdd As String = "LINKTANKADD"
        Public Const comLinkTankEdit As String = "LINKTANKEDIT"
        Public Const comLinkTankRemove As String = "LINKTANKREMOVE"
        Public Const comMyLinks As String = "MYLINKS"
        Public Const comMenuRootLinkTank As String = "MENUROOT.LINKTANK"
        Public Const comMenuRootTools As String = "MENUROOT.TOOLS"
        ' Root Actions Commands
        Public Const comActions As String = "ACTIONS"
        Public Const comMenuRootActions As String = "MENUROOT.ACTIONS"
        ' Root View Menu Commands
        Public Const comView As String = "VIEW"
        Public Const comMenuRootView As String = "MENUROOT.VIEW"
        ' BBNavShellBar Menu
        Public Const comGoTo As String = "GOTO"
        Public Const comMenuRootGoTo As String = "MENUROOT.GOTO"
        ' Root Help Menu Commands
        Public Const comHelp As String = "HELP"
        Public Const comMenuRootHelp As String = "MENUROOT.HELP"
        ' Other Root Commands
        Public Const comContextMenu As String = "CONTEXTMENU"
        Public Const comMainToolbar As String = "MAINTOOLBAR"
        Public Const comContentAreaToolbar As String = "CONTENTAREATOOLBAR"
        Public Const comToolbar As String = "TOOLBAR"
        Public Const comOpen As String = "OPEN"

        ' new file commands
        Public Const comBase As String = "BASE"
        ''' <summary>
        ''' OBJECT1 to OBJECT3 are repeated with the same values by comFileObject1 to comFileObject3
        ''' further down, so the two sets cannot be told apart once used as IDs.
        ''' </summary>
        Public Const comObject1 As String = "OBJECT1"
        Public Const comObject2 As String = "OBJECT2"
        Public Const comObject3 As String = "OBJECT3"
        Public Const comNothing As String = "NOTHING"

        Public Const comNew As String = "NEW"
        Public Const comDelete As String = "DELETE"
        Public Const comDependencies As String = "DEPENDENCIES"
        Public Const comEnable As String = "ENABLE"
        Public Const comSave As String = "SAVE"
        Public Const comPreview As String = "PREVIEW"
        Public Const comPrint As String = "PRINT"
        Public Const comRename As String = "RENAME"

        Public Const comClose As String = "CLOSE"
        Public Const comRun As String = "RUN"
        Public Const comPackageHelp As String = "PACKAGEHELP"
        Public Const comRefreshList As String = "REFRESHLIST"
        Public Const comProperties As String = "PROPERTIES"
        Public Const comAddToDashboard As String = "ADDTODASHBOARD"

        ' File Exit Commands
        Public Const comExit As String = "EXIT"

        'Tools processes
        Public Const comProcess As String = "PROCESS"
        ''' <summary>
        ''' None of these process IDs contains the delimiter, so each one stays a single path
        ''' segment.
        ''' </summary>
        Public Const comProcessAll As String = "PROCESSALL"
        Public Const comRefresh As String = "REFRESH"
        Public Const comRefreshObject As String = "REFRESHOBJECT"
        Public Const comExport As String = "EXPORT"
        Public Const comViewSQL As String = "VIEWSQL"
        Public Const comWriteback As String = "WRITEBACK"

        ' new edit commands
        Public Const comCut As String = "CUT"
        Public Const comCopy As String = "COPY"
        ''' <summary>
        ''' Some IDs contain spaces, such as this one and MOVE UP. That does not affect paths,
        ''' because only the dot delimiter is treated specially.
        ''' </summary>
        Public Const comCopyToClipboard As String = "COPY TO CLIPBOARD"
        Public Const comPaste As String = "PASTE"
        Public Const comUndo As String = "UNDO"
        Public Const comEditDelete As String = "EDITDELETE"
        Public Const comEditSelectAll As String = "EDITSELALL"

        ' new record commands
        Public Const comInheritable As String = "INHERITABLE"
        Public Const comImport As String = "IMPORT"
        Public Const comFileObject1 As String = "OBJECT1"
        Public Const comFileObject2 As String = "OBJECT2"
        Public Const comFileObject3 As String = "OBJECT3"
        ' Default id
        Public Const comUndef As String = "UNDEF"

        ''' <summary>
        ''' This is a different string from CONTEXTMENU, so paths rooted at each are distinct.
        ''' </summary>
        Public Const comTreeContext As String = "TREECONTEXTMENU"

        ' Open and Go To RE7 from within Workstation
        Public Const comOpenRE7Item As String = "OPENRE7"
        Public Const comLinkRE7Item As String = "LINK"
        Public Const comRE2WP As String = "REtoWP"
        Public Const comWP2RE As String = "WPtoRE"
        Public Const comContextWP2RE As String = "ContextWPtoRE"

        Public Const comToolbarOpenRE7Item As String = "OPENRE7Toolbar"
        Public Const comToolbarLinkRE7Item As String = "LINKToolbar"
        Public Const comToolbarRE2WP As String = "REtoWPToolbar"
        Public Const comToolbarWP2RE As String = "WPtoREToolbar"
        Public Const comMainToolbarWP2RE As String = "WPtoREMainToolbar"


        ' Navigation Commands
        Public Const comGoToOptions As String = "GOTOOPTIONS"
        ''' <summary>
        ''' These IDs start with GOTO but are separate constants; they are not nested under comGoTo
        ''' unless combined with BuildCategory.
        ''' </summary>
        Public Const comGoToShellBar As String = "GOTOSHELLBAR"
        Public Const comGoToHistory As String = "GOTOHISTORY"
        ' View Menu Commands
        Public Const comRecords As String = "RECORDS"
        Public Const comCancel As String = "CANCEL"
        Public Const comChild As String = "CHILD"
        Public Const comFind As String = "FIND"
        Public Const comZoom As String = "ZOOM"
        ' Tools Menu Commands
        Public Const comFolder As String = "FOLDER"

        Public Const comMoveUp As String = "MOVE UP"
        Public Const comMoveDown As String = "MOVE DOWN"

        ' Help Menu Commands
        Public Const comStart As String = "START"
        Public Const comRestart As String = "RESTART"
        Public Const comHelpAbout As String = "HELPABOUT"
        Public Const comAppHelp As String = "APPHELP"
        Public Const comUserGuide As String = "USERGUIDE"
        Public Const comFolderView As String = "FOLDERVIEW"

        ''' <summary>
        ''' Cuts at the last delimiter: MENUROOT.FILE.NEW returns NEW and sets RetCategoryName to
        ''' MENUROOT.FILE. Without a delimiter the whole input is returned and the category stays
        ''' Nothing. A Nothing input returns Nothing. An ID that itself contained a dot would be
        ''' split inside the ID.
        ''' </summary>
        Public Shared Function SplitIDFromCategory(ByVal CategoryPlusID As String, ByRef RetCategoryName As String) As String
            RetCategoryName = Nothing
            If Not CategoryPlusID Is Nothing Then
                Dim pos As Integer = CategoryPlusID.LastIndexOf(comDelim)
                If pos >= 0 Then
                    RetCategoryName = CategoryPlusID.Substring(0, pos)
                    Return CategoryPlusID.Substring(pos + 1)
                Else
                    Return CategoryPlusID
                End If
            End If
        End Function

        Public Shared Function SplitIDFromCategory(ByVal CategoryPlusID As String) As String
            ' Passing a literal to the ByRef parameter hands in a temporary, so the category part
            ' is computed and then discarded.
            Return SplitIDFromCategory(CategoryPlusID, "")
        End Function

        ''' <summary>
        ''' Joins the non-Nothing IDs with the delimiter and skips Nothing entries, so
        ''' BuildCategory(MENUROOT, Nothing, FILE) gives MENUROOT.FILE. Empty strings are not
        ''' skipped and produce empty segments. With no arguments, or only Nothing ones, the result
        ''' is Nothing.
        ''' </summary>
        Public Shared Function BuildCategory(ByVal ParamArray ParentCommandIDs() As String) As String
            Dim s As String
            Dim cat As String
            For Each s In ParentCommandIDs
                If Not s Is Nothing Then
                    If Not cat Is Nothing Then
                        cat &= comDelim & s
                    Else : cat = s
                    End If
                End If
            Next
            Return (cat)
        End Function
    End Class
End Namespace
