Imports System.Data.SqlClient

''' <summary>
''' The pending (not processed, not deleted) transactions of one or more transaction types, read
''' from LuminateTransaction in download order. Filters limit the download dates and the number.
''' </summary>
Public Class Transactions
    Inherits List(Of Transaction)

    Public Sub New(ByVal plugin As Plugin, ByVal transactionType As BuiltinTransactionType, Optional ByVal filters As FilterParameters = Nothing)
        Me.New(plugin, transactionType, New String() {transactionType.Guid}, filters)
    End Sub

    Public Sub New(ByVal plugin As Plugin, ByVal transactionType As BuiltinTransactionType, ByVal transactionTypeGuids() As String, ByVal filters As FilterParameters)
        Dim pending As Tuple(Of String, SqlParameter()) = GetPendingTransactionsSQL(transactionTypeGuids)
        Dim sql As String = "SELECT "
        Dim limited As Boolean = filters IsNot Nothing AndAlso filters.MaxTransactions > 0
        If limited Then sql &= "TOP (@MaxTransactions) "
        sql &= Transaction.SELECT_ALL_COLUMNS & pending.Item1
        Dim byDate As Boolean = filters IsNot Nothing AndAlso Not filters.AllDates
        If byDate Then sql &= " AND DownloadDate >= @StartDate AND DownloadDate < @EndDate"
        sql &= " ORDER BY DownloadDate, ID"

        Dim db As New REDataBaseAccess(plugin.SessionContext)
        Try
            db.OpenConnection(REDataBaseAccess.EConnectionType.User)
            Dim cmd As SqlCommand = db.CreateSqlCommand(sql)
            cmd.Parameters.AddRange(pending.Item2)
            If limited Then cmd.Parameters.AddWithValue("@MaxTransactions", filters.MaxTransactions)
            If byDate Then
                cmd.Parameters.AddWithValue("@StartDate", filters.StartDate.Date)
                cmd.Parameters.AddWithValue("@EndDate", filters.EndDate.Date.AddDays(1))
            End If
            Dim table As New DataTable
            Using reader As SqlDataReader = cmd.ExecuteReader()
                table.Load(reader)
            End Using
            For Each row As DataRow In table.Rows
                Add(New Transaction(plugin, transactionType, row))
            Next
        Finally
            db.CloseConnection()
        End Try
    End Sub

    ''' <summary>
    ''' The FROM/WHERE part of a query over the pending transactions of the given types (the table
    ''' is named LuminateTransaction, so callers may append " AND ..." and correlate on it), with
    ''' its parameters.
    ''' </summary>
    Public Shared Function GetPendingTransactionsSQL(ByVal transactionTypeGuids() As String) As Tuple(Of String, SqlParameter())
        Dim names() As String = transactionTypeGuids.Select(Function(g, i) "@TransactionType" & i).ToArray()
        Dim parameters() As SqlParameter = transactionTypeGuids.Select(Function(g, i) New SqlParameter(names(i), g)).ToArray()
        Return Tuple.Create(" FROM dbo.LuminateTransaction (nolock) WHERE ProcessedDate IS NULL AND IsDeleted = 0 AND TransactionType IN (" & String.Join(", ", names) & ")", parameters)
    End Function

End Class
