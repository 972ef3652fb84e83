' Defines the tree view's column collection and column type, its selection collection, its
' child-node collection and shared helpers that walk nodes in display or plain depth-first order.
' A column property setter calls HandleChange. While the column's layout is suspended, the change
' flags are OR-ed together and held until ResumeLayout; otherwise they go at once to the owning
' BBTreeColumnCollection in a BBTreeColumnChangedArgs. Insert, reorder and reset operations on the
' collection also rebuild the column header menu and reset mlastsortidx to -1. Selection is kept
' as a single anchor node, changed through each node's Selected property. Child nodes are not
' stored in a list: membership comes from a node's Parent, and enumeration follows FirstNode and
' NextNode links.
Option Explicit On 
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing.Design
Imports System.Collections
Imports System.Security.Permissions
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Eltelix.CoreUI.Dialogs
Imports Eltelix.CoreUI.Global
Imports Eltelix.Core
Imports Eltelix.Core.BBCommands
Imports System.Drawing.Imaging

Namespace Controls
Partial Public Class BBTreeView
    Inherits BBTranslucentControlBase

#Region " Column Definition + collection"
    Partial Public Class BBTreeColumnCollection
        Inherits BBColumnHeadingCollection

        ''' <summary>
        ''' Runs the base reset between BeginUpdate and EndUpdate on the owning tree view. The menu
        ''' handler held before the call is written back afterwards, whatever the base reset leaves
        ''' in the field, and is then rebuilt for the new column set. A single All-flags change is
        ''' raised after EndUpdate, so the view refreshes once rather than once per column.
        ''' </summary>
        Public Overrides Sub ResetColumnsToDefaults()
            If Not Treeview Is Nothing Then Treeview.BeginUpdate()
            ' Saved before the base reset so the same handler instance is kept after it.
            Dim oMenu As BBColumnHeaderMenuHandler = mColumnMenuProv

            MyBase.ResetColumnsToDefaults()
            mColumnMenuProv = oMenu
            If Not (mColumnMenuProv Is Nothing) Then mColumnMenuProv.Rebuild()

            ' Set to -1 so no earlier sort position is carried across the changed column set.
            mlastsortidx = -1
            If Not (Treeview Is Nothing) Then
                Treeview.EndUpdate()
                mWdt = 0
                ' Raised with no sender and all flags, after mWdt is cleared, so every
                ' column-dependent part of the view is recomputed.
                HandleChange(Nothing, New BBTreeColumn.BBTreeColumnChangedArgs(BBTreeColumn.EBBTreeColumnProps.All))
            End If
        End Sub

        ''' <summary>
        ''' Rejects Nothing or any heading that is not a BBTreeColumn by returning Nothing. If the
        ''' base insert fails, the function ends without a Return and so also yields Nothing. On
        ''' success it returns the column that was passed in, not the base result.
        ''' </summary>
        Public Overrides Function InsertAt(ByVal Col As IBBColumnHeading, Optional ByVal Index As Integer = -1) As IBBColumnHeading
            If Col Is Nothing OrElse Not (TypeOf Col Is BBTreeColumn) Then Return Nothing

            Dim oCol As BBTreeColumn = CType(Col, BBTreeColumn)
            Dim oResult As IBBColumnHeading

            oResult = MyBase.InsertAt(Col, Index)
            If Not (oResult Is Nothing) Then
                ' Must come before InvokeChange, because a column forwards its changes only when
                ' Parent is set; without it, the notification below would be dropped.
                oCol.Parent = Me
                ' A hidden column, or one with zero width, takes up no space, so no change is
                ' raised for it. Example: inserting a visible 80-pixel column raises All, while a
                ' hidden one raises nothing.
                If oCol.Visible AndAlso (oCol.Width > 0) Then
                    oCol.InvokeChange(BBTreeColumn.EBBTreeColumnProps.All)
                End If
                If Not mColumnMenuProv Is Nothing Then mColumnMenuProv.Rebuild()
                mlastsortidx = -1
                Return Col
            End If

        End Function

        ''' <summary>
        ''' Also reached from BBTreeColumn.OnSequenceChange. Col is cast to BBTreeColumn without a
        ''' type check, so only tree columns may be passed when the column is visible with a
        ''' positive width.
        ''' </summary>
        Public Overrides Sub SetSequence(ByVal Col As IBBColumnHeading, ByVal NewIndex As Integer)
            MyBase.SetSequence(Col, NewIndex)
            If Col.Visible AndAlso (Col.Width > 0) Then
                CType(Col, BBTreeColumn).InvokeChange(BBTreeColumn.EBBTreeColumnProps.All)
            End If

            If Not mColumnMenuProv Is Nothing Then mColumnMenuProv.Rebuild()
            mlastsortidx = -1
        End Sub


        ''' <summary>
        ''' Holds a snapshot, taken when it is built, of the visible columns whose bounds intersect
        ''' a rectangle, in the collection's enumeration order. Later column changes are not
        ''' reflected. An empty or negative-sized rectangle gives an empty set.
        ''' </summary>
        Friend Class VisibleColumns
            Implements ICollection
            Public Sub New(ByVal Cols As BBTreeColumnCollection, ByVal Bounds As Rectangle)
                Dim oItems As ArrayList
                oItems = New ArrayList(Cols.Count)
                If Bounds.Width > 0 AndAlso Bounds.Height > 0 Then
                    Dim bInAlready As Boolean
                    Dim bRes As Boolean
                    Dim oCol As BBTreeColumn
                    Dim oColB As Rectangle
                    ' The scan stops at the first visible column that misses the rectangle after a
                    ' hit, which relies on the intersecting columns forming one run in enumeration
                    ' order. Example: the rectangle spans x 100–200 and the columns span 0–80,
                    ' 80–160, 160–240 and 240–300; the second and third are taken, and the fourth
                    ' ends the loop.
                    For Each oCol In Cols
                        If oCol.Visible Then
                            oColB = Cols.ColumnBounds(oCol, False)
                            bRes = oColB.IntersectsWith(Bounds)
                            If bRes Then
                                bInAlready = True
                                oItems.Add(CType(oCol, Object))
                            ElseIf bInAlready Then
                                Exit For
                            End If
                        End If
                    Next
                End If
                mItems = oItems
            End Sub
            Private mItems As ArrayList
            ''' <summary>
            ''' Enumeration, copying, count and synchronization all pass straight to the snapshot
            ''' ArrayList.
            ''' </summary>
            Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
                Return mItems.GetEnumerator
            End Function
            Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
                mItems.CopyTo(array, index)
            End Sub
            Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
                Get
                    Return mItems.Count
                End Get
            End Property
            Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
                Get
                    Return mItems.IsSynchronized
                End Get
            End Property
            Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
                Get
                    Return mItems.SyncRoot
                End Get
            End Property
        End Class
    End Class

    ''' <summary>
    ''' The fields marked NonSerialized hold runtime state only: layout suspension, pending refresh,
    ''' location and pending change flags. They come back at their defaults after deserialization.
    ''' LayoutSuspended treats a missing NestedBoolean as not suspended, and SuspendLayout creates
    ''' one when needed.
    ''' </summary>
    <Serializable()> _
    Public Class BBTreeColumn
        Inherits BBColumnHeading

        Private mFormat As String
        Private mFormatProv As IFormatProvider
        Private mWidth As Integer
        Private mDefaultWidth As Integer
        Private mBackColor As System.Drawing.Color
        Private mForeColor As System.Drawing.Color
        Private mTextAlign As Drawing.ContentAlignment
        Private mHdrTextAlign As Drawing.ContentAlignment
        Private mImageKey As String

        <NonSerialized()> _
        Private mSuspendLayout As NestedBoolean
        <NonSerialized()> _
        Private mbNeedRefresh As Boolean
        <NonSerialized()> _
        Private mLocation As System.Drawing.Point

        Private mparent As BBTreeColumnCollection
        ''' <summary>
        ''' Makes the current Width and Visible values the new defaults, and passes Index as both
        ''' index and sequence, so display order goes back to the index.
        ''' </summary>
        Friend Sub ResetDefaultSettings()
            SetSettings(ID, [Name], [Style], [Width], [Visible], [Index], [Index])
        End Sub

        ''' <summary>
        ''' Nothing is handled in its own branch because Value.Equals cannot be called on Nothing. A
        ''' change is raised only when the stored text actually differs, so assigning Nothing twice,
        ''' or the same string again, raises nothing.
        ''' </summary>
        Public Property Format() As String
            Get
                Return Me.mFormat
            End Get
            Set(ByVal Value As String)
                If (Value Is Nothing) Then
                    If (Not (Me.mFormat) Is Nothing) Then
                        Me.mFormat = Value
                        Me.HandleChange(BBTreeColumn.EBBTreeColumnProps.FormatInfo)
                    End If
                ElseIf Not Value.Equals(Me.mFormat) Then
                    Me.mFormat = Value
                    Me.HandleChange(BBTreeColumn.EBBTreeColumnProps.FormatInfo)
                End If
            End Set
        End Property
        ''' <summary>
        ''' The provider is compared by reference, so assigning a different instance that is
        ''' otherwise equal still raises a FormatInfo change.
        ''' </summary>
        Public Property FormatProvider() As IFormatProvider
            Get
                Return Me.mFormatProv
            End Get
            Set(ByVal Value As IFormatProvider)
                If (Value Is Nothing) Then
                    If (Not (Me.mFormatProv) Is Nothing) Then
                        Me.mFormatProv = Value
                        Me.HandleChange(BBTreeColumn.EBBTreeColumnProps.FormatInfo)
                    End If
                ElseIf (Me.mFormatProv IsNot Value) Then
                    Me.mFormatProv = Value
                    Me.HandleChange(BBTreeColumn.EBBTreeColumnProps.FormatInfo)
                End If
            End Set
        End Property
        ''' <summary>
        ''' ImageKey is part of AffectsHeaderSize and InvalidatesHeader and is left out of
        ''' InvalidatesColumn, so a key change redraws the header, not the column's cells.
        ''' </summary>
        Public Property ImageKey() As String
            Get
                Return Me.mImageKey
            End Get
            Set(ByVal Value As String)
                If (Value Is Nothing) Then
                    If (Not (Me.mImageKey) Is Nothing) Then
                        Me.mImageKey = Value
                        Me.HandleChange(BBTreeColumn.EBBTreeColumnProps.ImageKey)
                    End If
                ElseIf Not Value.Equals(Me.mImageKey) Then
                    Me.mImageKey = Value
                    Me.HandleChange(BBTreeColumn.EBBTreeColumnProps.ImageKey)
                End If
            End Set
        End Property

        ''' <summary>
        ''' A stored value of 0 means unset, since ContentAlignment has no zero member. The header
        ''' falls back to the cell alignment, then to MiddleLeft. The setter compares against this
        ''' effective value. Example: with no header value stored and a cell alignment of
        ''' MiddleRight, assigning MiddleRight stores nothing, and the header keeps following the
        ''' cell alignment.
        ''' </summary>
        Public Property HeaderTextAlign() As Drawing.ContentAlignment
            Get
                If (Me.mHdrTextAlign = 0) Then
                    If (Me.mTextAlign = 0) Then
                        Return ContentAlignment.MiddleLeft
                    End If
                    Return Me.mTextAlign
                End If
                Return Me.mHdrTextAlign
            End Get
            Set(ByVal Value As Drawing.ContentAlignment)
                If Not Value.Equals(Me.HeaderTextAlign) Then
                    Me.mHdrTextAlign = Value
                    Me.HandleChange(BBTreeColumn.EBBTreeColumnProps.HeaderTextAlign)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Written only through SetLocation, which raises no change notification. Being
        ''' NonSerialized, it is Point.Empty after deserialization until it is set again.
        ''' </summary>
        Public ReadOnly Property Location() As System.Drawing.Point
            Get
                Return Me.mLocation
            End Get
        End Property

        Friend Sub SetLocation(ByVal pt As System.Drawing.Point)
            Me.mLocation = pt
        End Sub

        ''' <summary>
        ''' Public entry to the private HandleChange, used by the collection to push notifications
        ''' such as All after an insert or a reorder, subject to the column's own layout suspension.
        ''' </summary>
        Public Sub InvokeChange(ByVal WhatChanged As BBTreeColumn.EBBTreeColumnProps)
            Me.HandleChange(WhatChanged)
        End Sub

        Public Sub New(ByVal ID As String, ByVal Name As Object, ByVal Style As EBBColumnHeadingStyles, ByVal DefaultVisible As Boolean, ByVal DefaultWidth As Integer, ByVal SortState As EBBColumnSortStates, ByVal Index As Integer, ByVal ColumnInfo As String)
            MyBase.New(ID, Name, Style, DefaultVisible, DefaultWidth, SortState, Index, ColumnInfo)
            ' Removing before adding leaves exactly one subscription on an owner-drawn name
            ' object; removing a handler that was never attached does nothing.
            SetValueHandler(False)
            SetValueHandler(True)
        End Sub

        Friend Property Parent() As BBTreeColumnCollection
            Get
                Return Me.mparent
            End Get
            Set(ByVal Value As BBTreeColumnCollection)
                Me.mparent = Value
            End Set
        End Property

        ''' <summary>
        ''' Keeps the default width, default visibility and sequence, and changes only the index;
        ''' SetSequence below does the same for the sequence alone.
        ''' </summary>
        Friend Sub SetIndex(ByVal Index As Integer)
            SetSettings(ID, [Name], [Style], DefaultWidth, DefaultVisible, Index, Sequence)
        End Sub

        Friend Sub SetSequence(ByVal Seq As Integer)
            SetSettings(ID, [Name], [Style], DefaultWidth, DefaultVisible, Index, Seq)
        End Sub
        ''' <summary>
        ''' Writing goes through UserName, which ignores the value unless the style includes
        ''' CanRename. On a column that cannot be renamed, setting Value only refreshes the handler
        ''' subscription on the existing name object.
        ''' </summary>
        Public Property Value() As Object
            Get
                Return Me.UserName
            End Get
            Set(ByVal Value As Object)
                Me.UserName = Value
                SetValueHandler(False)
                SetValueHandler(True)
            End Set
        End Property
        ' handle the invalidation of the object
        '   if it is ownerdrawn for now
        Private Sub HandleOwnerDrawInvalidate(ByVal sender As Object, ByVal args As EventArgs)
            ' Both an invalidate and an invalidate-size from the owner-drawn name are reported as
            ' a Text change, so neither one resizes the column.
            Me.HandleChange(BBTreeView.BBTreeColumn.EBBTreeColumnProps.Text)
        End Sub

        ''' <summary>
        ''' Raises the same Text flag as plain invalidation; no size-related flag is used.
        ''' </summary>
        Private Sub HandleOwnerDrawInvalidateSize(ByVal sender As Object, ByVal args As EventArgs)
            Me.HandleChange(BBTreeView.BBTreeColumn.EBBTreeColumnProps.Text)
        End Sub

        ''' <summary>
        ''' Acts only when UserName implements IBBOwnerDrawnItem. The handlers are tied to whichever
        ''' object UserName holds at the time of the call, so callers detach before replacing the
        ''' name and attach after, as the UserName setter does.
        ''' </summary>
        Private Sub SetValueHandler(ByVal bAddHandler As Boolean)
            If Not (Me.UserName Is Nothing) Then
                If (TypeOf (Me.UserName) Is IBBOwnerDrawnItem) Then
                    If bAddHandler Then
                        AddHandler CType(Me.UserName, IBBOwnerDrawnItem).Invalidate, AddressOf Me.HandleOwnerDrawInvalidate
                        AddHandler CType(Me.UserName, IBBOwnerDrawnItem).InvalidateSize, AddressOf Me.HandleOwnerDrawInvalidateSize
                    Else
                        RemoveHandler CType(Me.UserName, IBBOwnerDrawnItem).Invalidate, AddressOf Me.HandleOwnerDrawInvalidate
                        RemoveHandler CType(Me.UserName, IBBOwnerDrawnItem).InvalidateSize, AddressOf Me.HandleOwnerDrawInvalidateSize
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' While suspended, flags are OR-ed into mWhatChanged and a refresh is marked pending.
        ''' Otherwise the pending state is cleared and only the flags passed in are forwarded.
        ''' Example: suspended, then ForeColor (64) and then Width (4) give 68; ResumeLayout later
        ''' forwards 68. With no parent, the change is lost, but the pending state is still cleared.
        ''' </summary>
        Private Overloads Sub HandleChange(ByVal whatchanged As BBTreeColumn.EBBTreeColumnProps)
            If Me.LayoutSuspended Then
                Me.mbNeedRefresh = True
                Me.mWhatChanged = (Me.mWhatChanged Or whatchanged)
            Else
                Me.mbNeedRefresh = False
                Me.mWhatChanged = CType(0, BBTreeView.BBTreeColumn.EBBTreeColumnProps)
                If (Not (Me.Parent) Is Nothing) Then
                    Me.Parent.HandleChange(Me, New BBTreeColumn.BBTreeColumnChangedArgs(whatchanged))
                End If
            End If
        End Sub
        ''' <summary>
        ''' False when no NestedBoolean has been created, which is also the case right after
        ''' deserialization.
        ''' </summary>
        Public ReadOnly Property LayoutSuspended() As Boolean
            Get
                If Not (Me.mSuspendLayout Is Nothing) Then
                    Return Me.mSuspendLayout.Value
                End If
                Return False
            End Get
        End Property



        ''' <summary>
        ''' The NestedBoolean is created on first use. Accumulated flags are reset only when
        ''' NestedBoolean reports that setting True changes its value, so a suspend issued while
        ''' already suspended keeps the flags gathered so far.
        ''' </summary>
        Public Sub SuspendLayout()
            If (Me.mSuspendLayout Is Nothing) Then
                Me.mSuspendLayout = New NestedBoolean(False)
            End If
            If Me.mSuspendLayout.ValueWillCauseChange(True) Then
                Me.mWhatChanged = CType(0, BBTreeView.BBTreeColumn.EBBTreeColumnProps)
            End If
            Me.mSuspendLayout.Value = True
        End Sub
        ''' <summary>
        ''' bForceRecalc marks a refresh as pending even with no recorded changes; if the flags are
        ''' then 0, a change with WhatChanged 0 is forwarded. Pending changes are flushed only when
        ''' clearing the NestedBoolean actually changes its value; otherwise the value is set to
        ''' False without a flush.
        ''' </summary>
        Public Sub ResumeLayout(Optional ByVal bForceRecalc As Boolean = False)
            If (Me.mSuspendLayout Is Nothing) Then
                Me.mSuspendLayout = New NestedBoolean(False)
            End If
            If bForceRecalc Then
                Me.mbNeedRefresh = True
            End If
            If Me.mSuspendLayout.ValueWillCauseChange(False) Then
                Me.mSuspendLayout.Value = False
                If Me.mbNeedRefresh Then
                    Me.HandleChange(Me.mWhatChanged)
                End If
            Else
                Me.mSuspendLayout.Value = False
            End If
        End Sub

        <NonSerialized()> _
        Private mWhatChanged As BBTreeView.BBTreeColumn.EBBTreeColumnProps
        Private Const COL_MIN_WIDTH As Integer = 5 ' lowest column width in pixels

        ''' <summary>
        ''' Carries the EBBTreeColumnProps flags for one notification, which can combine several
        ''' changes gathered during a layout suspension.
        ''' </summary>
        Public Class BBTreeColumnChangedArgs
            Inherits EventArgs

            Private mWhatChanged As BBTreeView.BBTreeColumn.EBBTreeColumnProps
            Public ReadOnly Property WhatChanged() As BBTreeView.BBTreeColumn.EBBTreeColumnProps
                Get
                    Return Me.mWhatChanged
                End Get
            End Property

            Public Sub New(ByVal WhatChanged As BBTreeColumn.EBBTreeColumnProps)
                Me.mWhatChanged = WhatChanged
            End Sub
        End Class

        ''' <summary>
        ''' Single-bit flags plus composite masks for testing a WhatChanged value. Worked values:
        ''' All = 1023, AffectsColumnSize = 12, InvalidatesColumn = 1023 − 1 − 2 − 256 = 764,
        ''' InvalidatesHeader = 1+2+4+8+16+256 = 287.
        ''' </summary>
        <Flags()> Public Enum EBBTreeColumnProps As Integer
            Text = 1
            ImageKey = 2
            Width = 4
            Visible = 8
            SortState = 16
            BackColor = 32
            ForeColor = 64
            TextAlign = 128
            HeaderTextAlign = 256
            FormatInfo = 512

            All = Text Or ImageKey Or Width Or Visible Or SortState Or BackColor Or ForeColor Or TextAlign Or HeaderTextAlign Or FormatInfo

            AffectsColumnSize = Width Or Visible
            AffectsHeaderSize = ImageKey

            InvalidatesColumn = All And Not (Text Or ImageKey Or HeaderTextAlign)
            InvalidatesHeader = Text Or ImageKey Or Width Or Visible Or SortState Or HeaderTextAlign
        End Enum

        ''' <summary>
        ''' A base default below 5 pixels is replaced by the current width, with 5 as the floor.
        ''' Example: a base default of 0 with Width 3 gives 5, and with Width 120 gives 120. A base
        ''' default of 5 or more is returned unchanged.
        ''' </summary>
        Public Overrides ReadOnly Property DefaultWidth() As Integer
            Get
                If (MyBase.DefaultWidth < 5) Then
                    Return Math.Max(5, Me.Width)
                End If
                Return MyBase.DefaultWidth
            End Get
        End Property


        ''' <summary>
        ''' Mirrors HeaderTextAlign: the cell alignment falls back to the header alignment, then to
        ''' MiddleLeft. Setting the current effective value stores nothing and raises nothing.
        ''' </summary>
        Public Property TextAlignment() As Drawing.ContentAlignment
            Get
                If (Me.mTextAlign = 0) Then
                    If (Me.mHdrTextAlign = 0) Then
                        Return ContentAlignment.MiddleLeft
                    Else
                        Return Me.mHdrTextAlign
                    End If
                Else
                    Return Me.mTextAlign
                End If
            End Get
            Set(ByVal Value As Drawing.ContentAlignment)
                If Not Me.TextAlignment.Equals(Value) Then
                    Me.mTextAlign = Value
                    Me.HandleChange(BBTreeColumn.EBBTreeColumnProps.TextAlign)
                End If
            End Set
        End Property


        Public ReadOnly Property Self() As BBTreeView.BBTreeColumn
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Color.Equals compares the name state as well as ARGB, so assigning Color.Red where
        ''' FromArgb(255, 0, 0) is stored counts as a change and raises ForeColor.
        ''' </summary>
        Public Property ForeColor() As System.Drawing.Color
            Get
                Return Me.mForeColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                If Not Value.Equals(Me.ForeColor) Then
                    Me.mForeColor = Value
                    Me.HandleChange(BBTreeColumn.EBBTreeColumnProps.ForeColor)
                End If
                Me.mForeColor = Value
            End Set
        End Property
        ''' <summary>
        ''' Same comparison rule as ForeColor. The field ends up holding the assigned value whether
        ''' or not a change was raised.
        ''' </summary>
        Public Property BackColor() As System.Drawing.Color
            Get
                Return Me.mBackColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                If Not Value.Equals(Me.mBackColor) Then
                    Me.mBackColor = Value
                    Me.HandleChange(BBTreeColumn.EBBTreeColumnProps.BackColor)
                End If
                Me.mBackColor = Value
            End Set
        End Property

        ''' <summary>
        ''' Visible and Width, raised by the next handler, make up AffectsColumnSize, so both lead
        ''' to column size being recomputed by listeners that test that mask.
        ''' </summary>
        Public Overrides Sub OnVisibleChange(ByVal e As EventArgs)
            Me.HandleChange(BBTreeView.BBTreeColumn.EBBTreeColumnProps.Visible)
        End Sub

        ''' <summary>
        ''' Does nothing when the column has no parent. A None state only redraws the header,
        ''' through HandleChange, so it waits while layout is suspended. Any other state goes
        ''' straight to the parent's HandleSort, without regard to suspension.
        ''' </summary>
        Public Overrides Sub OnSortStateChange(ByVal e As EventArgs)
            If (Not (Me.Parent) Is Nothing) Then
                If (Me.SortState = EBBColumnSortStates.None) Then
                    Me.HandleChange(BBTreeView.BBTreeColumn.EBBTreeColumnProps.InvalidatesHeader)
                Else
                    Me.Parent.HandleSort(Me, EventArgs.Empty)
                End If
            End If
        End Sub

        Public Overrides Sub OnWidthChange(ByVal e As EventArgs)
            Me.HandleChange(BBTreeView.BBTreeColumn.EBBTreeColumnProps.Width)
        End Sub

        ''' <summary>
        ''' Assignments are ignored unless the style includes CanRename. Handlers are taken off the
        ''' old name object before the write and put on the new one after it, so only the current
        ''' owner-drawn name can raise Text changes. Nothing is compared in its own branch because
        ''' Equals cannot be called on it.
        ''' </summary>
        Public Overrides Property UserName() As Object
            Get
                Return MyBase.UserName
            End Get
            Set(ByVal Value As Object)
                If CBool((Me.Style And EBBColumnHeadingStyles.CanRename) = EBBColumnHeadingStyles.CanRename) Then
                    SetValueHandler(False)
                    If (Value Is Nothing) Then
                        If (Not (Me.UserName) Is Nothing) Then
                            MyBase.UserName = Value
                            Me.HandleChange(BBTreeView.BBTreeColumn.EBBTreeColumnProps.Text)
                        End If
                    ElseIf Not Value.Equals(Me.UserName) Then
                        MyBase.UserName = Value
                        Me.HandleChange(BBTreeView.BBTreeColumn.EBBTreeColumnProps.Text)
                    End If
                    SetValueHandler(True)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Passes the column's current Sequence to the owning collection, which reorders and raises
        ''' notifications; a column with no parent ignores the change.
        ''' </summary>
        Public Overrides Sub OnSequenceChange(ByVal e As System.EventArgs)
            If Not (Me.Parent Is Nothing) Then
                Me.Parent.SetSequence(Me, Me.Sequence)
            End If
        End Sub


    End Class

#End Region

#Region " BBTree Selection management"

    ''' <summary>
    ''' Selection is recorded through a single anchor node. Add and Remove only toggle a node's
    ''' Selected property. SetSelected replaces the anchor, invalidating the old one, so in this
    ''' code one node is held as selected at a time. In MultiSelect mode, NodeIsSelected also
    ''' accepts nodes in the hashtable.
    ''' </summary>
    Public Class BBSelectedTreeNodeColl
        Implements ICollection

        Private mList As Hashtable
        Private mAnchor As BBTreeNode
        Friend mMode As ESelectionMode

        ''' <summary>
        ''' True when selecting with no anchor yet, or, outside MultiSelect, when selecting a node
        ''' other than the anchor. Deselecting, a Nothing node, and MultiSelect with an existing
        ''' anchor all reach the end and return the default False.
        ''' </summary>
        Protected Friend Function causesAnchorChange(ByVal o As BBTreeNode, ByVal bSelect As Boolean) As Boolean
            If o Is Nothing Then Return False
            If bSelect Then
                If AnchorItem Is Nothing Then
                    Return True
                End If
                If Not mMode.Equals(ESelectionMode.MultiSelect) Then
                    Return Not AnchorItem Is o
                End If
            End If
        End Function

        ''' <summary>
        ''' Setting a different node first drops the old anchor, invalidating it, and then sets the
        ''' node's Selected property. selectRange checks afterwards that the anchor really became
        ''' that node. Assigning Nothing just clears the anchor.
        ''' </summary>
        Public Property AnchorItem() As BBTreeNode
            Get
                Dim oResult As BBTreeNode
                Try
                    If Not mAnchor Is Nothing Then
                        oResult = mAnchor
                        Return oResult
                    End If
                Catch ex As Exception
                End Try
            End Get
            Set(ByVal Value As BBTreeNode)
                If Not (Value Is Me.AnchorItem) Then
                    internalClear(True, False)
                    If Not Value Is Nothing Then
                        Value.Selected = True
                    End If
                End If
            End Set
        End Property


        Public Sub Clear()
            internalClear(True, False)
        End Sub
        ''' <summary>
        ''' Does nothing unless both nodes exist, share a RootNode and belong to a tree view. Redraw
        ''' is off while each node from oFrom toward oTo is selected. The direction comes from
        ''' AbsoluteTop: a smaller top on oFrom walks down through NextVisibleNode, a larger one
        ''' walks up. Example: tops 40 and 100 walk downward. Distinct nodes with equal tops select
        ''' nothing further.
        ''' </summary>
        Friend Sub selectRange(ByVal oFrom As BBTreeNode, ByVal oTo As BBTreeNode)
            Dim oStart As BBTreeNode
            Dim nTopF, nTopT As Integer
            If oFrom Is Nothing OrElse oTo Is Nothing Then Return
            If Not (oFrom.RootNode Is Nothing) Then
                If Not oFrom.RootNode Is oTo.RootNode Then Return
                If oFrom.TreeView Is Nothing Then Return
                Me.AnchorItem = oFrom
                If Not Me.AnchorItem Is oFrom Then Return
                oFrom.TreeView.AutoRedraw = False
                ' Invalidates the anchor but keeps it, so the range still starts at oFrom after
                ' the anchor set just above.
                internalClear(True, True)
                If oFrom Is oTo Then
                    oFrom.Selected = True
                Else
                    nTopF = oFrom.AbsoluteTop
                    nTopT = oTo.AbsoluteTop
                    If nTopF < nTopT Then
                        oStart = oFrom
                        Do Until oStart Is Nothing
                            oStart.Selected = True
                            If oStart Is oTo Then Exit Do
                            oStart = oStart.NextVisibleNode
                        Loop
                    ElseIf nTopF > nTopT Then
                        oStart = oFrom
                        Do Until oStart Is Nothing
                            oStart.Selected = True
                            If oStart Is oTo Then Exit Do
                            oStart = oStart.PrevVisibleNode
                        Loop
                    End If
                End If
                oFrom.TreeView.AutoRedraw = True
            End If
        End Sub
        ''' <summary>
        ''' Works on the anchor only; the hashtable is never touched here.
        ''' </summary>
        Friend Sub internalClear(Optional ByVal bInvalidate As Boolean = False, Optional ByVal bKeepAnchor As Boolean = False)
            If bInvalidate AndAlso Not (mAnchor Is Nothing) Then mAnchor.Invalidate()
            If Not (bKeepAnchor) Then mAnchor = Nothing
        End Sub

        ''' <summary>
        ''' Returns False for Nothing, and also for a non-anchor node outside MultiSelect mode.
        ''' </summary>
        Public Function NodeIsSelected(ByVal o As BBTreeNode) As Boolean
            If Not (o Is Nothing) Then
                If (o Is Me.AnchorItem) Then
                    Return True
                ElseIf mMode.Equals(ESelectionMode.MultiSelect) Then
                    Return mList.ContainsKey(o)
                End If
            End If
        End Function

        Public Sub Add(ByVal o As BBTreeNode)
            If Not (o Is Nothing) Then
                o.Selected = True
            End If
        End Sub

        Public Sub Remove(ByVal o As BBTreeNode)
            If Not (o Is Nothing) Then
                o.Selected = False
            End If
        End Sub
        ''' <summary>
        ''' Returns True only when the selection state changed. Selecting a node that is not yet
        ''' selected replaces and invalidates the previous anchor. Deselecting a node that
        ''' NodeIsSelected reports clears the anchor and repaints the node. Deselecting Nothing, or
        ''' a node that is not selected, returns False.
        ''' </summary>
        Friend Function SetSelected(ByVal o As BBTreeNode, ByVal bSelected As Boolean, Optional ByVal bInvalidate As Boolean = False) As Boolean
            If o Is Nothing Then Return False
            If bSelected Then
                If Not NodeIsSelected(o) Then
                    internalClear(True, False)
                    mAnchor = o
                    o.Invalidate()
                    Return True
                End If
                Return False
            ElseIf NodeIsSelected(o) Then
                mAnchor = Nothing
                o.Invalidate()
                Return True
            End If
        End Function


        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo

        End Sub

        ''' <summary>
        ''' Count, synchronization and enumeration all come from the hashtable, not from the anchor.
        ''' </summary>
        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                Return mList.Count
            End Get
        End Property

        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Return mList.IsSynchronized
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return mList.SyncRoot
            End Get
        End Property

        ''' <summary>
        ''' Enumerating a Hashtable yields DictionaryEntry items, not BBTreeNode objects, so callers
        ''' must read Key or Value.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return mList.GetEnumerator
        End Function

        Friend Sub New(ByVal Mode As ESelectionMode)
            mMode = Mode
            mList = New Hashtable
        End Sub
    End Class
#End Region


#Region " Eltelix Tree Node Collection"

    ''' <summary>
    ''' A live view over one node's children, with no storage of its own. Adding sets a node's
    ''' Parent, and enumeration walks FirstNode and then NextNode, so every member reflects the tree
    ''' at the moment it is called.
    ''' </summary>
    Public Class BBTreeNodeCollection
        Implements ICollection, IDisposable

        Private mParent As BBTreeNode

        Protected Friend Sub New(ByVal ParentNode As BBTreeNode)
            mParent = ParentNode
        End Sub

        ' Removes the given node from the parent
        Public Sub Remove(ByVal o As BBTreeNode)
            ' Ignores a node that belongs to another parent. The removed node's own children are
            ' also cleared.
            If o.Parent Is mParent Then
                o.Parent = Nothing
                o.Nodes.Clear()
            End If
        End Sub

        Public Sub Clear()
            Dim oTreeView As BBTreeView
            ' For the root, the tree view is fetched before Cleanup runs, and then told to
            ' recompute its size. Other parents remove their children one by one.
            If mParent.IsRoot Then
                oTreeView = mParent.TreeView
                mParent.Cleanup()
                If Not (oTreeView Is Nothing) Then oTreeView.doSizeChange(True, Nothing)
            Else
                Dim oNode, oNextNode As BBTreeNode
                oNode = mParent.LastNode
                Do Until oNode Is Nothing
                    ' The previous link is read before Remove detaches the node, so the walk does
                    ' not depend on the links of a node that has already left the list.
                    oNextNode = oNode.mPrev
                    Remove(oNode)
                    oNode = oNextNode
                Loop
            End If
        End Sub

        ''' <summary>
        ''' Each item becomes a new node, built from the item and attached to the parent in
        ''' enumeration order; nothing is returned.
        ''' </summary>
        Public Sub Add(ByVal oList As IEnumerable)
            Dim oItem As Object
            Dim oNode As BBTreeNode
            For Each oItem In oList
                oNode = New BBTreeNode(oItem)
                oNode.Parent = mParent
            Next
        End Sub

        ''' <summary>
        ''' Attaching means setting the node's Parent to this collection's owner. Nothing is passed
        ''' through unchanged.
        ''' </summary>
        Public Function Add(ByVal o As BBTreeNode) As BBTreeNode
            If Not o Is Nothing Then o.Parent = mParent
            Return o
        End Function

        Public Function Add(ByVal Text As String) As BBTreeNode
            Return Add(New BBTreeNode(Text))
        End Function

        Public Function Add(ByVal Text As String, ByVal ImageKey As String) As BBTreeNode
            Return Add(New BBTreeNode(Text, ImageKey))
        End Function

        ''' <summary>
        ''' Formats fill Format(0), Format(1) and so on in array order, and a Nothing array skips
        ''' them. Example: {"N2", "d"} sets Format(0) to "N2" and Format(1) to "d". The expand state
        ''' and formats are set before the node is attached.
        ''' </summary>
        Public Function Add(ByVal Text As String, ByVal ImageKey As String, ByVal ExpandState As BBTreeNode.BBTreeNodeExpandState, ByVal Formats() As String) As BBTreeNode
            Dim oNode As New BBTreeNode(Text, ImageKey)
            oNode.ExpandState = ExpandState
            Dim nCnt As Integer
            If Not Formats Is Nothing Then
                Dim strItem As String
                For Each strItem In Formats
                    oNode.Format(nCnt) = strItem
                    nCnt += 1
                Next
            End If
            Return Add(oNode)
        End Function

        ''' <summary>
        ''' Every element must be a BBTreeNode, because the For Each cast throws
        ''' InvalidCastException for any other type.
        ''' </summary>
        Public Sub AddRange(ByVal Nodes As ICollection)
            Dim oNode As BBTreeNode
            For Each oNode In Nodes
                Me.Add(oNode)
            Next
        End Sub

        ' ICollection implementations
        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            Dim oNode As BBTreeNode
            For Each oNode In Me
                array(index) = oNode
                index += 1
            Next
        End Sub

        ''' <summary>
        ''' Counted by walking the sibling chain on every call, so the cost grows with the number of
        ''' children.
        ''' </summary>
        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                Dim cnt As Integer
                Dim oNode As BBTreeNode
                For Each oNode In Me
                    cnt += 1
                Next
                Return cnt
            End Get
        End Property

        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Reports that it is not synchronized, and offers the parent node as the lock object.
        ''' </summary>
        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return mParent
            End Get
        End Property

        ''' <summary>
        ''' The enumerator captures FirstNode when it is created; later children are reached through
        ''' NextNode links as it moves.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return New BBTreeEnum(mParent.FirstNode)
        End Function

        ''' <summary>
        ''' Only drops the parent reference; any later member that reads mParent throws
        ''' NullReferenceException.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            mParent = Nothing
        End Sub
        ''' <summary>
        ''' Forward enumerator over a sibling chain. Current is Nothing before the first MoveNext,
        ''' the first call moves to the start node, each later call follows NextNode, and False is
        ''' returned once that link is Nothing. Reset returns to the position before the start.
        ''' </summary>
        Private Class BBTreeEnum
            Implements System.Collections.IEnumerator

            Dim mStart As BBTreeNode
            Dim mCurrent As BBTreeNode

            Public Sub New(ByVal oNode As BBTreeNode)
                mStart = oNode
                mCurrent = Nothing
            End Sub

            Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
                Get
                    Return mCurrent
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                If mCurrent Is Nothing AndAlso Not mStart Is Nothing Then
                    mCurrent = mStart
                ElseIf Not mCurrent Is Nothing Then
                    mCurrent = mCurrent.NextNode
                End If

                Return Not mCurrent Is Nothing
            End Function

            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                mCurrent = Nothing
            End Sub
        End Class
    End Class
#End Region

#Region " Traversal of nodes"
    Partial Friend Class BBVisTreeNodeColl
        Implements ICollection

        Private mParent As BBTreeNode
        Private mReverse As Boolean


        ''' <summary>
        ''' Next node in display order. A hidden node is first replaced by its nearest non-hidden
        ''' ancestor; a hidden root gives Nothing. Then it tries the first child if expanded, the
        ''' next sibling, and finally each ancestor's next sibling below the root. Nothing means the
        ''' last displayed node was reached.
        ''' </summary>
        Friend Shared Function getNextVisible(ByVal o As BBTreeNode) As BBTreeNode
            If o Is Nothing OrElse o.IsRoot Then Return Nothing

            Do Until o Is Nothing OrElse Not (o.IsHidden)
                If o.IsRoot Then
                    o = Nothing
                Else
                    o = o.Parent
                End If
            Loop

            If Not o Is Nothing Then
                If Not (o.FirstNode Is Nothing) AndAlso o.ExpandState = BBTreeNode.BBTreeNodeExpandState.expanded Then Return o.FirstNode
                If Not (o.NextNode Is Nothing) Then Return o.NextNode
                If Not o.IsRoot Then
                    o = o.Parent
                    Do Until o Is Nothing OrElse (o.IsRoot)
                        If Not (o.NextNode Is Nothing) Then Return o.NextNode
                        o = o.Parent
                    Loop
                End If
            End If
        End Function

        ''' <summary>
        ''' Pre-order successor that ignores expansion and hidden state. Example: A has children A1
        ''' and A2, and B follows A. Next(A) is A1, Next(A1) is A2, and Next(A2) climbs to A and
        ''' returns B.
        ''' </summary>
        Friend Shared Function getNextLinear(ByVal o As BBTreeNode) As BBTreeNode
            If o Is Nothing Then Return Nothing

            If Not (o.FirstNode Is Nothing) Then Return o.FirstNode
            If Not (o.NextNode Is Nothing) Then Return o.NextNode
            If Not o.IsRoot Then
                o = o.Parent
                Do Until o Is Nothing OrElse o.IsRoot
                    If Not (o.NextNode Is Nothing) Then Return o.NextNode
                    o = o.Parent
                Loop
            End If
        End Function

        ''' <summary>
        ''' Previous node in display order. After the same hidden-ancestor climb, it returns the
        ''' deepest last visible node under the previous sibling, or else the parent. A top-level
        ''' node's parent is the root and is not returned, so the first top-level node gives
        ''' Nothing.
        ''' </summary>
        Friend Shared Function getPrevVisible(ByVal o As BBTreeNode) As BBTreeNode
            If o Is Nothing OrElse o.IsRoot Then Return Nothing

            Do Until o Is Nothing OrElse Not (o.IsHidden)
                If o.IsRoot Then
                    o = Nothing
                Else
                    o = o.Parent
                End If
            Loop

            If Not o Is Nothing Then
                Dim oNode As BBTreeNode = getLastVisible(o.PrevNode)
                If Not (oNode Is Nothing) Then Return oNode
                If Not (o.IsRoot) AndAlso Not (o.Parent Is Nothing) AndAlso Not o.Parent.IsRoot Then Return o.Parent
            End If
        End Function

        ''' <summary>
        ''' Linear counterpart of getPrevVisible that ignores expansion. With A (children A1, A2)
        ''' followed by B: Prev(B) is A2, Prev(A1) is A, and Prev(A) is Nothing when A is the first
        ''' top-level node.
        ''' </summary>
        Friend Shared Function getPreviousLinear(ByVal o As BBTreeNode) As BBTreeNode
            If o Is Nothing Then Return Nothing

            Dim oLast As BBTreeNode = getLastLinear(o.PrevNode)
            If Not (oLast Is Nothing) Then Return oLast
            If Not (o.IsRoot) AndAlso Not (o.Parent Is Nothing) AndAlso Not o.Parent.IsRoot Then Return o.Parent
            Return Nothing
        End Function
        ''' <summary>
        ''' Descends through LastNode only while each node is expanded, returning the deepest node
        ''' reached, or o itself when it is collapsed or has no children. Recursion depth equals the
        ''' number of expanded levels.
        ''' </summary>
        Friend Shared Function getLastVisible(ByVal o As BBTreeNode) As BBTreeNode
            If o Is Nothing Then Return Nothing
            Dim oResult As BBTreeNode = Nothing
            If (o.ExpandState = BBTreeNode.BBTreeNodeExpandState.expanded) AndAlso (Not (o.LastNode Is Nothing)) Then
                oResult = getLastVisible(o.LastNode)
            End If
            If Not (oResult Is Nothing) Then Return oResult
            Return o
        End Function

        ''' <summary>
        ''' Same descent as getLastVisible without the expansion check, so it always reaches the
        ''' deepest last descendant.
        ''' </summary>
        Friend Shared Function getLastLinear(ByVal o As BBTreeNode) As BBTreeNode
            If o Is Nothing Then Return Nothing
            Dim oResult As BBTreeNode = Nothing
            If Not (o.LastNode Is Nothing) Then oResult = getLastLinear(o.LastNode)
            If Not (oResult Is Nothing) Then Return oResult
            Return o
        End Function

        ''' <summary>
        ''' When bReverseOrder is True, enumeration starts at the parent's last child with the
        ''' reverse flag set; otherwise it starts at the first child.
        ''' </summary>
        Friend Sub New(ByVal oParentNode As BBTreeNode, ByVal bReverseOrder As Boolean)
            mParent = oParentNode
            mReverse = bReverseOrder
        End Sub


        ' ICollection implementations
        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            Dim oNode As BBTreeNode
            For Each oNode In Me
                array(index) = oNode
                index += 1
            Next
        End Sub

        ''' <summary>
        ''' Counted by a full enumeration on each call, in whichever order the collection was built
        ''' with.
        ''' </summary>
        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                Dim cnt As Integer
                Dim oNode As BBTreeNode
                For Each oNode In Me
                    cnt += 1
                Next
                Return cnt
            End Get
        End Property

        ''' <summary>
        ''' Reports True and offers the parent node as SyncRoot; no locking is done by the members
        ''' shown here.
        ''' </summary>
        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return mParent
            End Get
        End Property

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            If mReverse Then
                Return New BBTreeEnum(mParent.LastNode, True)
            Else
                Return New BBTreeEnum(mParent.FirstNode, False)
            End If
        End Function

    End Class


#End Region

End Class
End Namespace
