Imports System

Namespace TransactionProcessing
''' <summary>
''' This is a method, not a property, so an implementation may work out its answer on each call.
''' </summary>
Public Interface ITransactionClickable

    '   return true if chapter manager can click for single transactions. if false then only execute option is available
    Function AlwaysClickable() As Boolean

End Interface
End Namespace
