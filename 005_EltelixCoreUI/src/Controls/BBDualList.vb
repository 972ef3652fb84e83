' A dual-list picker: two tree views side by side with four buttons between them that move nodes
' from one list to the other. The first move out of the left list records each left node's sibling
' position in its Tag. Nodes that come back from the right are then put near their original place.
' Nodes moving right go after the right list's selection or are attached to its root.
' Double-click, Enter and left-button dragging work on the selected leaf, and button states are
' refreshed after selection changes and after moves. OnLayout splits the width between the trees
' and stacks the buttons in the gap.
Imports System.ComponentModel

Namespace Controls
	Partial Public Class BBDualList

		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Control Container Designer.
			InitializeComponent()

			'Add any initialization after the InitializeComponent() call.
			Me.btnMoveLeft.Image = CoreUI.DrawingResources.ResourceImages.GetImage("ONE LEFT", False)
			Me.btnMoveAllLeft.Image = CoreUI.DrawingResources.ResourceImages.GetImage("ALL LEFT", False)
			Me.btnMoveRight.Image = CoreUI.DrawingResources.ResourceImages.GetImage("ONE RIGHT", False)
			Me.btnMoveAllRight.Image = CoreUI.DrawingResources.ResourceImages.GetImage("ALL RIGHT", False)

			' Tab order runs from the left tree, through the two rightward buttons, then the two
			' leftward buttons, to the right tree.
			Me.tvLeft.TabIndex = 0
			Me.btnMoveRight.TabIndex = 1
			Me.btnMoveAllRight.TabIndex = 2
			Me.btnMoveLeft.TabIndex = 3
			Me.btnMoveAllLeft.TabIndex = 4
			Me.tvRight.TabIndex = 5

			' Run before the handlers are attached so the buttons start out matching the initial
			' tree contents.
			EnableButtons()

			' Both trees share these handlers, and the sender tells which tree raised the event.
			AddHandler Me.tvLeft.MouseMove, AddressOf HandleMouseMove
			AddHandler Me.tvRight.MouseMove, AddressOf HandleMouseMove

			AddHandler Me.tvLeft.DoubleClick, AddressOf HandleDoubleClick
			AddHandler Me.tvRight.DoubleClick, AddressOf HandleDoubleClick

			AddHandler Me.tvLeft.KeyDown, AddressOf HandleKeyDown
			AddHandler Me.tvRight.KeyDown, AddressOf HandleKeyDown

			AddHandler tvLeft.AfterSelect, AddressOf HandleAfterSelect
			AddHandler tvRight.AfterSelect, AddressOf HandleAfterSelect
		End Sub

		Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)
			' Each tree gets half of what remains after one button width plus a 4-px margin on
			' each side. For example, a width of 400 and a button width of 24 give (400-32)/2 =
			' 184. The buttons then sit at x=188 and the right tree starts at 216.
			Dim iMiddle As Int32 = CInt((Me.ClientSize.Width - (Me.btnMoveLeft.Width + 8)) / 2)
			If iMiddle < 0 Then
				iMiddle = 0
			End If

			' The stack is four buttons plus three 3-px gaps (4h+9), centred vertically. A height
			' of 200 with h=24 gives (200-105)/2 = 47.5, which CInt rounds to 48.
			Dim pt As New Point(iMiddle + 4, CInt((Me.ClientSize.Height - (4 * Me.btnMoveLeft.Height + 9)) / 2))
			Me.tvLeft.Location = New Point(0, 0)
			Me.tvLeft.Size = New Size(iMiddle, Me.ClientSize.Height)

			Me.tvRight.Location = New Point(Me.ClientSize.Width - iMiddle, 0)
			Me.tvRight.Size = New Size(iMiddle, Me.ClientSize.Height)

			Me.btnMoveRight.Location = pt
			' Every step uses btnMoveRight's height, so all four buttons are spaced as if they
			' were that height.
			pt.Offset(0, Me.btnMoveRight.Height + 3)
			Me.btnMoveAllRight.Location = pt
			pt.Offset(0, Me.btnMoveRight.Height + 3)
			Me.btnMoveLeft.Location = pt
			pt.Offset(0, Me.btnMoveRight.Height + 3)
			Me.btnMoveAllLeft.Location = pt

			MyBase.OnLayout(levent)
		End Sub

		Public ReadOnly Property LeftList() As BBTreeView
			Get
				Return tvLeft
			End Get
		End Property

		Public ReadOnly Property RightList() As BBTreeView
			Get
				Return tvRight
			End Get
		End Property

		''' <summary>
		''' Recursively stores each child's zero-based position among its siblings in its Tag, at
		''' every depth below o.
		''' </summary>
		Private Sub RecordIndexes(ByVal o As BBTreeView.BBTreeNode)
			If o Is Nothing Then
				Return
			End If
			Dim n As BBTreeView.BBTreeNode = o.FirstNode
			Dim i As Int32
			While n IsNot Nothing
				n.Tag = i
				RecordIndexes(n)
				n = n.NextNode
				i += 1
			End While
		End Sub

		''' <summary>
		''' Setting the root Tag marks the order as saved. Callers check it, so the original
		''' positions are recorded only once and later moves cannot overwrite them.
		''' </summary>
		Private Sub SavePrimaryListOrder()
			tvLeft.RootNode.Tag = 0
			RecordIndexes(tvLeft.RootNode)
		End Sub

		''' <summary>
		''' Returns 0 for nodes without a recorded index, so they compare as the first position.
		''' </summary>
		Private Function NodeIndex(ByVal o As BBTreeView.BBTreeNode) As Int32
			If Not o Is Nothing AndAlso Not o.Tag Is Nothing Then
				Return CInt(o.Tag)
			End If
			Return 0
		End Function

		Private Sub AddItemByIndex(ByVal tvTo As BBTreeView, ByVal oItem As BBTreeView.BBTreeNode)
			If oItem Is Nothing Then
				Return
			End If
			Dim iIndex = NodeIndex(oItem)
			' this one walks backwards from the end until we find one whose index is less than or equal
			' to oItem's. then we add oItem after it.
			Dim n As BBTreeView.BBTreeNode = tvTo.RootNode.FirstNode
			Dim bWalkBackwards As Boolean
			' Walks backwards when the index is at or past the last node's index, or closer to it
			' than to the first. For example, with indexes 1,4,9, inserting 7 gives |1-7|=6 >
			' |9-7|=2. The walk starts at 9, skips it, and places 7 after 4.
			If Not n Is Nothing AndAlso tvTo.RootNode.LastNode IsNot n Then
				Dim iFirstIndex = NodeIndex(n)
				Dim iLastIndex = NodeIndex(tvTo.RootNode.LastNode)
				If iIndex >= iLastIndex OrElse (System.Math.Abs(iFirstIndex - iIndex) > System.Math.Abs(iLastIndex - iIndex)) Then
					n = tvTo.RootNode.LastNode
					bWalkBackwards = True
				End If
			End If
			If bWalkBackwards Then
				While Not n Is Nothing
					If NodeIndex(n) <= iIndex Then
						oItem.PrevNode = n
						Return
					End If
					n = n.PrevNode
				End While
			Else
				' Forward walk: oItem goes before the first node whose recorded index is at least
				' its own.
				While Not n Is Nothing
					If NodeIndex(n) >= iIndex Then
						oItem.NextNode = n
						Return
					End If
					n = n.NextNode
				End While
			End If
			If Not n Is Nothing Then
				Return
			End If
			' Reached when the tree is empty or no neighbour qualified, so the node is attached
			' directly to the root.
			oItem.Parent = tvTo.RootNode
		End Sub

		''' <summary>
		''' Suspends redrawing on both trees so a batch of moves repaints once.
		''' </summary>
		Private Sub MoveItems(ByVal oItems As BBTreeView.BBSelectedTreeNodeColl)
			tvLeft.BeginUpdate()
			tvRight.BeginUpdate()
			For Each n As BBTreeView.BBTreeNode In oItems
				MoveItem(n)
			Next
			tvLeft.EndUpdate()
			tvRight.EndUpdate()
		End Sub

		Private Sub MoveItem(ByVal oItem As BBTreeView.BBTreeNode)
			If oItem Is Nothing Then
				Return
			End If
			' The destination is always the other tree from the one holding the node.
			Dim tvTo As BBTreeView = tvLeft
			If oItem.TreeView Is tvLeft Then
				tvTo = tvRight
			End If
			' Ordered reinsertion applies only to a right-tree node with a recorded index, once
			' the left order has been saved. All other moves take the else branch.
			If (oItem.TreeView Is tvRight AndAlso tvLeft.RootNode.Tag IsNot Nothing AndAlso oItem.Tag IsNot Nothing) Then
				If Not oItem.IsOffspringOf(tvTo.RootNode) Then
					' before re-adding this item to the source tree, select the next node
					' to be as the selected one after moving it
					Dim oNext = oItem.NextVisibleNode
					If oNext Is Nothing Then oNext = oItem.PrevVisibleNode
					AddItemByIndex(tvTo, oItem)
					If Not oNext Is Nothing Then
						oNext.EnsureVisible(True)
					End If
					oItem.EnsureVisible(True)
				End If
			Else
				If tvLeft.RootNode.Tag Is Nothing Then
					SavePrimaryListOrder()
				End If
				If Not oItem.IsOffspringOf(tvTo.RootNode) Then
					' before re-adding this item to the source tree, select the next node
					' to be as the selected one after moving it
					Dim oNext = oItem.NextVisibleNode
					If oNext Is Nothing Then
						oNext = oItem.PrevVisibleNode
					End If
					' Places the node right after the destination's selection, or attaches it to
					' the root when nothing is selected.
					If tvTo.SelectedNode IsNot Nothing Then
						oItem.PrevNode = tvTo.SelectedNode
					Else
						oItem.Parent = tvTo.RootNode
					End If
					If Not oNext Is Nothing Then
						oNext.EnsureVisible(True)
					End If
					oItem.EnsureVisible(True)
				End If
			End If
			EnableButtons()
		End Sub

		Public Sub MoveAllLeft()
			Dim n As BBTreeView.BBTreeNode = tvRight.RootNode.FirstNode
			Dim nNext As BBTreeView.BBTreeNode
			Me.tvLeft.BeginUpdate()
			Me.tvRight.BeginUpdate()
			' nNext is read before each move because moving n changes which node follows it.
			While Not n Is Nothing
				nNext = n.NextNode
				AddItemByIndex(tvLeft, n)
				n = nNext
			End While
			Me.tvRight.EndUpdate()
			Me.tvLeft.EndUpdate()
			Me.tvLeft.SelectedNode = Me.tvLeft.RootNode.FirstNode
			' Focus moves to the left tree only if the control already has it, so focus is not
			' pulled from elsewhere.
			If Me.ContainsFocus Then
				Me.tvLeft.Select()
			End If
			EnableButtons()
		End Sub

		Public Sub MoveAllRight()
			' Saves the left order first so a later move back can restore positions.
			If tvLeft.RootNode.Tag Is Nothing Then
				SavePrimaryListOrder()
			End If
			Dim n As BBTreeView.BBTreeNode = Me.tvLeft.RootNode.FirstNode
			Dim nNext As BBTreeView.BBTreeNode
			Me.tvLeft.BeginUpdate()
			Me.tvRight.BeginUpdate()
			While Not n Is Nothing
				nNext = n.NextNode
				n.Parent = tvRight.RootNode
				n = nNext
			End While
			Me.tvRight.EndUpdate()
			Me.tvLeft.EndUpdate()
			Me.tvRight.SelectedNode = Me.tvRight.RootNode.FirstNode
			If Me.ContainsFocus Then
				Me.tvRight.Select()
			End If
			EnableButtons()
		End Sub

		Private Sub btnMoveRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveRight.Click
			MoveItem(tvLeft.SelectedNode)
		End Sub

		Private Sub btnMoveLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveLeft.Click
			MoveItem(tvRight.SelectedNode)
		End Sub

		Private Sub btnMoveAllLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveAllLeft.Click
			MoveAllLeft()
		End Sub

		Private Sub btnMoveAllRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveAllRight.Click
			MoveAllRight()
		End Sub

		Private Sub tvLeft_AfterSelect(ByVal sender As Object, ByVal args As BBTreeView.BBTreeViewEventArgs) Handles tvLeft.AfterSelect
			EnableButtons()
		End Sub

		Private Sub EnableButtons()
			btnMoveLeft.Enabled = (tvRight.SelectedNode IsNot Nothing)
			btnMoveRight.Enabled = (tvLeft.SelectedNode IsNot Nothing)
			' The move-all buttons need at least one top-level node in the source tree.
			btnMoveAllLeft.Enabled = (tvRight.RootNode.FirstNode IsNot Nothing)
			btnMoveAllRight.Enabled = (tvLeft.RootNode.FirstNode IsNot Nothing)
		End Sub

		Private Sub HandleAfterSelect(ByVal sender As Object, ByVal args As BBTreeView.BBTreeViewEventArgs)
			EnableButtons()
		End Sub

		Private Sub HandleMouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
			If (e.Button = Windows.Forms.MouseButtons.Left) Then
				Dim tv As BBTreeView = CType(sender, BBTreeView)
				' Using x=0 finds the node by row alone, so dragging anywhere across a row selects
				' it.
				Dim o As BBTreeView.BBTreeNode = tv.GetNodeAt(0, e.Y)
				If Not o Is Nothing Then
					tv.SelectedNode = o
					' Scrolls only if the tree actually accepted the new selection.
					If o Is tv.SelectedNode Then
						tv.ScrollNodeIntoView(tv.SelectedNode, True)
					End If
				End If
				tv = Nothing
			End If
		End Sub

		Private Sub HandleDoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Dim tv As BBTreeView = CType(sender, BBTreeView)
			' Only leaf nodes move on double-click, so a parent node is not moved by this gesture.
			If Not tv.SelectedNode Is Nothing AndAlso tv.SelectedNode.FirstNode Is Nothing Then
				MoveItem(tv.SelectedNode)
			End If
			tv = Nothing
		End Sub

		Private Sub HandleKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
			' Enter moves the selected leaf, matching double-click.
			If e.KeyCode = Keys.Enter Then
				Dim tv As BBTreeView = CType(sender, BBTreeView)
				If (Not tv.SelectedNode Is Nothing AndAlso tv.SelectedNode.FirstNode Is Nothing) Then
					MoveItem(tv.SelectedNode)
				End If
				tv = Nothing
			End If
		End Sub

		Private Sub tvLeft_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvLeft.MouseHover
			' While the left button is held, a hover selects the node at the cursor's height, so
			' selection continues when the mouse pauses mid-drag.
			If Control.MouseButtons = Windows.Forms.MouseButtons.Left Then
				Dim tv As BBTreeView = CType(sender, BBTreeView)
				Dim o As BBTreeView.BBTreeNode = tv.GetNodeAt(0, Me.PointToClient(Control.MousePosition).Y)
				If Not o Is Nothing Then
					tv.SelectedNode = o
					If o Is tv.SelectedNode Then
						tv.ScrollNodeIntoView(tv.SelectedNode, True)
					End If
				End If
				tv = Nothing
			End If
		End Sub

	End Class
End Namespace
