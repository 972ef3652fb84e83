' Holds one list column's settings: an identity and defaults fixed at construction, plus the
' current visibility, width, sort state, display name and display position, which the user can
' change. Each setter for a current value is gated by a capability bit in Style where one applies.
' It calls an overridable On...Change hook only when the stored value really changes; the hooks do
' nothing here, so subclasses override them to react. SaveToRegistry writes only values that
' differ from their defaults and deletes the others. RestoreFromRegistry reads them back through
' the same setters, so the gating and clamping rules also apply to restored data.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Namespace Controls

    Public Class BBColumnHeading
        Implements IBBColumnHeading

#Region " Class data "

        ''' <summary>
        ''' Default visibility; mbVis starts equal to it, and SaveToRegistry compares against it to
        ''' decide what to store.
        ''' </summary>
        Private mbDefVis As Boolean

        Private mbVis As Boolean

        ''' <summary>
        ''' Default width; Width starts here, and RestoreFromRegistry falls back to it when no
        ''' positive width is stored.
        ''' </summary>
        Private miDefWidth As Integer

        Private miWidth As Integer

        Private mName As Object

        Private mID As String

        ''' <summary>
        ''' Name chosen by the user; while it is Nothing, UserName reports mName instead.
        ''' </summary>
        Private mUserName As Object

        ''' <summary>
        ''' Capability bits (CanSort, CanRename, CanShow, CanHide, CanResize, CanMove) that decide
        ''' which setters take effect and which values get saved.
        ''' </summary>
        Private mStyle As EBBColumnHeadingStyles

        Private mSortState As EBBColumnSortStates

        Private mColumnInfo As String

        ''' <summary>
        ''' Position of the column when it was added; the collection lowers it by one when a column
        ''' with a lower original index is removed.
        ''' </summary>
        Private miOridIndex As Integer
        ''' <summary>
        ''' Current display position; a negative value means not yet set, and Sequence then reports
        ''' miOridIndex.
        ''' </summary>
        Private miSequence As Integer

#End Region

        Public Overrides Function ToString() As String
            ' The text comes from UserName, so a renamed column shows its new name and an
            ' unrenamed one shows its Name.
            Return DrawingResources.DrawHelpers.FormatValue(Me.UserName)
        End Function

#Region " Class methods "

        Public Sub New(ByVal ID As String, ByVal Name As Object, ByVal Style As EBBColumnHeadingStyles, _
                          ByVal DefaultVisible As Boolean, ByVal DefaultWidth As Integer, ByVal SortState As EBBColumnSortStates, _
                          ByVal Index As Integer, ByVal ColumnInfo As String)
            Me.mID = ID
            Me.mName = Name
            Me.mStyle = Style
            Me.mbDefVis = DefaultVisible
            ' Current visibility and width begin at their defaults, so a fresh column saves
            ' nothing for them until one is changed.
            Me.mbVis = Me.mbDefVis
            Me.miDefWidth = DefaultWidth
            Me.miWidth = Me.miDefWidth
            Me.mSortState = SortState
            Me.mColumnInfo = ColumnInfo

            Me.miOridIndex = Index
            ' -1 leaves the sequence unset so Sequence falls back to Index; mUserName stays
            ' Nothing so UserName falls back to Name.
            Me.miSequence = -1
        End Sub

        Public Overridable ReadOnly Property DefaultVisible() As Boolean Implements IBBColumnHeading.DefaultVisible
            Get
                Return Me.mbDefVis
            End Get
        End Property

        Public Overridable ReadOnly Property DefaultWidth() As Integer Implements IBBColumnHeading.DefaultWidth
            Get
                Return Me.miDefWidth
            End Get
        End Property

        Public Overridable ReadOnly Property ID() As String Implements IBBColumnHeading.ID
            Get
                Return Me.mID
            End Get
        End Property

        Public Overridable ReadOnly Property Name() As Object Implements IBBColumnHeading.Name
            Get
                Return Me.mName
            End Get
        End Property

        Public Overridable Sub OnSortStateChange(ByVal e As EventArgs)
        End Sub

        Public Overridable Property SortState() As EBBColumnSortStates Implements IBBColumnHeading.SortState
            Get
                Return mSortState
            End Get
            Set(ByVal Value As EBBColumnSortStates)
                ' Without CanSort the new value is ignored without notice and no hook is called.
                If (Style And EBBColumnHeadingStyles.CanSort) <> 0 Then
                    If Not mSortState.Equals(Value) Then
                        mSortState = Value
                        OnSortStateChange(EventArgs.Empty)
                    End If
                End If
            End Set
        End Property

        Public Overridable ReadOnly Property Style() As EBBColumnHeadingStyles Implements IBBColumnHeading.Style
            Get
                Return mStyle
            End Get
        End Property

        Public Overridable Sub OnUserNameChange(ByVal e As EventArgs)
        End Sub

        Public Overridable Property UserName() As Object Implements IBBColumnHeading.UserName
            Get
                If mUserName Is Nothing Then
                    Return mName
                End If
                Return mUserName
            End Get
            Set(ByVal Value As Object)
                ' Without CanRename the assignment is ignored. The change test compares
                ' references, so an equal string held in a different instance still counts as a
                ' change and calls the hook. Assigning Nothing brings back the fallback to Name.
                If (Me.Style And EBBColumnHeadingStyles.CanRename) = EBBColumnHeadingStyles.CanRename Then
                    If (Value IsNot mUserName) Then
                        mUserName = Value
                        OnUserNameChange(EventArgs.Empty)
                    Else
                        mUserName = Value
                    End If
                End If
            End Set
        End Property

        Public Overridable Sub OnVisibleChange(ByVal e As EventArgs)
        End Sub

        Public Overridable Property Visible() As Boolean Implements IBBColumnHeading.Visible
            Get
                Return mbVis
            End Get
            Set(ByVal Value As Boolean)
                ' The two checks clamp the request to what the style permits, in this order.
                ' Without CanShow, True becomes False; then, without CanHide, False becomes True.
                ' So a style with neither flag always ends visible, while CanHide alone ends
                ' hidden for either request.
                If Value AndAlso (Style And EBBColumnHeadingStyles.CanShow) = 0 Then
                    Value = False
                End If
                If (Value = False) AndAlso (Style And EBBColumnHeadingStyles.CanHide) = 0 Then
                    Value = True
                End If

                If Value <> mbVis Then
                    mbVis = Value
                    OnVisibleChange(EventArgs.Empty)
                End If
            End Set
        End Property

        Public Overridable Sub OnWidthChange(ByVal e As EventArgs)
        End Sub

        Public Overridable Property Width() As Integer Implements IBBColumnHeading.Width
            Get
                Return miWidth
            End Get
            Set(ByVal Value As Integer)
                ' Any integer is accepted here; only RestoreFromRegistry ignores stored widths of
                ' zero or less.
                If Value <> miWidth Then
                    miWidth = Value
                    OnWidthChange(EventArgs.Empty)
                End If
            End Set
        End Property


        Public Overridable ReadOnly Property Index() As Integer Implements IBBColumnHeading.Index
            Get
                Return miOridIndex
            End Get
        End Property

        Public Overridable Sub OnSequenceChange(ByVal e As EventArgs)
        End Sub

        Public Property Sequence() As Integer Implements IBBColumnHeading.Sequence
            Get
                If miSequence < 0 Then
                    Return Index
                Else
                    Return miSequence
                End If
            End Get
            Set(ByVal Value As Integer)
                ' The comparison uses the raw field, so setting a value equal to Index while the
                ' field is still -1 calls the hook even though the reported Sequence stays the
                ' same.
                If Value <> miSequence Then
                    miSequence = Value
                    OnSequenceChange(EventArgs.Empty)
                End If
            End Set
        End Property

        Public Overridable Sub ToggleSortState()
            ' Ascending flips to Descending, and every other state, including Descending, goes to
            ' Ascending. The assignment goes through the SortState setter, so without CanSort
            ' nothing happens.
            Select Case SortState
                Case EBBColumnSortStates.Ascending
                    SortState = EBBColumnSortStates.Descending
                Case Else
                    SortState = EBBColumnSortStates.Ascending
            End Select
        End Sub

        ''' <summary>
        ''' Replaces identity, defaults, original index and sequence without calling any hook, and
        ''' leaves current visibility, width, sort state and user name untouched; the collection
        ''' uses it to renumber columns. Width comes before visibility here, the reverse of the
        ''' constructor.
        ''' </summary>
        Protected Sub SetSettings(ByVal ID As String, ByVal Name As Object, ByVal Style As EBBColumnHeadingStyles, _
                                ByVal DefaultWidth As Integer, ByVal DefaultVisible As Boolean, _
                                ByVal Index As Integer, ByVal Sequence As Integer)
            Me.mID = ID
            Me.mName = Name
            Me.mStyle = Style
            Me.mbDefVis = DefaultVisible
            Me.miDefWidth = DefaultWidth
            Me.miOridIndex = Index
            Me.miSequence = Sequence
        End Sub

        Private Sub IBBColumnHeading_SetSettings(ByVal ID As String, ByVal Name As Object, ByVal Style As EBBColumnHeadingStyles, _
                                   ByVal DefaultWidth As Integer, ByVal DefaultVisible As Boolean, _
                                   ByVal Index As Integer, ByVal Sequence As Integer) Implements IBBColumnHeading.SetSettings
            Me.SetSettings(ID, Name, Style, DefaultWidth, DefaultVisible, Index, Sequence)
        End Sub

        ' Private, thank you.
        Private Function GetKey() As String
            ' Picks the first non-empty of ID and Name text, otherwise "ColIdx" plus the original
            ' index; for example, a column with no ID or name at index 3 yields "ColIdx3".
            If Len(Me.ID) > 0 Then
                Return Me.ID
            ElseIf Not Me.Name Is Nothing AndAlso Len(Me.Name.ToString()) > 0 Then
                Return Me.Name.ToString()
            Else
                Return "ColIdx" + Me.Index.ToString()
            End If
        End Function

        Public Overridable Function RegistryKey() As String
            ' The subsection name comes from the hash of GetKey, so two columns whose keys give
            ' the same hash share one subsection.
            Return "Col {" + GetKey().GetHashCode().ToString() + "}"
        End Function

        Public Overridable Sub SaveToRegistry(ByVal oINI As Eltelix.Core.Settings.UserIni, ByVal Section As String) Implements IBBColumnHeading.SaveToRegistry
            If oINI Is Nothing Then
                Return
            End If

            Section = Section + "\" + RegistryKey()

            ' Becomes True once any value is written, which decides whether the key text is
            ' written at the end.
            Dim CanSave As Boolean


            ' Save visibility.
            If (Style And EBBColumnHeadingStyles.CanHide) <> 0 Then
                ' "hidden" is stored only when the state differs from the default. It is 1 for a
                ' column hidden although visible by default and 0 for one shown although hidden by
                ' default; matching the default removes the entry.
                If DefaultVisible AndAlso Not Visible Then
                    ' Hidden heading.
                    oINI.PutIni(Section, "hidden", 1)
                    CanSave = True
                ElseIf Not DefaultVisible AndAlso Visible Then
                    ' Shown heading.
                    oINI.PutIni(Section, "hidden", 0)
                    CanSave = True
                Else
                    ' Not hidden or not shown.
                    ' Remove the key if it exists.
                    oINI.DeleteValue(Section, "hidden")
                End If

            Else
                ' Without the capability the entry is deleted, so a value saved under an earlier
                ' style cannot be restored; the same pattern repeats for each setting below.
                oINI.DeleteValue(Section, "hidden")
            End If

            ' Save the width.
            If (Style And EBBColumnHeadingStyles.CanResize) <> 0 Then
                If Width <> DefaultWidth Then
                    oINI.PutIni(Section, "width", Width)
                    CanSave = True
                Else
                    oINI.DeleteValue(Section, "width")
                End If
            Else
                oINI.DeleteValue(Section, "width")
            End If

            ' Save the column order.
            If (Style And EBBColumnHeadingStyles.CanMove) <> 0 Then
                ' The sequence is stored only when the column sits somewhere other than its
                ' original position.
                If Index <> Sequence Then
                    oINI.PutIni(Section, "sequence", Sequence)
                    CanSave = True
                Else
                    oINI.DeleteValue(Section, "sequence")
                End If
            Else
                oINI.DeleteValue(Section, "sequence")
            End If

            ' Save the sort state.
            If (Style And EBBColumnHeadingStyles.CanSort) <> 0 Then
                If SortState <> EBBColumnSortStates.None Then
                    ' Stored as the enum's integer value, which RestoreFromRegistry casts back.
                    oINI.PutIni(Section, "sortstate", CInt(SortState))
                    CanSave = True
                Else
                    oINI.DeleteValue(Section, "sortstate")
                End If
            Else
                oINI.DeleteValue(Section, "sortstate")
            End If

            ' Save the user name.
            If (Style And EBBColumnHeadingStyles.CanRename) <> 0 Then
                ' This reads the field, not UserName, so the Name fallback is never saved as a
                ' user name.
                If mUserName Is Nothing = False AndAlso Len(mUserName.ToString()) > 0 Then
                    oINI.PutIni(Section, "username", mUserName.ToString())
                    CanSave = True
                Else
                    oINI.DeleteValue(Section, "username")
                End If
            Else
                oINI.DeleteValue(Section, "username")
            End If

            If CanSave Then
                ' Put some (diagnostic) info after the closing brace.
                oINI.PutIni(Section, "", GetKey())
            End If
        End Sub

        ''' <summary>
        ''' Unlike GetKey, this tests ID only for Nothing, so an empty ID is returned as is. A Name
        ''' is uppercased; with neither, the result is the hash of "ColIdx" plus Index, as text.
        ''' </summary>
        Public Overridable Function Key() As String Implements IBBColumnHeading.Key
            If Me.ID Is Nothing Then
                If Me.Name Is Nothing = False AndAlso Len(Me.Name.ToString()) > 0 Then
                    Return Me.Name.ToString().ToUpper()
                Else
                    Dim hash As Integer = ("ColIdx" + Me.Index.ToString()).GetHashCode()
                    Return hash.ToString()
                End If
            Else
                Return Me.ID
            End If
        End Function

        Public Overridable Sub RestoreFromRegistry(ByVal oINI As Eltelix.Core.Settings.UserIni, ByVal Section As String) Implements IBBColumnHeading.RestoreFromRegistry
            If oINI Is Nothing Then
                Return
            End If

            ' This must build the same subsection name as SaveToRegistry, so the column's key has
            ' to be unchanged between the two calls.
            Section = Section + "\" + RegistryKey()

            ' Restore visibility.
            If (Style And EBBColumnHeadingStyles.CanHide) <> 0 Then
                ' A missing "hidden" entry follows the default visibility: 0 (visible) for a
                ' column visible by default, 1 (hidden) otherwise. The result still passes through
                ' the Visible setter's clamping.
                If DefaultVisible Then
                    Visible = (GetRegInt(oINI, Section, "hidden", 0) = 0)
                Else
                    Visible = (GetRegInt(oINI, Section, "hidden", 1) = 0)
                End If
            End If

            ' Restore the width.
            Dim w As Integer = GetRegInt(oINI, Section, "width", -1)
            ' -1 marks a missing entry. That, any stored value of zero or less, or a style without
            ' CanResize resets the width to DefaultWidth.
            If w > 0 AndAlso (Style And EBBColumnHeadingStyles.CanResize) <> 0 Then
                Width = w
            Else
                Width = DefaultWidth
            End If

            ' Restore the sort state.
            If (Style And EBBColumnHeadingStyles.CanSort) <> 0 Then
                ' Any exception while converting or assigning, including one raised by an
                ' OnSortStateChange override, is ignored and leaves the current sort state.
                Try
                    SortState = CType(GetRegInt(oINI, Section, "sortstate", 0), EBBColumnSortStates)
                Catch
                End Try
            End If

            ' Restore the user name.
            If (Style And EBBColumnHeadingStyles.CanRename) <> 0 Then
                ' A missing value keeps the current stored user name, so the fallback to Name stays.
                UserName = oINI.GetIni(Section, "username", CStr(mUserName))
            Else
                UserName = Nothing
            End If

            ' Restore the sequence.
            Sequence = GetRegInt(oINI, Section, "sequence", Index)
        End Sub

        ''' <summary>
        ''' Returns defaultvalue when GetIni or the conversion of its result to Integer throws;
        ''' Option Strict Off allows that implicit conversion.
        ''' </summary>
        Private Function GetRegInt(ByVal reg As Eltelix.Core.Settings.UserIni, ByVal section As String, ByVal key As String, ByVal defaultvalue As Integer) As Integer
            Dim ret As Integer
            Try
                ret = reg.GetIni(section, key, defaultvalue)
            Catch
                ret = defaultvalue
            End Try
            Return ret
        End Function

        Public Shared Function GetControlRegName(ByVal ctl As Control) As String
            If ctl Is Nothing Then
                Return Nothing
            End If
            ' Builds a path from the outermost parent down, with no separator between levels. Each
            ' level is the type name, plus "+" and the control's Name when that Name is non-empty
            ' and differs from the type name. For example, a ListView named "lv" on a form of type
            ' MainForm named "MainForm" gives "MainForm" + "ListView+lv" = "MainFormListView+lv".
            Dim key As String = TypeName(ctl)
            If Len(ctl.Name) > 0 AndAlso Not ctl.Name.Equals(key) Then
                key = key + "+" + ctl.Name.ToString()
            End If
            If Not ctl.Parent Is Nothing Then
                ' If building the parent's part throws, only this control's own part is returned.
                Try
                    Return GetControlRegName(ctl.Parent) + key
                Catch
                End Try
            End If
            Return key
        End Function

#End Region


    End Class ' TERM: BBColumnHeading class.

End Namespace
