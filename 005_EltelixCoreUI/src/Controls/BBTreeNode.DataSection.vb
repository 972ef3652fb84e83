' Stores a tree node's per-column values as an array readable from outside and forwards owner-draw
' repaint and resize notifications as its own Invalidate and InvalidateSize events.
Namespace Controls
    Partial Public Class BBTreeView
        Partial Public Class BBTreeNode


            Partial Public Class DataSection

                Private mValueArray As Object()

                Public Overridable ReadOnly Property ValueArray() As Object() 'Now that these are backed one-for-one with the Node Columns, we will only allow get.  Use SetValueArray if needed.
                    Get
                        ' Returns the stored array reference itself, so changing its elements
                        ' changes the node's data directly.
                        Return mValueArray
                    End Get
                End Property

                Public Event InvalidateSize As InvalidateSizeEventHandler
                Public Event Invalidate As InvalidateEventHandler

                Private Sub HandleOwnerDrawInvalidate(ByVal sender As Object, ByVal args As EventArgs)
                    ' Passes the original sender through, so listeners see the object that asked
                    ' for the repaint.
                    RaiseEvent Invalidate(sender, args)
                End Sub

                Private Sub HandleOwnerDrawInvalidateSize(ByVal sender As Object, ByVal args As EventArgs)
                    RaiseEvent InvalidateSize(sender, args)
                End Sub

            End Class

        End Class
    End Class
End Namespace
