' Lists the showable columns of a heading collection as checkable tree nodes that the user can
' reorder, check or clear, and writes the result back only when ApplyChanges is called. The
' constructor creates the Move Up, Move Down, Select All and Clear All commands, wires them to the
' toolbar and the tree's context menu, and then loads the nodes. EnableStuff recomputes whether
' moving is allowed after each load, move and selection change, based on the CanMove style of the
' selected node and its neighbours.
Namespace Dialogs
Public Class BBCustomColumnControl
    Inherits Eltelix.CoreUI.Controls.BBGroupBox

    Private mCols As Eltelix.CoreUI.Controls.IBBColumnHeadingCollection

    Sub New(ByVal Columns As Controls.IBBColumnHeadingCollection)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The commands must exist before LoadStuff runs, since LoadStuff ends with EnableStuff,
        ' which does nothing while moUp is still Nothing.
        Dim ocmi As Eltelix.Core.BBCommands.BBCommandProvider
        ocmi = New Eltelix.Core.BBCommands.BBCommandProvider("")

        With ocmi.Category("CONTEXTMENU")
            moUp = .CreateCommand("MOVE UP", "Move &Up", "MOVEMENT", AddressOf MoveUp)

            moDown = .CreateCommand("MOVE DOWN", "Move Do&wn", "MOVEMENT", AddressOf MoveDown)

            .CreateCommand("SELECT ALL", "&Select All", "SELECTION", AddressOf SelectAll)
            .CreateCommand("CLEAR ALL", "&Clear All", "SELECTION", AddressOf ClearAll)
        End With

        tbiMoveUp.BBCommand = ocmi.ImplementedCommand(Core.BBCommands.BBComHelper.BuildCategory("CONTEXTMENU", "MOVE UP"))
        tbiMoveDown.BBCommand = ocmi.ImplementedCommand(Core.BBCommands.BBComHelper.BuildCategory("CONTEXTMENU", "MOVE DOWN"))

        tvColumns.ContextMenu = New CoreUI.BBComHandlers.BBComContextMenu(ocmi, "CONTEXTMENU")

        mCols = Columns

        LoadStuff()

    End Sub

    ''' <summary>
    ''' Only columns with the CanShow style get a node, in collection order, and the first node is
    ''' scrolled into view.
    ''' </summary>
    Private Sub LoadStuff()

        Dim ohead As Controls.IBBColumnHeading
        Dim onode As localNode

        tvColumns.BeginUpdate()
        tvColumns.Nodes.Clear()

        For Each ohead In mCols
            If (ohead.Style And Eltelix.CoreUI.Controls.EBBColumnHeadingStyles.CanShow) <> 0 Then
                onode = New localNode(ohead)
                onode.Parent = tvColumns.RootNode
                onode = Nothing
            End If
        Next
        If tvColumns.RootNode.FirstNode IsNot Nothing Then
            tvColumns.RootNode.FirstNode.EnsureVisible(True)
        End If

        tvColumns.EndUpdate()
        EnableStuff()

    End Sub

    ''' <summary>
    ''' Clearing and selecting go through localNode.Checked, so columns without CanHide keep the
    ''' check state they were loaded with.
    ''' </summary>
    Private Sub ClearAll(ByVal sender As Object, ByVal args As EventArgs)
        Dim onode As localNode
        For Each onode In tvColumns.Nodes
            onode.Checked = False
        Next
    End Sub

    Private Sub SelectAll(ByVal sender As Object, ByVal args As EventArgs)
        Dim onode As localNode
        For Each onode In tvColumns.Nodes
            onode.Checked = True
        Next
    End Sub

    ''' <summary>
    ''' Returns False with a message when no node is checked, writing nothing. Otherwise sets each
    ''' heading's Visible from its node and its Sequence from the node's position: with showable
    ''' columns A and C and a column B without CanShow, A gets 0 and C gets 1, while B's Sequence is
    ''' unchanged.
    ''' </summary>
    Function ApplyChanges() As Boolean

        Dim oNode As localNode
        Dim iCount As Integer

        For Each oNode In tvColumns.Nodes
            If oNode.Checked Then
                ApplyChanges = True
                Exit For
            End If
        Next

        If Not ApplyChanges Then
            MsgBox("At least one column must be displayed", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "Customize Columns")
            Exit Function
        End If


        For Each oNode In tvColumns.Nodes
            Try
                oNode.ColumnHeading.Visible = oNode.Checked
                oNode.ColumnHeading.Sequence = iCount
            Catch
                ' DO NOT DELETE THIS EMPTY CATCH BLOCK.
                ' Spurious errors have occurred when the column heading cannot be accessed
                ' (a control array type error on the VB side). To make this more robust
                ' the error is dismissed and the screen returns to its original form.
            End Try
            ' iCount advances even when the write fails, so later columns keep their tree
            ' positions.
            iCount += 1
        Next
        Return True
    End Function


    ''' <summary>
    ''' Reorders by assigning the previous sibling as the selected node's next node, then recomputes
    ''' the move commands for the new position.
    ''' </summary>
    Private Sub MoveUp(ByVal Sender As Object, ByVal args As EventArgs)
        If tvColumns.SelectedNode IsNot Nothing Then
            tvColumns.SelectedNode.NextNode = tvColumns.SelectedNode.PrevNode
            tvColumns.SelectedNode.EnsureVisible(True)
            EnableStuff()
        End If
    End Sub

    Private Sub MoveDown(ByVal Sender As Object, ByVal args As EventArgs)
        If tvColumns.SelectedNode IsNot Nothing Then
            tvColumns.SelectedNode.PrevNode = tvColumns.SelectedNode.NextNode
            tvColumns.SelectedNode.EnsureVisible(True)
            EnableStuff()
        End If
    End Sub

    ''' <summary>
    ''' Up is enabled only when the selected node and its previous sibling both have CanMove, and
    ''' Down likewise with the next sibling: for movable A and B and fixed C, selecting B enables Up
    ''' only. With no selection both are disabled.
    ''' </summary>
    Private Sub EnableStuff()

        If moUp Is Nothing Then Return

        If tvColumns.SelectedNode IsNot Nothing Then

            If (DirectCast(tvColumns.SelectedNode, localNode).ColumnHeading.Style And Eltelix.CoreUI.Controls.EBBColumnHeadingStyles.CanMove) <> 0 Then

                If tvColumns.SelectedNode.NextNode IsNot Nothing Then
                    If (DirectCast(tvColumns.SelectedNode.NextNode, localNode).ColumnHeading.Style And Eltelix.CoreUI.Controls.EBBColumnHeadingStyles.CanMove) <> 0 Then
                        moDown.Enabled = True
                    Else
                        moDown.Enabled = False
                    End If
                Else
                    moDown.Enabled = False
                End If
                If tvColumns.SelectedNode.PrevNode IsNot Nothing Then
                    If (DirectCast(tvColumns.SelectedNode.PrevNode, localNode).ColumnHeading.Style And Eltelix.CoreUI.Controls.EBBColumnHeadingStyles.CanMove) <> 0 Then
                        moUp.Enabled = True
                    Else
                        moUp.Enabled = False
                    End If
                Else
                    moUp.Enabled = False
                End If
            Else
                moDown.Enabled = False
                moUp.Enabled = False
            End If
        Else
            If tbiMoveUp.BBCommand IsNot Nothing Then
                moDown.Enabled = False
                moUp.Enabled = False
            End If
        End If
    End Sub

#Region " Implements local treenode "

    ''' <summary>
    ''' A tree node tied to one column heading; columns without CanHide are drawn in gray text and
    ''' their check state cannot be changed through Checked.
    ''' </summary>
    Private Class localNode
        Inherits Eltelix.CoreUI.Controls.BBTreeView.BBTreeNode

        Private mcol As Controls.IBBColumnHeading

        Public Sub New(ByVal Col As Controls.IBBColumnHeading)
            MyBase.New()
            mcol = Col
            ' MyBase.Checked is set directly, skipping the override's CanHide check, so a visible
            ' column that cannot be hidden still starts checked.
            MyBase.Checked = Col.Visible
            If (Col.Style And Eltelix.CoreUI.Controls.EBBColumnHeadingStyles.CanHide) = 0 Then
                Me.Value(0) = New Eltelix.CoreUI.Controls.BBGraphicalString(Col.UserName.ToString, System.Drawing.SystemColors.GrayText)
            Else
                Me.Value(0) = Col.UserName
            End If
        End Sub

        Public ReadOnly Property ColumnHeading() As Controls.IBBColumnHeading
            Get
                Return mcol
            End Get
        End Property

        Public Overrides Property Checked() As Boolean
            Get
                If ColumnHeading Is Nothing Then Return False
                Return MyBase.Checked
            End Get
            Set(ByVal Value As Boolean)
                If ColumnHeading IsNot Nothing AndAlso (ColumnHeading.Style And Eltelix.CoreUI.Controls.EBBColumnHeadingStyles.CanHide) <> 0 Then
                    MyBase.Checked = Value
                End If
            End Set
        End Property
    End Class

#End Region

    Private Sub tvColumns_SelectionChanged(ByVal sender As System.Object, ByVal args As System.EventArgs) Handles tvColumns.SelectionChanged
        Me.EnableStuff()
    End Sub

    Private moUp As Core.BBCommands.BBCommand
    Private moDown As Core.BBCommands.BBCommand

End Class
End Namespace
