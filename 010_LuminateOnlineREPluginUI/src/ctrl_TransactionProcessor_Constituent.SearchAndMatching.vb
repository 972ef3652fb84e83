' Lets a user link a transaction's constituent to an existing record, or unlink it, through
' search, auto-match and manual selection. Checked rows in five criteria grids become filter
' fields on a search statement, the search fills Grid_Matching with one row per record (ID in
' column 3), and double-clicking a row leads to MatchConstituent, which loads the record and
' raises events that close the control. ConstituentID carries the link state: above 0 is a record,
' -1 means duplicates were found, and 0 means none. AutoMatched, miMatchGridCurrentRow,
' DataProvider and the mbNeedsLinking/mbNeedsUnlinking flags are shared by the methods here and
' are read back by AutoMatchConstituent and the save path.
Imports Eltelix.CoreUI
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.ConstitUI
Imports Eltelix.PIA.RE7.DefaultsData7
Imports Eltelix.PIA.RE7.RELibA
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.PIA.RE7.RELibUI
Imports Eltelix.PIA.RE7.REQUEX
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports LuminateOnlineREPluginUI.CyneVik
Imports Eltelix.PIA.RE7.ConfigData
Imports System.Configuration
Imports BBInterfaces = Eltelix.PIA.RE7.BBInterfaces
Imports REQUEX = Eltelix.PIA.RE7.REQUEX

Partial Public Class ctrl_TransactionProcessor_Constituent
    Inherits System.Windows.Forms.UserControl

#Region "Linking"
    ''' <summary>
    ''' Unlink constituent
    ''' </summary>
    Private Function Save_UnlinkConstituent() As Boolean
        ' Local linkage is cleared only after UnlinkConstituentInLO succeeds; on failure the
        ' function returns False and leaves the transaction and the flags as they were.
        If UnlinkConstituentInLO(Transaction.OriginalRecordID, Transaction.LuminateID) Then
            ' set linkage (and dirty flag) to link the rows that were previously linked
            Dim sSQL As String = "exec dbo.USP_LUMINATE_SETLUMINATEID @RECORDID = " & Transaction.OriginalRecordID & ", @LUMINATEID = null; " & "update dbo.LuminateRecord set Dirty=1, Action=2, LOVersion=0, REVersion = 1, DateSent = null, DateConfirmed = null where RecordID=" & Transaction.OriginalRecordID & "; "
            ' The statement clears the Luminate ID of the original record and flags its
            ' LuminateRecord row as dirty with Action 2, LOVersion 0, REVersion 1 and empty
            ' sent/confirmed dates.
            RunNonQuerySQL(Me.Plugin, sSQL)
            Transaction.DorrivoTransactionObject = ConstituentTransaction
            ' The in-memory version counters are set to the same values just written to the table,
            ' so the save below works from versions that match the database row.
            Transaction.RecordREVersion = 1
            Transaction.OriginalRecordREVersion = 0
            Transaction.RecordLuminateVersion = 0
            Transaction.OriginalRecordLuminateVersion = 0
            ' Clearing the flag here, after the database update, means a failed unlink leaves it
            ' set for the next attempt.
            mbNeedsUnlinking = False

            Transaction.Save(0, True)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' OpenAdvancedConstituent returns True only when the user explicitly linked a record, and
    ''' relinking is skipped when that record is already the transaction's RecordID.
    ''' </summary>
    Private Sub ShowFindConstituent()
        If OpenAdvancedConstituent() Then
            If Transaction.RecordID <> ConstituentID Then
                LinkConstituent()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the profile dialog reports both UpdateProperties and
    ''' ExplicitlyLinked; every other outcome, including an exception, falls through to False.
    ''' </summary>
    Private Function OpenAdvancedConstituent() As Boolean

        Try
            Using frmProf As New frm_ProfileEditor
                With frmProf
                    .Plugin = Plugin
                    .AutoMatched = True
                    'set the constituent data with modified key to another object reference in the data provider so the constituent dataprovider constituentdata dosent get messed with if the user cancels the constituent matching
                    Dim origConsitData As ConstitData = modPlugin.CloneConstitData(DataProvider.ConstituentData)

                    ' The session's encryption key is needed to build each
                    ' ConstituentDataProvider, both the one given to the dialog and the one
                    ' rebuilt on cancel.
                    Dim oSc As New CyneVik.RELOEncryption
                    Dim key As String = oSc.GetEncryptionKey(Plugin.SessionContext)

                    ' The dialog gets its own clone, and origConsitData is a second clone taken
                    ' before the dialog opens, so cancelling can restore this control's data as it
                    ' was.
                    .DataProvider = New ConstituentDataProvider(modPlugin.CloneConstitData(DataProvider.ConstituentData), key)
                    .TransactionType = TransactionType
                    .ConstituentCodeID = ConstituentCodeID

                    '' Since AutoMatchConstituent (which calls AutoMatchConstituents) is called in 
                    '' build form before the form is built its always "auto linked"
                    '' So if linked constituent is changed by selecting the "View duplicates" link
                    .ExplicitlyLinked = (ConstituentID > 0) AndAlso (Not Me.AutoMatched)

                    ' The dialog is modal, so everything below runs only after the user closes it.
                    .ShowDialog()

                    If .UpdateProperties Then
                        ' ExplicitlyLinked is read back after the dialog closes because the user
                        ' can change the linked record inside the form.
                        If .ExplicitlyLinked Then
                            'If the user is explicity selecting a constituents record in the advanced constituent form
                            'mark the transaction as manually selected and set AutoMatched to be false.
                            Me.DataProvider.SetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, frmProf.DataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId))
                            ' Only the system ID is copied from the dialog's provider; other edits
                            ' made in the dialog stay in its clone.
                            Me.AutoMatched = False
                            Return True
                        Else
                            ' Accepting without an explicit link resets ConstituentID to 0 and
                            ' returns False, so ShowFindConstituent does not link anything.
                            Me.ConstituentID = 0
                        End If
                    Else
                        ' On cancel this control's provider is rebuilt from the snapshot taken
                        ' before the dialog opened.
                        Me.DataProvider = New ConstituentDataProvider(origConsitData, key)
                    End If

                End With
            End Using
        Catch ex As Exception
            ' The error goes to the plugin's handler, with the bulk-processing state passed along,
            ' and the function then returns False.
            Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, Me.IsBulkProcessing)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Sets the link label from ConstituentID. A manual link shows green and returns early. A
    ''' positive ID shows orange and sets AutoMatched. -1 shows red and reveals the view-matches
    ''' link. 0 leaves the label hidden. Example: with bDoAutoMatch True and AutoMatchData.MatchID =
    ''' -1, ConstituentID becomes -1 and AutoMatched becomes False.
    ''' </summary>
    Private Sub AutoMatchConstituent(Optional bDoAutoMatch As Boolean = True)
        ' Both indicators are hidden first, so they stay hidden for transactions that are not
        ' first-class and for the 0 case.
        LabelAutoMatch_Constit.Visible = False
        SetViewMatchesLinkVisibility(False)
        If Me.IsFirstClassTransaction Then

            'if the user manually selected a constituent dont show info text about autoMatch DuplicatesFound
            'also dont show info about duplicates when user is doing the merging/reping record thing
            If ConstituentID > 0 AndAlso DirectCast(Me.Plugin.CommonCode, _CCommonCode).IsConstituent(ConstituentID) AndAlso Not Me.AutoMatched Then

                LabelAutoMatch_Constit.Text = LINKING_LINKED
                LabelAutoMatch_Constit.ForeColor = Color.Green
                LabelAutoMatch_Constit.Visible = True
                ToolTip1.SetToolTip(LabelAutoMatch_Constit, TOOLTIP_TEXT_LINKED)
                Return

            End If

            ' Passing bDoAutoMatch False keeps the current ConstituentID instead of overwriting it
            ' with the stored match.
            If bDoAutoMatch AndAlso ConstituentTransaction.Data.AutoMatchData IsNot Nothing Then
                ConstituentID = ConstituentTransaction.Data.AutoMatchData.MatchID
            End If

            ' Every positive ID reaching this point is labelled as auto-matched, including an ID
            ' that failed the IsConstituent check above.
            If ConstituentID > 0 Then
                Me.AutoMatched = True
                LabelAutoMatch_Constit.Text = LINKING_AUTOMATCHED
                LabelAutoMatch_Constit.ForeColor = Color.Orange
                LabelAutoMatch_Constit.Visible = True
                ToolTip1.SetToolTip(LabelAutoMatch_Constit, TOOLTIP_TEXT_AUTOMATCHED)

            Else

                Me.AutoMatched = False

                ' Only -1 gets a label here; an ID of 0 leaves the label and the view-matches link
                ' hidden.
                If ConstituentID = -1 Then
                    LabelAutoMatch_Constit.Text = LINKING_DUPLICATESFOUND
                    LabelAutoMatch_Constit.ForeColor = Color.Red
                    LabelAutoMatch_Constit.Visible = True
                    ToolTip1.SetToolTip(LabelAutoMatch_Constit, TOOLTIP_TEXT_DUPLICATESFOUND)
                    SetViewMatchesLinkVisibility(True)
                End If

            End If

        End If

    End Sub

    Private Sub ButtonSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DoSearch()
    End Sub

    ''' <summary>
    ''' The search runs only when SetSearchCriteria added at least one filter; otherwise the grid is
    ''' just cleared and the progress bar completes.
    ''' </summary>
    Private Sub DoSearch()
        Dim oRecords As CRecords = Nothing
        Try
            BeginSearch()
            Dim oSearch As New DorrivoSearch(Plugin)
            With Grid_Matching
                .Clear()
                ' Row 0 means no selection, which disables the open and link tool strip items
                ' until a row is picked.
                SetMatchingGridRow(0)
                If SetSearchCriteria(oSearch.SQLStatement) Then
                    oSearch.Search()
                    ProgressBar1.Increment(10)
                    oRecords = oSearch.ConstituentRecords
                    BuildSearchResults(oRecords)
                End If
            End With
            EndSearch()
            With Grid_Matching
                If .RowCount > 0 Then
                    ' The selection is reset to none after filling the grid;
                    ' ToggleSearchToolStripButtons below re-enables linking when there is exactly
                    ' one result.
                    SetMatchingGridRow(0)
                End If
            End With
        Catch ex As Exception
            ' Errors, including a non-numeric code table entry from SetSearchCriteria, are shown
            ' in a message box; EndSearch is skipped on this path, so the search button is not
            ' re-enabled here.
            MsgBox(ex.Message, , Plugin.SessionContext.MsgBoxCaption)
        Finally
            ' The record collection is closed in Finally, so it is released even when building the
            ' results throws.
            If oRecords IsNot Nothing Then
                oRecords.CloseDown()
                oRecords = Nothing
            End If
            ProgressBar1.Value = 0
        End Try

        If Me.ToolStripActive Then
            ToggleSearchToolStripButtons()
        End If

    End Sub

    ''' <summary>
    ''' Progress across a search is 10 here, 10 after the query, 10 when building starts and
    ''' 50/Count per record. Example: 4 records add 50/4 = 12.5, which converts to 12 each, giving
    ''' 78 before EndSearch adds the remaining 22.
    ''' </summary>
    Private Sub BeginSearch()
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ButtonSearch.Enabled = False

        ProgressBar1.Maximum = 100
        ProgressBar1.Increment(10)

    End Sub

    Private Sub EndSearch()

        ' Tops the bar up to 100 from whatever it reached, then the last line steps it back down
        ' to 0.
        ProgressBar1.Increment(100 - ProgressBar1.Value)

        ButtonSearch.Enabled = True
        System.Windows.Forms.Cursor.Current = Cursors.Default
        ProgressBar1.Increment(-100)

    End Sub


    ''' <summary>
    ''' With one result, linking is enabled without a selection; with several, it needs a selected
    ''' row above 0; with none, it is disabled.
    ''' </summary>
    Private Sub ToggleSearchToolStripButtons()
        If Me.ToolStripActive Then
            Dim rows As Integer = Grid_Matching.RowCount
            If rows = 0 Then
                ToolStripMenuItem_LinkSelected.Enabled = False
            ElseIf rows = 1 Then
                ToolStripMenuItem_LinkSelected.Enabled = True
            ElseIf rows > 1 Then
                If miMatchGridCurrentRow > 0 Then
                    ToolStripMenuItem_LinkSelected.Enabled = True
                Else
                    ToolStripMenuItem_LinkSelected.Enabled = False
                End If
            End If
        End If
    End Sub


    Private Sub BuildSearchResults(ByVal oRecords As CRecords)

        ProgressBar1.Increment(10)

        ' A null or empty collection leaves the grid as DoSearch cleared it.
        If oRecords IsNot Nothing AndAlso oRecords.Count > 0 Then

            ''setting prerequisites for sgCellTypeDataFetch
            Dim oGrid As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper = Grid_Matching
            oGrid.Clear()
            Dim oConstit As BBInterfaces.IBBFieldDefer = oRecords
            ' Field loading is deferred, and the five fields listed are exempted; the grid uses
            ' three of them.
            oConstit.DeferFields()
            oConstit.RequestException(BBInterfaces.ERECORDSFields.ERFldID)
            oConstit.RequestException(BBInterfaces.ERECORDSFields.ERFldCreatedDate)
            oConstit.RequestException(BBInterfaces.ERECORDSFields.ERFldType)
            oConstit.RequestException(BBInterfaces.ERECORDSFields.ERFldSortName)
            oConstit.RequestException(BBInterfaces.ERECORDSFields.ERFldState)

            'Fill the grid with the found companies or contacts
            For Each oRecord As CRecord In oRecords
                ' Column order is sort name, state, ID; MatchConstituent and the double-click
                ' handler read the ID from column 3.
                oGrid.AddRow(New Object() {oRecord.Fields(BBInterfaces.ERECORDSFields.ERFldSortName), oRecord.Fields(BBInterfaces.ERECORDSFields.ERFldState), oRecord.Fields(BBInterfaces.ERECORDSFields.ERFldID)})
                ProgressBar1.Increment(50 / oRecords.Count)
                ' Each record is closed as soon as its row is added, and DoSearch closes the
                ' collection afterwards.
                oRecord.CloseDown()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Adds one filter per checked criteria row and returns True only if at least one filter was
    ''' added; DoSearch skips the query on False. Column 6 is the check, 2 the display text, 7 the
    ''' field ID and 8 a row type. Gender rows use the static gender table, table-backed fields use
    ''' a code table entry ID, the birth date uses a converted date, and everything else uses a
    ''' string compare.
    ''' </summary>
    Private Function SetSearchCriteria(ByVal oSQLStmt As REQUEX.CSqlStmt) As Boolean
        Dim oFormatter As BBInterfaces.IBBFieldFormatter = Plugin.FieldFormatter
        Dim bFilterInserted As Boolean
        Dim bIncludeExactMatch As Boolean
        Dim bIncludeDeceased As Boolean
        Dim bIncludeInactive As Boolean
        Dim nPrevFieldQFID As Integer

        ' The variable holds the inverse of the checkbox, and that inverse is what AddStringFld
        ' receives.
        bIncludeExactMatch = Not CheckBoxMatchExact.Checked
        bIncludeDeceased = CheckBoxIncludeDeceased.Checked
        bIncludeInactive = CheckBoxIncludeInactive.Checked

        '' begin fix: Matching Transactions with Phone/Email Addresses, Any Address could result in SQL syntax error and could not match 
        ''set parens in the beginning and and of the search statement
        Dim oFilterfields As REQUEX.CFilterFields
        oFilterfields = oSQLStmt.FilterFields
        ' Filters already on the statement are wrapped in an extra pair of parentheses: the first
        ' item (index 1) gets the opening one and the last gets the closing one.
        If oFilterfields.Count > 0 Then
            DirectCast(oFilterfields.Item(1), REQUEX.CFilterField).AddExtraParenL2 = True
            DirectCast(oFilterfields.Item(oFilterfields.Count), REQUEX.CFilterField).AddExtraParenR2 = True
        End If
        '' end fix: Matching Transactions with Phone/Email Addresses, Any Address could result in SQL syntax error and could not match 

        LabelSearchCriteria.Text = "Search results for: "

        ' Grid order sets the order of the criteria text and of the filters added.
        For Each grd In {grd_BioBefore, grd_Address, grd_Attributes, grd_PrimBus, grd_Spouse}

            If grd IsNot Nothing AndAlso grd.RowCount > 0 Then

                Dim prevFldValues As New List(Of String)
                For i As Integer = 1 To grd.RowCount

                    ' Val returns 0 for an empty or unchecked cell, so those rows add nothing.
                    If CInt(Val(grd.getText(i, 6))) = 0 Then
                        Continue For
                    End If

                    Dim sTxt As String = grd.getText(i, 2)
                    Dim eId As ConstituentDataProvider.EConstituentFieldsDorrivo = CInt(grd.getText(i, 7))

                    Dim sType As Integer = CInt(grd.getText(i, 8))

                    LabelSearchCriteria.Text &= sTxt & "; "

                    ' Type 20 rows are not filtered one by one; their values are collected and
                    ' added after the row loop as one OR group.
                    If (sType = 20) Then
                        Dim sField As String = Nothing
                        ' The text after the first colon is the sub-field passed to GetFieldById,
                        ' e.g. "Phone:Home" gives "Home"; with no colon it stays Nothing.
                        Dim sa As String() = sTxt.Split(New Char() {":"c})
                        If sa.Length > 1 Then
                            sField = sa(1).Trim
                        End If

                        Dim fldValue As String = DataProvider.GetFieldById(eId, 0, Nothing, sField)

                        prevFldValues.Add(fldValue)
                        ' Each type 20 row overwrites this ID, so the OR group uses the field ID
                        ' of the last such row seen.
                        nPrevFieldQFID = DorrivoSearch.QFID(eId)
                        Continue For
                    End If

                    'Due to the implementation of the Raiser's Edge feature where a blank attribute category creates a code (0:[No Entry]),
                    'A code ID of 0 will be saved in Luminate and will bring back a blank gender from DataProvider.GetFieldById, due to the lack
                    'of sex code mapping currently, convert it to 0, Unspecified in Dorrivo.
                    If eId = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioGender _
                        OrElse eId = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldSpouseGender Then

                        Dim sGender As String = DataProvider.GetFieldById(eId)

                        ' An empty gender value adds no filter and does not count as an inserted
                        ' filter.
                        If Len(sGender) > 0 Then
                            DorrivoSearch.AddIntFld(oFilterfields, Me.Plugin.CodeTableServer.StaticGetItemID(BBInterfaces.EStaticTableNumbers.ESTNGender, sGender), DorrivoSearch.QFID(eId))
                            If bFilterInserted = False Then
                                bFilterInserted = True
                            End If
                        End If
                    Else

                        'Get the RE Field ID from the Dorrivo Field ID
                        Dim nREField As Integer = ConstituentDataProvider.GetRERecordIDFromDorrivoID(eId, False)

                        ' The table number comes from the category's metadata, then from the user
                        ' lookup table when the direct number is 0 or less; with no metadata
                        ' object it stays 0 and the field is treated as plain text.
                        Dim oField As BBInterfaces.IBBMetaField = MetaObjectForCategory(ConstituentDataProvider.GetDorrivoCategoryForDorrivoFieldID(eId))
                        Dim nRETableNumber As Integer = 0
                        If oField IsNot Nothing Then
                            nRETableNumber = oField.TableNumber(nREField)
                            If nRETableNumber <= 0 Then
                                'Must be a linked field, get the user table number
                                If oField.UserLookup(nREField) Then
                                    nRETableNumber = oField.UserTableNumber(nREField)
                                End If
                            End If
                        End If

                        If nRETableNumber > 0 Then
                            Dim sTableCode As String
                            ' For table 5049 the lookup gets True in place of the plugin's
                            ' UseShortDescription setting.
                            If nRETableNumber = 5049 Then
                                sTableCode = Me.Plugin.CodeTableServer.GetTableEntryID(DataProvider.GetFieldById(eId), nRETableNumber,
                                                                                       True)
                            Else
                                sTableCode = Me.Plugin.CodeTableServer.GetTableEntryID(DataProvider.GetFieldById(eId), nRETableNumber,
                                                                                       Plugin.UseShortDescription)
                            End If
                            ' CInt throws on a non-numeric entry ID, and the exception leaves this
                            ' function for DoSearch to report.
                            DorrivoSearch.AddIntFld(oFilterfields, CInt(sTableCode),
                                                    DorrivoSearch.QFID(eId))
                            If bFilterInserted = False Then
                                bFilterInserted = True
                            End If

                        Else
                            'Date Field
                            If eId = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioBirthDate Then

                                ' The birth date is compared for equality with False as the fourth
                                ' argument, whatever CheckBoxMatchExact says, and is reformatted
                                ' again when GetDBVersion returns more than 51.
                                Dim sSearchDate As String = Me.Plugin.FixupFuzzyDate(DataProvider.GetFieldById(eId))
                                Dim oSc As New CyneVik.RELOEncryption
                                If oSc.GetDBVersion(Me.Plugin.SessionContext) > 51 Then
                                    sSearchDate = Me.Plugin.GetSearchDateValue(sSearchDate)
                                End If

                                DorrivoSearch.AddStringFld(oFilterfields, sSearchDate, DorrivoSearch.QFID(eId),
                                                          False, REQUEX.ESQLCompare.ESQEqualTo, False, False)
                            Else

                                DorrivoSearch.AddStringFld(oFilterfields, DataProvider.GetFieldById(eId), DorrivoSearch.QFID(eId),
                                                          bIncludeExactMatch, REQUEX.ESQLCompare.ESQEqualTo, False, False)
                            End If
                            If bFilterInserted = False Then
                                bFilterInserted = True
                            End If
                        End If
                    End If
                Next

                ''begin fix: Matching Transactions with Phone/Email Addresses, Any Address could result in SQL syntax error and could not match 
                'Take these previous Field values and add them to the Sql Query with the ORs:
                '....Where ((Name = 'Adam') OR (Name = 'Adams')) AND...

                For j As Integer = 0 To prevFldValues.Count - 1

                    ' Flags for three values: j=0 uses ESQEqualTo with opening True; j=1 uses
                    ' ESQAndOr with neither flag; j=2 uses ESQAndOr with closing True. A single
                    ' value gets both flags True.
                    Dim sqlCmpPrfField As REQUEX.ESQLCompare = REQUEX.ESQLCompare.ESQAndOr

                    If j = 0 Then
                        sqlCmpPrfField = REQUEX.ESQLCompare.ESQEqualTo
                    End If

                    DorrivoSearch.AddStringFld(oFilterfields, prevFldValues(j), nPrevFieldQFID,
                                              bIncludeExactMatch, sqlCmpPrfField, j = 0, j = prevFldValues.Count - 1)

                    If bFilterInserted = False Then
                        bFilterInserted = True
                    End If

                Next

                ''end fix: Matching Transactions with Phone/Email Addresses, Any Address could result in SQL syntax error and could not match 

            End If

        Next

        'We only want to add the following search criteria (only company etc.) if we are adding at least one additional search criteria
        If bFilterInserted Then
            'Include Deceased
            If bIncludeDeceased Then
                ' Each option adds field 1527, 409 or 601 as a two-item OR group, the first item
                ' with value -1 and the second with 0.
                oFilterfields.Add(1527, BBInterfaces.bbSQLOperators.sqlOpOR, REQUEX.ESQLCompare.ESQEqualTo, True, False, -1)
                oFilterfields.Add(1527, BBInterfaces.bbSQLOperators.sqlOpOR, REQUEX.ESQLCompare.ESQAndOr, False, True, 0)
            End If

            'Show Inactive Constituents
            If bIncludeInactive Then
                oFilterfields.Add(409, BBInterfaces.bbSQLOperators.sqlOpOR, REQUEX.ESQLCompare.ESQEqualTo, True, False, -1)
                oFilterfields.Add(409, BBInterfaces.bbSQLOperators.sqlOpOR, REQUEX.ESQLCompare.ESQAndOr, False, True, 0)
            End If

            ' The field 601 group is added whenever any filter exists, while the other two depend
            ' on their checkboxes.
            oFilterfields.Add(601, BBInterfaces.bbSQLOperators.sqlOpOR, REQUEX.ESQLCompare.ESQEqualTo, True, False, -1)
            oFilterfields.Add(601, BBInterfaces.bbSQLOperators.sqlOpOR, REQUEX.ESQLCompare.ESQAndOr, False, True, 0)

        End If

        ' When nothing was inserted, none of the fixed groups are added either.
        Return bFilterInserted

    End Function

    ''' <summary>
    ''' Unchecks column 6 only where that cell is a checkbox; other rows and columns are left as
    ''' they are.
    ''' </summary>
    Private Sub ClearSearchCriteria()
        For Each grd In {grd_Address, grd_Attributes, grd_BioBefore, grd_PrimBus, grd_Spouse}

            If grd IsNot Nothing AndAlso grd.RowCount > 0 Then

                For i As Integer = 1 To grd.RowCount

                    If grd.CellType(i, 6) = Eltelix.PIA.RE7.LO_SCWrap.sgColTypes.sgCellTypeCheckBox Then
                        grd.setText(i, 6, 0)
                    End If

                Next

            End If

        Next
    End Sub

    Private Sub SetViewMatchesLinkVisibility(ByVal visible As Boolean)
        lblTableLayoutSpacer.Visible = visible
        lnkViewMatches.Visible = visible

        If visible Then
            ' The taller layout leaves room for the spacer and the view-matches link row.
            TableLayoutPanel1.Height = 42
        Else
            TableLayoutPanel1.Height = 27
        End If
    End Sub

    Private Sub lnkViewMatches_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkViewMatches.Click
        ShowFindConstituent()
    End Sub

    ''' <summary>
    ''' When the transaction is dirty, the provider is rebuilt from OldConstitData, which drops its
    ''' unsaved edits; otherwise it is kept.
    ''' </summary>
    Private Sub RefreshDataProvider()
        If DataProvider.TransactionIsDirty Then
            Dim oSC As New CyneVik.RELOEncryption
            Dim key As String = oSC.GetEncryptionKey(Plugin.SessionContext)
            DataProvider = New ConstituentDataProvider(OldConstitData, key)
        End If

    End Sub

    ''' <summary>
    ''' This matches the selected constituent with the transaction
    ''' </summary>
    Private Sub MatchConstituent(ByVal iGridRow As Integer)
        ' A row above 0 links the record whose ID is in column 3; row 0 or less creates or gets a
        ' constituent from the current data with its system ID cleared, and nNewID stays 0. Only a
        ' positive ID marks the form complete and raises the closing events.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim oConstit As CRecord = Nothing
        Dim nNewID As Integer
        Try
            If iGridRow > 0 Then
                ' Val turns an empty or non-numeric cell into 0, which skips linking.
                nNewID = Val(Grid_Matching.getText(iGridRow, 3))
                If nNewID > 0 Then
                    Dim bDoLink As Boolean

                    If TypeOf TransactionType Is ConstituentTransactionType Then

                        'For performance reason only Calling Function to getConsId when Transaction Type is Constituent Transaction 
                        bDoLink = True
                        ' A positive result triggers the merge warning; answering No leaves
                        ' bDoLink False, so no record is loaded and nothing below changes.
                        Dim constitId As Integer = GetConsID(nNewID, Me.Plugin)

                        If constitId > 0 Then
                            If MsgBox("Are you sure? The constituent in The Raiser’s Edge is already linked to a constituent in Luminate Online. When you process the constituent update," & " the records in Luminate Online will be merged.",
                                      MsgBoxStyle.YesNo, Plugin.SessionContext.MsgBoxCaption) = MsgBoxResult.No Then
                                bDoLink = False
                            End If
                        End If

                    Else
                        bDoLink = True
                    End If

                    If bDoLink Then
                        oConstit = New CRecordClass()
                        oConstit.Init(Plugin.SessionContext)
                        oConstit.Load(nNewID, False)
                    End If
                End If
            Else
                Me.DataProvider.SetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, 0)
                oConstit = ConstituentHelper.GetOrCreateConstituent(DataProvider, True, Nothing)
            End If

            If oConstit IsNot Nothing Then
                If Me.ConstituentCodeID > 0 Then
                    ConstituentHelper.AddConstitCode(Me.Plugin, oConstit, Me.ConstituentCodeID)
                End If

                ' The provider is refreshed before the system ID is written, so the ID set below
                ' is not lost when the provider is rebuilt.
                Me.RefreshDataProvider()

                Me.AutoMatched = False
                ' On the create path nNewID is still 0, so ConstituentID becomes 0 while
                ' Constituent holds the created record.
                ConstituentID = nNewID
                Constituent = oConstit

                Me.DataProvider.SetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioSystemId, nNewID)
                If nNewID > 0 Then
                    ResolveAndContinueDialogResult = TransactionProcessor.EResolveAndContinueDialogResult.FormComplete
                    RaiseEvent TransactionProcessChanged(True, True)
                    RaiseEvent ControlClosing(True)
                End If

            End If
        Catch ex As Exception
            Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, Me.IsBulkProcessing)
            ' The loaded record is closed on failure so it is not left attached.
            If oConstit IsNot Nothing Then
                oConstit.CloseDown()
                oConstit = Nothing
            End If
        End Try
        ' The cursor is reset after the Try, so it returns to default on both the success and the
        ' error path.
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Row 0 means no selection. The tool strip items follow the row only while ToolStripActive is
    ''' set, but the row itself is stored regardless.
    ''' </summary>
    Private Sub SetMatchingGridRow(ByVal i As Integer)
        miMatchGridCurrentRow = i
        If Me.ToolStripActive Then
            If miMatchGridCurrentRow > 0 Then
                ToolStripButton_Search_OpenConstit.Enabled = True
                ToolStripMenuItem_LinkSelected.Enabled = True
            Else
                ToolStripButton_Search_OpenConstit.Enabled = False
                ToolStripMenuItem_LinkSelected.Enabled = False
            End If
        End If
    End Sub

    Private Sub Grid_Matching_DoubleClickEvent(ByVal sender As System.Object, ByVal e As AxEltelix.PIA.RE7.LO_SCWrap.__GridWrapper_DoubleClickEvent)
        SetMatchingGridRow(e.lRow)
        Dim frmConfirmConstitLink As New frm_ConfirmConstitLink

        With frmConfirmConstitLink

            Dim sTransactionType As String = TransactionType.Name.ToLower

            'remove the "s" in order to get the word in the correct form
            sTransactionType = sTransactionType.TrimEnd("s"c)

            .Label1.Text = "Would you like to open the constituent record or link this " & sTransactionType & " to this constituent?"
            ' Yes links the row and No opens the record by its column 3 ID; any other result does
            ' nothing.
            Select Case .ShowDialog()
                Case DialogResult.Yes
                    MatchConstituent(e.lRow)
                Case DialogResult.No
                    ConstituentHelper.OpenConstituent(CInt(Val(Grid_Matching.getText(e.lRow, 3))), True)
            End Select

            ' The dialog is disposed explicitly because it is not created in a Using block.
            frmConfirmConstitLink.Dispose()
        End With
    End Sub

    Private Sub Grid_Matching_SelChanged(ByVal sender As System.Object, ByVal e As AxEltelix.PIA.RE7.LO_SCWrap.__GridWrapper_SelChangedEvent)
        SetMatchingGridRow(e.lRow)
    End Sub

    Private Sub Grid_Matching_CellClick(ByVal sender As System.Object, ByVal e As AxEltelix.PIA.RE7.LO_SCWrap.__GridWrapper_CellClickEvent)
        SetMatchingGridRow(e.lRow)
    End Sub

    ''' <summary>
    ''' This links the constituent and sets needslinking
    ''' </summary>
    Private Sub LinkConstituent()
        ' RERecordID and RecordID both take ConstituentID, and mbNeedsLinking marks the link for
        ' the save path; the form is rebuilt to show the new link.
        Dim oConstit As ConstituentTransaction = ConstituentTransaction
        oConstit.RERecordID = ConstituentID
        Transaction.RecordID = ConstituentID
        Transaction.DorrivoTransactionObject = oConstit

        mbNeedsLinking = True
        Me.Constituent = Nothing
        Me.SetUserModified()
        Me.BuildForm(False, True)
    End Sub

    ''' <summary>
    ''' this unlinks the constituent and sets needsunlinking
    ''' </summary>
    Private Sub UnlinkConstituent()
        ' Nothing changes unless the user confirms. Linking and unlinking flags are set in
        ' opposite states, so only one is pending at a time.
        If MsgBox(ctrl_TransactionProcessor_Constituent.RESET_LINK_CONSTITUENT, MsgBoxStyle.YesNo, Me.Plugin.SessionContext.MsgBoxCaption) = MsgBoxResult.Yes Then

            ConstituentID = 0

            '' begin fix: Non Selected Values From Selection Form Pop-up Saved Into Transaction
            ConstituentTransaction.RERecordID = 0
            '' end fix: Non Selected Values From Selection Form Pop-up Saved Into Transaction

            If moSpouse IsNot Nothing Then
                ' The spouse and primary organization are closed because they belonged to the
                ' record being unlinked.
                moSpouse.CloseDown()
            End If
            moSpouse = Nothing

            If mPrimaryOrg IsNot Nothing Then
                mPrimaryOrg.CloseDown()
            End If
            mPrimaryOrg = Nothing

            'Run autoMatch on the constituent
            Dim oConstitHelper As New ConstituentHelper(Me.Plugin)
            Dim nNewConstitID As Integer
            Dim sXML As String = String.Empty

            ' The auto-match result is stored in AutoMatchData, so the next AutoMatchConstituent
            ' call labels it; a result of -1 also sets DuplicatesFound.
            nNewConstitID = oConstitHelper.AutoMatch_Constituent(ConstituentTransaction.Data, sXML)
            ConstituentTransaction.Data.AutoMatchData = New AutoMatchData
            ConstituentTransaction.Data.AutoMatchData.MatchID = nNewConstitID
            ConstituentTransaction.Data.AutoMatchData.DuplicatesFound = (nNewConstitID = -1)

            Transaction.DorrivoTransactionObject = ConstituentTransaction
            ' Zeroing RecordID here, while OriginalRecordID is left untouched, gives
            ' Save_UnlinkConstituent the record it clears.
            Transaction.RecordID = 0

            mbNeedsLinking = False
            mbNeedsUnlinking = True
            Me.Constituent = Nothing
            Me.SetUserModified()
            Me.BuildForm(False, True)
        End If

    End Sub
#End Region


End Class
