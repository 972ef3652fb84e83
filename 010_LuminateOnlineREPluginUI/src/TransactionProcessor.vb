Imports LuminateOnlineREPluginUI.CyneVik

''' <summary>
''' Processes a list of checked-out transactions without their editor on screen (bulk runs,
''' automation, and the gift editor's Complete). Each transaction ends in Transactions_Successful
''' or Transactions_UnSuccessful; GetDeltaLogFile returns the log written since the last call.
''' </summary>
Public MustInherit Class TransactionProcessor
    Implements ITransactionProcessor

    Public Enum EResolveAndContinueDialogResult
        FormCancel
        FormComplete
    End Enum

    Public Enum EResolveAndContinueFormDisplayMode
        DefaultMode
        ResolveAndContinue
    End Enum

    Public Enum EProfileDataAction
        Reject
    End Enum

    Public Enum EUnlinkedRecordAction
        Fail
        CreateNew
    End Enum

    Public Enum EErrorCode
        RecordNotLinked
        RecordFailedSave
    End Enum

    ''' <summary>A transaction that could not be processed, and why.</summary>
    Public Class ProcessTransactionException
        Inherits ApplicationException

        Public ReadOnly Property ErrorCode As EErrorCode

        Public Sub New(ByVal message As String, ByVal errorCode As EErrorCode)
            MyBase.New(message)
            Me.ErrorCode = errorCode
        End Sub
    End Class

    Public Event IncrementCounter As ITransactionProcessor.IncrementCounterEventHandler Implements ITransactionProcessor.IncrementCounter
    Public Event UpdateLabelsPostProcessing As ITransactionProcessor.UpdateLabelsPostProcessingEventHandler Implements ITransactionProcessor.UpdateLabelsPostProcessing

    Protected ReadOnly Plugin As Plugin
    Protected ReadOnly TransactionType As BuiltinTransactionType
    Protected ReadOnly Options As TransactionProcessingOptions
    Protected ReadOnly Transactions As List(Of Transaction)

    Private ReadOnly _log As New System.Text.StringBuilder
    Private _logRead As Integer

    Protected Sub New(ByVal plugin As Plugin, ByVal transactionType As BuiltinTransactionType, ByVal options As TransactionProcessingOptions, ByVal transactions As List(Of Transaction))
        Me.Plugin = plugin
        Me.TransactionType = transactionType
        Me.Options = options
        Me.Transactions = If(transactions, New List(Of Transaction))
    End Sub

    ''' <summary>Set from the UI to stop before the next transaction.</summary>
    Public Property CancelProcessing As Boolean

    Public ReadOnly Property Transactions_Successful As New List(Of Transaction)
    Public ReadOnly Property Transactions_UnSuccessful As New List(Of Transaction)

    ''' <summary>The log lines written since the previous call.</summary>
    Public Function GetDeltaLogFile() As String
        Dim delta As String = _log.ToString(_logRead, _log.Length - _logRead)
        _logRead = _log.Length
        Return delta
    End Function

    ''' <summary>Returns True when every transaction was processed.</summary>
    Public Overridable Function ProcessTransactions() As Boolean
        For Each oTransaction As Transaction In Transactions
            If CancelProcessing Then Exit For
            Try
                ProcessTransaction(oTransaction)
                Succeeded(oTransaction)
            Catch ex As Exception
                Failed(oTransaction, ex)
            End Try
        Next
        RaiseEvent UpdateLabelsPostProcessing()
        Return Transactions_UnSuccessful.Count = 0
    End Function

    ''' <summary>Processes one transaction; throws when it cannot be processed.</summary>
    Protected MustOverride Sub ProcessTransaction(ByVal oTransaction As Transaction)

    Protected Sub Succeeded(ByVal oTransaction As Transaction)
        Transactions_Successful.Add(oTransaction)
        _log.AppendLine(String.Format("Transaction {0}: processed.", oTransaction.ID))
        RaiseEvent IncrementCounter()
    End Sub

    Protected Sub Failed(ByVal oTransaction As Transaction, ByVal ex As Exception)
        Transactions_UnSuccessful.Add(oTransaction)
        _log.AppendLine(String.Format("Transaction {0}: not processed. {1}", oTransaction.ID, ex.Message))
        Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, Not Options.PromptErrors)
        RaiseEvent IncrementCounter()
    End Sub

    Protected Sub LabelsPostProcessing()
        RaiseEvent UpdateLabelsPostProcessing()
    End Sub

    ''' <summary>
    ''' Applies a constituent's online data to its record (creating the record when unlinked)
    ''' through a hidden constituent editor in resolve-and-continue mode. Returns the record ID.
    ''' </summary>
    Protected Function CompleteConstituent(ByVal oTransaction As Transaction, ByVal oProvider As ConstituentDataProvider) As Integer
        Using editor As New ctrl_TransactionProcessor_Constituent
            editor.Plugin = Plugin
            editor.TransactionType = TransactionType
            editor.Transaction = oTransaction
            If oProvider IsNot Nothing Then
                editor.DataProvider = oProvider
                editor.PreProfileUpdateDataProvider = oProvider
            End If
            editor.IsFirstClassTransaction = oTransaction IsNot Nothing
            ' A donor with no constituent transaction gets its new record here, as the gift editor's create does.
            If oTransaction Is Nothing Then editor.Constituent = New ConstituentHelper(Plugin).GetOrCreateConstituent(oProvider, True)
            editor.IsBulkProcessing = True
            editor.ControlWillBeHidden = True
            editor.BypassRequiredFields = Options.BypassRequiredFields
            editor.ResolveAndContinueFormDisplayMode = EResolveAndContinueFormDisplayMode.ResolveAndContinue
            editor.LoadForm()
            If editor.DataProvider Is Nothing OrElse Not editor.CompleteTransaction(bBypassRemainingUpdates:=True) Then
                Throw New ProcessTransactionException("The constituent record could not be saved.", EErrorCode.RecordFailedSave)
            End If
            Return CInt(Val(editor.DataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, 0, Nothing, "")))
        End Using
    End Function

End Class

''' <summary>What a bulk or automated run may do on its own.</summary>
Public Class TransactionProcessingOptions
    Public Property Automatch As Boolean
    Public Property Automation As Boolean
    Public Property BatchNumber As String
    Public Property LoadDefaults As Boolean
    Public Property BypassRequiredFields As Boolean
    Public Property CreateNewRecords As Boolean
    Public Property PromptErrors As Boolean
    Public Property ProfileDataAction As TransactionProcessor.EProfileDataAction
    Public Property UnlinkedRecordAction As TransactionProcessor.EUnlinkedRecordAction
End Class

''' <summary>Constituent updates: each is applied to its record and marked processed.</summary>
Public Class ConstituentTransactionProcessor
    Inherits TransactionProcessor

    Public Sub New(ByVal plugin As Plugin, ByVal transactionType As BuiltinTransactionType, ByVal options As TransactionProcessingOptions, ByVal transactions As List(Of Transaction))
        MyBase.New(plugin, transactionType, options, transactions)
    End Sub

    Protected Overrides Sub ProcessTransaction(ByVal oTransaction As Transaction)
        CompleteConstituent(oTransaction, Nothing)
        oTransaction.MarkProcessed()
    End Sub
End Class

''' <summary>
''' Gifts and registrations: donors are checked (or created when allowed), then all go into one
''' gift batch; the batched ones are marked processed.
''' </summary>
Public Class GiftAndRegTransactionProcessor
    Inherits TransactionProcessor

    ''' <summary>The editor's helper for its one transaction, with the user's tribute choices.</summary>
    Public Property GiftHelper As GiftAndRegInformationHelper

    Public Sub New(ByVal plugin As Plugin, ByVal transactionType As BuiltinTransactionType, ByVal options As TransactionProcessingOptions, ByVal transactions As List(Of Transaction))
        MyBase.New(plugin, transactionType, options, transactions)
    End Sub

    Public Sub New(ByVal plugin As Plugin, ByVal transactionType As BuiltinTransactionType, ByVal options As TransactionProcessingOptions, ByVal oTransaction As Transaction)
        Me.New(plugin, transactionType, options, New List(Of Transaction) From {oTransaction})
    End Sub

    Public Overrides Function ProcessTransactions() As Boolean
        Dim ready As New List(Of Transaction)
        For Each oTransaction As Transaction In Transactions
            If CancelProcessing Then Exit For
            Try
                ProcessTransaction(oTransaction)
                ready.Add(oTransaction)
            Catch ex As Exception
                Failed(oTransaction, ex)
            End Try
        Next

        If ready.Count > 0 Then
            Try
                Dim creator As New BatchCreator(Plugin, ready.Select(Function(t) CType(t.DorrivoUnprocessedTransactionObject, Eltelix.WebServices.Adapter.RE.LO.Data.UnprocessedDonationOrReg)).ToArray())
                creator.BatchNumber = Options.BatchNumber
                creator.LoadDefaults = Options.LoadDefaults
                If Not creator.CreateBatch() Then Throw New ApplicationException("No gifts were added to the batch.")
                For Each oTransaction As Transaction In ready
                    If creator.UnbatchedIDs.Contains(oTransaction.ID) Then
                        Failed(oTransaction, New ApplicationException("Its write-in fund donations need to be linked to the appropriate fund."))
                        Continue For
                    End If
                    oTransaction.BatchHeaderID = creator.BatchHeaderID
                    oTransaction.MarkProcessed()
                    Succeeded(oTransaction)
                Next
                If Not Options.Automation Then creator.PromptToShowBatch()
            Catch ex As Exception
                For Each oTransaction As Transaction In ready
                    Failed(oTransaction, ex)
                Next
            End Try
        End If

        LabelsPostProcessing()
        Return Transactions_UnSuccessful.Count = 0
    End Function

    ''' <summary>Readies one transaction for the batch: its donor linked, its acknowledgee added.</summary>
    Protected Overrides Sub ProcessTransaction(ByVal oTransaction As Transaction)
        If oTransaction.RecordID <= 0 Then
            If Options.UnlinkedRecordAction <> EUnlinkedRecordAction.CreateNew Then
                Throw New ProcessTransactionException("Luminate Online user must be matched to a Raiser's Edge constituent.", EErrorCode.RecordNotLinked)
            End If
            Dim key As String = New RELOEncryption().GetEncryptionKey(Plugin.SessionContext)
            oTransaction.RecordID = CompleteConstituent(Nothing, New ConstituentDataProvider(ConstituentHelper.CreateConstitDataFromDonorData(Plugin, Donor(oTransaction)), key))
            Donor(oTransaction).BackOfficeID = oTransaction.RecordID
            oTransaction.LuminateID = Nothing
            oTransaction.Save()
        End If

        Dim helper As GiftAndRegInformationHelper = If(GiftHelper, New GiftAndRegInformationHelper(Plugin, oTransaction, True))
        If helper.HasTribute AndAlso helper.PendingCreateNewTribute Then
            ' A tribute marked for creation: a new honor/memorial record holding the online tribute.
            Dim oRecord As Eltelix.PIA.RE7.ConstitData.CRecord = helper.CreateTributeRecord(helper.TributeInformation, Nothing)
            helper.SetTributeInformation(oRecord)
            helper.TributeRecordID = CInt(oRecord.Fields(Eltelix.PIA.RE7.BBInterfaces.ERECORDSFields.eRecordsRecordID))
            helper.PendingCreateNewTribute = False
            oRecord.CloseDown()
        End If
        If helper.HasTribute AndAlso helper.TributeRecordID > 0 Then helper.ProcessAcknowledgeeInformation()
        If helper.HasConstitBankInfo Then
            ' A direct debit from a bank the host knows: the donor's account with it, added when missing.
            helper.LookupBankRelationships()
            If helper.BankID > 0 AndAlso helper.ConstituentBankID <= 0 Then helper.ConstituentBankID = helper.AddConstituentBankRelationship(helper.BankID, oTransaction.RecordID, helper.DirectDebitInformation)
        End If
    End Sub

    ''' <summary>The donor of a gift, or of a registration's fee.</summary>
    Private Shared Function Donor(ByVal oTransaction As Transaction) As Eltelix.WebServices.Adapter.RE.LO.Data.DonorInformation
        Return CType(oTransaction.DorrivoUnprocessedTransactionObject, Eltelix.WebServices.Adapter.RE.LO.Data.UnprocessedDonationOrReg).Data.Donor
    End Function
End Class
