Namespace Controls
Friend Class FileNode
    Inherits TVNode

    Public Sub New(ByVal PathName As String, ByVal FileName As String)
        ' Passes the "LEAF" image key, then empties the child list so a file node starts with no
        ' children.
        MyBase.New(FileName, "LEAF", True)
        ClearChildren()

        _PathName = PathName

    End Sub

    Private _PathName As String

End Class
End Namespace
