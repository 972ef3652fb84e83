' Defines the transaction type that covers online gifts, TeamRaiser event registrations and
' calendar-event registrations together. GetTransactionCount counts pending rows using the SQL
' from Transactions.GetPendingTransactionsSQL and then calls CheckOrphanedGiftsAndReg. That check
' finds pending rows with no record link and hands their LuminateIDs to a background worker.
' ProcessTransactions and ProcessBulkTransactions open modal forms wired to this instance and the
' plugin. GetTransactionDataSource loads each pending transaction, picks its concrete object type
' from the transaction-type GUID, and uses GetGridRow to fill in missing donor names and build the
' donor, gift and details text for the grid.
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.BBInterfaces
Imports System.Data.SqlClient
Imports System.Windows.Forms.Cursors
Imports LoSc = Eltelix.WebServices.Adapter.RE.LO.Data
Imports Eltelix.WebServices.Adapter.RE.LO.Data

<CLSCompliant(False)>
Public Class GiftsAndRegistrationsTransactionType
  Inherits BuiltinTransactionType

  Public Const TRANSACTION_DISPLAY_NAME As String = "Gifts and registrations"
  Public Const TRANSACTION_FORM_TITLE As String = "Gifts & Registrations"
  ''' <summary>
  ''' These identifiers are compared case-insensitively against each plugin transaction's
  ''' TransactionType string to decide how that transaction is loaded and displayed.
  ''' </summary>
  Public Const BUILTIN_TRANS_GUID_EVENT_REGISTRATIONS As String = "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1"
  Public Const BUILTIN_TRANS_GUID_GIFTS As String = "9DC7AD6E-BDAD-4704-A719-4610D665B33A"
  Public Const BUILTIN_TRANS_GUID_RECURRING_GIFTS As String = "AB511C88-DD37-4CE6-9E99-18F7E370AAE5"
  Public Const BUILTIN_TRANS_GUID_CALENDAR_EVENT As String = "C35B3AFF-E7F3-4940-9F22-914A61982D6F"
  Public Const PENDING_STRING As String = "Pending"
  Public Const IMAGE_NAME As String = "donations_button"


  ''' <summary>
  ''' Unprocessed transactions of this type are represented by UnprocessedDonationOrReg.
  ''' </summary>
  Public Overrides ReadOnly Property UnProcessedDorrivoTransactionType As Type
    Get
      Return GetType(UnprocessedDonationOrReg)
    End Get
  End Property

  <Obsolete("Get the dorrivo transaction type from Transaction.TransactionType instead.")>
  Public Overrides ReadOnly Property DorrivoTransactionType() As System.Type
    Get
      ' One instance covers several type GUIDs, so no single object type fits.
      ' GetTransactionDataSource chooses the type for each transaction instead.
      Throw New NotSupportedException("Dorrivo transaction type must be determined from individual plugin transactions.")
    End Get
  End Property


  <Obsolete("You probably mean to check if typeof this object is a specific BuiltinTransactionType subclass.")>
  Public Overrides ReadOnly Property TransactionType() As BuiltinTransactionType.EBuiltinTransactionType
    Get
      ' Like DorrivoTransactionType, this has no single answer for a type that spans several
      ' GUIDs, so any caller gets NotSupportedException.
      Throw New NotSupportedException("Transaction type must be determined from individual plugin transactions.")
    End Get
  End Property

  Public Overrides ReadOnly Property SupportsBulkProcessing() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property SupportsBatchProcessing() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property FormTitle() As String
    Get
      Return TRANSACTION_FORM_TITLE
    End Get
  End Property

  Public Overrides ReadOnly Property Title As String
    Get
      Return "Process Online Gifts & Registrations"
    End Get
  End Property

  Public Overrides ReadOnly Property Description As String
    Get
      Return ("Lorem Ipsum Lorem Ipsum Lorem Ipsum Lorem Ipsum")
    End Get
  End Property

  Public Overrides ReadOnly Property SearchTitle As String
    Get
      Return "Link Online Donor to a Constituent"
    End Get
  End Property

  Public Sub New(ByVal oPlugin As Plugin)
    ' The instance registers under the one-time gift GUID, even though it also serves
    ' registrations and calendar events.
    MyBase.New(0,
     BUILTIN_TRANS_GUID_GIFTS,
     TRANSACTION_DISPLAY_NAME,
               IMAGE_NAME,
     Nothing, oPlugin)
    mbSupportsMultiUser = True
  End Sub


  Public Shared Function IsGiftTransaction(ByVal transactionType As String) As Boolean
    ' Returns True only for the one-time or recurring gift GUIDs, in any letter case. Registration
    ' GUIDs and Nothing both give False.
    Return String.Equals(transactionType, BUILTIN_TRANS_GUID_GIFTS, StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(transactionType, BUILTIN_TRANS_GUID_RECURRING_GIFTS, StringComparison.OrdinalIgnoreCase)
  End Function

  Public Overrides Function ProcessTransactions() As Integer()
    ' The wait cursor is set before the form is built so it shows while the form loads; the form
    ' takes over cursor handling afterwards.
    Windows.Forms.Cursor.Current = Cursors.WaitCursor
    Using oForm As New frm_Transaction_Main
      oForm.Plugin = Plugin
      oForm.Options = Plugin.Options
      oForm.TransactionType = Me
      oForm.ShowDialog()
    End Using
    ' Processing happens inside the modal form, so this method always returns Nothing rather than
    ' a list of processed IDs.
    Return Nothing
  End Function

  Public Overrides Sub ProcessBulkTransactions(ByVal oTransactions_CheckedOut As List(Of Transaction), ByVal oTransactions_NotCheckedOutCount As Integer, Optional ByVal BatchNumber As String = Nothing,
                                               Optional ByVal bLoadDefaults As Boolean = False)
    Windows.Forms.Cursor.Current = Cursors.WaitCursor
    Using oForm As New frm_Bulk_Processing
      oForm.Plugin = Plugin
      oForm.TransactionType = Me
      ' The form receives the checked-out transactions plus only a count of those that could not
      ' be checked out.
      oForm.Transactions_CheckedOut = oTransactions_CheckedOut
      oForm.Transactions_NotCheckedOutCount = oTransactions_NotCheckedOutCount
      oForm.BatchNumber = BatchNumber
      oForm.LoadDefaults = bLoadDefaults
      oForm.ShowDialog()
    End Using
  End Sub

  Public Overrides Function GetTransactionCount() As Integer
    Dim oReDB As REDataBaseAccess = Nothing

    Try
      oReDB = New REDataBaseAccess(mPlugin.SessionContext)

      oReDB.OpenConnection(REDataBaseAccess.EConnectionType.User)

      Dim selectStuff As Tuple(Of String, SqlParameter())
      ' Item1 holds the query text that follows the select list, and Item2 holds its parameters.
      ' The same filter over the three GUIDs therefore serves both this count and the orphan
      ' query.
      selectStuff = LuminateOnlineREPluginUI.Transactions.GetPendingTransactionsSQL(New String() {BUILTIN_TRANS_GUID_GIFTS,
                                              BUILTIN_TRANS_GUID_EVENT_REGISTRATIONS,
                                              BUILTIN_TRANS_GUID_CALENDAR_EVENT})
      Dim sSQL As String

      sSQL = "select count(*) " & selectStuff.Item1

      Dim oCmd As SqlCommand = oReDB.CreateSqlCommand(sSQL)

      oCmd.CommandType = CommandType.Text
      oCmd.Parameters.AddRange(selectStuff.Item2)

      ' A failed parse leaves miCount at 0, and any exception in the block is caught and also sets
      ' it to 0.
      Integer.TryParse(CStr(oCmd.ExecuteScalar()), miCount)

    Catch ex As Exception
      miCount = 0
    Finally
      If oReDB IsNot Nothing Then
        oReDB.CloseConnection()
      End If
    End Try

    'Check orphaned gifts and registrations
    CheckOrphanedGiftsAndReg()
    Return miCount
  End Function

  Private Sub CheckOrphanedGiftsAndReg()

    Dim oReDB As REDataBaseAccess = New REDataBaseAccess(mPlugin.SessionContext)
    Dim selectStuff As Tuple(Of String, SqlParameter())
    Try
      oReDB = New REDataBaseAccess(mPlugin.SessionContext)

      oReDB.OpenConnection(REDataBaseAccess.EConnectionType.User)

      selectStuff = LuminateOnlineREPluginUI.Transactions.GetPendingTransactionsSQL(New String() {BUILTIN_TRANS_GUID_GIFTS,
                                              BUILTIN_TRANS_GUID_EVENT_REGISTRATIONS,
                                              BUILTIN_TRANS_GUID_CALENDAR_EVENT})
      Dim sSQL As String
      'Only look at orphaned transactions belonged to this tran type
      sSQL = "select luminateID " & selectStuff.Item1 &
             " AND recordID = 0 and luminateID is not null " &
                  "and not exists (" &
                  "     select luminateID from dbo.LuminateTransaction LT2 (nolock) " &
                  "     where LT2.LuminateID = LuminateTransaction.LuminateID" &
                  "     and LT2.TransactionType='" & "DCEAFCC7-0290-488e-A194-953DE66D6AAB" & "'" &
                  "     and LT2.ProcessedDate is null " &
                   "     and LT2.IsDeleted=0) "

      Dim oCmd As SqlCommand = oReDB.CreateSqlCommand(sSQL)
      oCmd.CommandType = CommandType.Text
      oCmd.Parameters.AddRange(selectStuff.Item2)

      ' Collects LuminateIDs converted through ConvertDatabaseValue. Duplicate IDs from several
      ' matching rows are all kept.
      Dim DirtyRecordList As New List(Of Integer)

      Using reader As SqlDataReader = oCmd.ExecuteReader()
        While reader.Read()
          DirtyRecordList.Add(Eltelix.WebServices.Adapter.Common.Utility.ConvertDatabaseValue(Of Integer)(reader.GetValue(0)))
        End While
      End Using

      ' The worker is started only when there is work and is not awaited, so GetTransactionCount
      ' returns while it may still be running.
      If DirtyRecordList.Count > 0 Then
        Dim DirtyLORecordsWorker = New DirtyLORecordsWorker(DirtyRecordList, Plugin.Options)
        DirtyLORecordsWorker.RunWorkerAsync()
      End If

    Catch sqlEx As SqlException

    Finally
      If oReDB IsNot Nothing Then
        oReDB.CloseConnection()
      End If
    End Try
  End Sub


  Public Overrides Function GetTransactionDataSource(ByVal Plugin As Plugin,
                                                     ByVal sTransactionType As String,
                                                     ByVal ProgressBar As Windows.Forms.ProgressBar,
                                                     Optional ByVal filters As FilterParameters = Nothing) _
                                                        As TransactionDataSet
    Dim sGridRows As New List(Of GridRow)
    Dim colHeaders As New List(Of GridColumnHeader)
    Dim iColumnCount As Integer

    colHeaders.Add(New GridColumnHeader("Donor Information", Eltelix.PIA.RE7.LO_SCWrap.sgColTypes.sgCHARACTER))
    colHeaders.Add(New GridColumnHeader("Gift Information", Eltelix.PIA.RE7.LO_SCWrap.sgColTypes.sgCHARACTER))
    colHeaders.Add(New GridColumnHeader(BuiltinTransactionType.TRANSACTION_DETAILS_COLUMN_TEXT, Eltelix.PIA.RE7.LO_SCWrap.sgColTypes.sgCHARACTER))
    ' Tags the filter as gifts before Transactions builds its query from it.
    filters.FilterType = "gifts"
    Dim Trans As Transactions = New Transactions(Plugin, Me, New String() {BUILTIN_TRANS_GUID_GIFTS, BUILTIN_TRANS_GUID_EVENT_REGISTRATIONS, BUILTIN_TRANS_GUID_CALENDAR_EVENT}, filters)

    ' With no transactions, the result still carries the three column headers but has no rows and
    ' a count of 0.
    If Trans IsNot Nothing AndAlso Trans.Count > 0 Then
      If ProgressBar IsNot Nothing Then
        ProgressBar.Maximum = Trans.Count
        ProgressBar.Step = 1
      End If


      For Each oTrans As Transaction In Trans
        Try
          Dim DorrivoTransObj As LoSc.Transaction
          Dim oGridRow As GiftGridRow
          ' The first matching case wins. Any GUID other than the two registration GUIDs,
          ' including recurring gifts, is loaded as a GiftTransaction.
          Select Case True
            Case String.Equals(BUILTIN_TRANS_GUID_EVENT_REGISTRATIONS, oTrans.TransactionType, StringComparison.OrdinalIgnoreCase)
              DorrivoTransObj = oTrans.GetDorrivoTransactionObject(Of LoSc.TeamRaiserRegistrationTransaction)()
            Case String.Equals(BUILTIN_TRANS_GUID_CALENDAR_EVENT, oTrans.TransactionType, StringComparison.OrdinalIgnoreCase)
              DorrivoTransObj = oTrans.GetDorrivoTransactionObject(Of LoSc.LOCalendarEventRegistrationTransaction)()
            Case Else
              DorrivoTransObj = oTrans.GetDorrivoTransactionObject(Of LoSc.GiftTransaction)()
          End Select

          oGridRow = GetGridRow(DorrivoTransObj, oTrans, oTrans.TransactionType)
          sGridRows.Add(oGridRow)
          ' Counts only rows that were built successfully; this count becomes the last
          ' TransactionDataSet argument.
          iColumnCount = iColumnCount + 1

        Catch ex As Exception

          Try
            ' A transaction that fails to load or render goes to HandleInvalidTransaction and the
            ' loop continues. If that handler throws, a message box is shown and the whole method
            ' returns Nothing, discarding the rows already built.
            HandleInvalidTransaction(oTrans, ex)
          Catch e As Exception
            MsgBox(e.Message, MsgBoxStyle.OkOnly, Me.Plugin.SessionContext.MsgBoxCaption)
            Return Nothing
          End Try
        End Try
        ' The progress bar advances for handled failures as well, so it reaches Maximum when the
        ' loop finishes.
        If ProgressBar IsNot Nothing Then
          ProgressBar.PerformStep()
        End If
      Next
    End If


    Return New TransactionDataSet(colHeaders, sGridRows, GiftGridRow.APPEARANCE_COLUMN, iColumnCount)
  End Function


  Private Function GetGridRow(ByVal oDorrivoTran As LoSc.Transaction, pluginTrans As Transaction, ByVal giftType As String) As GiftGridRow
    Dim oEventReg As LoSc.TeamRaiserRegistrationTransaction = TryCast(oDorrivoTran, LoSc.TeamRaiserRegistrationTransaction)
    Dim oGift As LoSc.GiftTransaction = TryCast(oDorrivoTran, LoSc.GiftTransaction)
    Dim calendarReg As LoSc.LOCalendarEventRegistrationTransaction = TryCast(oDorrivoTran, LoSc.LOCalendarEventRegistrationTransaction)

    ' For registrations, donor and payment data come from the registration fee gift rather than
    ' the registration object itself. The calendar case also requires the caller's type GUID to
    ' match.
    If oEventReg IsNot Nothing Then
      oGift = DirectCast(oEventReg, LoSc.LOEventRegistrationTransaction).RegistrationFee
    ElseIf String.Equals(giftType, BUILTIN_TRANS_GUID_CALENDAR_EVENT, StringComparison.OrdinalIgnoreCase) AndAlso calendarReg IsNot Nothing Then
      oGift = DirectCast(calendarReg, LoSc.LOEventRegistrationTransaction).RegistrationFee
    End If

    'First thing is first.  If the Donor doesn't have a name, then try to get it from the correct place.
    If String.IsNullOrWhiteSpace(oGift.Donor.LastName) Then
      'Look in the record to see if it contains a name.
      If pluginTrans.RecordID > 0 Then
        Dim oCRecordOnline As CRecord = New CRecordClass()
        Dim oCRecordOnlineAsicCRecord = DirectCast(oCRecordOnline, Eltelix.PIA.RE7.ConstitData._CRecord)

        oCRecordOnlineAsicCRecord.Init(mPlugin.SessionContext)      'Init the object
        Try
          ' A failed load is ignored, and the name fields are still read from the initialized
          ' record.
          oCRecordOnlineAsicCRecord.Load(pluginTrans.RecordID, True)
        Catch e As Exception
          'This is fine
        End Try
        oGift.Donor.LastName = CStr(oCRecordOnlineAsicCRecord.Fields(Eltelix.PIA.RE7.BBInterfaces.ERECORDSFields.eRECORDSFields_Lastname))
        oGift.Donor.FirstName = CStr(oCRecordOnlineAsicCRecord.Fields(Eltelix.PIA.RE7.BBInterfaces.ERECORDSFields.eRECORDSFields_FirstName))
        ' CloseDown runs before the COM reference is released, and both happen before the
        ' transaction is saved.
        DirectCast(oCRecordOnlineAsicCRecord, Eltelix.PIA.RE7.ConstitData._CRecord).CloseDown()
        Runtime.InteropServices.Marshal.ReleaseComObject(oCRecordOnline)
        ' Falls back to "Unknown Donor" when neither source gives a last name, so the grid never
        ' shows a blank donor.
        If String.IsNullOrWhiteSpace(oGift.Donor.LastName) Then
          oGift.Donor.FirstName = "Unknown"
          oGift.Donor.LastName = "Donor"
        End If
        pluginTrans.Save(0, True)
      Else
        ' Looks up a constituent transaction row for the same LuminateID; a value of 0 or less
        ' means none exists, so no name is copied and nothing is saved here.
        Dim constitPluginTransactionID = modPlugin.GetConstituentTransactionRowForLuminateID(CInt(oGift.LuminateID), Plugin)
        If constitPluginTransactionID > 0 Then
          Dim Transaction As LoSc.ConstituentTransaction
          Dim oConstitTrans = New ConstituentTransactionType(Plugin)
          ' Loads that row as a ConstituentTransactionType transaction and reads its biographical
          ' names.
          Transaction = DirectCast(New LuminateOnlineREPluginUI.Transaction(Plugin, oConstitTrans, constitPluginTransactionID).DorrivoTransactionObject, LoSc.ConstituentTransaction)
          oGift.Donor.FirstName = Transaction.Data.Biographical.First_Name
          oGift.Donor.LastName = Transaction.Data.Biographical.Last_Name
          pluginTrans.Save(0, True)
        End If

        If String.IsNullOrWhiteSpace(oGift.Donor.LastName) Then
          oGift.Donor.FirstName = "Unknown"
          oGift.Donor.LastName = "Donor"
        End If
      End If
    End If

    Dim oGIrow As New GiftAndRegInformationHelper(mPlugin, pluginTrans)
    Dim sGiftInfo As String
    ' Branch order is TeamRaiser registration, then calendar registration, then a gift with
    ' EEREEventID greater than 0, then a plain gift. For example, a gift with EEREEventID 12 gets
    ' the ticket-event block followed by its payment block, while EEREEventID 0 gets only
    ' BuildGiftDataBlock.
    If oEventReg IsNot Nothing Then
      'register online
      Dim oEventRegHelper As EventRegistrationHelper = New EventRegistrationHelper(mPlugin, pluginTrans)
      sGiftInfo = oEventRegHelper.BuildEventInfoBlock() & GiftAndRegInformationHelper.BuildPaymentBlock(DirectCast(oEventRegHelper.EventRegistrationInformation, LoSc.LOEventRegistrationTransaction).RegistrationFee.Gift, Me.Plugin)
    ElseIf calendarReg IsNot Nothing Then
      'register online
      Dim oCalEventRegHelper As EventRegistrationHelper = New EventRegistrationHelper(mPlugin, pluginTrans)
      sGiftInfo = oCalEventRegHelper.BuildCalEventInfoBlock() & GiftAndRegInformationHelper.BuildPaymentBlock(DirectCast(oCalEventRegHelper.CalendarEventRegistrationInformation, LoSc.LOEventRegistrationTransaction).RegistrationFee.Gift, Me.Plugin)
    ElseIf oGift IsNot Nothing AndAlso oGift.EEREEventID > 0 Then
      Dim oTicketReg As EventRegistrationHelper = New EventRegistrationHelper(mPlugin, pluginTrans)
      sGiftInfo = oTicketReg.BuildTicketEventInfoBlock() & GiftAndRegInformationHelper.BuildPaymentBlock(oTicketReg.GiftInformation.Gift, Me.Plugin)
    Else
      sGiftInfo = oGIrow.BuildGiftDataBlock()
    End If

    ' The key from the session context is passed with donor data built from oGift.Donor, after any
    ' name fill-in, so the donor column shows the corrected name.
    Dim PassPhrase = New CyneVik.RELOEncryption().GetEncryptionKey(Plugin.SessionContext)
    Dim sClientInfo = New ConstituentDataProvider(ConstituentHelper.CreateConstitDataFromDonorData(mPlugin, oGift.Donor), PassPhrase).BuildDonorInformation(mPlugin)

    ' Each row carries the donor text, gift text, details block, transaction ID, type GUID and the
    ' plugin transaction, in that order.
    Return New GiftGridRow(sClientInfo, sGiftInfo, BuildTransactionDetailsBlock(Plugin, pluginTrans), pluginTrans.ID, pluginTrans.TransactionType, pluginTrans)

  End Function

End Class
