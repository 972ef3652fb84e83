' Applies a constituent's pending Luminate transaction updates to the local record inside a
' database transaction, then completes or closes the transaction. AutoCompleteTransaction and the
' UI call CompleteTransaction, which calls Save. Save runs in this order: unlink, reload IDs and
' versions, link, prepare the merge, apply the selected updates, save the constituent, finalize
' the merge, then commit. Save and its helpers share form state: mbNeedsLinking, mbNeedsUnlinking,
' save_doMerge, mbNewRecord, mbHasUnprocessedUpdates and mbAutoCompleteTransaction.
' Save_FinalizeMerge must run after Save_PrepareMerge and before the commit, so that its record
' updates fall inside the same database transaction.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Reflection
Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.SuperData7_2
Imports RalsaTec
Imports Eltelix.OpenAPI.Proxy.V1_0.DTO
Imports LuminateOnlineREPlugin
Imports LuminatePluginBase

Partial Public Class ctrl_TransactionProcessor_Constituent
    Inherits UserControl

    ''' <summary>
    ''' Returns True only when Save succeeds and the transaction is treated as complete. If the user
    ''' keeps the remaining updates, the versions are synced and the method returns False, so the
    ''' control stays open.
    ''' </summary>
    Friend Function CompleteTransaction(Optional ProcessingOption As EProcessingOptions = EProcessingOptions.All,
                                        Optional bBypassRemainingUpdates As Boolean = False) As Boolean

        Dim mbSuccess As Boolean = False
        Dim bCompleteTransaction As Boolean

        ' In bulk processing no error dialog is shown, so a failed save throws
        ' ProcessTransactionException out of Save instead of returning False.
        If Save(ProcessingOption, Not IsBulkProcessing) Then
            If HasUpdates Then
                If Not bBypassRemainingUpdates Then
                    ' Choosing Yes rejects the remaining tab updates by pushing the record fields
                    ' with True for the flag that Save otherwise derives from mbNewRecord and
                    ' RecordID.
                    If MsgBox("There are remaining updates for this constituent. Do you wish to reject the remaining updates?", MsgBoxStyle.YesNo, Plugin.SessionContext.MsgBoxCaption) =
                                        MsgBoxResult.Yes Then

                        If Not Transaction Is Nothing Then
                            Transaction.UpdateLuminateRecordFields(ConstituentID, Transaction.LuminateID, True, UserName, Password, "")
                        End If
                        bCompleteTransaction = True
                    Else
                        If Not Transaction Is Nothing Then
                            Transaction.SyncTransactionVersionToRecordVersion(ConstituentID)
                        End If
                    End If
                Else
                    bCompleteTransaction = True
                End If
            Else
                bCompleteTransaction = True
            End If
            If bCompleteTransaction Then
                ' In auto-complete mode no closing events are raised. AutoCompleteTransaction
                ' calls this method twice, so the control must not close between the calls.
                If Not mbAutoCompleteTransaction Then
                    ResolveAndContinueDialogResult = TransactionProcessor.EResolveAndContinueDialogResult.FormComplete
                    mbSuccess = True
                    MarkTransactionAsProcessed = True
                    DataProvider.ProfileInfoProcessed = True
                    RaiseEvent TransactionProcessChanged(True, True)
                    RaiseEvent ControlClosing(True)
                Else
                    mbSuccess = True
                    DataProvider.ProfileInfoProcessed = True
                End If
            End If
        End If

        Return mbSuccess
    End Function

    ''' <summary>
    ''' Returns True when the chosen updates and the constituent save commit, or when the user
    ''' chooses manual resolution and that path commits. Every Exit Function below leaves mbSuccess
    ''' False, so the Finally block resets the transaction IDs and calls CommitAll.
    ''' </summary>
    Private Function Save(ByVal e As EProcessingOptions, Optional promptForErrors As Boolean = True) As Boolean

        Dim mbSuccess As Boolean
        Dim bUpdatedPrimaryBusiness As Boolean

        Dim merge As Merge = Nothing


        ' Per-call state is reset, and read-only mode is cleared so the update methods can write
        ' to the constituent.
        _isMergeSwap = False
        Constituent.ReadOnlyMode = False

        DBTransactionWrapper.TranCount(Plugin, $"{MethodBase.GetCurrentMethod().ReflectedType.Name}.{MethodBase.GetCurrentMethod().Name}")
        ' The Luminate ID is captured before linking or auto-matching can replace it. Later
        ' comparisons use it to detect a change: if it was "A" and the LuminateRecord row gives
        ' "B", pending gifts and registrations are moved from A to B.
        Dim currentLuminateId = String.Empty
        If Transaction IsNot Nothing Then
            currentLuminateId = Transaction.LuminateID
        End If

        DBTransactionWrapper.Begin(Plugin, $"{MethodBase.GetCurrentMethod().ReflectedType.Name}.{MethodBase.GetCurrentMethod().Name}")
        Try
            ' When the constituent is the record the transaction was first tied to, no unlink or
            ' link is needed.
            If Transaction IsNot Nothing AndAlso Transaction.OriginalRecordID = ConstituentID Then
                mbNeedsUnlinking = False
                mbNeedsLinking = False
            End If
            ' Unlinking only happens when the transaction had an original record (OriginalRecordID
            ' <> 0).
            If Transaction IsNot Nothing AndAlso mbNeedsUnlinking AndAlso Transaction.OriginalRecordID <> 0 AndAlso Not Save_UnlinkConstituent() Then
                Exit Function
            End If

            ' This must run before linking and Save_PrepareMerge, because it can replace
            ' LuminateID, which the merge compares with OriginalLuminateID.
            Save_SetTransactionIDsAndVersions()
            If Transaction IsNot Nothing AndAlso mbNeedsLinking AndAlso Not Save_LinkConstituent() Then
                Exit Function
            End If


            ' This returns True when no merge is needed; merge then stays Nothing and
            ' Save_FinalizeMerge does nothing.
            If Not Save_PrepareMerge(merge) Then
                Exit Function
            End If

            Select Case e
                Case EProcessingOptions.All
                    ' The updates are chained with AndAlso, so a False result skips the later
                    ' steps. If one throws, the Catch still runs the remaining updates and then
                    ' rethrows to the outer handler. mbSuccess stays False because the first
                    ' assignment never completed.
                    Try
                        mbSuccess = UpdateBio() AndAlso UpdateAddress() AndAlso UpdateAttributes(EAttributeServerType.Constituent)
                    Catch ex As Exception
                        Try
                            mbSuccess = UpdateAddress() AndAlso UpdateAttributes(EAttributeServerType.Constituent) AndAlso mbSuccess
                        Catch ex1 As Exception
                            Try
                                mbSuccess = UpdateAttributes(EAttributeServerType.Constituent) AndAlso mbSuccess
                            Catch ex2 As Exception

                            End Try
                        End Try
                        Throw
                    Finally

                        Constituent.Save()
                        If ConstituentID <= 0 Then
                            ConstituentID = CInt(Constituent.Fields(CType(14, BBInterfaces.ERECORDSFields)))
                        End If
                    End Try
                    ' Primary business and spouse updates need a saved record with a positive ID.
                    ' bUpdatedPrimaryBusiness lets the manual-resolve path hide those tabs as
                    ' well.
                    If mbSuccess AndAlso ConstituentID > 0 Then
                        bUpdatedPrimaryBusiness = True
                        Try
                            mbSuccess = UpdatePrimaryBusiness() AndAlso UpdateSpouse()
                        Catch ex As Exception
                            Try
                                mbSuccess = UpdateSpouse()
                            Catch ex1 As Exception

                            End Try
                            Throw
                        End Try
                    End If

                ' Nothing is saved here. The constituent is saved further down, and only on
                ' success. AutoCompleteTransaction uses this option for its first pass.
                Case EProcessingOptions.AllConstituent
                    mbSuccess = UpdateBio() AndAlso UpdateAddress() AndAlso UpdateAttributes(EAttributeServerType.Constituent)

                Case EProcessingOptions.Attributes
                    mbSuccess = UpdateAttributes(EAttributeServerType.Constituent)

                ' This option saves immediately, so a new record has an ID before the success
                ' block reads it again.
                Case EProcessingOptions.Biographical
                    mbSuccess = UpdateBio()
                    Constituent.Save()
                    If ConstituentID <= 0 Then
                        ConstituentID = CInt(Constituent.Fields(CType(14, BBInterfaces.ERECORDSFields)))
                    End If

                Case EProcessingOptions.PrimaryAddress
                    mbSuccess = UpdateAddress()

                Case EProcessingOptions.PrimaryBusiness
                    mbSuccess = UpdatePrimaryBusiness()

                Case EProcessingOptions.Spouse
                    mbSuccess = UpdateSpouse()

                ' No grid data is applied, but the record is still saved and the transaction
                ' fields are still updated below.
                Case EProcessingOptions.BypassGridUpdate
                    mbSuccess = True
            End Select

            ' Any tab page still shown counts as an unprocessed update; this later decides whether
            ' the control closes.
            mbHasUnprocessedUpdates = (TabControl1.TabCount > 0)

            If mbSuccess Then
                With Constituent
                    .Save()
                    ConstituentID = CInt(.Fields(CType(14, BBInterfaces.ERECORDSFields)))

                    DataProvider.SetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId,
                                              ConstituentID, "", Nothing)

                    Dim newUsername As String = String.Empty
                    ' The original username is passed on only when it exists and the user was
                    ' updated. Both values are cleared so a later save does not send it again.
                    If Not String.IsNullOrEmpty(_originalUsername) And _isUpdatedUser Then
                        newUsername = _originalUsername
                    End If
                    _originalUsername = String.Empty
                    _isUpdatedUser = False

                    If Not Transaction Is Nothing Then
                        ' The third argument is True for a new record, or when the transaction has
                        ' no positive RecordID yet.
                        Transaction.UpdateLuminateRecordFields(ConstituentID, Transaction.LuminateID, mbNewRecord OrElse Not Transaction.RecordID > 0, UserName, Password, newUsername)
                        If AutoMatched AndAlso Not Transaction.LuminateID = currentLuminateId Then
                            UpdateLinkedPendingGiftsAndReg(Transaction.LuminateID, currentLuminateId, Plugin)
                        End If
                    End If
                End With

                ' This runs before Commit so the merge's record-field updates belong to the same
                ' database transaction.
                Save_FinalizeMerge(merge)

                ' When the ID changed and updates remain, OriginalLuminateID is set equal to
                ' LuminateID. The next Save_PrepareMerge then sees equal IDs and does not merge
                ' again.
                If Not Transaction Is Nothing AndAlso Not Transaction.LuminateID = currentLuminateId AndAlso mbHasUnprocessedUpdates Then
                    UpdateOriginalLO_ID(Transaction.LuminateID, currentLuminateId)
                    Transaction.OriginalLuminateID = Transaction.LuminateID
                End If

                DBTransactionWrapper.Commit(Plugin, $"{MethodBase.GetCurrentMethod().ReflectedType.Name}.{MethodBase.GetCurrentMethod().Name}")
                ' After the commit, a new record's ID is stored on the transaction. Clearing
                ' mbNewRecord makes later saves pass the new-record flag only while RecordID is
                ' not positive.
                If mbNewRecord Then
                    If Not Transaction Is Nothing Then Transaction.RecordID = ConstituentID
                    mbNewRecord = False

                End If
            End If

        Catch ex As LOMergeException
            ' Merge failures roll back at once without a prompt, and the cached constituent is
            ' dropped.
            DBTransactionWrapper.Rollback(Plugin, $"{MethodBase.GetCurrentMethod().ReflectedType.Name}.{MethodBase.GetCurrentMethod().Name}")
            moCurrentConstit = Nothing
            mbSuccess = False
            Return mbSuccess
        Catch ex As Exception
            ' Rollback is the default. It is cleared only when the user picks manual resolution
            ' and the block below finishes.
            Dim rollback As Boolean = True

            If promptForErrors Then

                Select Case PromptToResolveConstituentError(ex)
                    Case DialogResult.Yes
                        Try
                            mbSuccess = True
                            rollback = False
                            Constituent.ReadOnlyMode = False

                            ' If field 7 differs after reopening the constituent, the grids no
                            ' longer match the record. The main tabs are then hidden, plus the
                            ' business and spouse tabs when those updates were attempted.
                            Dim constitID As String = CStr(Constituent.Fields(CType(7, BBInterfaces.ERECORDSFields)))
                            ConstituentHelper.OpenConstituent(Constituent, True, False)

                            If constitID <> Constituent.Fields(CType(7, BBInterfaces.ERECORDSFields)) Then
                                HideMainObjectGrids = True
                                HideTabPage(TabPageBio)
                                HideTabPage(TabPagePrefAddress)
                                HideTabPage(TabPageAttributes)

                                If bUpdatedPrimaryBusiness Then
                                    HideTabPage(TabPagePriBusiness)
                                    HideTabPage(TabPageSpouse)
                                End If
                                mbHasUnprocessedUpdates = (TabControl1.TabCount > 0)
                            End If

                            ' The rest mirrors the success path, except that no new username is
                            ' sent.
                            ConstituentID = CInt(Constituent.Fields(CType(14, BBInterfaces.ERECORDSFields)))
                            DataProvider.SetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId,
                                                      ConstituentID, "", Nothing)
                            If Not Transaction Is Nothing Then
                                Transaction.UpdateLuminateRecordFields(ConstituentID,
                                                                               Transaction.LuminateID,
                                                                               mbNewRecord OrElse Not Transaction.RecordID > 0,
                                                                               UserName,
                                                                               Password,
                                                                               "")
                                If AutoMatched AndAlso Not Transaction.LuminateID = currentLuminateId Then
                                    UpdateLinkedPendingGiftsAndReg(Transaction.LuminateID, currentLuminateId, Plugin)
                                End If
                            End If

                            Save_FinalizeMerge(merge)


                            DBTransactionWrapper.Commit(Plugin, $"{MethodBase.GetCurrentMethod().ReflectedType.Name}.{MethodBase.GetCurrentMethod().Name}")
                            If mbNewRecord Then
                                If Not Transaction Is Nothing Then Transaction.RecordID = ConstituentID
                                mbNewRecord = False

                            End If

                        Catch exm As LOMergeException
                            ' Any failure during manual resolution falls back to a rollback below.
                            rollback = True
                            mbSuccess = False
                        Catch exInner As Exception
                            rollback = True
                            mbSuccess = False
                            MsgBox("There was a problem saving the constituent: " & exInner.Message)
                        End Try

                    Case DialogResult.No
                        mbSuccess = False

                End Select
            End If


            If rollback Then
                DBTransactionWrapper.Rollback(Plugin, $"{MethodBase.GetCurrentMethod().ReflectedType.Name}.{MethodBase.GetCurrentMethod().Name}")
                moCurrentConstit = Nothing
                mbSuccess = False
            End If


            ' Without prompting, a failed save is raised to the caller as RecordFailedSave, after
            ' the rollback has run.
            If Not mbSuccess And Not promptForErrors Then
                Throw New TransactionProcessor.ProcessTransactionException(ex.Message, TransactionProcessor.EErrorCode.RecordFailedSave)
            End If
        Finally
            ' On success, constituent transactions store the current and pre-update data and the
            ' spouse and business removal flags. When no updates remain outside auto mode, the
            ' control closes.
            If mbSuccess Then
                If TypeOf (TransactionType) Is ConstituentTransactionType Then
                    With ConstituentTransaction
                        .Data = DataProvider.ConstituentData
                        .OriginalData = PreProfileUpdateDataProvider.ConstituentData
                        .DeleteSpouse = DataProvider.RemoveSpouse
                        .DifferentSpouse = DataProvider.AddNewSpouse
                        .DeletePrimaryBusiness = DataProvider.RemovePrimaryBusiness
                        Transaction.Save(0, True)
                        If Not mbHasUnprocessedUpdates AndAlso Not mbAutoCompleteTransaction Then
                            ResolveAndContinueDialogResult = TransactionProcessor.EResolveAndContinueDialogResult.FormComplete
                            MarkTransactionAsProcessed = True

                            RaiseEvent TransactionProcessChanged(True, True)
                            RaiseEvent ControlClosing(True)
                        End If
                    End With
                End If
            Else
                ' On failure the auto-matched IDs and versions are restored. CommitAll then runs
                ' after any rollback above, including the Exit Function paths.
                Save_ResetTransactionIDsAndVersions()
                DBTransactionWrapper.CommitAll(Plugin, $"{MethodBase.GetCurrentMethod().ReflectedType.Name}.{MethodBase.GetCurrentMethod().Name}")
            End If
        End Try

        Return mbSuccess


    End Function

    ''' <summary>
    ''' The first pass applies bio, address and attributes without asking about remaining updates.
    ''' The full pass runs only once the record has a positive ID. mbAutoCompleteTransaction stays
    ''' True afterward.
    ''' </summary>
    Public Function AutoCompleteTransaction() As Boolean
        mbAutoCompleteTransaction = True
        Dim mbSuccess As Boolean = False

        If CompleteTransaction(EProcessingOptions.AllConstituent, True) Then

            If ConstituentID > 0 Then
                mbSuccess = CompleteTransaction()
            End If
        End If

        Return mbSuccess

    End Function

    Private Function PromptToResolveConstituentError(ex As Exception) As DialogResult
        Dim sb As New StringBuilder
        sb.AppendLine("Unable to update constituent for the following reason:")
        ' A "Method not found" message adds an installer hint ahead of the raw exception text. Yes
        ' leads to manual resolution and No to rollback.
        If ex.Message.Contains("Method not found") Then
            sb.AppendLine("Autoupdate was not able to update all files, please run installer manually.")
        End If
        sb.AppendLine(ex.Message)
        sb.AppendLine("Would you like to update the constituent manually? Selecting 'No' will rollback updates and continue.")
        Return MsgBox(sb.ToString(), MsgBoxStyle.YesNo, Plugin.SessionContext.MsgBoxCaption)
    End Function

    ''' <summary>
    ''' For auto-matched transactions, this loads LuminateID and both versions from the
    ''' LuminateRecord row for ConstituentID; if there is no row, nothing changes. Afterwards an
    ''' empty LuminateID falls back to OriginalLuminateID, and the form is marked dirty.
    ''' </summary>
    Private Sub Save_SetTransactionIDsAndVersions()
        If Not Transaction Is Nothing Then
            If AutoMatched Then
                Dim sud As CSuperData = CType(Plugin.SessionContext.SuperData(Plugin.SDLK1), CSuperData)
                Dim SQL As String = $"select LuminateID, REVersion, LOVersion from dbo.LuminateRecord (nolock) where RecordID = {ConstituentID}"
                Dim sd As CDataSet = sud.DataSets.Add(SQL, CType(128 * 1024, sudRecordsetFlags), "", 0, Nothing)
                sd.OpenDataSet()
                If Not sd.Eof Then
                    Transaction.RecordID = ConstituentID
                    Transaction.LuminateID = CStr(sd.FastFields(0))
                    Transaction.RecordREVersion = CInt(sd.FastFields(1))
                    Transaction.RecordLuminateVersion = CInt(sd.FastFields(2))
                    sd.MoveLast()
                End If

                sd.closeDS()
            End If
            If String.IsNullOrEmpty(Transaction.LuminateID) Then
                Transaction.LuminateID = Transaction.OriginalLuminateID
                SetDirtyFlag()
            End If
        End If

    End Sub


    ''' <summary>
    ''' reset Transaction.RecordID, Transaction.LuminateID, Transaction.RecordREVersion, Transaction.RecordLuminateVersion to the original values
    ''' </summary>
    Private Sub Save_ResetTransactionIDsAndVersions()
        ' This mirrors the AutoMatched branch of Save_SetTransactionIDsAndVersions, putting back
        ' every value that branch may have loaded.
        If Not Transaction Is Nothing AndAlso AutoMatched Then
            Transaction.RecordID = Transaction.OriginalRecordID
            Transaction.LuminateID = Transaction.OriginalLuminateID
            Transaction.RecordREVersion = Transaction.OriginalRecordREVersion
            Transaction.RecordLuminateVersion = Transaction.OriginalRecordLuminateVersion
        End If
    End Sub

    ''' <summary>
    ''' Builds a Merge only when the original and current Luminate IDs differ. For example, "100"
    ''' against "200" gives a merge with save_doMerge True. "100" against "" still builds the merge,
    ''' but save_doMerge stays False, so finalizing only updates fields. The return value is
    ''' PrepareForMerge's result, or True when no merge is prepared.
    ''' </summary>
    Private Function Save_PrepareMerge(ByRef merge As Merge) As Boolean
        Dim mbSuccess As Boolean = True
        save_doMerge = False
        ' If either ID is Nothing, no merge is prepared and the method reports success.
        If Transaction Is Nothing OrElse Transaction.OriginalLuminateID Is Nothing OrElse Transaction.LuminateID Is Nothing Then Return mbSuccess
        If Not Transaction.OriginalLuminateID.Equals(Transaction.LuminateID) Then

            merge = New Merge(Plugin, Transaction.OriginalRecordID, Transaction.RecordID)

            Dim fromConstituent As New MergeConstituent
            fromConstituent.ConvioId = Transaction.OriginalLuminateID
            If Transaction.OriginalRecordID > 0 Then
                fromConstituent.MemberId = CStr(Transaction.OriginalRecordID)
            End If

            fromConstituent.ExternalRevisionId = CStr(Transaction.OriginalRecordLuminateVersion)

            Dim sud As CSuperData = CType(Plugin.SessionContext.SuperData(Plugin.SDLK1), CSuperData)

            ' The source revision is read from the original record's LuminateRecord row. When that
            ' row is missing or empty, it falls back to OriginalRecordREVersion.
            If Transaction.OriginalRecordID > 0 Then
                Dim SQL As String = $"select REVersion from dbo.LuminateRecord (nolock) where RecordID = {Transaction.OriginalRecordID}"
                Dim sd As CDataSet = sud.DataSets.Add(SQL, CType(128 * 1024, sudRecordsetFlags), "", 0, Nothing)
                sd.OpenDataSet()
                If Not sd.Eof Then
                    fromConstituent.RevisionId = CStr(sd.FastFields(0))
                    sd.MoveLast()
                End If

                sd.closeDS()
            End If

            If String.IsNullOrEmpty(fromConstituent.RevisionId) Then
                fromConstituent.RevisionId = CStr(Transaction.OriginalRecordREVersion)
            End If

            merge.FromConstituent = fromConstituent
            merge.FromConstituentIsLinked = True

            If Not String.IsNullOrEmpty(Transaction.LuminateID) Then
                save_doMerge = True
                mbSuccess = merge.PrepareForMerge()
                ' The original email and status are captured before the merge, for the merge to
                ' use.
                DataProvider.GetOriginalLuminateEmailAddressAndStatus(merge.OriginalLuminateEmailAddress, merge.OriginalEmailStatus)
                merge.OriginalREEmailAddress = String.Empty
                If Not Constituent Is Nothing AndAlso
                   Constituent.PreferredAddress IsNot Nothing AndAlso
                   Constituent.PreferredAddress.Phones IsNot Nothing Then
                    'Get the Universal name - "email"
                    'TableEntries.LongDescription that maps to LuminateEmailTypeMapping.UniversalDescription
                    Dim ud As String = String.Empty
                    ' Looks up the description mapped to the universal name 'Email'. The first
                    ' preferred-address phone with that type supplies field 7 as the original
                    ' email; if there is none, it stays empty.
                    Dim sd As CDataSet = sud.DataSets.Add("select TableEntries.LongDescription from dbo.TableEntries inner join dbo.LuminateEmailTypeMapping on LuminateEmailTypeMapping.TableEntriesID = TableEntries.TableEntriesID where LuminateEmailTypeMapping.UniversalName='Email'", CType(128 * 1024, sudRecordsetFlags), "", 0, Nothing)
                    sd.OpenDataSet()
                    If Not sd.Eof Then
                        ud = CStr(sd.FastFields(0))
                        sd.MoveLast()
                    End If

                    sd.closeDS()
                    'We presume that the first Email phone record that maps a universal name to "email" is the same record as "Phones.Phone1.Address"
                    If Not String.IsNullOrEmpty(ud) Then
                        Dim phone As IBBDataObject = Constituent.PreferredAddress.Phones.Cast(Of IBBDataObject).FirstOrDefault(Function(f) CStr(f.Fields(ERECORDSFields.EFldConstitAddressPhoneType)) = ud)
                        If phone IsNot Nothing Then
                            merge.OriginalREEmailAddress = CStr(phone.Fields(7))
                        End If
                    End If

                End If
            End If

        End If

        Return mbSuccess

    End Function

    ''' <summary>
    ''' Updates the record's Luminate fields from the original ID to the current ID and versions.
    ''' The online merge runs only when save_doMerge is set. Clearing the ByRef variable makes a
    ''' second call with the same variable do nothing.
    ''' </summary>
    Private Sub Save_FinalizeMerge(ByRef merge As Merge)

        If Not merge Is Nothing Then
            merge.UpdateLuminateFieldsInRE(Transaction.OriginalLuminateID, Transaction.RecordREVersion, Transaction.RecordLuminateVersion, Transaction.LuminateID, True)
            If save_doMerge Then
                merge.MergeConstituentsInLuminateOnline()
            End If

            merge = Nothing
        End If

    End Sub

    ''' <summary>
    ''' link the constituent record in RE with LuminateOnline
    ''' </summary>
    ''' <returns>true if the constituent is linked, false if link failed</returns>
    Private Function Save_LinkConstituent() As Boolean
        Dim success As Boolean

        Dim linkToConstituentID As String = Nothing
        ' The old Luminate ID is kept so pending gifts and registrations can be moved from it
        ' after relinking.
        Dim luminateID As String = Transaction.LuminateID
        Dim Sql As String
        Dim currentConstituentID As Integer = 0

        Dim da As New REDataBaseAccess(Plugin.SessionContext)

        ' A positive result is linked to, but only after UnlinkConstituentInLO succeeds; otherwise
        ' linking fails and Save exits.
        currentConstituentID = GetConsID(ConstituentID, Plugin)

        If currentConstituentID > 0 Then
            linkToConstituentID = CStr(currentConstituentID)
            If Not UnlinkConstituentInLO(ConstituentID, CType(linkToConstituentID, Integer)) Then
                Save_LinkConstituent = False
                Exit Function
            End If
        End If

        ' A previously linked record loses its Luminate ID and has its LuminateRecord row reset:
        ' not dirty, Action=2, versions zero, dates cleared. Its replication row is touched when
        ' that table exists.
        If Transaction.RecordID > 0 Then
            Sql = $"exec dbo.USP_LUMINATE_SETLUMINATEID @RECORDID = {Transaction.RecordID}, @LUMINATEID = null;" & _
                  $"update dbo.LuminateRecord set Dirty=0, Action=2, LOVersion=0, REVersion = 0, DateSent = null, DateConfirmed = null where RecordID={Transaction.RecordID};  " & _
                  "If EXISTS(select * from dbo.sysobjects where id = object_id(N'[dbo].[LuminateRecord_replication]') and OBJECTPROPERTY(id, N'IsUserTable') = 1) " & _
                  "BEGIN " & _
                     "Merge into dbo.LuminateRecord_replication AS target " & _
                     $" using (select {Transaction.RecordID} AS id) AS source " & _
                     "ON target.id = source.id " & _
                     "when matched then " & _
                     "update set date_changed = getdate() " & _
                     "when Not matched then " & _
                     " insert (id, date_changed) " & _
                     "values (source.id, getdate());" & _
                  "End "




            RunNonQuerySQL(Plugin, Sql)
        End If

        ' With no ID from GetConsID, the transaction relinks to its original Luminate ID.
        If String.IsNullOrEmpty(linkToConstituentID) Then
            linkToConstituentID = Transaction.OriginalLuminateID
        End If
        With ConstituentTransaction
            .RERecordID = ConstituentID
            Transaction.RecordID = ConstituentID
            Transaction.LuminateID = linkToConstituentID
            ' Versions start at zero for the new link, matching the reset row.
            Transaction.RecordREVersion = 0
            Transaction.RecordLuminateVersion = 0
            Transaction.DorrivoTransactionObject = ConstituentTransaction
            ' Clearing the flag keeps later Save calls from linking again.
            mbNeedsLinking = False
            Transaction.Save(0, True)

            UpdateLinkedPendingGiftsAndReg(linkToConstituentID, luminateID, Plugin)

            success = True

        End With

        Return success
    End Function

End Class
