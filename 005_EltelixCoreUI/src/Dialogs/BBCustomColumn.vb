' Provides a column customization dialog and a command provider that turns a column heading
' collection into a menu of show/hide commands. BBColumnHeaderMenuHandler builds one command per
' column in Rebuild, reusing existing commands by ID. Clicking one of those commands toggles the
' column's Visible flag, but the handler refuses to hide the last visible column. Its More options
' command opens BBCustomColumn modally. In that dialog, OK asks the embedded BBCustomColumnControl
' to apply the edits, and the custom button resets the columns to defaults instead. Both classes
' act on the collection instance they are given, so changes are made on the caller's columns.
Namespace Dialogs
Public NotInheritable Class BBCustomColumn
    Inherits BBDialog

    Private m_sFormTitle As String
    Private m_sFormDesc As String
    Private m_sPromptCaption As String
    Private m_sLegendText As String
    Private m_sEntityName As String
    Private m_iMaxNameLength As Integer = 50
    Private m_bCanceled As Boolean = False

    Private mColumns As Controls.IBBColumnHeadingCollection

    Sub New(ByVal Columns As Controls.IBBColumnHeadingCollection)
        MyBase.New()
        mColumns = Columns
        InitializeComponent()
    End Sub

#Region " Properties "

    Friend Property FormTitle() As String
        Get
            Return m_sFormTitle
        End Get
        Set(ByVal Value As String)
            m_sFormTitle = Value
        End Set
    End Property

    Friend Property FormDescription() As String
        Get
            Return m_sFormDesc
        End Get
        Set(ByVal Value As String)
            m_sFormDesc = Value
        End Set
    End Property

    Friend Property PromptCaption() As String
        Get
            Return m_sPromptCaption
        End Get
        Set(ByVal Value As String)
            m_sPromptCaption = Value
        End Set
    End Property

    Friend Property LegendText() As String
        Get
            Return m_sLegendText
        End Get
        Set(ByVal Value As String)
            m_sLegendText = Value
        End Set
    End Property

    Friend ReadOnly Property Canceled() As Boolean
        Get
            Return m_bCanceled
        End Get
    End Property

#End Region

#Region " Events & Event Handlers "

    ''' <summary>
    ''' Blocks the OK when ApplyChanges returns False, which it does only when no column is checked;
    ''' it has then shown its own message and written nothing.
    ''' </summary>
    Private Sub BBNameDialog_OKClick(ByVal sender As System.Object, ByRef e As BBDialog.BBDialogClickEventArgs) Handles MyBase.OKClick
        If Not Me.BBCustomColumnControl1.ApplyChanges Then
            e.Cancel = True
        End If
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' A right click gives focus to the clicked control when that control can take focus.
    ''' </summary>
    Private Sub handleMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim ctl As Control

        ctl = CType(sender, Control)
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso ctl.CanFocus Then
            ctl.Focus()
        End If

        ctl = Nothing

    End Sub

    ''' <summary>
    ''' Resets the shared columns and closes the dialog with OK without calling ApplyChanges, so any
    ''' edits made in the tree are dropped.
    ''' </summary>
    Private Sub BBCustomColumn_CustomClick(ByVal sender As Object, ByRef e As BBDialog.BBDialogClickEventArgs) Handles MyBase.CustomClick

        If mColumns IsNot Nothing Then
            mColumns.ResetColumnsToDefaults()
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

#End Region

#Region " Overridden stuff "
    ''' <summary>
    ''' Fits the embedded control between the panels with 6-pixel margins and keeps its left edge:
    ''' TopPanel bottom 40, BottomPanel top 300 and client width 400 give top 46, bottom 294 and
    ''' right 394. Any exception while sizing is discarded.
    ''' </summary>
    Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)
        MyBase.OnLayout(levent)
        Try
            If Me.BBCustomColumnControl1 IsNot Nothing Then

                Me.BBCustomColumnControl1.Bounds = System.Drawing.Rectangle.FromLTRB(Me.BBCustomColumnControl1.Bounds.Left, Me.TopPanel.Bounds.Bottom + 6, Me.ClientSize.Width - 6, Me.BottomPanel.Bounds.Top - 6)

            End If
        Catch
        End Try
    End Sub
#End Region

End Class


''' <summary>
''' Builds a command category with one show/hide command per column, a Reset to defaults command and
''' an optional More options command.
''' </summary>
Public Class BBColumnHeaderMenuHandler
    Inherits Eltelix.Core.BBCommands.BBCommandProvider

    Private mCols As Controls.IBBColumnHeadingCollection
    Private moMorehandler As EventHandler

    ''' <summary>
    ''' A command bound to one column heading; Rebuild keeps one command per slot ID and re-points
    ''' it through Column.
    ''' </summary>
    Private Class localCommand
        Inherits Core.BBCommands.BBCommand

        Private mcol As Controls.IBBColumnHeading

        Public Sub New(ByVal Key As String, ByVal col As Controls.IBBColumnHeading, ByVal clickhandler As EventHandler)


            MyBase.New(Key, CoreUI.DrawingResources.DrawHelpers.FormatValue(col.UserName), CType(col.Style And Controls.EBBColumnHeadingStyles.CanHide, Boolean), CType(col.Style And Controls.EBBColumnHeadingStyles.CanShow, Boolean), col.Visible, "COLUMNS", "NOIMAGE", False, System.Windows.Forms.Shortcut.None, clickhandler)

            Me.InfoText = "Show/Hide " & Me.Text & " column"
            mcol = col

        End Sub

        Public Property Column() As CoreUI.Controls.IBBColumnHeading
            Get
                Return mcol
            End Get
            Set(ByVal Value As CoreUI.Controls.IBBColumnHeading)
                ' Maps CanShow to Visible, CanHide to Enabled and the heading's Visible to
                ' Checked; a Nothing column hides and disables the command, which is how Rebuild
                ' retires surplus slots.
                mcol = Value
                If mcol IsNot Nothing Then
                    Me.Visible = CType(mcol.Style And Controls.EBBColumnHeadingStyles.CanShow, Boolean)
                    Me.Enabled = CType(mcol.Style And Controls.EBBColumnHeadingStyles.CanHide, Boolean)
                    Me.Text = CoreUI.DrawingResources.DrawHelpers.FormatValue(mcol.UserName)
                    Me.Checked = mcol.Visible
                    Me.InfoText = "Show/Hide " & Me.Text & " column"
                Else
                    Me.Visible = False
                    Me.Enabled = False
                End If
            End Set
        End Property


    End Class

    Private msMsgboxTitle As String

    ''' <summary>
    ''' The hash code suffix gives each handler its own category, e.g. hash 4711 yields COLUMNS4711.
    ''' </summary>
    Public ReadOnly Property ColumnsCategoryName() As String
        Get
            Return "COLUMNS" & Me.GetHashCode().ToString
        End Get
    End Property

    Private Sub HandleResetClick(ByVal Sender As Object, ByVal args As EventArgs)
        mCols.ResetColumnsToDefaults()
    End Sub


    ''' <summary>
    ''' Uses HandleClickMore, which opens BBCustomColumn, for More options; an empty or Nothing
    ''' title becomes Customize Columns.
    ''' </summary>
    Sub New(ByVal Columns As Controls.IBBColumnHeadingCollection, ByVal MsgboxTitle As String)
        MyBase.New("")
        mCols = Columns

        moMorehandler = New EventHandler(AddressOf HandleClickMore)

        msMsgboxTitle = MsgboxTitle
        If Len(msMsgboxTitle) <= 0 Then msMsgboxTitle = "Customize Columns"

        Me.Rebuild()
    End Sub

    ''' <summary>
    ''' With a Nothing MoreHandler, Rebuild creates no MORECOLUMNS command.
    ''' </summary>
    Sub New(ByVal Columns As Controls.IBBColumnHeadingCollection, ByVal MoreHandler As EventHandler, ByVal MsgboxTitle As String)
        MyBase.New("")
        mCols = Columns

        moMorehandler = MoreHandler

        msMsgboxTitle = MsgboxTitle
        If Len(msMsgboxTitle) <= 0 Then msMsgboxTitle = "Customize Columns"

        Me.Rebuild()
    End Sub

    ''' <summary>
    ''' Syncs the commands with mCols by position, with slot COL_n serving the nth column;
    ''' notifications are suspended during the edit, and mCols must not be Nothing.
    ''' </summary>
    Public Sub Rebuild()
        Dim ihead As Controls.IBBColumnHeading
        Dim i As Integer
        Dim ID As String
        Dim ocmd As Core.BBCommands.BBCommandCategory
        If mCols.Count > 0 Then
            Me.SuspendNotifications = True
            ocmd = Me.Category(ColumnsCategoryName)
            If Me.Count <= 0 Then
                ocmd.AddTemplateCommand("COL_", "", "COLUMNS", False, False, False, "NOIMAGE", False, System.Windows.Forms.Shortcut.None)
                ocmd.AddTemplateCommand("COLOPTS_", "", "ALTCOLUMNS", False, False, False, "NOIMAGE", False, System.Windows.Forms.Shortcut.None)
            End If

            'to save deleting Items and readding them, we'll look for exising commands
            For Each ihead In mCols
                ID = "COL_" & i
                If Me.IDExists(ID) Then
                    DirectCast(Me.Item(ID), localCommand).Column = ihead
                Else
                    ocmd.Add(New localCommand(ID, ihead, AddressOf Me.HandleClickItem))
                End If
                i += 1
                ' The loop ends after COL_18 is filled, so at most 19 column commands exist.
                If i > 18 Then Exit For 'we don't allow more than 18 columns
            Next
            'prune out any extras
            While i <= 18
                ' Leftover slots from a longer earlier build are emptied until the first missing
                ' ID: with 5 old columns and 3 new, COL_3 and COL_4 are cleared and the scan stops
                ' at COL_5.
                ID = "COL_" & i
                If Me.IDExists(ID) Then
                    DirectCast(Me.Item(ID), localCommand).Column = Nothing
                    i += 1
                Else
                    Exit While
                End If
            End While

            ' Reset and More options are created once; later rebuilds find them by ID and leave
            ' them as they are.
            If Not Me.IDExists("RESETCOLUMNS") Then
                With ocmd.CreateCommand("RESETCOLUMNS", "Reset to defaults", "ALTCOLUMNS", True, True, False, "NOIMAGE", False, System.Windows.Forms.Shortcut.None, AddressOf Me.HandleResetClick)
                    .InfoText = "Restore column settings to their default state"
                End With
            End If

            If moMorehandler IsNot Nothing AndAlso Not Me.IDExists("MORECOLUMNS") Then
                With ocmd.CreateCommand("MORECOLUMNS", "More options...", "ALTCOLUMNS", True, True, False, "NOIMAGE", False, System.Windows.Forms.Shortcut.None, moMorehandler)
                    .InfoText = "Show more column options"
                End With
            End If

            ocmd = Nothing
            Me.SuspendNotifications = False
        Else
            ' An empty collection removes the commands instead of emptying slots.
            If Me.Count > 0 Then Me.ClearCommands()

        End If

    End Sub

    ''' <summary>
    ''' Toggles the clicked command's column but refuses to hide the last visible one: with A shown
    ''' and B hidden, clicking A shows a message and A stays visible.
    ''' </summary>
    Public Sub HandleClickItem(ByVal sender As Object, ByVal args As EventArgs)
        Dim ohead As Controls.IBBColumnHeading
        Dim ocol As localCommand
        Dim bShowAgain As Boolean

        If sender IsNot Nothing AndAlso TypeOf sender Is localCommand Then
            ocol = DirectCast(sender, localCommand)
            If ocol.Column IsNot Nothing Then
                If ocol.Column.Visible Then
                    'its being toggled off
                    For Each ohead In mCols
                        If ohead IsNot ocol.Column AndAlso ohead.Visible Then
                            bShowAgain = True
                            Exit For
                        End If
                    Next
                    If Not bShowAgain Then
                        MsgBox("At least one column must be displayed", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, msMsgboxTitle)
                    Else
                        ocol.Column.Visible = False
                    End If
                Else
                    'more toggled on
                    ocol.Column.Visible = True
                End If
            End If
            ocol = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The result is not read here because the dialog applies its edits itself on OK or reset.
    ''' </summary>
    Public Sub HandleClickMore(ByVal sender As Object, ByVal args As EventArgs)
        Dim ocolumn As New Dialogs.BBCustomColumn(mCols)
        ocolumn.ShowDialog()
        ocolumn.Dispose()
    End Sub
End Class

End Namespace
