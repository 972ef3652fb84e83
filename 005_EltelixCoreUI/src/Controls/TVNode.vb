' Defines an abstract tree node that carries an image key, loads its children lazily behind a
' placeholder child, and exposes command providers for the node. A parent node gets a
' PlaceHolderNode when it is constructed, so the tree shows an expand mark. LoadChildren clears
' that placeholder, and ChildrenLoaded reports whether real children have replaced it. BBCommands
' builds a provider on first access by walking from the root down: each ancestor's local commands
' are aliased as inheritable context menu entries, and the node's own local commands are attached
' directly. SelfRemove tears down a subtree depth first, detaching both providers before removing
' each node.
Imports Eltelix.Core.BBCommands
Imports System.Drawing
Imports System.Windows.Forms
Imports Eltelix.CoreUI.DrawingResources

Namespace Controls

  Public MustInherit Class TVNode
    Inherits TreeNode
    Implements IBBCommandProvider

#Region "Instance Fields"

    ''' <summary>
    ''' Created on the first read of LocalCommands; SelfRemove detaches it and sets it back to
    ''' Nothing.
    ''' </summary>
    Private _localcommands As BBCommandProvider
    ''' <summary>
    ''' Combined provider built by BBCommands; AddToBBCommands compares against it by reference to
    ''' tell the node's own call from a call started by a descendant.
    ''' </summary>
    Private _commands As BBCommandProvider
    Private _ImageKey As String
    Private _IsParentNode As Boolean

#End Region

#Region "Instance Properties"

    Public ReadOnly Property Root() As TVNode
      Get
        ' Follows Parent links until it reaches a node with no parent, so a top-level node returns
        ' itself; each ancestor is cast to TVNode.
        Dim node As TVNode = Me
        While node IsNot Nothing
          If node.Parent Is Nothing Then
            Exit While
          Else
            node = CType(node.Parent, TVNode)
          End If
        End While
        Return node
      End Get
    End Property

    ''' <summary>
    ''' Reurns the <see cref="ResourceImages">key</see> to the images used for images in the <see cref="TreeView"/>.
    ''' </summary>
    ''' <value></value>
    Public ReadOnly Property ImageKey() As String
      Get
        Return _ImageKey
      End Get
    End Property

    ''' <summary>
    ''' Returns true if nodes directly under this node can be added.
    ''' </summary>
    ''' <remarks>This is only used to indicate the expand state (+-)</remarks>
    Public ReadOnly Property IsParent() As Boolean
      Get
        Return _IsParentNode
      End Get
    End Property

    Public ReadOnly Property ChildrenLoaded() As Boolean
      Get
        ' A parent node that still holds only its placeholder reports False, and so does one with
        ' no children at all.
        If IsParent AndAlso Nodes.Count >= 1 AndAlso Not TypeOf (FirstNode) Is PlaceHolderNode Then
          Return True
        Else
          Return False
        End If
      End Get
    End Property

#End Region

#Region "IBBCommandProvider Implementation"

    Public Overridable ReadOnly Property LocalCommands() As BBCommandProvider
      Get
        If _localcommands Is Nothing Then
          _localcommands = New BBCommandProvider("")
        End If
        Return _localcommands
      End Get
    End Property

    Public Overridable Sub LoadChildren()
      ' This removes the placeholder, so overrides can then add the real children.
      Nodes.Clear()
    End Sub

    Public Overridable Sub RefreshNodeStatus()
    End Sub
#End Region

    Public Overrides Function ToString() As String
      Return MyBase.ToString()
    End Function


#Region "Constructors"
    Public Sub New(ByVal Text As String, ByVal ImageKey As String, ByVal IsParent As Boolean)
      MyBase.New()
      Me.Text = Text
      Me._ImageKey = ImageKey
      _IsParentNode = IsParent

      Dim imgIndex As Integer = ResourceImages.GetImageListIndex(_ImageKey)
      ' A key that is not found gives a negative index, which is replaced by 1000.
      If imgIndex < 0 Then imgIndex = 1000
      ImageIndex = imgIndex
      SelectedImageIndex = imgIndex

      ' The placeholder makes the tree view draw the expand mark before any children are loaded.
      If Me.IsParent Then
        Me.Nodes.Add(New PlaceHolderNode)
      End If
    End Sub

    Private Sub New()
      MyBase.New()
    End Sub

#End Region

#Region "AddToBBCommands"

    ' We need to properly attach our commands to the outside world
    Friend Sub AddToBBCommands(ByVal Commands As BBCommandProvider)
      If Commands Is Nothing Then Return

      ' Ancestors are handled first, so the root's commands are added before those of nodes
      ' further down.
      If Parent IsNot Nothing Then CType(Parent, TVNode).AddToBBCommands(Commands)
      ' When an ancestor receives the call, Commands belongs to the descendant that started it.
      If Commands IsNot _commands Then
        ' if bbcommands is the BBCommandProvider for the outside world, then put these under
        ' 'inheritable in the context menu
        Commands.Category("CONTEXTMENU").AliasCategories(LocalCommands, "INHERITABLE")
      Else
        Commands.AttachProvider(LocalCommands)
      End If
    End Sub

#End Region

#Region "Clear"

    Protected Friend Sub ClearChildren()
      ' Walks backward because SelfRemove takes each child out of Nodes; a forward loop would skip
      ' entries.
      For i As Integer = CType(Nodes.Count - 1, Integer) To 0 Step -1
        Dim node As TVNode = CType(Nodes(i), TVNode)
        node.SelfRemove()
      Next
    End Sub

    Protected Friend Sub SelfRemove()
      ClearChildren()

      If _localcommands IsNot Nothing Then
        _localcommands.Detach()
      End If

      _localcommands = Nothing

      If _commands IsNot Nothing Then
        _commands.Detach()
      End If

      _commands = Nothing

      If Parent IsNot Nothing Then
        Parent.Nodes.Remove(Me)
      ElseIf TreeView IsNot Nothing Then
        TreeView.Nodes.Remove(Me)
      End If
    End Sub

#End Region

#Region "BBCommandProvider Implementation"


    Public ReadOnly Property BBCommands() As BBCommandProvider Implements IBBCommandProvider.BBCommands
      Get
        If _commands Is Nothing Then
          _commands = New BBCommandProvider("")
          ' Notifications stay off while the ancestor chain fills the new provider.
          _commands.SuspendNotifications = True
          Me.AddToBBCommands(_commands)
          _commands.SuspendNotifications = False
        End If
        Return _commands
      End Get
    End Property

#End Region

  End Class

#Region "Other Nodes"

  Friend Class PlaceHolderNode
    Inherits TVNode
    Public Sub New()
      MyBase.New("", "NOIMAGE", False)
    End Sub
  End Class

#End Region

End Namespace
