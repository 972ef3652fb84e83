' Collection of ITransactionType keyed by a String guid. Add returns the entry for the given
' settings, and its second overload also takes an initial count. The default Item lets callers
' write types(guid).
Namespace TransactionProcessing
Public Interface ITransactionTypes
    ReadOnly Property Count() As Integer
    Function Add(ByVal guid As String, ByVal type As Type, ByVal DisplayName As String, ByVal ImageFile As String, ByVal HasOptions As Boolean, ByVal SupportsMultiUser As Boolean) As ITransactionType
    Function Add(ByVal guid As String, ByVal type As Type, ByVal DisplayName As String, ByVal ImageFile As String, ByVal HasOptions As Boolean, ByVal SupportsMultiUser As Boolean, ByVal count As Integer) As ITransactionType
    Default ReadOnly Property Item(ByVal guid As String) As ITransactionType
    ReadOnly Property Items() As System.Collections.ICollection
End Interface
End Namespace
