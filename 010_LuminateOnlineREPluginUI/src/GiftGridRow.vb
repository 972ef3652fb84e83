''' <summary>
''' Wraps one gift transaction's display blocks, type, ID and plugin transaction as a seven-cell
''' Columns array filled from constructor values; the transaction ID fills two cells, so callers
''' reach cells through the public column constants.
''' </summary>
Public Class GiftGridRow
    Inherits GridRow

    Private _sBioBlock As String
    Private _giftDataBlock As String
    Private _tranDetailBlock As String
    Private _tranID As Integer
    Private _tranType As String
    Public Const StatusColumn As Integer = 2
    ''' <summary>
    ''' The 1-based position of the transaction ID in Columns (its first appearance), the data
    ''' set's primary key.
    ''' </summary>
    Public Const APPEARANCE_COLUMN As Integer = 4
    ''' <summary>
    ''' Zero-based index 6, the last cell, holding _pluginTrans.
    ''' </summary>
    Public Const TransactionColumn As Integer = 6
    Private _pluginTrans As Transaction

    Public Overloads Overrides ReadOnly Property Columns As Object()
        Get
            ' Zero-based layout: 3 and 5 both hold _tranID, 4 holds _tranType.
            Return {_sBioBlock, _giftDataBlock, _tranDetailBlock, _tranID, _tranType, _tranID, _pluginTrans}
        End Get
    End Property

    Public Sub New(ByVal sBioBlock As String, ByVal giftDataBlock As String, ByVal transactionDetailsBlock As String, ByVal transID As Integer, ByVal tranType As String, ByVal pluginTrans As Transaction)
        _sBioBlock = sBioBlock
        _giftDataBlock = giftDataBlock
        _tranDetailBlock = transactionDetailsBlock
        _tranID = transID
        _tranType = tranType
        _pluginTrans = pluginTrans
    End Sub

End Class
