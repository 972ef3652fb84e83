Imports Eltelix.PIA.RE7.BBInterfaces

Namespace LuminatePluginBase
    ''' <summary>
    ''' What the host's COM class (PluginHost) calls on the plug-in that PluginLoader loads.
    ''' </summary>
    Public Interface IBBLuminatePluginMain
        ReadOnly Property DocumentName As String
        Sub Init(ByVal sc As IBBSessionContext)
        Sub OnInit(ByRef oREHost As IBBShellHost)
        Sub OnPluginInfoInit(ByVal oSC As IBBSessionContext)
        Sub Load(ByRef oDoc As Object)
        Function CurrentUserHasPluginRights(Optional ByVal checkUserSecurity As Boolean = True) As Boolean
        Sub CloseDown(Optional ByVal skipCommitTransactions As Boolean = False)
        Sub HandleException(ex As Exception, MsgBoxTitle As String, Optional IsBulkProcessing As Boolean = False)
        Function ProcessBulkTransactions(ByVal transactionType As BuiltinTransactionTypeBase.EBuiltinTransactionType) As Boolean
    End Interface

    ''' <summary>
    ''' The transaction types and tabs that ProcessBulkTransactions and the host's automation name: they
    ''' stand here, where this assembly can name them, and 010's BuiltinTransactionType inherits them.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class BuiltinTransactionTypeBase

#Region "Built-in Types"

        Public Enum EBuiltinTransactionType
            NotSpecified
            Constituent
            Gift
            [Event]
        End Enum

        Public Enum EBuiltinTransactionTab
            NotSpecified
            All
            Linked
            Matched
            Unmatched
        End Enum
#End Region
    End Class
End Namespace
