<Serializable()> Public Class InvalidGUIDException
    Inherits Exception
    Public Sub New(ByVal guid As String)
        ' The message is the prefix followed directly by the value. A null guid leaves only
        ' the prefix.
        MyBase.New("Invalid GUID:" & guid)
    End Sub
End Class

'NOTE: if you update this you must also update core\generic.aspx.vb.initializeID!
<Serializable()> Public Class InvalidIDException
    Inherits Exception
    Public Sub New(ByVal id As Integer)
        ' The message is the prefix followed directly by the number.
        MyBase.New("Invalid ID:" & id)
    End Sub
End Class
