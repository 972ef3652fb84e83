' Tidies the pending transaction table in a fixed sequence of phases: it repairs links, prunes by
' version, removes duplicates, then purges. Each pruning step builds a SELECT that returns the IDs
' of unwanted rows and hands it to MarkAsDeleted. MarkAsDeleted soft-deletes those rows in batches
' of 100 by setting isDeleted and isDirty. Only PurgeDeletedTransactions physically removes rows,
' and only rows already marked deleted or processed whose download is older than the expiry
' period. The RecordID repair runs before the version checks because those checks only consider
' rows with a positive RecordID.
Imports System.Data.SqlClient
Imports System.Reflection

Public Module TransactionCleanup
    ''' <summary>
    ''' Order matters here. RecordID repair runs before the RecordID-keyed pruning so that pruning
    ''' sees corrected IDs. The purge runs last so that rows marked earlier in this pass can be
    ''' removed if they are already old enough. Busy is called with a new message before each phase.
    ''' </summary>
    Public Sub DataCleanup(ByVal plugin As Plugin)
        ' The time to do some standard cleanup across all subsystems in RE
        ' and then set the status of the plugin to show "what's new"
        ' The intention here is that when the user goes to REAdmin, that it won't see a little pocket of
        ' junk where a plugin thinks there's new activity.  This will kill off that activity

        plugin.Busy(True, "Checking links")
        CheckForBadLinks(plugin)
        EnsureRecordIDIsSetOnTransactions(plugin)

        plugin.Busy(True, "Checking for updates")
        ' Version pruning runs before the keep-newest pruning, so the single row kept per record
        ' is chosen only from rows that passed the version test; every later SELECT skips rows
        ' with IsDeleted set.
        DeleteInvalidConstituentTransactionsByVersion(plugin)
        DeleteOutdatedConstituentTransactionsByREID(plugin)
        DeleteOutdatedConstituentTransactionsByLuminateID(plugin)

        plugin.Busy(True, "Removing duplicates")
        DeleteDuplicateGiftsAndReg(plugin)

        plugin.Busy(True, "Cleaning up")
        PurgeDeletedTransactions(plugin)

    End Sub


    ''' <summary>
    ''' Finds pending, undeleted transactions of the one type whose link disagrees with
    ''' LuminateRecord. Either the LuminateID matches but the RecordID differs, or the RecordID
    ''' matches but the LuminateID differs. The two halves are capped separately at 200 and 500
    ''' rows, and Union drops rows found by both, so one call handles at most 700 conflicts.
    ''' </summary>
    Private Sub CheckForBadLinks(ByVal plugin As Plugin)
        Dim sSQL As String = _
   "/** look for cases where the luminateID matches, but the recordID doesn't **/ " _
 & " Select distinct top 200 LR.recordid, LR.luminateid, LT.recordID, LT.luminateid " _
 & " from luminatetransaction LT (nolock) join luminateRecord LR (nolock) on LT.luminateID=LR.luminateID " _
 & " where transactionType='DCEAFCC7-0290-488e-A194-953DE66D6AAB' and " _
 & " LT.isdeleted = 0 And " _
 & " LT.Processeddate is Null And " _
 & " LT.recordID <> LR.recordID " _
 & " Union " _
 & " /** Look for cases where the recordID matches, but the luminateID does not **/ " _
 & " Select distinct top 500 LR.recordid, LR.luminateid, LT.recordID, LT.luminateid " _
 & " from luminatetransaction LT (nolock) join luminateRecord LR (nolock) on LT.recordID=LR.recordID " _
 & " where transactionType='DCEAFCC7-0290-488e-A194-953DE66D6AAB' and " _
 & " LT.isdeleted = 0 And " _
 & " LT.Processeddate is Null And " _
 & " LT.luminateID <> LR.luminateID"

        Dim oDB As New REDataBaseAccess(plugin.SessionContext)

        Using ds As DataSet = oDB.ExecuteDataset(sSQL, False)
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                Dim dt As DataTable = ds.Tables(0)
                For Each dr As DataRow In dt.Rows
                    ' Columns are read by position because both halves return LR.recordid,
                    ' LR.luminateid, LT.recordID, LT.luminateid in that order; Object keeps any
                    ' DBNull value as it is.
                    Dim iRecord1REID As Object = dr.Item(0)
                    Dim iRecord1LuminateID As Object = dr.Item(1)
                    Dim iRecord2REID As Object = dr.Item(2)
                    Dim iRecord2LuminateID As Object = dr.Item(3)


                    ' The type is resolved by name on every row; if no loaded assembly defines it,
                    ' Nothing reaches Activator.CreateInstance, which then throws.
                    Dim typeInstance As Type = GetType2("Eltelix.WebServices.Adapter.RE.LO.LinkCleaner")
                    Dim args As New List(Of Object)
                    args.Add(iRecord1REID)
                    args.Add(iRecord1LuminateID)
                    args.Add(iRecord2REID)
                    args.Add(iRecord2LuminateID)
                    args.Add(plugin.Options)
                    ' Each row gets its own newly opened connection, passed as the sixth and last
                    ' constructor argument after the plugin options.
                    Dim connection As SqlConnection = oDB.OpenSqlConnection()
                    args.Add(connection)

                    ' The constructor is chosen by matching these six arguments; the returned
                    ' object is not used any further here.
                    Dim Instance As Object = Activator.CreateInstance(typeInstance, args.ToArray())

                Next
            End If
        End Using


    End Sub
    ''' <summary>
    ''' Resolves a type from its namespace-qualified name without knowing its assembly. Type.GetType
    ''' with no assembly in the name only searches the calling assembly and the core library. The
    ''' fallback therefore walks every assembly already loaded into the AppDomain and returns the
    ''' first match. An assembly that is not yet loaded is never searched.
    ''' </summary>
    Private Function GetType2(ByVal typeName As String) As Type
        ' Try Type.GetType() first. This will work with types defined
        ' by the Mono runtime, in the same assembly as the caller, etc.
        Dim foundType = Type.[GetType](typeName)

        ' If it worked, then we're done here
        If foundType IsNot Nothing Then Return foundType

        ' The type just couldn't be found...
        For Each loadedAssembly As [Assembly] In AppDomain.CurrentDomain.GetAssemblies()
            ' Assembly.GetType returns Nothing on a miss rather than throwing, so the loop simply
            ' moves to the next assembly.
            foundType = loadedAssembly.[GetType](typeName)
            If foundType IsNot Nothing Then Return foundType
        Next

        ' Sorry
        Return Nothing
    End Function

    ''' <summary>
    ''' Fixes RecordID on pending, undeleted transactions that have a LuminateID but a RecordID of 0
    ''' or one with no RECORDS row. The value is copied from the LuminateRecord with the same
    ''' LuminateID. Example: a transaction with RecordID 0 whose LuminateID maps to record 42 ends
    ''' with RecordID 42, and the RecordID &gt; 0 checks that follow then see it.
    ''' </summary>
    Private Sub EnsureRecordIDIsSetOnTransactions(ByVal plugin As Plugin)
        Dim sSQL = "update LT " _
& "set LT.RecordID = LR.RecordID " _
& "from LuminateTransaction LT (nolock) " _
& "inner join LuminateRecord LR (nolock) " _
& " on LR.LuminateID = LT.LuminateID " _
& " where LT.ProcessedDate is null " _
& " and LT.IsDeleted = 0 " _
& " and LT.LuminateID is not null " _
& " and (LT.RecordID = 0 or not exists (select ID from RECORDS where ID = LT.RecordID))"

        modPlugin.RunNonQuerySQL(plugin, sSQL)

    End Sub
    ''' <summary>
    ''' Marks pending constituent transactions as deleted under three cases. Case 1 is any mismatch
    ''' between UniversalVersion and REVersion. Case 2 is LocalVersion below LOVersion. Case 3 is
    ''' equal versions with IsDirty 0. Example: LocalVersion 3 against LOVersion 5 is marked.
    ''' LocalVersion 5 against 5 is marked when IsDirty is 0, and survives when IsDirty is 1 unless
    ''' case 1 applies.
    ''' </summary>
    Private Sub DeleteInvalidConstituentTransactionsByVersion(ByVal plugin As Plugin)

        MarkAsDeleted("SELECT ID " _
& " FROM DBO.LuminateTransaction (nolock) " _
& " LEFT JOIN DBO.LuminateRecord (nolock) on LuminateRecord.RecordID = LuminateTransaction.RecordID " _
& " WHERE LuminateTransaction.RecordID > 0 " _
& " AND ProcessedDate IS NULL " _
& " AND IsDeleted = 0 " _
& " AND TransactionType = '" & "DCEAFCC7-0290-488e-A194-953DE66D6AAB" & "' " _
& " and (UniversalVersion <> REVersion /** Case 1 **/" _
& " or LocalVersion < LOVersion or /** Case 2 **/" _
& " (LocalVersion = LOVersion and IsDirty = 0)) /** Case 3**/", plugin)

    End Sub

    ''' <summary>
    ''' Keeps exactly one pending transaction per RecordID: the highest LocalVersion, with ties
    ''' broken by the highest ID. All others are marked. Example: for RecordID 7, rows ID 10 (v2),
    ''' ID 11 (v1) and ID 12 (v2) keep ID 12 and mark 10 and 11.
    ''' </summary>
    Private Sub DeleteOutdatedConstituentTransactionsByREID(ByVal plugin As Plugin)

        MarkAsDeleted("select id from luminatetransaction (nolock) WHERE RecordID > 0 " _
& " AND ProcessedDate IS NULL " _
& " AND IsDeleted = 0 " _
& " AND TransactionType = '" & "DCEAFCC7-0290-488e-A194-953DE66D6AAB" & "'" _
& " AND LuminateTransaction.ID <> " _
& " (SELECT TOP 1 LT1.ID " _
& " FROM dbo.LuminateTransaction LT1 (nolock) " _
& " WHERE LT1.ProcessedDate IS NULL " _
& " and LT1.IsDeleted = 0 " _
& " and LT1.RecordID = LuminateTransaction.RecordID " _
& " and LT1.TransactionType = '" & "DCEAFCC7-0290-488e-A194-953DE66D6AAB" & "' " _
& " ORDER BY LocalVersion desc, ID desc)", plugin)

    End Sub

    ''' <summary>
    ''' Does the same for rows not yet linked to a record (RecordID &lt;= 0), grouping them by
    ''' LuminateID. The subquery does not require RecordID &lt;= 0, so a linked row with the same
    ''' LuminateID can be the one kept. In that case every unlinked row sharing that LuminateID is
    ''' marked.
    ''' </summary>
    Private Sub DeleteOutdatedConstituentTransactionsByLuminateID(ByVal plugin As Plugin)

        MarkAsDeleted("select id from luminatetransaction (nolock) WHERE LuminateID IS NOT NULL " _
& " AND ProcessedDate IS NULL " _
& " AND IsDeleted = 0 " _
& " AND TransactionType = '" & "DCEAFCC7-0290-488e-A194-953DE66D6AAB" & "' " _
& " AND RecordID <= 0 " _
& " AND LuminateTransaction.ID <> ( " _
& " SELECT TOP 1 LT1.ID FROM dbo.LuminateTransaction LT1 (nolock) " _
& " WHERE LT1.ProcessedDate IS NULL " _
& " and LT1.IsDeleted = 0 " _
& " and LT1.LuminateID = LuminateTransaction.LuminateID " _
& " and LT1.TransactionType = '" & "DCEAFCC7-0290-488e-A194-953DE66D6AAB" & "' " _
& " ORDER BY LocalVersion desc, ID desc)", plugin)

    End Sub

    Private Sub DeleteDuplicateGiftsAndReg(ByVal plugin As Plugin)
        ' The attribute type ID is looked up by its description and concatenated into the SQL as a
        ' number for cases 1 and 2.
        Dim iLuminateOnlineID As Integer = GetLuminateAttributeTypeID(plugin, "Luminate Online Gift ID")
        ' This shared filter covers two transaction types and ends with "and", so each case
        ' fragment is appended as its final predicate.
        Dim sGiftsBySQL = "Select id from luminatetransaction (nolock) WHERE LuminateGiftID IS NOT NULL " _
 & " AND ProcessedDate IS NULL " _
 & " AND IsDeleted = 0 " _
 & " AND TransactionType IN ('" & "9DC7AD6E-BDAD-4704-A719-4610D665B33A" & "','" & "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1" & "') and "
        Dim sCommittedGiftsSQL = " /****** Case #1, where the gift has already been committed   *********/" _
 & " EXISTS " _
 & " (SELECT TOP 1 ATTRIBUTESID " _
 & " FROM dbo.GiftAttributes (nolock) " _
 & " WHERE GiftAttributes.ATTRIBUTETYPESID = " & iLuminateOnlineID & " AND [TEXT] = LuminateTransaction.LuminateGiftID)"
        ' Matches a value sitting in an undeleted batch whose field has METAOBJECTID 723 and whose
        ' OBJECTID equals the attribute type ID found above.
        Dim sUnCommittedGiftsInBatchesSQL = " /****** Case #2, where the gift has been put in a batch but not committed *********/" _
 & " EXISTS " _
 & "(SELECT TOP 1 BatchData.BatchDataID FROM dbo.BATCHHEADER (nolock) " _
 & " INNER JOIN DBO.BATCHFIELD (nolock)" _
 & " ON BATCHFIELD.BATCHHEADERID = BATCHHEADER.BATCHID " _
 & " INNER JOIN DBO.BATCHDATA (nolock) " _
 & " ON BATCHDATA.BATCHHEADERID = BATCHHEADER.BATCHID " _
 & " AND BATCHDATA.COL = BATCHFIELD.SEQUENCE " _
 & " WHERE BATCHHEADER.DELETED = 0 " _
 & " AND BATCHFIELD.METAOBJECTID = " & 723 & " AND BATCHDATA.OBJECTID = " & iLuminateOnlineID & " AND BATCHDATA.DATA = LUMINATETRANSACTION.LUMINATEGIFTID) "
        ' Keeps only the highest ID per LuminateGiftID; the subquery has no TransactionType
        ' filter, so rows of any type compete for that slot.
        Dim sDuplicatePendingGiftsInTheLuminateTransactionTableSQL = " /****** Case #3, where the gift has a duplicate pending in the luminatetransaction table (ie, isn't the top most recent version)  *********/" _
 & " LUMINATETRANSACTION.ID <> " _
 & " (SELECT TOP 1 LT1.ID " _
 & " FROM DBO.LUMINATETRANSACTION LT1 (nolock) " _
 & " WHERE LT1.PROCESSEDDATE IS NULL " _
 & " AND LT1.ISDELETED = 0 " _
 & " AND LT1.LUMINATEGIFTID = LUMINATETRANSACTION.LUMINATEGIFTID " _
 & " ORDER BY LT1.ID DESC)"

        ' Marks registration transactions whose registration ID already appears as participant
        ' attribute text under the RegistrationIDCategory description.
        Dim sFreeRegistrationsDuplicatedAsTransaction As String = "Select id" _
 & " from luminatetransaction (nolock) " _
 & " where" _
 & vbTab & vbTab & "processeddate is null" _
 & "       and isdeleted=0" _
 & "       and transactiontype='" & "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1" & "'" _
 & "       and luminateRegistrationID IS NOT NULL /** free registrations don't have a luminateGiftId **/" _
 & "       and luminateRegistrationID in (" _
 & "           select text from ParticipantAttributes (nolock) join attributetypes" _
 & "               on AttributeTypes.ATTRIBUTETYPESID=ParticipantAttributes.ATTRIBUTETYPESID " _
 & "               and DESCRIPTION='" & Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction.RegistrationIDCategory & "'" _
 & "       )"


        ' Keeps the highest-ID pending row per LuminateRegistrationID for the registration type
        ' and marks the rest.
        Dim sDuplicateRegoInTheLuminateTransactionTable As String = "Select id from luminatetransaction (nolock) " _
& "        WHERE LuminateRegistrationID IS NOT NULL " _
& "               AND ProcessedDate IS NULL " _
& "               AND IsDeleted = 0 " _
& "               AND TransactionType = '" & "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1" & "'" _
& "               AND LUMINATETRANSACTION.id <> " _
& "                     (SELECT TOP 1 LT1.ID " _
& "                     FROM DBO.LUMINATETRANSACTION LT1 (nolock) " _
& "                       WHERE LT1.PROCESSEDDATE IS NULL" _
& "                         AND LT1.ISDELETED = 0 " _
& "                         AND LT1.LuminateRegistrationID is not null " _
& "                         AND LT1.TransactionType = '" & "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1" & "'" _
& "                         AND LT1.luminateRegistrationID=" _
& vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "  LUMINATETRANSACTION.luminateRegistrationID" _
& "                         ORDER BY LT1.ID DESC)"

        ' Each MarkAsDeleted call finishes its updates before the next SELECT runs, and every
        ' SELECT filters IsDeleted = 0. Example: if case 1 marks the newest copy of a gift, case 3
        ' then keeps the newest remaining copy instead.
        MarkAsDeleted(sGiftsBySQL & sCommittedGiftsSQL, plugin)
        MarkAsDeleted(sGiftsBySQL & sUnCommittedGiftsInBatchesSQL, plugin)
        MarkAsDeleted(sGiftsBySQL & sDuplicatePendingGiftsInTheLuminateTransactionTableSQL, plugin)
        MarkAsDeleted(sFreeRegistrationsDuplicatedAsTransaction, plugin)
        MarkAsDeleted(sDuplicateRegoInTheLuminateTransactionTable, plugin)
        ' This type has no ProcessedDate filter. The highest-ID row per LuminateGiftID wins even
        ' if already processed, and then every other row with that gift ID is marked.
        MarkAsDeleted("select id from luminatetransaction (nolock) where transactiontype='" & "AB511C88-DD37-4CE6-9E99-18F7E370AAE5" & "'" _
& " and isdeleted=0 " _
& " and luminatetransaction.id <>( " _
& "    select top 1 LT.id " _
& "        from luminatetransaction LT (nolock) " _
& "        where LT. transactiontype='" & "AB511C88-DD37-4CE6-9E99-18F7E370AAE5" & "' " _
& "        and LT.isdeleted = 0 " _
& "        and LT.LuminateGiftID=LuminateTransaction.luminategiftid " _
& "        order by LT.id desc )", plugin)
    End Sub

    ''' <summary>
    ''' Physically deletes rows that are either marked deleted or already processed and whose
    ''' DownloadDate is more than EXPIRATION_DAYS day boundaries back. DATEDIFF(D, ...) counts
    ''' midnights crossed, not elapsed hours.
    ''' </summary>
    Private Sub PurgeDeletedTransactions(ByVal plugin As Plugin)
        Dim sql As String = "DELETE top (1000) FROM dbo.LuminateTransaction " _
& " WHERE (IsDeleted <> 0 or ProcessedDate is not NULL)" _
& " AND DATEDIFF(D, DownloadDate, GETDATE()) > " & LuminateTransaction.EXPIRATION_DAYS


        Dim oREDB As New REDataBaseAccess(plugin.SessionContext)

        ' One statement removes at most 1000 rows, so a larger backlog shrinks by up to 1000 per
        ' call.
        oREDB.ExecuteNonQuery(sql, False, 60)

    End Sub


    ''' <summary>
    ''' Soft-deletes every row returned by selectSQL. Rows stay in the table until
    ''' PurgeDeletedTransactions removes them.
    ''' </summary>
    Private Sub MarkAsDeleted(ByVal selectSQL As String, ByVal plugin As Plugin)
        ' The comparison is case-insensitive and needs a space after ID, because rows are later
        ' read from a column named ID.
        If selectSQL.ToUpper.StartsWith("SELECT ID ") = False Then
            Throw New Exception("Can't delete without an ID")
        End If

        Dim oList As New List(Of Integer)

        Dim oDB As New REDataBaseAccess(plugin.SessionContext)
        Dim ds As DataSet = oDB.ExecuteDataset(selectSQL, False)

        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
            Dim dt As DataTable = ds.Tables(0)
            For Each dr As DataRow In dt.Rows
                ' A value that does not convert to Integer fails here, before any update is
                ' issued.
                Dim iID As Integer = dr.Item("ID")
                oList.Add(iID)
            Next
        End If

        ' The full ID list is read before any update, then sent in slices of at most 100. Example:
        ' 250 IDs go out as 100, 100 and 50.
        While oList.Count > 0
            Dim batch As New List(Of Integer)
            batch.AddRange(oList.GetRange(0, Math.Min(100, oList.Count)))
            oList.RemoveRange(0, Math.Min(100, oList.Count))

            ' Besides isDeleted, the row is flagged dirty and stamped with the current user's ID;
            ' the IN list holds only integers.
            Dim sSQL As String = "update luminatetransaction set isDirty=1, dirtyUserID=" _
                & plugin.CurrentUserID _
                & ", isDeleted=1 where id in(" _
                & String.Join(",", batch) _
                & ")"

            oDB.ExecuteNonQuery(sSQL, False, 60)

        End While

    End Sub

    'DEPRECATED
    Public Sub DeleteDuplicateTeamRaiserGift(ByVal plugin As Plugin)
        ' Runs the RecordID repair before the duplicate gift and registration checks, matching the
        ' order used in DataCleanup.
        EnsureRecordIDIsSetOnTransactions(plugin)
        DeleteDuplicateGiftsAndReg(plugin)

    End Sub

    'DEPRECATED
    Public Sub DeleteDuplicateConstituentRecord(ByVal plugin As Plugin)
        ' Runs the link and constituent phases of DataCleanup in the same order, without the Busy
        ' messages, duplicate removal or purge.
        CheckForBadLinks(plugin)
        EnsureRecordIDIsSetOnTransactions(plugin)
        DeleteInvalidConstituentTransactionsByVersion(plugin)
        DeleteOutdatedConstituentTransactionsByREID(plugin)
        DeleteOutdatedConstituentTransactionsByLuminateID(plugin)
    End Sub


End Module
