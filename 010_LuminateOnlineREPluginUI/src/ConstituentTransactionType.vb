' Defines the online constituent transaction type for the plugin: its fixed identity values, the
' forms it uses, and the entry points that open the single and bulk processing dialogs.
' GetTransactionDataSource loads pending constituent rows, fills in a missing system ID from the
' stored record ID, auto-matches each unlinked row once, saves rows it changed and turns each row
' into a grid row through GetGridRow. GetTransactionCount runs the count queries and stores the
' per-tab totals in fields that GetTabTransactionCount only reads, so GetTransactionCount must run
' first for the tab counts to be current. VerifyTransactionCanBeDeleted blocks a rejection while
' rows of other types that are still pending share the same LuminateID.
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.PIA.RE7.BatchData
Imports Eltelix.WebServices.Adapter.RE.LO.Data

Imports LuminateOnlineREPluginUI.CyneVik
Imports Eltelix.WebServices.Adapter.Common

<CLSCompliant(False)>
Public Class ConstituentTransactionType
    Inherits BuiltinTransactionType

    Public Const TRANSACTION_DISPLAY_NAME As String = "Constituents"
    Public Const TRANSACTION_FORM_TITLE As String = "Constituent Information"

    ''' <summary>
    ''' The count query in GetTransactionCount matches stored rows against this exact GUID string in
    ''' the TransactionType column, so changing it would hide rows that already exist.
    ''' </summary>
    Public Const BUILTIN_TRANS_GUID_CONSTITUENTS As String = "DCEAFCC7-0290-488e-A194-953DE66D6AAB"

    Public Const IMAGE_NAME As String = "constituent_info_button"

    Public Overrides ReadOnly Property TransactionType() As EBuiltinTransactionType
        Get
            TransactionType = EBuiltinTransactionType.Constituent
        End Get
    End Property

    Public Overrides ReadOnly Property PluginTransactionProcessorForm As Type
        Get
            PluginTransactionProcessorForm = GetType(ctrl_TransactionProcessor_Constituent)
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsBulkProcessing() As Boolean
        Get
            ' Reads the base-class flag, which the constructor sets to True.
            SupportsBulkProcessing = mbSupportsBulkProcessing
        End Get
    End Property

    Public Overrides ReadOnly Property DorrivoTransactionType As System.Type
        Get
            Return GetType(Eltelix.WebServices.Adapter.RE.LO.Data.ConstituentTransaction)
        End Get
    End Property

    Public Overrides ReadOnly Property FormTitle() As String
        Get
            FormTitle = TRANSACTION_FORM_TITLE
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            Title = "Process Online Constituents"
        End Get
    End Property

    Public Overrides ReadOnly Property Description() As String
        Get
            Description = "Lorem Ipsum Lorem Ipsum Lorem Ipsum Lorem Ipsum"
        End Get
    End Property

    Public Overrides ReadOnly Property SearchTitle As String
        Get
            SearchTitle = String.Empty
        End Get
    End Property

    Public Sub New(ByVal oPlugin As Plugin)
        ' The constructor of the base class receives the GUID, display name and image name. The
        ' two flags below are set after it returns, so the base constructor sees their earlier
        ' values.
        MyBase.New(0, BUILTIN_TRANS_GUID_CONSTITUENTS, TRANSACTION_DISPLAY_NAME, IMAGE_NAME, Nothing, oPlugin)
        mbSupportsMultiUser = True
        mbSupportsBulkProcessing = True
    End Sub

    Public Overrides Function ProcessTransactions() As Integer()
        ' The wait cursor is set before the form is built, so the user sees it while the dialog
        ' loads.
        Cursor.Current = Cursors.WaitCursor

        ' A dialog shown with ShowDialog is only hidden when it closes, not disposed, so the Using
        ' block is what releases it.
        Using constitForm As New frm_Transaction_Main
            constitForm.Plugin = Plugin
            constitForm.Options = Plugin.Options
            constitForm.TransactionType = Me
            constitForm.ShowDialog()
        End Using
        ' Work done in the dialog is not reported back through the return value. The caller always
        ' receives Nothing.
        ProcessTransactions = Nothing
    End Function

    Public Overrides Sub ProcessBulkTransactions(oTransactions_CheckedOut As List(Of Transaction), oTransactions_NotCheckedOutCount As Integer, Optional BatchNumber As String = Nothing, Optional bLoadDefaults As Boolean = False)
        Cursor.Current = Cursors.WaitCursor

        Using constitBulkForm As New frm_Bulk_Processing
            constitBulkForm.Plugin = Plugin
            constitBulkForm.TransactionType = Me
            constitBulkForm.Transactions_CheckedOut = oTransactions_CheckedOut
            constitBulkForm.Transactions_NotCheckedOutCount = oTransactions_NotCheckedOutCount
            constitBulkForm.ShowDialog()
        End Using
    End Sub

    Public Overrides Function GetTransactionDataSource(ByVal Plugin As Plugin,
                ByVal sTransactionType As String,
                ByVal ProgressBar As System.Windows.Forms.ProgressBar,
                Optional ByVal filters As FilterParameters = Nothing) As TransactionDataSet
        ' Initialize
        Dim iRecordCount As Integer = 0
        ' When set, the current transaction's data object is written back to the store before its
        ' grid row is built.
        Dim doSaveConstitInfo As Boolean

        Dim GridRowList As New List(Of GridRow)()
        Dim GridColumnHeaderList As New List(Of GridColumnHeader)
        ' Both columns use the same column type. The first column holds the biographical text and
        ' the second holds the details block that GetGridRow builds.
        GridColumnHeaderList.Add(New GridColumnHeader("Online Constituent Information", Eltelix.PIA.RE7.LO_SCWrap.sgColTypes.LO_COLTYPE_CONS))
        GridColumnHeaderList.Add(New GridColumnHeader(TRANSACTION_DETAILS_COLUMN_TEXT, Eltelix.PIA.RE7.LO_SCWrap.sgColTypes.LO_COLTYPE_CONS))
        Dim constitTrans As ConstituentTransaction

        ' Populate Transactions from BBData Table
        Dim oTransactions As New Transactions(mPlugin, Me, filters)

        If Not oTransactions Is Nothing AndAlso oTransactions.Count > 0 Then
            If ProgressBar IsNot Nothing Then
                ' Step is 1 and PerformStep runs once per transaction, including ones that throw,
                ' so a full pass brings the bar exactly to Maximum.
                ProgressBar.Maximum = oTransactions.Count
                ProgressBar.Step = 1
            End If

            ' Populate Transactions from BBData Table
            For Each Transaction As Transaction In oTransactions
                Try
                    ' Get Constitient Record info from the BBData table
                    constitTrans = DirectCast(Transaction.DorrivoTransactionObject, ConstituentTransaction)
                    Dim DataObject As Eltelix.WebServices.Adapter.RE.LO.Data.ConstituentTransaction = constitTrans
                    ' Save the constituent record ID in the Constituent Grid Cell Object  (needed for Linking)
                    If Not IsNothing(DataObject.Data.Biographical.System_ID) Then
                        ' A non-positive system ID while the stored row already has RecordID > 0
                        ' means the link was lost. Copying the record ID back (for example
                        ' RecordID 5021 becomes System_ID "5021") lets the save tie the row to the
                        ' existing record.
                        If DataObject.Data.Biographical.System_ID.Value <= 0 Then
                            If Transaction.RecordID > 0 Then 'we have the record ID in the BBDB but we don't have it for some reason. Put it in so that we don't create
                                DataObject.Data.Biographical.System_ID = CStr(Transaction.RecordID) '  another record for this constituent.
                                doSaveConstitInfo = True ' We have to save the information to keep these records tied together - otherwise it would duplicate on save
                            End If
                        End If
                    End If

                    ' The check runs only when AutoMatchData is still empty and the row is
                    ' unlinked. Because the result is then saved, a later load skips the match for
                    ' this row.
                    If IsNothing(DataObject.Data.AutoMatchData) AndAlso DataObject.Linked = False Then
                        'we don't do the auto match in foreign because it starts as un-matched.
                        Dim helper As New ConstituentHelper(Plugin)
                        Dim foundRecords As Integer = helper.AutoMatch_Constituent(DataObject.Data, String.Empty)
                        ' The helper's count becomes MatchID. A result of -1 sets DuplicatesFound
                        ' to True, while 0 gives MatchID 0 and DuplicatesFound False.
                        DataObject.Data.AutoMatchData = New Eltelix.WebServices.Adapter.RE.LO.Data.AutoMatchData() With {
                            .MatchID = foundRecords,
                            .DuplicatesFound = foundRecords = -1
                            }
                        doSaveConstitInfo = True
                    End If

                    ' This is needed to update isNewRecord from True to False.
                    If doSaveConstitInfo Then
                        Transaction.DorrivoTransactionObject = constitTrans
                        ' The data object is assigned back to the transaction first, so the save
                        ' persists the updated system ID and auto-match result.
                        Transaction.Save(0, False)
                    End If
                    ' Create the constituent grid row
                    Dim GridRow As ConstituentGridRow = GetGridRow(constitTrans, Transaction)
                    GridRowList.Add(GridRow)
                    iRecordCount = iRecordCount + 1
                Catch ex As System.Exception
                    Try
                        HandleInvalidTransaction(Transaction, ex)
                    Catch exp As System.Exception
                        MsgBox(exp.Message, MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
                        Return Nothing
                    End Try
                End Try

                If ProgressBar IsNot Nothing Then
                    ProgressBar.PerformStep()
                End If
            Next
        End If

        ' iRecordCount counts only the rows that built successfully, so it can be lower than the
        ' number of loaded transactions.
        Dim tempDataSet As New TransactionDataSet(GridColumnHeaderList, GridRowList, 4, iRecordCount)
        Return tempDataSet

    End Function

    ''' <summary>
    ''' GetGridRow picks a single status. Linked takes priority over AutoMatched, and None is used
    ''' when neither flag is set.
    ''' </summary>
    Enum ELinkedStatus As Integer
        None
        AutoMatched
        Linked
    End Enum

    Friend Function GetGridRow(constitTran As Eltelix.WebServices.Adapter.RE.LO.Data.ConstituentTransaction, pluginTran As Transaction) As ConstituentGridRow
        Dim Status = ELinkedStatus.None
        Dim Encryption As New CyneVik.RELOEncryption
        ' The key is fetched from the session on every call, and GetTransactionDataSource calls
        ' this once per transaction.
        Dim EncryptionKey As String = Encryption.GetEncryptionKey(Plugin.SessionContext)

        Dim constitDataProvider As New ConstituentDataProvider(constitTran.Data, EncryptionKey)
        Dim Info As String = constitDataProvider.BuildBioInformation(mPlugin)
        If constitTran.Linked Then
            Status = ELinkedStatus.Linked
        Else
            If constitTran.AutoMatched Then
                Status = ELinkedStatus.AutoMatched
            End If
        End If
        ' The row keeps the bio text, the details block, the transaction's type and ID, the
        ' computed status and the transaction object itself.
        Return New ConstituentGridRow(Info, BuildTransactionDetailsBlock(Plugin, pluginTran), pluginTran.TransactionType, pluginTran.ID, Status, pluginTran)
    End Function

    ''' <summary>
    ''' Returns the meta field of the record that serves as the base for a field category. For
    ''' collections it uses the first item, because the index is 1-based. When the collection is
    ''' empty it adds a new child to CMetaRecord, so calling this method can change the record. A
    ''' category that is not listed returns Nothing.
    ''' </summary>
    Public Shared Function MetaObjectForCategory(iCategoryId As ConstituentDataProvider.EConstituentFieldCategories, CMetaRecord As CRecord) As IBBMetaField
        ' Main Record
        Dim FldCat As ConstituentDataProvider.EConstituentFieldCategories = iCategoryId
        Dim pFieldMeta As IBBMetaField = Nothing

        Select Case FldCat
            Case ConstituentDataProvider.EConstituentFieldCategories.EFldCatBio
                ' Tells the constitDataview object to use Bio record as its base record 
                pFieldMeta = DirectCast(CMetaRecord, IBBDataObject).MetaField
            Case ConstituentDataProvider.EConstituentFieldCategories.EFldCatPrimaryBusiness
                ' Tells the constitDataview object to use Primary business record as its base record
                If DirectCast(CMetaRecord.Relations, _CRelations).Organizations.Count > 0 Then
                    pFieldMeta = DirectCast(DirectCast(CMetaRecord.Relations, _CRelations).Organizations.Item(1), IBBDataObject).MetaField
                    ' Add the next Child record for the base object
                Else
                    pFieldMeta = DirectCast(DirectCast(CMetaRecord.Relations, _CRelations).Organizations.Add(), IBBDataObject).MetaField
                End If
            ' Preferred address and the primary business's primary address both resolve to the
            ' constituent's first address.
            Case ConstituentDataProvider.EConstituentFieldCategories.EFldCatPreferredAddress, ConstituentDataProvider.EConstituentFieldCategories.EFldCatPrimaryBusinessPrimaryAddress
                If DirectCast(CMetaRecord.Addresses, _CConstitAddresses).Count > 0 Then
                    pFieldMeta = DirectCast(DirectCast(CMetaRecord.Addresses, _CConstitAddresses).Item(1), IBBDataObject).MetaField
                    ' Add the next Child record for the base object
                Else
                    pFieldMeta = DirectCast(DirectCast(CMetaRecord.Addresses, _CConstitAddresses).Add(), IBBDataObject).MetaField
                End If
            Case ConstituentDataProvider.EConstituentFieldCategories.EFldCatSpouse
                If DirectCast(CMetaRecord.Relations, _CRelations).Individuals.Spouse() IsNot Nothing Then
                    pFieldMeta = DirectCast(DirectCast(CMetaRecord.Relations, _CRelations).Individuals.Spouse, IBBDataObject).MetaField
                Else
                    ' When there is no spouse, a new individual relation is added and its meta
                    ' field is returned.
                    pFieldMeta = DirectCast(DirectCast(CMetaRecord.Relations, _CRelations).Individuals.Add, IBBDataObject).MetaField
                End If
            Case ConstituentDataProvider.EConstituentFieldCategories.EFldCatNotepad
                Return CMetaRecord.Notepads.MetaField
        End Select
        Return pFieldMeta
    End Function

    ''' <summary>
    ''' Cached by GetTransactionCount and read by GetTabTransactionCount. They stay zero until the
    ''' first count runs.
    ''' </summary>
    Private linkedCount, matchedCount, unmatchedCount As Integer

    Public Overrides Function GetTransactionCount() As Integer
        Dim oDBAccess As REDataBaseAccess = Nothing

        Try
            oDBAccess = New REDataBaseAccess(mPlugin.SessionContext)

            Dim whereClause As String

            ' A pending row has this type's GUID, no processed date and is not deleted. All three
            ' counts share this filter.
            whereClause = "WHERE TransactionType = '" & BUILTIN_TRANS_GUID_CONSTITUENTS & "' AND ProcessedDate IS NULL" & " AND IsDeleted = 0"

            Dim sAddsList As String = "select count(*) FROM dbo.LuminateTransaction (nolock) " & whereClause

            Dim sLinkedList As String = sAddsList & " AND RECORDID > 0 "

            ' Matched means the row has a nonzero MatchID but no positive RecordID, so it never
            ' overlaps with the linked count.
            Dim sMatchedList As String = sAddsList & " AND MatchID <> 0 AND (RECORDID IS NULL OR RECORDID <= 0) "
            miCount = oDBAccess.ExecuteScalar(sAddsList)
            linkedCount = oDBAccess.ExecuteScalar(sLinkedList)
            matchedCount = oDBAccess.ExecuteScalar(sMatchedList)

            ' Worked example: 10 pending rows, 3 with RecordID > 0 and 2 unlinked with MatchID <> 0 give an
            ' unmatched count of 10 - 3 - 2 = 5.
            unmatchedCount = miCount - linkedCount - matchedCount

        Catch ex As Exception
            ' Any failure, including a failed connection, resets all four counts to zero so the
            ' tabs do not show totals from an earlier run.
            miCount = 0
            linkedCount = 0
            matchedCount = 0
            unmatchedCount = 0
        End Try

        Return miCount
    End Function

    Public Overrides Function GetTabTransactionCount(Optional transactionTab As EBuiltinTransactionTab = EBuiltinTransactionTab.NotSpecified) As Integer
        Select Case transactionTab
            Case EBuiltinTransactionTab.Linked
                Return linkedCount
            Case EBuiltinTransactionTab.Matched
                Return matchedCount
            Case EBuiltinTransactionTab.Unmatched
                Return unmatchedCount
            Case Else
                ' NotSpecified and any other tab value return the total pending count.
                Return miCount
        End Select
    End Function

    ''' <summary>
    ''' Derived classes should override this method to determine whether a given transaction can be deleted.
    ''' If an exception is thrown, the process will stop and the user will see the error message contained in the exception.
    ''' </summary>
    ''' <param name="transactionID">The transaction ID in the Luminate_Transaction table of the transaction that is being considered for deletion.</param>
    ''' <remarks></remarks>
    Public Overrides Sub VerifyTransactionCanBeDeleted(ByVal transactionID As Integer)
        Dim oDBAccess As REDataBaseAccess

        oDBAccess = New REDataBaseAccess(Plugin.SessionContext)
        Dim QueryString As String
        ' The constant holds three GUIDs and starts and ends without quotes. The quotes around it
        ' in the query complete the first and last values, turning it into an IN list of three
        ' quoted values.
        Const sTransactionTypeString As String = "9DC7AD6E-BDAD-4704-A719-4610D665B33A','F15C00B4-E4AA-45cb-BF13-BF3B58D340F1','C35B3AFF-E7F3-4940-9F22-914A61982D6F"
        ' Counts other pending, undeleted rows with RecordID = 0 whose LuminateID equals that of
        ' the given transaction. If the given row has a null LuminateID or does not exist, the
        ' subquery yields null, nothing matches, and deletion is allowed.
        QueryString = "select COUNT(*) from dbo.LuminateTransaction (nolock) where" _
            & " TransactionType in ('" & sTransactionTypeString & "') and IsDeleted = 0 and ProcessedDate is null and RecordID = 0 and " _
            & "(LuminateID is not null and LuminateID = (select LuminateID from dbo.LuminateTransaction (nolock) where ID=" & transactionID & "))"

        Dim OtherRows As Integer = CInt(oDBAccess.ExecuteScalar(QueryString))

        ' Any matching row stops the deletion. The exception message is what the user sees.
        If OtherRows > 0 Then
            Throw New Exception("The constituent has pending gift information to transfer. You cannot reject a constituent with pending gift information.")
        End If
    End Sub

End Class
