Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Text
Imports Eltelix.CoreUI.DrawingResources

Namespace Controls

	Partial Public Class BBTreeView
		Inherits BBTranslucentControlBase


		Partial Public Class BBTreeNode
			Implements IDisposable





			' used to base row height on largest row text


			''' <summary>
			''' Sort children of this node
			''' </summary>
			''' <param name="bDeep">true to sort all offspring or false to sort only children of this node</param>
			''' <param name="bAscending">true to sort in ascending order or false to sort in descending order</param>
			''' <param name="Column">column in tree view to sort</param>
			Public Overridable Sub SortOffspring(ByVal bDeep As Boolean, _
			 ByVal bAscending As Boolean, _
			 ByVal Column As Integer)
				Dim oNode As BBTreeNode
				Dim oPrevSorted As BBTreeNode = Nothing

				' get sort keys and populate collection
				Dim valSortKey As Object
				' Values are grouped by key in a SortedList, so nodes with equal values share one
				' ArrayList and keep their scan order. Ascending sorting is therefore stable for
				' ties.
				Dim coll As SortedList = New SortedList()
				' when keys are duplicate, we add nodes to this ArrayList
				' otherwise, KeyValue is the ArrayList field of the item 
				' as we scan through the siblings
				Dim KeyValue As ArrayList

				' AL holds duplicate nodes that could not be added to the SortedList
				Dim AL As ArrayList = New ArrayList()

				If Not (Me.TreeView Is Nothing) Then
					Me.TreeView.BeginUpdate()
				End If

				' scan siblings and create a sorted collection of unsorted nodes
				Dim n As BBTreeNode = FirstNode
				Do While (Not n Is Nothing)
					' Nodes whose value is Nothing go into neither the sorted list nor AL, so the
					' relinking below does not move them.
					valSortKey = n.Value(Column)

					If Not valSortKey Is Nothing Then
						KeyValue = Nothing
						Try
							' Indexing the SortedList compares the key with the keys already
							' stored and throws when their types cannot be compared. That case is
							' treated like a missing key and retried through Add, which sends the
							' node to AL if it fails too.
							KeyValue = coll(valSortKey)
						Catch ex As Exception
							KeyValue = Nothing
						Finally
							If KeyValue Is Nothing Then
								' create arraylist and try to add it to the sort collection
								KeyValue = New ArrayList()
								Try
									coll.Add(valSortKey, KeyValue)
								Catch
									' unable to add sort key
									' null out array list and add this node to the array of nodes
									' to add at the end
									KeyValue = Nothing
									AL.Add(n)
								End Try
							End If
						End Try

						If Not KeyValue Is Nothing Then
							KeyValue.Add(n)
						End If
					End If

					' Children are sorted during the scan, before any sibling is relinked. That
					' recursion reorders only n's children, so n.NextNode still follows the
					' original sibling order.
					If bDeep Then
						n.SortOffspring(bDeep, bAscending, Column)
					End If

					n = n.NextNode
				Loop

				' Relinking starts only after the whole scan, so moving nodes cannot disturb the
				' NextNode walk above.
				Dim I As IDictionaryEnumerator = coll.GetEnumerator

                Dim DE As DictionaryEntry

                While I.MoveNext

                    DE = CType(I.Current, DictionaryEntry)

                    KeyValue = CType(DE.Value, ArrayList)

                    If Not (KeyValue Is Nothing) Then

                        For Each oNode In KeyValue
                            ' Ascending places each node after the one placed before it.
                            ' Descending places it in front, so the finished chain runs from
                            ' largest to smallest key and tied nodes come out in reverse scan
                            ' order.
                            If Not bAscending Then
                                oNode.NextNode = oPrevSorted
                            Else
                                oNode.PrevNode = oPrevSorted
                            End If

                            ' set next node to check
                            oPrevSorted = oNode
                        Next

                        KeyValue.Clear()
                    End If
                End While

                ' Nodes whose keys could not be compared are placed last, in scan order. When
                ' ascending they end up after all sorted nodes; when descending they end up before
                ' them.
                For Each oNode In AL
                    If Not oNode Is Nothing Then

                        If Not bAscending Then
                            oNode.NextNode = oPrevSorted
                        Else
                            oNode.PrevNode = oPrevSorted
                        End If

                        ' set next node to check
                        oPrevSorted = oNode
                    End If
                Next

				AL.Clear()
				AL = Nothing

				coll.Clear()
				coll = Nothing

				If Not (Me.TreeView Is Nothing) Then
					Me.TreeView.EndUpdate()
				End If
			End Sub


			''' <summary>
			''' Compares two keys by the ordering of a two-entry SortedList, so the result agrees
			''' with the order SortOffspring produces. A key that is Nothing or cannot be compared
			''' yields UnableToCompare1 or UnableToCompare2 for that side instead of throwing.
			''' </summary>
			Private Function CompareSortKeys(ByVal oSortKey1 As Object, _
			 ByVal oSortKey2 As Object) As ECompareSortKeyResult

				If oSortKey1 Is Nothing Then
					Return ECompareSortKeyResult.UnableToCompare1
				End If

				If oSortKey2 Is Nothing Then
					Return ECompareSortKeyResult.UnableToCompare2
				End If

				Dim sl As SortedList = New SortedList(2)

				' insert sort keys into collection and track which key is placed first
				Try
					sl.Add(oSortKey1, 1)
				Catch
					Return ECompareSortKeyResult.UnableToCompare1
				End Try

				Try
					' ContainsKey compares key 2 against key 1 and throws when the two cannot be
					' compared.
					If sl.ContainsKey(oSortKey2) Then
						Return ECompareSortKeyResult.Equal
					End If
				Catch
					Return ECompareSortKeyResult.UnableToCompare2
				End Try

				Try
					sl.Add(oSortKey2, 2)
				Catch
					Return ECompareSortKeyResult.UnableToCompare2
				End Try

				' The stored values record which key was added first. For keys 3 and 7 the list
				' holds 3→1 and 7→2, so index 0 holds 1 and the result is LessThan.
				If sl.GetByIndex(0) = 1 Then
					Return ECompareSortKeyResult.LessThan
				End If
				Return ECompareSortKeyResult.GreaterThan
			End Function


			''' <summary>
			''' Inserts oNode among the children by its value in SortColumn, without resorting the
			''' other children. Does nothing for Nothing or for a node that is already a child of
			''' this node.
			''' </summary>
			Public Sub InsertSortedChild(ByVal oNode As BBTreeNode, _
			 ByVal SortColumn As Integer, _
			 ByVal SortAscending As Boolean)

				If oNode Is Nothing Then
					Exit Sub
				End If

				If oNode.Parent Is Me Then
					Exit Sub
				End If

				If Me.FirstNode Is Nothing Then
					oNode.Parent = Me
					Exit Sub
				End If

                Dim bvalNodeToAdd As Object = oNode.Value(SortColumn)
                Dim result As ECompareSortKeyResult

                Dim siblingNode As BBTreeNode

                ' The new node goes next to the first sibling whose key is less than or equal to
                ' its own.
                Dim favoredResult As ECompareSortKeyResult = ECompareSortKeyResult.GreaterThan

                ' Ascending walks back from the last child and links after the match, so a new
                ' node follows existing equal keys. Descending walks forward from the first child
                ' and links before the match, so it precedes them.
                If SortAscending Then
                    siblingNode = Me.LastNode
                Else
                    siblingNode = Me.FirstNode
                End If

                Do While Not (siblingNode Is Nothing)

                    result = CompareSortKeys(bvalNodeToAdd, siblingNode.Value(SortColumn))

                    If ((result = ECompareSortKeyResult.Equal) Or (result = favoredResult)) Then

                        If SortAscending Then
                            oNode.PrevNode = siblingNode
                        Else
                            oNode.NextNode = siblingNode
                        End If

                        Exit Sub

                    End If

                    ' A new key that is Nothing or cannot be compared ends the walk at once. A
                    ' sibling whose key cannot be compared (UnableToCompare2) is simply passed
                    ' over.
                    If (result = ECompareSortKeyResult.UnableToCompare1) Then

                        If SortAscending Then
                            oNode.Parent = Me
                        Else
                            oNode.NextNode = Me.FirstNode
                        End If

                        Exit Sub
                    End If

                    If SortAscending Then
                        siblingNode = siblingNode.PrevNode
                    Else
                        siblingNode = siblingNode.NextNode
                    End If
                Loop

                ' Reached only when no sibling compared as less than or equal.
                If SortAscending Then
                    oNode.Parent = Me
                    Exit Sub
                End If

                oNode.NextNode = Me.FirstNode

            End Sub

            ''' <summary>
            ''' Searches the children, not this node itself. All direct children are tested before
            ''' any grandchild, so a match one level down wins over a deeper one. Returns Nothing
            ''' when ID is Nothing or nothing matches.
            ''' </summary>
            Public Function FindUserDefID(ByVal ID As Object, Optional ByVal bDeepScan As Boolean = False) As BBTreeNode

                If ID Is Nothing Then

                    Return Nothing

                End If

				Dim n As BBTreeNode = Me.FirstNode

                Do While Not (n Is Nothing)

                    If n.UserDefID IsNot Nothing AndAlso _
                       n.UserDefID.Equals(ID) Then

                        Return n

                    End If

                    n = n.NextNode

                Loop

                If bDeepScan Then

                    n = Me.FirstNode

                    Do While Not (n Is Nothing)


                        ' n itself was already tested in the first loop, so this call covers only
                        ' its descendants.
                        Dim oFoundNode As BBTreeNode = n.FindUserDefID(ID, bDeepScan)

                        If oFoundNode IsNot Nothing Then

                            Return oFoundNode

                        End If

                        n = n.NextNode

					Loop

				End If

            End Function

            Public Sub EnsureVisible(Optional ByVal bSelect As Boolean = True)

                If Me.TreeView IsNot Nothing Then

                    If bSelect Then
                        Me.TreeView.HandleSelect(Me, True, False, True)
                    Else
                        Me.TreeView.EnsureVisible(Me)
                    End If

                End If

            End Sub

            ''' <summary>
            ''' A node is hidden when any ancestor is not expanded; the root is never hidden. A node
            ''' with neither a parent nor a tree view returns False.
            ''' </summary>
            Public Function IsHidden() As Boolean

                If Me.IsRoot Then
                    Return False
                End If

                If Not (Me.Parent Is Nothing) Then

                    If Not (Me.Parent.ExpandState = BBTreeNodeExpandState.expanded) Then
                        Return True
                    End If

                    Return Me.Parent.IsHidden()

                End If

            End Function

            ' test if this is a root node
            ' (not to be confused with TreeView.RootNodes)
            Public Function IsRoot() As Boolean
                ' Only the root holds a direct tree view reference, set by SetTreeView. Other
                ' nodes reach the tree view through their ancestors.
                Return Not (Me.mTreeview Is Nothing)
            End Function

            Public Overrides Function ToString() As String
                Return Me.Text
            End Function

            ' returns the root node of this branch
            Public Function RootNode() As BBTreeNode

                If Me.IsRoot Then
                    Return Me
                End If

                ' A subtree that is not attached to a root returns Nothing.
                If Not (Me.Parent Is Nothing) Then
                    Return Me.Parent.RootNode
                End If

            End Function

            ' retrieves image from resource
            Public Function getImage() As Image

                ' The image is loaded lazily and cached in mImg. A node with no key returns
                ' whatever mImg holds.
                If (Not Me.mImg Is Nothing) OrElse Me.mImageKey Is Nothing OrElse Me.mImageKey.Length = 0 Then
                    Return Me.mImg
                End If

                Dim ik As String = Me.mImageKey

                ' Clearing the key first defeats the equality check in the ImageKey setter, so
                ' reassigning the same key actually loads the image.
                Me.mImageKey = ""
                Me.ImageKey = ik

                Return Me.mImg
            End Function

            Public Sub Invalidate()
                Dim tv As BBTreeView = Me.TreeView

                ' Hidden rows are not drawn, so they are not repainted.
                If Not (tv Is Nothing) AndAlso Not Me.IsHidden() Then
                    tv.InvalidateNode(Me)
                End If
            End Sub

            Public Sub ToggleExpand()

                ' Expanded and collapsed flip only when there are children. Undefined always
                ' becomes expanded, even without children.
                Select Case Me.ExpandState

                    Case BBTreeNodeExpandState.expanded

                        If Not (Me.FirstNode Is Nothing) Then
                            Me.ExpandState = BBTreeNodeExpandState.collapsed
                        End If

                    Case BBTreeNodeExpandState.collapsed

                        If Not (Me.FirstNode Is Nothing) Then
                            Me.ExpandState = BBTreeNodeExpandState.expanded
                        End If

                    Case BBTreeNodeExpandState.undefined

                        Me.ExpandState = BBTreeNodeExpandState.expanded

                End Select

            End Sub


            ' get the formatted text for this node and column
            Public Function FormattedText() As String
                Return Me.FormattedText(0)
            End Function

            Public Function FormattedText(ByVal Column As Integer) As String
                Return DrawHelpers.FormatValue(Me.Value(Column), Me.Format(Column), Me.FormatProvider(Column))
            End Function

            ' dispose of this node
            Public Sub Dispose() Implements IDisposable.Dispose
                ' Any exception raised while detaching is swallowed, so Dispose never throws.
                Try
                    ' null parent
                    Me.SelfDetach(False)

                    ' release resources
                    Me.mNodes = Nothing
                    Me.mTreeview = Nothing

                Catch
                End Try
            End Sub


            ' font dictates the font for text in the node
            Public Property Font() As Font
                Get
                    ' Without its own font the node uses the tree view's font, or Nothing when it
                    ' has no tree view.
                    If Me.mFont Is Nothing Then

                        ' inherit from treeview
                        Dim tv As BBTreeView = Me.TreeView

                        If Not (tv Is Nothing) Then
                            Return tv.Font
                        End If
                    End If

                    Return Me.mFont
                End Get

                Set(ByVal Value As Font)
                    Dim FontChanged As Boolean

                    ' mFont is always a clone owned by this node, so disposing it here never
                    ' touches a font the caller passed in.
                    If Value Is Nothing Then
                        If Not (Me.mFont Is Nothing) Then
                            Me.mFont.Dispose()
                            Me.mFont = Nothing
                            FontChanged = True
                        End If
                    ElseIf Not (Value.Equals(Me.mFont)) Then

                        Dim tv As BBTreeView = Me.TreeView

                        If Not (tv Is Nothing) AndAlso _
                        Not (tv.Font Is Nothing) Then

                            ' A font equal to the tree view's is not stored. The override is
                            ' cleared instead, so the node keeps following the tree view font.
                            If tv.Font.Equals(Value) Then
                                Me.Font = Nothing
                            Else
                                FontChanged = True
                                If Not (Me.mFont Is Nothing) Then Me.mFont.Dispose()
                                Me.mFont = CType(Value.Clone, Font)
                            End If

                        Else

                            FontChanged = True
                            If Not (Me.mFont Is Nothing) Then Me.mFont.Dispose()
                            Me.mFont = CType(Value.Clone, Font)

                        End If

                    End If

                    ' invalidate row height
                    If FontChanged Then
                        Me.InvalidateTextSize()
                    End If

                End Set
            End Property

            ''' <summary>
            ''' Clears the cached measurement and client size, and forces sibling RelTop
            ''' recalculation because the row height may change. Only visible nodes make the tree
            ''' view re-measure and repaint.
            ''' </summary>
            Friend Sub InvalidateTextSize()
                Me.mTextSize = Size.Empty
                Me.InvalidateClient(False, True, False, True)

                If Me.IsHidden Then
                    Exit Sub
                End If

                If Not (Me.TreeView Is Nothing) Then
                    Me.TreeView.InvalidateClientWidth()
                    Me.TreeView.InvalidateClientHeight()
                    Me.Invalidate()
                End If
            End Sub

            Public Overridable Property BackColor() As Color
                Get
                    ' An empty colour means inherit: the node's own colour, then the parent's,
                    ' then the tree view's. A detached node with none set returns Color.Empty.
                    If Not Me.mBackColor.IsEmpty Then
                        Return Me.mBackColor
                    End If

                    If Not (Me.Parent Is Nothing) Then
                        Return Me.Parent.BackColor
                    End If

                    If Not (Me.TreeView Is Nothing) Then
                        Return Me.TreeView.BackColor
                    End If
                End Get
                Set(ByVal Value As Color)
                    ' Assigning the current colour returns before any repaint.
                    If Me.mBackColor.Equals(Value) Then

                        ' set back color anyway for good measure
                        Me.mBackColor = Value
                        Exit Property

                    End If

                    Me.mBackColor = Value

                    If Not Me.IsHidden AndAlso Not (Me.TreeView Is Nothing) Then
                        Me.TreeView.InvalidateNode(Me)
                    End If

                End Set
            End Property

            Public Overridable Property UserDefID() As Object
                Get
                    Return Me.mID
                End Get
                Set(ByVal Value As Object)
                    Me.mID = Value
                End Set
            End Property

            Public Property Tag() As Object
                Get
                    Return Me.mTag
                End Get
                Set(ByVal Value As Object)
                    Me.mTag = Value
                End Set
            End Property

            Public ReadOnly Property Nodes() As BBTreeNodeCollection
                Get

                    ' The child collection is created on first access.
                    If Me.mNodes Is Nothing Then
                        Me.mNodes = New BBTreeNodeCollection(Me)
                    End If

                    Return Me.mNodes

                End Get
            End Property

            ''' <summary>
            ''' Inherit resolves through the parents. When no ancestor sets a style the result is
            ''' None.
            ''' </summary>
            Public Property CheckBoxStyle() As BBTreeNodeCheckStyle
                Get
                    ' return parent style if applicable
                    If Me.mCheckStyle = BBTreeNodeCheckStyle.Inherit AndAlso _
                     Not Me.Parent Is Nothing Then

                        Return Me.Parent.CheckBoxStyle
                    End If

                    ' if still defaulting to inherited, then return default style of none
                    If Me.mCheckStyle = BBTreeNodeCheckStyle.Inherit Then
                        Return BBTreeNodeCheckStyle.None
                    End If

                    ' return item's style
                    Return Me.mCheckStyle

                End Get
                Set(ByVal Value As BBTreeNodeCheckStyle)

                    If Not Me.mCheckStyle.Equals(Value) Then

                        Me.mCheckStyle = Value
                        ' clientCX changes for this style change
                        Me.InvalidateClient()

                        If Not (Me.TreeView Is Nothing) Then
                            Me.TreeView.HandleHeirarchyChange(Me)
                        End If

                    End If

                End Set
            End Property

            Public Overridable Property Checked() As Boolean
                Get
                    Return Me.mChecked
                End Get
                Set(ByVal Value As Boolean)
                    ' With a tree view, HandleCheck decides and stores the new state. mChecked is
                    ' written directly only for a detached node.
                    If Value = Me.Checked Then
                        Exit Property
                    End If

                    If Not (Me.TreeView Is Nothing) Then
                        Me.TreeView.HandleCheck(Me, Value)
                    Else
                        Me.mChecked = Value
                    End If

                End Set
            End Property

            ' test if this node is selected
            Public Overridable Property Selected() As Boolean
                Get
                    ' A node without a tree view reports False.
                    If Not (Me.TreeView Is Nothing) Then
                        Return Me.TreeView.SelectedNodes.NodeIsSelected(Me)
                    End If

                End Get
                Set(ByVal Value As Boolean)
                    ' The Static flag is per node and blocks re-entry, so if HandleSelect sets
                    ' Selected on this node again the nested call is ignored. Without a tree view
                    ' the assignment has no effect.
                    Static bInHandleSelect As Boolean

                    If Not (Me.TreeView Is Nothing) AndAlso Not bInHandleSelect Then
                        bInHandleSelect = True
                        Me.TreeView.HandleSelect(Me, Value, False, False)
                        bInHandleSelect = False
                    End If

                End Set
            End Property

            ' expanded or collapsed state
            Public Overridable Property ExpandState() As BBTreeNodeExpandState
                Get
                    Return Me.mExpand
                End Get
                Set(ByVal Value As BBTreeNodeExpandState)
                    ' Same re-entry guard as Selected. A detached node stores the state itself.
                    Static bInHandleExpand As Boolean

                    If Not Me.TreeView Is Nothing Then

                        If Not bInHandleExpand Then
                            bInHandleExpand = True
                            Me.TreeView.HandleExpand(Me, Value)
                            bInHandleExpand = False
                        End If

                    ElseIf Not Me.mExpand.Equals(Value) Then

                        Me.mExpand = Value

                    End If

                End Set
            End Property

            ' this returns our treeview, whether the control is disposed or not
            Public ReadOnly Property TreeView() As BBTreeView
                Get

                    ' A root whose tree view has been disposed returns Nothing. Every other node
                    ' asks its root.
                    If Not (Me.mTreeview Is Nothing) AndAlso Not BBControlBase.IsDisposedControl(Me.mTreeview) Then
                        Return Me.mTreeview
                    End If

                    If mTreeview Is Nothing AndAlso Me.RootNode IsNot Nothing Then
                        Return Me.RootNode.TreeView
                    End If


                End Get
            End Property


			' format string
			Default Public Property FormatProvider(ByVal Column As Integer) As IFormatProvider
				Get
					' Lookup order: this node's entry for the column, then entry 0 when the column
					' lies past the end of the array, then the parent's provider. A node with no
					' parent falls back to the tree view column's provider. Being Default,
					' node(col) reads and writes this property.
					Dim provider As IFormatProvider

					If Not Me.mFormatProvider Is Nothing AndAlso Column < Me.mFormatProvider.Length Then
						provider = Me.mFormatProvider(Column)
					ElseIf Not (Me.mFormatProvider Is Nothing) Then
						provider = Me.mFormatProvider(0)
					End If

					If provider Is Nothing AndAlso _
					 Not (Me.Parent Is Nothing) Then

						provider = Me.Parent.FormatProvider(Column)

					ElseIf provider Is Nothing Then

						Dim tv As BBTreeView = Me.TreeView

						If Not tv Is Nothing AndAlso _
						 tv.Columns.Count > Column Then

							provider = tv.Columns.Item(Column).FormatProvider

						End If
					End If

					Return provider

				End Get
				Set(ByVal Value As IFormatProvider)

					' The text before the change is kept, so width is re-measured only when the
					' visible text actually changes.
					Dim OldFormat As String = Me.FormattedText(Column)

					If Me.mFormatProvider Is Nothing Then
						Me.mFormatProvider = New IFormatProvider(-1) {}
					End If

					' Grows the array to Column + 1 entries and keeps the existing ones. Assigning
					' column 4 on an empty array leaves entries 0 to 3 as Nothing.
					If Me.mFormatProvider.Length <= Column Then
						ReDim Preserve Me.mFormatProvider(Column)
					End If

					Me.mFormatProvider(Column) = Value

					If Me.IsHidden Then
						Exit Property
					End If

					If Not Me.TreeView Is Nothing AndAlso Not Me.FormattedText(Column).Equals(OldFormat) Then
						Me.TreeView.InvalidateClientWidth()
						Me.Invalidate()
					End If

				End Set
			End Property

			Public Property Format(ByVal Column As Integer) As String
				Get
					' Same lookup order as FormatProvider: own entry, entry 0 past the end, the
					' parent, then the tree view column for a parentless node.
					Dim fmt As String

					If Not Me.mFormat Is Nothing AndAlso Column < Me.mFormat.Length Then
						fmt = Me.mFormat(Column)
					ElseIf Not (Me.mFormat Is Nothing) Then
						fmt = Me.mFormat(0)
					End If

					If fmt Is Nothing AndAlso Not (Me.Parent Is Nothing) Then
						fmt = Me.Parent.Format(Column)
					ElseIf fmt Is Nothing Then
						' return format for this column
						Dim tv As BBTreeView = Me.TreeView

						If Not (tv Is Nothing) AndAlso tv.Columns.Count > Column Then
							fmt = tv.Columns.Item(Column).Format
						End If
					End If

					Return fmt

				End Get
				Set(ByVal Value As String)
					Dim OldFormat As String = Me.FormattedText(Column)

					If Me.mFormat Is Nothing Then
						Me.mFormat = New String(-1) {}
					End If

					If Me.mFormat.Length <= Column Then
						ReDim Preserve Me.mFormat(Column)
					End If

					Me.mFormat(Column) = Value

					If Me.IsHidden Then
						Exit Property
					End If

					If Not Me.TreeView Is Nothing AndAlso Not Me.FormattedText(Column).Equals(OldFormat) Then
						Me.TreeView.InvalidateClientWidth()
						Me.Invalidate()
					End If

				End Set

			End Property

            Public Property Text() As String
                Get
                    ' Text reads the formatted column 0 but writes the raw value, so reading it
                    ' back may differ from what was set when a format applies.
                    Return Me.FormattedText()
                End Get
                Set(ByVal Value As String)
                    Me.Value(0) = Value
                End Set
            End Property

            Public Property Value(ByVal Column As Integer) As Object
                Get
                    Return Me.DataValues(Column)
                End Get
                Set(ByVal Value As Object)
                    Me.DataValues(Column) = Value
                End Set
            End Property

            Public Property ValueArray() As Object()
                Get
                    Return Me.DataValues.ValueArray
                End Get
                Set(ByVal Value As [Object]())
                    Me.DataValues.SetValueArray(Value)
                End Set
            End Property


            Public Property ImageKey() As String
                Get
                    Return Me.mImageKey
                End Get
                Set(ByVal Value As String)
                    ' set mImageKey to String.Empty
                    ' value must be Nothing to set so that the following
                    ' test works
                    If mImageKey Is Nothing Then
                        Me.mImageKey = ""
                    End If

                    ' Assigning the current key returns without reloading.
                    If Me.mImageKey.Equals(Value) Then
                        Exit Property
                    End If

                    Me.mImageKey = Value
                    Dim OldImage As Image
                    OldImage = Me.mImg
                    Me.mImg = Nothing
                    'find image key
                    If Not mImageKey Is Nothing Then
                        Me.mImg = ResourceImages.GetImage(Value, False)
                    End If

                    ' The same image object keeps its cached size, so no relayout is needed.
                    If Me.mImg Is OldImage Then Exit Property

                    ' A different image can change both the row height and the width.
                    Me.mImageSize = Size.Empty
                    Me.InvalidateClient()
                    If Not Me.IsHidden AndAlso Not Me.TreeView Is Nothing Then
                        Me.TreeView.InvalidateClientWidth()
                        Me.TreeView.InvalidateClientHeight()
                        Me.Invalidate()
                    End If

                End Set
            End Property


            ' scan siblings for a node with a specific user ID
            Private Function ScanSibs(ByVal ID As Object, _
             Optional ByVal bDeepScan As Boolean = False) As BBTreeNode

                ' Covers this node, every later sibling and, when bDeepScan is set, their
                ' descendants. All IDs on the sibling chain are tested before any child, and the
                ' recursion goes one level deeper for each sibling.
                If ID Is Nothing Then
                    Return Nothing
                End If

                ' test ID against this node
                If Not (Me.mID Is Nothing) AndAlso _
                 Me.mID.Equals(ID) Then
                    Return Me
                End If

                Dim FoundNode As BBTreeNode

                ' test ID against siblings recursively
                If Not (Me.NextNode Is Nothing) Then
                    FoundNode = Me.NextNode.ScanSibs(ID, bDeepScan)
                End If

                If Not (FoundNode Is Nothing) Then
                    Return FoundNode
                End If

                ' scan children if requested
                If bDeepScan AndAlso Not (Me.FirstNode Is Nothing) Then
                    Return Me.FirstNode.ScanSibs(ID, bDeepScan)
                End If

            End Function

            ' helper function to calculate size of this node's text
            ' this function is also used to get image dimensions
            Friend Function TextSize() As Size
                ' The cached size is stale while it is empty. A zero-sized column 0 leaves it
                ' empty, so such a node is measured again on every call.
                Dim tv As BBTreeView = Me.TreeView

                If mTextSize.IsEmpty AndAlso Not (tv Is Nothing) Then

                    ' we obviously want to measure the size of our strings
                    ' using a graphics object with the same parameters and
                    ' appearance (font) as the treeview's graphics object, 
                    ' but we don't want to waste the resources needed to 
                    ' create a graphics object for the treeview for measuring 
                    ' text of each node we add. so here we create a temporary
                    ' graphics object that we'll dispose of after creating it.
                    ' note that if we create a graphics object in this function
                    ' before exiting, we're done, so we always dispose of the
                    ' graphics object if it is created and before exiting

                    Dim ColIdx As Integer
                    ' used to base row height on largest row text
                    Me.mMaxTextHeight = 0

                    Dim g As Graphics
                    Try
                        g = tv.CreateGraphics

                        Dim oFont As Font = Me.Font

                        Dim sf As StringFormat = DrawHelpers.GenericStringFormat(StringFormatFlags.NoWrap, HotkeyPrefix.Show)

                        ' find dimensions of various values and track the dimensions
                        ' that combined have the greatest height.  That value will
                        ' be used as the minimum item height

                        Dim MaxCol As Integer
                        ' Measures only columns that both have a value and exist in the tree view.
                        ' With no tree view columns but some values, only column 0 is measured.
                        If Not Me.DataValues.ValueArray Is Nothing AndAlso Me.DataValues.ValueArray.Length < tv.Columns.Count Then
                            MaxCol = Me.DataValues.ValueArray.Length
                        Else
                            MaxCol = tv.Columns.Count
                        End If

                        If MaxCol < 1 AndAlso Me.DataValues.ValueArray IsNot Nothing AndAlso Me.DataValues.ValueArray.Length > 0 Then
                            MaxCol = 1
                        End If

                        For ColIdx = 0 To MaxCol - 1

                            ' The 10000 box is effectively unbounded, and NoWrap keeps each value
                            ' on one line.
                            Dim SZ As SizeF = DrawHelpers.MeasureObject(g, Me.Value(ColIdx), oFont, _
                            New SizeF(10000.0F, 10000.0F), sf, tv, Me.Format(ColIdx), Me.FormatProvider(ColIdx))

                            ' Width and the cached size come from column 0 only, while
                            ' mMaxTextHeight records the tallest column and sets the row height.
                            If ColIdx = 0 Then
                                mTextSize = SZ.ToSize
                            End If

                            If SZ.Height > Me.mMaxTextHeight Then

                                Me.mMaxTextHeight = CInt(SZ.Height)

                            End If

                        Next ColIdx
                    Catch exx As Exception
                    Finally
                        ' Any measuring error is swallowed. The Graphics is still disposed, and a
                        ' cache left empty triggers another attempt on the next call.
                        If Not g Is Nothing Then
                            g.Dispose()
                        End If

                        g = Nothing

                    End Try
                End If

                Return mTextSize
            End Function

            ' helper function to measure size of image
            Friend Function ImageSize() As Size
                ' A node without an image caches 0 by 0, which still counts as empty, so getImage
                ' is consulted again on each call.
                If mImageSize.IsEmpty Then
                    Dim img As Image

                    img = Me.getImage

                    If Not (img Is Nothing) Then
                        ' note ImageSize is set in getImage for image keys
                        Me.mImageSize = img.Size
                    Else
                        Me.mImageSize = New Size(0, 0)
                    End If
                End If

                Return Me.mImageSize
            End Function

#Region "Friend and internal methods that are part of our low-level implementation"
            ''' <summary>
            ''' Setting a tree view here makes this node a root (see IsRoot).
            ''' </summary>
            Friend Sub SetTreeView(ByVal TV As BBTreeView)
                Me.mTreeview = TV
            End Sub

            ''' <summary>
            ''' mClientCY is stored offset by one: 0 means stale, 1 means zero height, and the
            ''' method returns mClientCY - 1. It lays out the immediate children, setting each
            ''' child's RelTop as it goes, and fills mClientCX as well.
            ''' </summary>
            Protected Friend Overridable Function ClientCY() As Integer
                If Me.mClientCY > 0 Then
                    Return Me.mClientCY - 1
                End If

                ' start off with cy = 1 so that user
                ' can actually select empty rows (rather
                ' than adding a check for empty rows when selecting)
                Me.mClientCY = 1
                ' A collapsed or childless node has zero width, stored as 1.
                Me.mClientCX = 1

                ' if we're collapsed or have no children, then our client height is 1
                If Not Me.ExpandState = BBTreeNodeExpandState.expanded OrElse _
                 Me.FirstNode Is Nothing Then
                    Return Me.mClientCY - 1
                End If

                Dim maxCX As Integer
                Dim CY As Integer
                Dim ItemCX As Integer
                Dim aNode As BBTreeNode

                Dim iTreeIndent As Integer
                If Me.TreeView IsNot Nothing Then
                    iTreeIndent = Me.TreeView.TreeIndent
                End If

                Dim iItemRelY As Integer
                ' The root has no row of its own, so its children start at offset 0. Other nodes
                ' place their children below their own row.
                If Not Me.IsRoot Then
                    iItemRelY = Me.MinSize.Height
                End If

                ' our client width is the width of the widest item of our immediate children
                ' our client height if the sum of the heights for all of our immediate children
                aNode = Me.FirstNode

                Do While (Not aNode Is Nothing)

                    CY += 1

                    ' For a 20-pixel row with two 18-pixel childless children: the first RelTop is
                    ' 20 + 1 = 21 (offset 20) and mClientCY becomes 19. The second RelTop is 20 +
                    ' 19 = 39 (offset 38), mClientCY becomes 37, and the method returns 36.
                    aNode.RelTop = iItemRelY + Me.mClientCY
                    ' add client height of child item before updating client height
                    Me.mClientCY += (aNode.MinSize.Height + aNode.ClientCY)

                    ' update width if necessary
                    ItemCX = iTreeIndent + aNode.ClientCX
                    If ItemCX > maxCX Then
                        maxCX = ItemCX
                    End If

                    Dim ItemW As Integer
                    ' A fixed 11 is added to each row width, plus 17 for a check box or option
                    ' button, so changing CheckBoxStyle changes the parent's width.
                    ItemW = 11

                    If aNode.CheckBoxStyle = BBTreeNodeCheckStyle.Checkbox OrElse _
                     aNode.CheckBoxStyle = BBTreeNodeCheckStyle.OptionButton Then

                        ItemW += 17

                    End If

                    ItemCX = ItemW + aNode.MinSize.Width

                    If ItemCX > maxCX Then
                        maxCX = ItemCX
                    End If

                    ' move to next sibling
                    aNode = aNode.NextNode
                Loop

                ' Stored plus one, like mClientCY.
                Me.mClientCX = (maxCX + 1)

                Return Me.mClientCY - 1
            End Function


            Friend Function ClientCX() As Integer
                ' A stale width is recalculated by clearing mClientCY and running ClientCY, which
                ' computes both values.
                If Me.mClientCX <= 0 Then
                    Me.mClientCY = 0
                    Dim cy As Integer
                    cy = Me.ClientCY

                End If

                Return Me.mClientCX - 1
            End Function


            ''' <summary>
            ''' Returns the offset of this row from its parent's row top. RelTop is 1-based, with 0
            ''' meaning stale. A stale value is rebuilt from the previous sibling, so a run of stale
            ''' siblings is resolved recursively back to the first one.
            ''' </summary>
            Protected Friend Overridable Function RelativeTop() As Integer
                If Me.IsRoot OrElse Me.Parent Is Nothing Then
                    Return 0
                End If

                ' calculate our relative height
                If Me.RelTop > 0 Then
                    ' rel top is on a 1-based scale
                    Return Me.RelTop - 1
                End If

                Me.RelTop = 1

                If Not (Me.PrevNode Is Nothing) Then

                    ' base RelTop on previous sibling
                    Dim Prev As BBTreeNode = Me.PrevNode

                    Me.RelTop += (Prev.RelativeTop + Prev.MinSize.Height + Prev.ClientCY)

                    Prev = Nothing

                ElseIf Not (Me.Parent Is Nothing) AndAlso _
                 Not Me.IsRoot Then

                    Dim ParentNode As BBTreeNode = Me.Parent

                    ' if the parent is root, then don't include the fixed height of the item
                    ' this allows the root node to hide without affecting the client height
                    ' of the node tree
                    If Not ParentNode.IsRoot Then
                        Me.RelTop += ParentNode.MinSize().Height
                    End If

                    ParentNode = Nothing

                End If

                Return Me.RelTop - 1

            End Function

            ' returns the absolute top position of this node in the tree view's control
            ' space.  This value is not translated for any scrollbar positions.
            Friend Function AbsoluteTop() As Integer
                If Me.IsHidden Then
                    ' nodes who are hidden are at the infamous pixel offset 0
                    ' so return that since it is invalid
                    Return 0
                End If

                Dim Offset As Integer

                ' Sums the relative offsets up the parent chain. The root contributes nothing
                ' because its children start at 0.
                Offset = Me.RelativeTop

                ' add parent's RelTop to this sum if parent is not the root node
                If Not (Me.Parent Is Nothing) AndAlso Not Me.IsRoot Then
                    Offset += Me.Parent.AbsoluteTop
                End If

                Return Offset
            End Function


            ' this function moved here from the treeview (it was GetMinSize)
            ' this function returns the minimum size of this node, irregardless
            ' of the size of the image or text or even the visibility of a +/- button
            ' otherwise the treeview's client area would resize with expanding and 
            ' collapsing nodes
            Protected Friend Overridable Function MinSize() As Size

                ' Example: a 16 by 16 image with text 40 wide and a tallest column of 13 gives 16
                ' + 2 + 40 + 6 = 64 wide and max(16, 13) + 2 = 18 high. The height is raised to
                ' MinItemHeight when that is larger.
                Dim sz As Size
                Dim ImgSize As Size

                ' the root is invisible and has no image or text of its own
                If Me.IsRoot Then
                    sz = New Size(0, 0)
                Else

                    ' Both branches call TextSize before reading mMaxTextHeight, because measuring
                    ' is what refreshes that value.
                    ImgSize = Me.ImageSize

                    If ImgSize.Width > 0 Then

                        ' 2 is space between image and text
                        sz.Width = (ImgSize.Width + 2) + Me.TextSize.Width

                        'the height = max(image and text heights)
                        sz.Height = (Math.Max(Me.ImageSize.Height, Me.mMaxTextHeight))

                    Else

                        sz = TextSize()
                        ' set to max font height for this tree view
                        sz.Height = Me.mMaxTextHeight

                    End If

                End If

                ' add padding to CX and CY
                sz.Width += 6
                sz.Height += 2

                Dim tv As BBTreeView = Me.TreeView

                If Not (tv Is Nothing) AndAlso tv.MinItemHeight > sz.Height Then
                    sz.Height = tv.MinItemHeight
                End If

                Return sz
            End Function

            Protected Friend Sub InvalidateClient(Optional ByVal bIgnoreExpandState As Boolean = False, _
             Optional ByVal bForceSiblings As Boolean = False, _
             Optional ByVal bInvRelTop As Boolean = False, _
             Optional ByVal bInvalidateWidth As Boolean = False)

                ' bCasCade is always True, so the cached width is cleared on every call regardless
                ' of bInvalidateWidth.
                Dim bCasCade As Boolean = True

                If bInvalidateWidth Or bCasCade Then
                    Me.mClientCX = 0
                End If

                ' if this node's siblings have not been invalidated recently
                ' then we do not need to invalidate RelTop for our siblings
                Dim bInvSibs As Boolean = bForceSiblings OrElse Me.mClientCY > 0

                ' bInvSibs was taken before mClientCY is reset below, since the reset would hide
                ' whether the height had been calculated.
                If bInvRelTop Then
                    Me.RelTop = 0
                End If

                ' now invalidate our own ClientCY
                Me.mClientCY = 0

                ' invalidate our parent if our client area height affects the parent (when we are expanded or we are forcing a sibling invalidate)
                If bIgnoreExpandState OrElse Me.ExpandState = BBTreeNodeExpandState.expanded Then

                    ' The upward walk stops at the first ancestor whose height is already stale.
                    If Not (Me.Parent Is Nothing) AndAlso Not Me.IsRoot AndAlso Me.Parent.mClientCY > 0 Then
                        Me.Parent.InvalidateClient()
                    End If
                End If

                ' invalidate siblings RelTop if this node's siblings have recently (or already) been marked for ClientCY recalculation
                ' we don't need to cascade this behavior to the siblings because even if the siblings 
                ' do not recalculate their RelTops, they'll eventually be smart enough to inherit from the right RelTop base
                ' for their calculations
                If bInvSibs Then
                    Dim i As Integer
                    Dim n As BBTreeNode = Me.NextNode
                    Do While Not n Is Nothing
                        With n
                            ' Stops at the first sibling whose RelTop is already cleared.
                            If (.RelTop <= 0) Then
                                Exit Do
                            End If
                            .RelTop = 0
                        End With
                        n = n.NextNode
                        i += 1
                    Loop
                End If
            End Sub

            ''' <summary>
            ''' Data section changes that need only a repaint arrive here; value and size changes
            ''' re-measure the text instead.
            ''' </summary>
            Private Sub mDataSection_Invalidate(ByVal sender As Object, ByVal args As EventArgs) Handles mDataSection.Invalidate
                Me.Invalidate()
            End Sub

            Private Sub mDataSection_InvalidateSize(ByVal sender As Object, ByVal args As EventArgs) Handles mDataSection.InvalidateSize
                Me.InvalidateTextSize()
            End Sub

            Private Sub mDataSection_ValueChanged(ByVal sender As Object, ByVal args As EventArgs) Handles mDataSection.ValueChanged
                Me.InvalidateTextSize()
            End Sub

#End Region

        End Class

    End Class

End Namespace
