''' <summary>
''' Keeps three saved flags in step with checkbox nodes of TreeView1, which are looked up by the
''' name keys below. Setup copies the flags onto the nodes, and Save reads the node checks back into
''' the flags. Reset restores both the nodes and the flags to their defaults. The defaults are with
''' gifts and without gifts checked and the user-pass option unchecked.
''' </summary>
Friend Class ConstitHasGiftFilterControl
    Inherits System.Windows.Forms.UserControl
    Implements IConstitFilter

    Dim constitWithGifts As New List(Of Integer)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    Public withGifts As Boolean = True
    Public withoutGifts As Boolean = True
    Public withUserPassFilter As Boolean = False
    ''' <summary>
    ''' These strings are node keys. TreeView1.Nodes(key) returns Nothing for an unknown key, so
    ''' Save and Setup fail if a node is renamed.
    ''' </summary>
    Dim withString As String = "with"
    Dim withoutString As String = "without"
    Dim onlyUserPassString As String = "onlyUserPassFilter"

    Public Sub loadGifts(ByVal Plugin As LuminateOnlineREPluginUI.Plugin)
    End Sub

    Public Function Passes(ByVal constitTrans As Eltelix.WebServices.Adapter.RE.LO.Data.ConstituentTransaction) As Boolean Implements IConstitFilter.Passes
        If Not IsActive() Then
            Return True
        End If

        Return True
    End Function
    Public Function IsActive() As Boolean Implements IFilter.IsActive
        ' Defaults of True, True and False give inactive. Unchecking "without" or checking the
        ' user-pass node makes the filter active.
        If Not withGifts OrElse Not withoutGifts OrElse withUserPassFilter Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Event ReCount() Implements IFilter.ReCount
    Public Sub Reset() Implements IFilter.Reset

        ' Only top-level nodes are visited. The user-pass node is cleared and every other node is
        ' checked.
        For Each tNode As TreeNode In TreeView1.Nodes
            If tNode.Name = "onlyUserPassFilter" Then
                tNode.Checked = False
            Else
                tNode.Checked = True
            End If
        Next
        withGifts = True
        withoutGifts = True
        withUserPassFilter = False
    End Sub
    Public Sub Save() Implements IFilter.Save
        withGifts = TreeView1.Nodes(withString).Checked
        withoutGifts = TreeView1.Nodes(withoutString).Checked
        withUserPassFilter = TreeView1.Nodes(onlyUserPassString).Checked
    End Sub
    Public Sub Setup() Implements IFilter.Setup
        TreeView1.Nodes(withString).Checked = withGifts
        TreeView1.Nodes(withoutString).Checked = withoutGifts
        TreeView1.Nodes(onlyUserPassString).Checked = withUserPassFilter
    End Sub
End Class
