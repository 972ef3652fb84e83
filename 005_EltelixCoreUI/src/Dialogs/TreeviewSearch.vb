' Searches a BBTreeView for the inherited FindWhat text, visiting nodes in depth-first order from
' the selected node in the chosen SearchDirection. The constructor fills the inherited
' moSearchCols list with visible column names, plus a parallel list of their column indexes. Find
' picks the first node to test, and FindInNode checks a node and then its children through
' FindInNodeChildren. GetNextNode moves between siblings and climbs to ancestors. In SearchAll
' mode, moStartNode, recorded at the start of a new search, marks where wrapping stops.
Imports Eltelix.CoreUI.Controls
Imports Eltelix.CoreUI.Controls.BBTreeView

Namespace Dialogs
	Public Class TreeviewSearch
		Inherits BBSearchObject

		Private moTreeView As BBTreeView
		Private moStartNode As BBTreeNode
		''' <summary>
		''' Position N in this list matches position N in moSearchCols. For example, if visible
		''' columns have indexes 0 and 2, choosing list entry 1 searches column 2.
		''' </summary>
		Private moColumnMapping As ArrayList 'Column mapping, not searchable columns are removed
		Private mbHasColumns As Boolean
		Private miSearchCol As Integer 							   'Search column

		Public Sub New(ByVal otv As BBTreeView, Optional ByVal sLookInCaption As String = "List")

			moTreeView = otv

			moSearchCols = New ArrayList
			moColumnMapping = New ArrayList

			If moTreeView.Columns.Count > 0 Then

				mbHasColumns = True

				For Each oCol As BBTreeColumn In moTreeView.Columns
					If oCol.Visible Then
						moSearchCols.Add(oCol.Name)
						moColumnMapping.Add(oCol.Index)
					End If
				Next

			End If

			' With no usable columns, a single caption entry is offered and GetNodeText falls back
			' to each node's Text.
			If moSearchCols.Count = 0 Then
				'No visible columns found...use provided caption
				mbHasColumns = False
				moSearchCols.Add(sLookInCaption)
			End If

		End Sub

		Public Overrides Function Find(ByVal bNewSearch As Boolean) As Boolean

			' Empty search text or an empty tree skips the search, and the function returns False
			' by default.
			If FindWhat.Length <> 0 AndAlso moTreeView.Nodes.Count <> 0 Then

				Dim oCurrentRecord As BBTreeNode
				Dim oStartRecord As BBTreeNode
				Dim bFound As Boolean
				Dim bEndSearch As Boolean

				'Set the initial SelectedNode
				If moTreeView.SelectedNode Is Nothing Then moTreeView.SelectedNode = moTreeView.RootNode.FirstNode

				'Set the starting location
				If bNewSearch Then
					moStartNode = moTreeView.SelectedNode
					' The column is resolved only on a new search, so repeated Find calls reuse
					' it.
					If mbHasColumns Then miSearchCol = GetSearchColumn()
				End If

				'Do the search
				moTreeView.BeginUpdate()
				' The start item itself is never compared; the search begins at its first child
				' (downward only), or at the item after it.
				oStartRecord = moTreeView.SelectedNode
				oCurrentRecord = oStartRecord
				' Children are examined only after expansion, so the node is expanded before its
				' Nodes count is checked.
				ExpandNode(oCurrentRecord)

				'Get the next node
				If oCurrentRecord.Nodes.Count = 0 Then
					oCurrentRecord = GetNextNode(oCurrentRecord, False)
				ElseIf Me.SearchDirection = EFindFieldDirection.SearchUp Then
					oCurrentRecord = GetNextNode(oCurrentRecord, False)
				Else
					oCurrentRecord = oCurrentRecord.FirstNode
				End If

				' SearchAll wraps from the end to the root's first node. Reaching the start node
				' again ends the search without testing it.
				If Me.SearchDirection = EFindFieldDirection.SearchAll Then
					If oCurrentRecord Is Nothing Then oCurrentRecord = moTreeView.RootNode.FirstNode
					If oCurrentRecord Is moStartNode Then
						oCurrentRecord = Nothing
						bEndSearch = True
					End If
				End If

				While Not oCurrentRecord Is Nothing
					'Look in this node
					bFound = FindInNode(oCurrentRecord, bEndSearch)
					If bFound OrElse bEndSearch Then Exit While
					oCurrentRecord = GetNextNode(oCurrentRecord, False)

					If Me.SearchDirection = EFindFieldDirection.SearchAll Then
						If oCurrentRecord Is Nothing Then oCurrentRecord = moTreeView.RootNode.FirstNode
						If oCurrentRecord Is moStartNode Then
							oCurrentRecord = Nothing
							bEndSearch = True
						End If
					End If

				End While

				moTreeView.EndUpdate()

				'Check if search was successful
				If Not (bFound) Then
					' On failure the view returns to the node the search began from.
					oStartRecord.EnsureVisible(True)
				End If

				'Exit search
				Return bFound

			End If

		End Function

		Private Function FindInNode(ByVal oCurrentNode As BBTreeNode, ByRef bEndSearch As Boolean) As Boolean

			If TextMatches(GetNodeText(oCurrentNode)) Then
				oCurrentNode.EnsureVisible(True)
				FindInNode = True
			End If

			If Not (FindInNode) Then

				'Expand nodes
				ExpandNode(oCurrentNode)

				'Find the node children
				If oCurrentNode.Nodes.Count > 0 Then

					Select Case Me.SearchDirection

						Case EFindFieldDirection.SearchUp
							' Searching upward scans the children last to first.
							FindInNode = FindInNodeChildren(oCurrentNode.LastNode, bEndSearch)

						Case EFindFieldDirection.SeachDown
							FindInNode = FindInNodeChildren(oCurrentNode.FirstNode, bEndSearch)

						Case EFindFieldDirection.SearchAll
							' The start node is never compared, so meeting it as a first child
							' ends a SearchAll pass.
							If oCurrentNode.FirstNode Is moStartNode Then
								FindInNode = False
								bEndSearch = True
							Else
								FindInNode = FindInNodeChildren(oCurrentNode.FirstNode, bEndSearch)
							End If

					End Select

				End If

			End If

		End Function

		Private Function FindInNodeChildren(ByVal oCurrentNode As BBTreeNode, ByRef bEndSearch As Boolean) As Boolean

			While Not oCurrentNode Is Nothing

				FindInNodeChildren = FindInNode(oCurrentNode, bEndSearch)

				If FindInNodeChildren OrElse bEndSearch Then
					Exit While

				Else
					' bSameLevel is True here, so the walk stays among siblings and leaves
					' climbing to the caller in Find.
					oCurrentNode = GetNextNode(oCurrentNode, True)

					If Me.SearchDirection = EFindFieldDirection.SearchAll Then
						If oCurrentNode Is moStartNode Then
							oCurrentNode = Nothing
							bEndSearch = True
						End If
					End If

				End If

			End While

		End Function

		Private Function GetNextNode(ByVal oCurrentNode As BBTreeNode, ByVal bSameLevel As Boolean) As BBTreeNode

			'Get the next node
			If Me.SearchDirection = EFindFieldDirection.SearchUp Then
				GetNextNode = oCurrentNode.PrevNode
			Else
				GetNextNode = oCurrentNode.NextNode
			End If

			'Check moving up a level
			If Not (bSameLevel) AndAlso (GetNextNode Is Nothing) AndAlso Not (oCurrentNode.Parent Is moTreeView.RootNode) Then
				GetNextNode = GetNextNode(oCurrentNode.Parent, False)
			End If

		End Function

		Private Sub ExpandNode(ByVal oCurrentNode As BBTreeNode)
			' Already expanded nodes are left alone. Others pass through the expanded state and
			' end collapsed.
			If Not (oCurrentNode.ExpandState = BBTreeNode.BBTreeNodeExpandState.expanded) Then
				oCurrentNode.ExpandState = BBTreeNode.BBTreeNodeExpandState.expanded
				oCurrentNode.ExpandState = BBTreeNode.BBTreeNodeExpandState.collapsed
			End If
		End Sub

		Private Function GetNodeText(ByVal oNode As BBTreeNode) As String

			If mbHasColumns Then
				' DBNull cell values are compared as an empty string.
				Return IIf(IsDBNull(oNode.Value(miSearchCol)), "", oNode.Value(miSearchCol))
			Else
				Return oNode.Text
			End If

		End Function

		Private Function GetSearchColumn() As Integer

			Try
				' A SearchColumn of -1 or an index outside the mapping returns 0, the Integer
				' default.
				If SearchColumn > -1 Then Return CType(moColumnMapping(SearchColumn), Integer)
			Catch
			End Try

		End Function

	End Class

End Namespace
