' Stand-in for the online service adapter's record matching and link repair (Eltelix.WebServices.Adapter.RE.LO):
' AutoMatchSearch (finds the host record an online constituent matches), ConstituentProcessor (phones of
' a host address by type) and LinkCleaner (points pending transactions at the link LuminateRecord holds).
Imports System.Data.SqlClient
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.REQUEX
Imports Eltelix.WebServices.Adapter.RE.LO.Data

Namespace Eltelix.WebServices.Adapter.RE.LO

    ''' <summary>
    ''' Finds the host record an online constituent (Search(constit): an individual with its first and last
    ''' name and e-mail) or an organization (Search(): the filters the caller put on SQLStatement, usually the
    ''' start of the name) matches, through the host's query engine. One match gives AutoMatchConstituentID,
    ''' more give HasDuplicates.
    ''' </summary>
    Public Class AutoMatchSearch
        Implements IDisposable

        Private ReadOnly _queryServer As New CQueryServer

        Public Property QueryType As bbQueryTypes
        Public Property SQLStatement As CSqlStmt
        Public ReadOnly Property HasDuplicates As Boolean
        Public ReadOnly Property AutoMatchConstituentID As Integer

        Public Sub New(sessionContext As IBBSessionContext, encryptionKey As String, dbVersion As String)
            _queryServer.Init(sessionContext)
            SQLStatement = New CSqlStmt
            SQLStatement.Init(sessionContext)
        End Sub

        Public Sub Search(Optional constit As ConstitData = Nothing)
            Dim filters = SQLStatement.FilterFields
            If constit IsNot Nothing Then
                Dim email = constit.Address?.Preferred_Address?.Phones?.Select(Function(p) CStr(p.Phone_number)).FirstOrDefault(Function(n) If(n, "").Contains("@"))
                For Each f In {Tuple.Create(424, CStr(constit.Biographical?.First_Name)), Tuple.Create(422, CStr(constit.Biographical?.Last_Name)), Tuple.Create(13571, email)}
                    If Not String.IsNullOrEmpty(f.Item2) Then filters.Add(f.Item1, bbSQLOperators.EQEQEqual, ESQLCompare.SC_AND, False, False, f.Item2)
                Next
                If filters.Count = 0 Then Return
            End If
            filters.Add(354, bbSQLOperators.EQEQEqual, ESQLCompare.SC_AND, False, False, If(constit Is Nothing, "O", "I"))
            _queryServer.QueryHeader.QueryType = QueryType
            Dim sql As String = Nothing
            _queryServer.BuildUserQuerySQL(SQLStatement, _queryServer.QueryHeader, sql)
            Dim ids = HostDatabase.Database.Current.Query(sql).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).Distinct().ToList()
            _HasDuplicates = ids.Count > 1
            _AutoMatchConstituentID = If(ids.Count = 1, ids(0), 0)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SQLStatement.CloseDown()
            _queryServer.CloseDown()
        End Sub
    End Class

    ''' <summary>The phones of a host address by phone type (the host's PHONE_TYPE text).</summary>
    Public NotInheritable Class ConstituentProcessor
        ''' <summary>The first phone of the type (index: its position, phone: its number); with create, a new
        ''' phone of the type (numbered phone) when the address has none.</summary>
        Public Shared Function GetConstituentPhoneByType(address As CConstitAddress, phoneType As String, create As Boolean, ByRef phone As String, ByRef index As Integer) As CConstitAddressPhone
            For i = 1 To address.Phones.Count
                Dim p = address.Phones(i)
                If String.Equals(CStr(p.Fields(ECONSTIT_ADDRESS_PHONEFields.PHONE_TYPE)), phoneType, StringComparison.OrdinalIgnoreCase) Then
                    index = i
                    If Not create Then phone = CStr(p.Fields(ECONSTIT_ADDRESS_PHONEFields.NUMBER1))
                    Return p
                End If
            Next
            If Not create Then Return Nothing
            Dim n = address.Phones.Add()
            n.Fields(ECONSTIT_ADDRESS_PHONEFields.PHONE_TYPE) = phoneType
            n.Fields(ECONSTIT_ADDRESS_PHONEFields.NUMBER1) = phone
            index = address.Phones.Count
            Return n
        End Function

        ''' <summary>Removes the address's first phone of the type (all of them with removeAll).</summary>
        Public Shared Sub RemoveConstituentPhoneByType(record As CRecord, address As CConstitAddress, phoneType As String, sessionContext As IBBSessionContext, removeAll As Boolean)
            Dim index As Integer
            Do While GetConstituentPhoneByType(address, phoneType, False, Nothing, index) IsNot Nothing
                address.Phones.Remove(index)
                If Not removeAll Then Exit Do
            Loop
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
                                            "AND TransactionType = @Type", connection)
                    cmd.Parameters.AddWithValue("@Type", "DCEAFCC7-0290-488e-A194-953DE66D6AAB")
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
