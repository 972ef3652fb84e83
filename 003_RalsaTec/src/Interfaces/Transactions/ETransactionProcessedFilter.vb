' UnprocessedOnly is 0; the optional filter of GetTransactionsByType defaults to All, which is 1.
Imports System

Namespace Interfaces.Transactions
Public Enum ETransactionProcessedFilter
   UnprocessedOnly = 0
   All = 1
End Enum
End Namespace
