Namespace LuminatePluginBase
    ''' <summary>A merge that the plug-in refused or could not finish; the merge is cancelled.</summary>
    <Serializable()>
    Public Class LOMergeException
        Inherits ApplicationException

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
