''' <summary>
''' Holds one constituent transaction's display blocks, type, ID, linked status and plugin
''' transaction, set once by the constructor and returned as a six-cell Columns array whose order
''' the public column constants index.
''' </summary>
Public Class ConstituentGridRow
    Inherits GridRow

    Private _sBioBlock As String
    Private _tranDetailBlock As String
    Private _tranType As String
    ''' <summary>
    ''' Zero-based index of _linkedStatus in Columns.
    ''' </summary>
    Public Const LinkedStatusColumn As Integer = 4
    Private _tranID As Integer
    Private _linkedStatus As ConstituentTransactionType.ELinkedStatus
    ''' <summary>
    ''' Zero-based index of _pluginTrans, the last of the six cells.
    ''' </summary>
    Public Const TransactionColumn As Integer = 5
    Private _pluginTrans As Transaction

    Public Overloads Overrides ReadOnly Property Columns As Object()
        Get
            Return {_sBioBlock, _tranDetailBlock, _tranType, _tranID, _linkedStatus, _pluginTrans}
        End Get
    End Property

    Public Sub New(ByVal sBioBlock As String, ByVal transactionDetailBlock As String, ByVal tranType As String, ByVal tranID As Integer, ByVal linkedStatus As ConstituentTransactionType.ELinkedStatus, ByVal trans As Transaction)
        _sBioBlock = sBioBlock
        _tranDetailBlock = transactionDetailBlock
        _tranType = tranType
        _tranID = tranID
        _linkedStatus = linkedStatus
        _pluginTrans = trans
    End Sub

End Class
