Imports System
Imports System.Collections
Imports System.Windows.Forms

Imports Eltelix.CoreUI.Controls

Namespace Controls
Partial Public Class BBTreeView
    Inherits BBTranslucentControlBase


#Region " Internal Class: tree view visible node collection "

    ' Visible node collection. This mimics the function of the visible node collection used by the
    ' control, except that the collection is constructed on the fly by recursing explicitly through
    ' the parent's child collections.
    Partial Friend Class BBVisTreeNodeColl
        Implements ICollection

#Region " Internal Class: tree enumerator "

        ' Enumerator for visible nodes. This makes iterating through the visible collection more
        ' efficient.
        Private Class BBTreeEnum
            Implements IEnumerator

            ''' <summary>
            ''' The constructor reads oNode.Level, so oNode must not be Nothing even though MoveNext
            ''' checks mStart.
            ''' </summary>
            Public Sub New(ByVal oNode As BBTreeView.BBTreeNode, ByVal bReverseOrder As Boolean)
                mStart = oNode

                mReverse = bReverseOrder

                ' Get the start node level.
                mStartLvl = mStart.Level

                ' The enumerator starts before the first node.
                mCurrent = Nothing
            End Sub

            Private mStart As BBTreeView.BBTreeNode

            Private mStartLvl As Integer

            Private mReverse As Boolean

            Private mCurrent As BBTreeView.BBTreeNode

            ''' <summary>
            ''' Nothing before the first MoveNext and after the last node has been passed.
            ''' </summary>
            Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
                Get
                    Return mCurrent
                End Get
            End Property

            ''' <summary>
            ''' Nothing in mCurrent marks both before-first and past-end, so calling MoveNext again
            ''' after it returned False starts the walk over. Callers should stop at the first
            ''' False.
            ''' </summary>
            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                If mReverse = False Then
                    If mCurrent Is Nothing AndAlso Not (mStart Is Nothing) Then
                        ' Go to the root node.
                        mCurrent = mStart
                    ElseIf Not (mCurrent Is Nothing) Then
                        ' Get the next visible node.
                        mCurrent = BBVisTreeNodeColl.getNextVisible(mCurrent)
                    End If
                Else
                    ' Reverse order starts at the last visible node under the start node and walks
                    ' back from there.
                    If mCurrent Is Nothing AndAlso Not (mStart Is Nothing) Then
                        ' Get the last visible in the tree.
                        mCurrent = BBVisTreeNodeColl.getLastVisible(mStart)
                    ElseIf Not (mCurrent Is Nothing) Then
                        ' Get the node before this one.
                        mCurrent = BBVisTreeNodeColl.getPrevVisible(mCurrent)
                    Else
                        mCurrent = Nothing
                    End If
                End If

                Return Not mCurrent Is Nothing
            End Function

            ''' <summary>
            ''' Clears only the position. The start node and direction are kept, so the next
            ''' MoveNext begins again from the start.
            ''' </summary>
            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                mCurrent = Nothing
            End Sub

        End Class

#End Region


    End Class

#End Region


#Region " Event arguments "

    ' Event arguments carrying the node an event refers to.
    Public Class BBTreeViewEventArgs
        Inherits EventArgs

        Private mNode As BBTreeView.BBTreeNode

        Public ReadOnly Property Node() As BBTreeView.BBTreeNode
            Get
                Return mNode
            End Get
        End Property

        Public Sub New(ByVal oNode As BBTreeView.BBTreeNode)
            mNode = oNode
        End Sub

    End Class

    ' Event arguments that allow a handler to cancel or skip the action. Once set, the flags stay set.
    Public Class BBTreeViewCancelEventArgs
        Inherits BBTreeView.BBTreeViewEventArgs

        Private mCancel As Boolean

        Private mSkip As Boolean

        ''' <summary>
        ''' Writes after True are ignored, so with several handlers a later one can't clear a cancel
        ''' set by an earlier one.
        ''' </summary>
        Public Property Cancel() As Boolean
            Get
                Return mCancel
            End Get
            Set(ByVal Value As Boolean)
                If Not mCancel Then
                    mCancel = Value
                End If
            End Set
        End Property

        Public Property Skip() As Boolean
            Get
                Return mSkip
            End Get
            Set(ByVal Value As Boolean)
                If Not mSkip Then
                    mSkip = Value
                End If
            End Set
        End Property

        Public Sub New(ByVal oNode As BBTreeView.BBTreeNode)
            MyBase.New(oNode)
        End Sub

    End Class

#End Region


#Region " Event handler delegates "

    Public Delegate Sub AfterCheckEventHandler(ByVal sender As Object, ByVal args As BBTreeView.BBTreeViewEventArgs)

    Public Delegate Sub AfterCollapseEventHandler(ByVal sender As Object, ByVal args As BBTreeView.BBTreeViewEventArgs)

    Public Delegate Sub AfterExpandEventHandler(ByVal sender As Object, ByVal args As BBTreeView.BBTreeViewEventArgs)

    Public Delegate Sub AfterSelectEventHandler(ByVal sender As Object, ByVal args As BBTreeView.BBTreeViewEventArgs)

    Public Delegate Sub AfterUnCheckEventHandler(ByVal sender As Object, ByVal args As BBTreeView.BBTreeViewEventArgs)

    ''' <summary>
    ''' Before handlers get cancel arguments so they can veto or skip the action. After handlers get
    ''' plain node arguments.
    ''' </summary>
    Public Delegate Sub BeforeCheckEventHandler(ByVal sender As Object, ByVal args As BBTreeView.BBTreeViewCancelEventArgs)

    Public Delegate Sub BeforeCollapseEventHandler(ByVal sender As Object, ByVal args As BBTreeView.BBTreeViewCancelEventArgs)

    Public Delegate Sub BeforeExpandEventHandler(ByVal sender As Object, ByVal args As BBTreeView.BBTreeViewCancelEventArgs)

    Public Delegate Sub BeforeSelectEventHandler(ByVal sender As Object, ByVal args As BBTreeView.BBTreeViewCancelEventArgs)

    Public Delegate Sub BeforeUnCheckEventHandler(ByVal sender As Object, ByVal args As BBTreeView.BBTreeViewCancelEventArgs)

    Public Delegate Sub SelectionChangedEventHandler(ByVal sender As Object, ByVal args As EventArgs)

#End Region


#Region " Enumerations "

    ' How the background image moves when the tree scrolls.
    Public Enum EBackgroundScrollMode As Integer
        ScrollBGInBothDirections = 0
        ScrollBGVertically = 1
        ScrollBGHorizontally = 2
        DontScrollBG = 3
    End Enum

    ' How nodes can be selected.
    Public Enum ESelectionMode As Integer
        SingleSelect = 0
        MultiSelect = 1
        None = 2
    End Enum

#End Region


End Class
End Namespace
