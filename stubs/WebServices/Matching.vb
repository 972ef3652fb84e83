' Stand-in for the online service adapter's record matching and link repair (Eltelix.WebServices.Adapter.RE.LO):
' AutoMatchSearch (finds the host record an online constituent matches), ConstituentProcessor (phones of
' a host address by type) and LinkCleaner (points pending transactions at the link LuminateRecord holds).
Imports System.Data.SqlClient
Imports Eltelix.WebServices.Adapter.RE.LO.Data

Namespace Eltelix.WebServices.Adapter.RE.LO

    Public Class AutoMatchSearch
        Implements IDisposable

        Public Property QueryType As Integer
        Public Property SQLStatement As Object
        Public ReadOnly Property HasDuplicates As Boolean
        Public ReadOnly Property AutoMatchConstituentID As Integer

        Public Sub New(sessionContext As Object, encryptionKey As String, dbVersion As String)
        End Sub

        Public Sub Search(Optional constit As ConstitData = Nothing)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class ConstituentProcessor
        Public Shared Function GetConstituentPhoneByType(address As Object, phoneType As String, create As Boolean, ByRef phone As String, ByRef index As Integer) As Object
            Return Nothing
        End Function

        Public Shared Sub RemoveConstituentPhoneByType(record As Object, address As Object, phoneType As String, sessionContext As Object, removeAll As Boolean)
        End Sub
    End Class

    ''' <summary>
    ''' Repairs one bad link that TransactionCleanup found: the pending transactions of the constituent type
    ''' that name (transactionRecordID, transactionLuminateID) take the link of LuminateRecord
    ''' (linkRecordID, linkLuminateID). Works from the constructor and closes the connection it is handed.
    ''' </summary>
    Public Class LinkCleaner
        Public Sub New(linkRecordID As Object, linkLuminateID As Object, transactionRecordID As Object, transactionLuminateID As Object, options As Options, connection As SqlConnection)
            Try
                Using cmd As New SqlCommand("UPDATE dbo.LuminateTransaction SET RecordID = @LinkRecordID, LuminateID = @LinkLuminateID " &
                                            "WHERE RecordID = @RecordID AND LuminateID = @LuminateID AND ProcessedDate IS NULL AND IsDeleted = 0 " &
                                            "AND TransactionType = 'DCEAFCC7-0290-488e-A194-953DE66D6AAB'", connection)
                    cmd.Parameters.AddWithValue("@LinkRecordID", linkRecordID)
                    cmd.Parameters.AddWithValue("@LinkLuminateID", linkLuminateID)
                    cmd.Parameters.AddWithValue("@RecordID", transactionRecordID)
                    cmd.Parameters.AddWithValue("@LuminateID", transactionLuminateID)
                    cmd.ExecuteNonQuery()
                End Using
            Finally
                connection.Dispose()
            End Try
        End Sub
    End Class

End Namespace
