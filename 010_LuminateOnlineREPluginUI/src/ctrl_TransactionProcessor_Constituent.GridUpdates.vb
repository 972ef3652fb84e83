' Manages the grids of field changes in the constituent transaction processor and carries those
' changes into the data provider. AddRow builds each row through FormatToGridValue with nine
' columns: check, caption, online value, RE value, phone sharing status, search flag, field ID,
' category and attribute XML; later code reads columns 1, 3, 7, 8 and 9 back by number. Grid
' events go through ProcessGrid_CellLostFocus and UpdateGridCell to write edits into DataProvider,
' and ValidateUpdatedValue then checks the value against code tables and maximum lengths.
' CheckAndSetDirty, SetDirtyFlag and SetUserModified mark the transaction only once mbFormLoaded
' is set, and UpdateGrid removes processed rows and hides tabs left empty. The file also unlinks a
' record in Luminate Online behind a progress dialog, and it implements the IBBMoveServer members
' as no-ops.
Imports System.Windows.Forms.AxHost

Imports AxEltelix.PIA.RE7.LO_SCWrap
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.LO_SCWrap
Imports Eltelix.WebServices.Adapter.RE.LO.Data

Partial Public Class ctrl_TransactionProcessor_Constituent
    Inherits UserControl
    Implements IBBMoveServer
    Implements IPluginTransactionProcessor
    Implements ISupportsResolveAndContinue

#Region "Transaction Processing Methods"
#Region "Cross Reference"

#Region "Register Constituent - Unlink in LO"
    ''' <summary>
    ''' Returns False without calling the server when any of the four connection options is blank,
    ''' and shows a message first. Otherwise the result is True only when the progress dialog closes
    ''' with DialogResult.OK.
    ''' </summary>
    Private Function UnlinkConstituentInLO(RE_ID As Integer, LO_ID As Integer) As Boolean
        Dim bReturn As Boolean
        If String.IsNullOrWhiteSpace(Plugin.Options.ConvioAPIURL) OrElse
            String.IsNullOrWhiteSpace(Plugin.Options.ConvioAPIKey) OrElse
            String.IsNullOrWhiteSpace(Plugin.Options.ConvioAPIUsername) OrElse
            String.IsNullOrWhiteSpace(Plugin.Options.ConvioAPIPassword) Then
            MsgBox("Connection to Luminate Online could not be established." & vbCrLf _
                   & "On the Luminate Online Options page, verify your username, password, URL, and API key are correct. If the problem persists, contact your system administrator.",
                   MsgBoxStyle.Exclamation, Plugin.SessionContext.MsgBoxCaption)
        Else
            ' The OpenApiProgress delegate receives only the two callbacks, so the IDs go through
            ' these fields. They must be set before ShowDialog because UnlinkProcess reads them on
            ' its run.
            _unlinkREID = RE_ID
            _unlinkLOID = LO_ID
            Dim op As New OpenApiProgress(AddressOf UnlinkProcess)
            Using pf As New ProgressForm(op)
                pf.Title = Plugin.SessionContext.MsgBoxCaption
                bReturn = (pf.ShowDialog() = DialogResult.OK)
            End Using
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Hold the pair of IDs for the most recent UnlinkConstituentInLO call. Each call overwrites
    ''' them.
    ''' </summary>
    Private _unlinkREID As Integer
    Private _unlinkLOID As Integer

    ''' <summary>The online unlink that UnlinkConstituentInLO runs in its progress dialog.</summary>
    Private Sub UnlinkProcess(ByVal onStatusChange As OpenApiProgress.StatusChangeCallback, ByVal onStatusComplete As OpenApiProgress.StatusCompleteCallback)
        onStatusChange("Unlinking in Luminate Online...")
        Dim Request As New Eltelix.OpenAPI.Proxy.V1_0.DTO.UnlinkConstituentRequest()
        ' Both IDs go to the service as decimal strings, with the RE ID as MemberId and the online
        ' ID as ConvioId.
        Request.MemberId = CStr(_unlinkREID)
        Request.ConvioId = CStr(_unlinkLOID)
        Dim Response As Eltelix.OpenAPI.Proxy.V1_0.DTO.UnlinkConstituentResponse = Eltelix.OpenAPI.Proxy.V1_0.Force.UnlinkConstituent.GetResponse(Plugin.Options.ConvioAPIURL, Plugin.Options.ConvioAPIKey, Plugin.Options.ConvioAPIUsername, Plugin.Options.ConvioAPIPassword, Request)
        ' Only a missing response or an explicit Result of False counts as failure. A response
        ' with ResultSpecified False is treated as success.
        If Response Is Nothing OrElse (Response.ResultSpecified AndAlso Response.Result = False) Then
            ' The server's own error text is shown when it has one; otherwise the generic
            ' connection message is shown.
            If Response IsNot Nothing AndAlso Not String.IsNullOrEmpty(Response.ErrorMessage) Then
                onStatusComplete("Unlink error, Luminate Online responded with the following error:" & vbNewLine & Response.ErrorMessage, False)
            Else
                onStatusComplete("Connection to Luminate Online could not be established. If the problem persists, contact your system administrator.", False)
            End If
        End If
    End Sub

#End Region
#End Region


    ''' <summary>
    ''' Both IDs must parse as Long, or the method returns without touching the database. This means
    ''' only text that parses as a number is placed into the SQL statement below.
    ''' </summary>
    Public Sub UpdateOriginalLO_ID(ByVal newLuminateID As String, ByVal oldLuminateID As String)
        Dim lNewID As Long
        Dim lOldID As Long
        If Not Long.TryParse(newLuminateID, lNewID) OrElse Not Long.TryParse(oldLuminateID, lOldID) Then Return

        ' Only rows of this one transaction type are changed, and only those whose
        ' OriginalLuminateID is the old ID and whose LuminateID is already the new ID. Their
        ' original ID is then set to the new one.
        Dim SQLStatement As String =
                $"update LuminateTransaction set OriginalLuminateID = '{newLuminateID}' where OriginalLuminateID = {oldLuminateID} and LuminateID = {newLuminateID}and TransactionType='DCEAFCC7-0290-488e-A194-953DE66D6AAB' "

        RunNonQuerySQL(Plugin, SQLStatement)
    End Sub

#End Region


#Region "Grid Updates"
    ''' <summary>
    ''' Determine if the current grid has at least one selection or update to be processed
    ''' </summary>
    ''' <param name="oCurrentGrid">Grid to test for updates</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>

    Private Function GridHasUpdatesForProcessing(ByVal oCurrentGrid As AxGridWrapper) As Boolean
        ' Returns on the first qualifying row. Column 1 holds the process check as -1 or 0, and
        ' its text converts to Boolean here. Under bulk processing, any grid with at least one row
        ' counts as having updates.
        If oCurrentGrid IsNot Nothing Then
            With oCurrentGrid
                If .RowCount > 0 Then
                    Dim lRowCount As Integer = .RowCount
                    For lRow As Integer = 1 To lRowCount
                        If .getText(lRow, 1) Or Me.IsBulkProcessing Then Return True
                    Next
                End If
            End With
        End If
        Return False
    End Function

    ''' <summary>
    ''' Swaps a raw code-table value for its description in the user's chosen form. It works only
    ''' when there is metadata, a positive RE field constant and a non-empty value; otherwise it
    ''' returns the value unchanged.
    ''' </summary>
    Private Function FormatUpdatedValueToUserPrefs(ByVal oMeta As IBBMetaField, ByVal iREFieldConst As Integer, ByVal sValue As String) As String
        Dim iTableNumber As ECodeTableNumbers
        Dim iTableID As Integer

        If oMeta IsNot Nothing AndAlso iREFieldConst > 0 AndAlso Len(sValue) > 0 Then
            iTableNumber = oMeta.TableNumber(iREFieldConst)
            ' Fields that have no fixed code table fall back to the user-defined lookup table, if
            ' one exists.
            If iTableNumber <= 0 Then
                If oMeta.UserLookup(iREFieldConst) Then iTableNumber = oMeta.UserTableNumber(iREFieldConst)
            End If
            If iTableNumber > 0 Then
                If CodeTable.IsTableEntry(Plugin, iTableNumber, sValue, iTableID) Then
                    Dim bUseShortDescription As Boolean
                    bUseShortDescription = Plugin.UseShortDescription
                    ' Table 5049 always uses the short description, whatever the plugin preference
                    ' says.
                    If iTableNumber = 5049 Then bUseShortDescription = True

                    If bUseShortDescription Then
                        sValue = CType(Plugin.CodeTableServer, Eltelix.PIA.RE7.RELibB._CCodeTablesServer).GetTableEntryShortDescription(iTableID)
                    End If

                    ' If the short description comes back blank, the long description is used
                    ' instead. For example, an entry with no short text still shows its long text.
                    If bUseShortDescription = False OrElse String.IsNullOrWhiteSpace(sValue) Then
                        sValue = CType(Plugin.CodeTableServer, Eltelix.PIA.RE7.RELibB._CCodeTablesServer).GetTableEntryLongDescription(iTableID)
                    End If
                Else
                    ' A value that is not yet in the table is added to it, and the raw value is
                    ' returned unchanged.
                    CodeTable.EnsureTableEntry(Plugin, iTableNumber, sValue)
                End If

            End If
        End If
        Return sValue

    End Function

    Private Sub UpdateGrid(ByVal grd As AxGridWrapper, ByVal TabPage As TabPage)
        If grd IsNot Nothing Then

            With grd
                If .RowCount > 0 Then
                    ' Rows are walked from the bottom up, so deleting row i does not move any row
                    ' not yet visited. For example, with checks 0, -1 and 1 in rows 1 to 3, row 3
                    ' is deleted, then row 2, and row 1 stays.
                    For i As Integer = .RowCount To 1 Step -1
                        If Val(.getText(i, 1)) <> 0 Or IsBulkProcessing = True Then
                            .DeleteRow(i)
                        End If
                    Next i
                End If
            End With

            ' A tab whose grid is left empty is taken off the tab control.
            If grd.RowCount <= 0 Then HideTabPage(TabPage)
        End If
    End Sub

#End Region

#Region "Grid Text Validation"

    ''' <summary>
    ''' The argument is ignored, because every grid shares ToolStripStatusLabel1. The result is
    ''' Nothing when the tool strip is inactive, and every caller must check for that.
    ''' </summary>
    Private Function CurrentStatusBar(ByVal e As EProcessingOptions) As ToolStripStatusLabel
        If Not ToolStripActive Then Return Nothing
        Return ToolStripStatusLabel1
    End Function

    ''' <summary>
    ''' Grids not listed here, and a Nothing grid, map to All.
    ''' </summary>
    Private Function GetCurrentStatusBarType(ByVal g As AxGridWrapper) As EProcessingOptions
        If g Is Nothing Then Return EProcessingOptions.All
        If g Is grd_Address Then Return EProcessingOptions.PrimaryAddress
        If g Is grd_BioBefore Then Return EProcessingOptions.Biographical
        If g Is grd_PrimBus Then Return EProcessingOptions.PrimaryBusiness
        If g Is grd_Spouse Then Return EProcessingOptions.Spouse
        If g Is grd_Attributes Then Return EProcessingOptions.Attributes
        Return EProcessingOptions.All
    End Function

    ''' <summary>
    ''' Runs each row through ValidateUpdatedValue for its side effects: bolding, unchecking and
    ''' status text. The returned messages are discarded. Each row resets the status text first, so
    ''' the text left showing comes from the last row validated.
    ''' </summary>
    Private Sub ValidateGrid(ByVal g As AxGridWrapper)
        If g Is Nothing Then Return
        If g.RowCount <= 0 Then Return

        Dim i As Integer
        For i = 1 To g.RowCount

            ValidateUpdatedValue(g, i)

        Next

    End Sub

    ''' <summary>
    ''' Returns the last validation error for the row, or an empty string. The max-length message
    ''' wins over the code-table message when both apply. Nothing is checked when no status bar is
    ''' available.
    ''' </summary>
    Private Function ValidateUpdatedValue(ByVal g As AxGridWrapper, ByVal iRow As Integer) As String

        Dim sReturn As String = String.Empty

        If (CurrentStatusBar(GetCurrentStatusBarType(g)) IsNot Nothing) Then

            CurrentStatusBar(GetCurrentStatusBarType(g)).Text = DEFAULT_STATUS_BAR_TEXT

            With g
                If g Is Nothing OrElse iRow <= 0 Then Return ""


                ' Clears any bold left from an earlier validation, so only a current failure stays
                ' highlighted.
                .SetFontBold(iRow, 3, False)

                ' Attribute rows, whose column 9 holds attribute XML, are not validated here.
                If Len(.getText(iRow, 9)) > 0 Then Return ""

                Dim iMIVOTRAFieldID As ConstituentDataProvider.EConstituentFieldsDorrivo
                Dim iEA7FieldID As Integer
                Dim bCodeTableValid As Boolean
                Dim sCodeTableError As String
                Dim sMaxFieldLengthError As String

                ' Column 7 holds the field ID that AddRow stored. A non-positive RE field ID means
                ' no RE field is mapped, so the checks below are skipped.
                iMIVOTRAFieldID = CInt(.getText(iRow, 7))
                iEA7FieldID = ConstituentDataProvider.GetRERecordIDFromDorrivoID(iMIVOTRAFieldID)

                Dim sValue As String = .getText(iRow, 3)

                If iEA7FieldID > 0 Then

                    bCodeTableValid = ValidateFieldCodeTable(iMIVOTRAFieldID, iEA7FieldID, sValue)
                    sMaxFieldLengthError = ValidateFieldMaxLength(iMIVOTRAFieldID, iEA7FieldID, sValue)

                    If bCodeTableValid = False Then
                        ' On a code-table failure, most fields are unchecked (CInt(False) is 0).
                        ' School and organization names are set to -1, the value CInt(True) gives,
                        ' so they stay selected.
                        Select Case iMIVOTRAFieldID
                            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldEducationSchoolName,
                                ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPrimaryEducationSchoolName,
                                ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessOrganizationName
                                .setText(iRow, 1, -1)  'if code table value doesn't exist but is a school or organization, allow the value in the grid for processing
                            Case Else
                                .setText(iRow, 1, CInt(bCodeTableValid))
                        End Select

                    End If

                    If bCodeTableValid = False Then
                        sCodeTableError = String.Format("'{0}' does not exist in code table", sValue)

                        sReturn = sCodeTableError
                        CurrentStatusBar(GetCurrentStatusBarType(g)).Text = sCodeTableError

                        .SetFontBold(iRow, 3, True)

                    End If

                    ' This check comes after the code-table check, so its message replaces the
                    ' code-table message in both the return value and the status bar.
                    If Len(sMaxFieldLengthError) > 0 Then
                        sReturn = sMaxFieldLengthError
                        CurrentStatusBar(GetCurrentStatusBarType(g)).Text = sMaxFieldLengthError

                        .SetFontBold(iRow, 3, True)

                    End If

                End If

            End With

        End If
        Return sReturn
    End Function

    ''' <summary>
    ''' Returns an empty string when the value fits. Otherwise it returns text such as "'Caption'
    ''' Max Field Length: 50" for a 60-character value, where the caption comes from the field's
    ''' DisplayText. Fields with a fixed TableNumber are not length-checked. User-lookup tables are
    ''' not considered here, so user-lookup fields are still checked.
    ''' </summary>
    Private Function ValidateFieldMaxLength(ByVal iMIVOTRAFieldID As ConstituentDataProvider.EConstituentFieldsDorrivo, ByVal iEA7FieldID As Integer, ByVal sValue As String) As String

        Dim oMeta As IBBMetaField = Nothing
        Dim sReturn As String = String.Empty

        If iEA7FieldID > 0 Then
            oMeta = MetaObjectForCategory(ConstituentDataProvider.GetDorrivoCategoryForDorrivoFieldID(iMIVOTRAFieldID))

            If oMeta IsNot Nothing Then

                Dim iFieldMaxLength As Integer = oMeta.MaxFieldLength(iEA7FieldID)
                Dim iCurrentLengthOfString As Integer = sValue.Length

                If iFieldMaxLength > 0 AndAlso iCurrentLengthOfString > iFieldMaxLength AndAlso oMeta.TableNumber(iEA7FieldID) <= 0 Then
                    sReturn = "'{0}' Max Field Length: {1}"
                    sReturn = String.Format(sReturn, oMeta.DisplayText(iEA7FieldID), iFieldMaxLength)
                End If
            End If
        End If
        Return sReturn

    End Function

    ''' <summary>
    ''' Returns True by default. It gives False only when the field resolves to a code table, either
    ''' fixed or user lookup, and the value is not an entry in that table. An unmapped field, or a
    ''' category with no metadata, is always valid.
    ''' </summary>
    Private Function ValidateFieldCodeTable(ByVal iMIVOTRAFieldID As ConstituentDataProvider.EConstituentFieldsDorrivo, ByVal iR7FieldID As Integer, ByVal sValue As String) As Boolean
        Dim IsValid As Boolean = True

        If iR7FieldID > 0 Then
            Dim oMeta As IBBMetaField = MetaObjectForCategory(ConstituentDataProvider.GetDorrivoCategoryForDorrivoFieldID(iMIVOTRAFieldID))

            If oMeta IsNot Nothing Then

                Dim iTableNumber As Integer = oMeta.TableNumber(iR7FieldID)

                If iTableNumber <= 0 Then
                    If oMeta.UserLookup(iR7FieldID) Then iTableNumber = oMeta.UserTableNumber(iR7FieldID)
                End If

                If iTableNumber > 0 Then
                    If Not CodeTable.IsTableEntry(Plugin, iTableNumber, sValue) Then
                        IsValid = False
                    End If
                End If

            End If
        End If
        Return IsValid
    End Function

    Private Sub ProcessGrid_SelChanged(ByVal sender As Object, ByVal e As __GridWrapper_SelChangedEvent)
        ValidateUpdatedValue(CType(sender, AxGridWrapper), e.lRow)
    End Sub

    ''' <summary>
    ''' Validation runs before the click is processed, so the status bar shows the cell's state
    ''' before any attributes editor opens.
    ''' </summary>
    Private Sub GridCellClick(ByVal sender As Object, ByVal e As __GridWrapper_CellClickEvent)
        ValidateUpdatedValue(CType(sender, AxGridWrapper), e.lRow)
        ProcessGrid_CellClick(CType(sender, AxGridWrapper), e)
    End Sub

    Private Sub GridCellLostFocus(ByVal sender As Object, ByVal e As __GridWrapper_CellLostFocusEvent)
        Const iColumnToValidate As Integer = 3

        ' Only the value column matters here. The data provider is updated first, and the row is
        ' validated afterwards.
        If e.lCol = iColumnToValidate Then
            ProcessGrid_CellLostFocus(CType(sender, AxGridWrapper), e)
            ValidateUpdatedValue(CType(sender, AxGridWrapper), e.lRow)
        End If
    End Sub

    Private Sub GridCellCheckBoxClick(ByVal sender As Object, ByVal e As __GridWrapper_CheckBoxClickEvent)
        ProcessGrid_CheckBoxClick(CType(sender, AxGridWrapper), e)
    End Sub


    ''' <summary>
    ''' Attribute rows, which have XML in column 9 and are not marked Removed, open the attributes
    ''' editor when their value cell is clicked. Its result decides whether the clicked text is
    ''' written back to the cell after the dirty check.
    ''' </summary>
    Private Sub ProcessGrid_CellClick(ByVal o As AxGridWrapper, ByVal e As __GridWrapper_CellClickEvent)
        If e.lCol = 3 Then
            Try
                Dim defer As Boolean
                If Len(o.getText(e.lRow, 9)) > 0 Then
                    If o.getText(e.lRow, 5) <> Removed Then
                        defer = LoadAttributesEditor(o, e)
                    End If
                End If
                CheckAndSetDirty(o, e.lRow, e.sText)
                If defer Then
                    o.setText(e.lRow, e.lCol, e.sText)
                End If
            Catch ex As Exception
                ' The ActiveX component may not be able to handle so throw an exception
            End Try
        End If
    End Sub

    Private Sub ProcessGrid_CellLostFocus(ByVal o As AxGridWrapper, ByVal e As __GridWrapper_CellLostFocusEvent)

        Const iCellColumnToCheckFocus As Integer = 3

        If e.lCol = iCellColumnToCheckFocus Then

            ' Columns 7 and 8 must hold numeric text, because CInt throws on anything else and the
            ' event would fail.
            Dim iMIVOTRAFieldID As ConstituentDataProvider.EConstituentFieldsDorrivo = CInt(o.getText(e.lRow, 7))
            Dim iMIVOTRACategoryID As ConstituentDataProvider.EConstituentFieldCategories = CInt(o.getText(e.lRow, 8))
            Dim iEA7RecordID As Integer = ConstituentDataProvider.GetRERecordIDFromDorrivoID(iMIVOTRAFieldID)

            ' Phone and email rows reach UpdateGridCell here even when no RE field is mapped to
            ' them.
            If iMIVOTRAFieldID = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPhoneOrEmail Then
                UpdateGridCell(o, e, iMIVOTRACategoryID, iMIVOTRAFieldID)
            End If

            If iEA7RecordID > 0 Then

                Dim oMeta As IBBMetaField = MetaObjectForCategory(ConstituentDataProvider.GetDorrivoCategoryForDorrivoFieldID(iMIVOTRAFieldID))

                If oMeta IsNot Nothing Then

                    Dim iTableNumber As Integer = oMeta.TableNumber(iEA7RecordID)

                    If iTableNumber <= 0 Then
                        If oMeta.UserLookup(iEA7RecordID) Then iTableNumber = oMeta.UserTableNumber(iEA7RecordID)
                    End If

                    If iTableNumber > 0 Then
                        ' A typed value for a code-table field is added to that table before the
                        ' edit is stored. This lets free text become a valid entry.
                        CodeTable.AddCodeTableEntry(Plugin, e.sContents, iTableNumber, Plugin.UseShortDescription(), "table")
                    End If

                    ' The provider is updated before LoadGrids, so the rebuilt grids show the new
                    ' value formatted through the updated table.
                    UpdateGridCell(o, e, iMIVOTRACategoryID, iMIVOTRAFieldID)

                    If iTableNumber > 0 Then
                        LoadGrids()
                    End If
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Sets the transaction's dirty field, then compares and flags changes through
    ''' CheckAndSetDirty. It does this before writing, so the comparison is made against the
    ''' provider's previous value. It then stores the cell text in DataProvider in a way that
    ''' depends on the field.
    ''' </summary>
    Private Sub UpdateGridCell(ByVal o As AxGridWrapper, ByVal e As __GridWrapper_CellLostFocusEvent, ByVal MIVOTRACategoryID As Integer, ByVal MIVOTRARecordID As Integer)
        Me.mbTransactionIsDirty = True

        CheckAndSetDirty(o, e.lRow, e.sContents)
        Select Case MIVOTRARecordID
            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPrimaryBusinessFullAddress 'EFldPrimaryBusinessAddressLine1, EFldPrimaryBusinessAddressLine2,EFldPrimaryBusinessAddressCity, EFldPrimaryBusinessAddressState,  EFldPrimaryBusinessAddressZip, EFldPrimaryBusinessAddressCountry
                ' Full-address rows hand the whole cell text to SetAddressLines, which splits it
                ' into that address's parts.
                Me.DataProvider.SetAddressLines(ConstituentDataProvider.EAddressType.PrimaryBusiness, e.sContents)
            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressFullAddress 'EFldPreferredAddressLine1, EFldPreferredAddressLine2 , EFldPreferredAddressCity , EFldPreferredAddressState , EFldPreferredAddressZip , EFldPreferredAddressCountry
                Me.DataProvider.SetAddressLines(ConstituentDataProvider.EAddressType.Preferred, e.sContents)
            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldEducationSchoolName, ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPrimaryEducationSchoolName 'EFldEducationSchoolStateAbbrev, EFldEducationSchoolLocationCity, EFldEducationSchoolLocationCountry , EFldEducationSchoolLocationAddressLine1, EFldEducationSchoolLocationAddressLine2=1057, EFldEducationSchoolName, 
                Me.DataProvider.SetFieldById(MIVOTRARecordID, e.sContents, "")
            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPhoneOrEmail
                ' The old phone or email is taken from the caption in column 2, from the text
                ' after its first colon; for example, "Home Phone: 555-1234" gives "555-1234". The
                ' caption must contain a colon, or indexing the split fails.
                Dim sOldPhoneOrEmailAddress As String = o.getText(e.lRow, 2).Split(":")(1).Trim
                Me.DataProvider.SetFieldById(MIVOTRARecordID, FormatPhone(Me.Plugin, sOldPhoneOrEmailAddress, e.sContents), sOldPhoneOrEmailAddress)
            Case Else
                If (String.Equals(Me.DataProvider.GetFieldById(CType(MIVOTRARecordID, ConstituentDataProvider.EConstituentFieldsDorrivo)), e.sContents) = False) Then 'if the new value and the original value differ put in updated array
                    'bulk fields show up as being modified when we populate the grid and if you click another row. This will filter them out.
                    Me.DataProvider.SetFieldById(MIVOTRARecordID, e.sContents)
                End If 'bulk fields show up as being modified when we populate the grid and if you click another row. This will filter them out.
        End Select
    End Sub

    Private Sub ProcessGrid_CheckBoxClick(ByVal o As AxGridWrapper, ByVal e As __GridWrapper_CheckBoxClickEvent)
        If e.lCol = 1 Then
            ' Setting the check first runs the same lost-focus handling on column 3 with the
            ' cell's current text. This makes sure a value typed but not yet committed reaches the
            ' provider.
            If e.sText Then 'If this record is being processed, then submit cell lost focus event so that we can ensure all user entered values are captured.
                ProcessGrid_CellLostFocus(o, New __GridWrapper_CellLostFocusEvent(e.lRow, 3, o.getText(e.lRow, 3), False))
            End If
            SetUserModified()
            ' The check is stored as CInt(Boolean), which is -1 when checked and 0 when not.
            ' UpdateGrid and GridHasUpdatesForProcessing read these values.
            o.setText(e.lRow, 1, CInt(e.sText))
        End If
    End Sub

    ''' <summary>
    ''' Does nothing until the form has loaded. Unchecking clears every row. Checking selects a row
    ''' only when its value passes ValidateFieldCodeTable. Unlike ValidateUpdatedValue, this leaves
    ''' school and organization names with no table entry unchecked.
    ''' </summary>
    Private Sub SelectAll(ByVal g As AxGridWrapper, ByVal bCheckState As Boolean)

        If mbFormLoaded Then

            Try
                If g IsNot Nothing Then
                    With g
                        If .RowCount > 0 Then
                            Dim lRowCount As Integer = .RowCount
                            For i As Integer = 1 To lRowCount

                                Dim bTempCheckState As Boolean = bCheckState

                                Dim fieldId As ConstituentDataProvider.EConstituentFieldsDorrivo = CInt(.getText(i, 7))

                                Dim bIsValidCodeTableValue As Boolean
                                bIsValidCodeTableValue = ValidateFieldCodeTable(fieldId, ConstituentDataProvider.GetRERecordIDFromDorrivoID(fieldId), .getText(i, 3))

                                ' The constituent ID row is never selected by select-all.
                                If fieldId = ConstituentDataProvider.EConstituentFieldsDorrivo.EFLDBioConstituentID Then
                                    bIsValidCodeTableValue = False
                                End If

                                bTempCheckState = If(bCheckState = False, False, bIsValidCodeTableValue)

                                .setText(i, 1, CInt(bTempCheckState))

                            Next i
                        End If
                    End With
                End If
                SetUserModified()
            Catch exc As InvalidActiveXStateException
            Catch exc As Exception
            End Try
        End If
    End Sub

#End Region

#Region "User Control Properties"

    ''' <summary>
    ''' These navigation members do nothing. Enable checks return False, and record positions return
    ''' 0, so no move between records is offered.
    ''' </summary>
    Public Sub AddClient(oMoveClient As IBBMoveClient) Implements IBBMoveServer.AddClient

    End Sub
    Public ReadOnly Property EnableMoveNext(oMoveClient As IBBMoveClient) As Boolean Implements IBBMoveServer.EnableMoveNext
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property EnableMovePrevious(oMoveClient As IBBMoveClient) As Boolean Implements IBBMoveServer.EnableMovePrevious
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property FirstRecord(oMoveClient As IBBMoveClient) As Integer Implements IBBMoveServer.FirstRecord
        Get
            Return 0

        End Get
    End Property
    Public Sub Highlight(sKey As String, bRefresh As Boolean) Implements IBBMoveServer.Highlight

    End Sub
    Public Sub Init(oSC As IBBSessionContext, Optional lDataObjectType As bbDataObjConstants = 0) Implements IBBMoveServer.Init

    End Sub
    Public ReadOnly Property LastRecord(oMoveClient As IBBMoveClient) As Integer Implements IBBMoveServer.LastRecord
        Get
            Return 0
        End Get
    End Property
    Public ReadOnly Property NextRecord(oMoveClient As IBBMoveClient) As Integer Implements IBBMoveServer.NextRecord
        Get
            Return 0
        End Get
    End Property
    Public ReadOnly Property PreviousRecord(oMoveClient As IBBMoveClient) As Integer Implements IBBMoveServer.PreviousRecord
        Get
            Return 0
        End Get
    End Property
    Public Sub RemoveClient(oMoveClient As IBBMoveClient) Implements IBBMoveServer.RemoveClient

    End Sub

#End Region


#Region "LO Mapping Method"

    ''' <summary>
    ''' Attribute values are formatted only by data type and returned straight away: Boolean values
    ''' become yes/no, and dates go through FixupFuzzyDate. Code-table formatting is skipped for
    ''' them.
    ''' </summary>
    Private Function FormatToGridValue(ByVal oMeta As IBBMetaField, ByVal sValueToFormat As String, ByVal iMIVOTRAFieldID As ConstituentDataProvider.EConstituentFieldsDorrivo, Optional ByVal oAttribute As AttributeData = Nothing) As String

        If oAttribute IsNot Nothing Then
            Select Case oAttribute.AttributeDataType
                Case Eltelix.PIA.RE7.BBInterfaces.bbAttributeTypes.bbADTBool : sValueToFormat = GetYesNo(GetBool(sValueToFormat))
                Case Eltelix.PIA.RE7.BBInterfaces.bbAttributeTypes.bbADTDate, Eltelix.PIA.RE7.BBInterfaces.bbAttributeTypes.bbADTFuzzyDate _
                    : sValueToFormat = Plugin.FixupFuzzyDate(sValueToFormat)
            End Select
            Return sValueToFormat
        End If


        Dim iREFieldConst As Integer = ConstituentDataProvider.GetRERecordIDFromDorrivoID(iMIVOTRAFieldID)
        Dim iTableNumber As Integer

        ' Other fields are formatted through their fixed or user-lookup code table first. The
        ' three flag fields below are then turned into yes/no text.
        If iREFieldConst > 0 AndAlso oMeta IsNot Nothing Then
            iTableNumber = oMeta.TableNumber(iREFieldConst)
            If iTableNumber <= 0 Then
                If oMeta.UserLookup(iREFieldConst) Then iTableNumber = oMeta.UserTableNumber(iREFieldConst)
            End If
            If iTableNumber > 0 Then
                sValueToFormat = CodeTable.FormatCodeTableEntry(Plugin, iTableNumber, sValueToFormat)
            End If
        End If

        Select Case iMIVOTRAFieldID
            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressSendMailToThisAddress _
          , ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioRequestNoEmail _
          , ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioDeceased
                sValueToFormat = GetYesNo(GetBool(sValueToFormat))
        End Select

        Return sValueToFormat

    End Function

    ''' <summary>
    ''' Adds one update row: process check, caption, online and RE value (formatted for display),
    ''' the phone's sharing status, the search-field check, then the field ID, category and
    ''' attribute (as XML) that the processing reads back from columns 7 to 9. A field whose online
    ''' value the record already holds is no change and gets no row.
    ''' </summary>
    Private Sub AddRow(ByVal grid As AxGridWrapper, ByVal info As UpdateInfo, ByVal bSearchField As Boolean)
        Dim oMeta As IBBMetaField = MetaObjectForCategory(ConstituentDataProvider.GetDorrivoCategoryForDorrivoFieldID(info.MIVOTRAFieldID))
        Dim sNew As String = FormatToGridValue(oMeta, info.MIVOTRAChangedToValue, info.MIVOTRAFieldID, info.MIVOTRAAttribute)
        Dim sCurrent As String = FormatToGridValue(oMeta, info.SystemCurrentValue, info.MIVOTRAFieldID, info.MIVOTRAAttribute)
        ' The formatted values are compared, with Nothing counted as empty. Two raw values that
        ' format the same way therefore produce no row.
        If String.Equals(If(sNew, ""), If(sCurrent, "")) Then Return
        ' The selection flag becomes -1 or 0 in column 1, the same form the checkbox handlers
        ' write.
        grid.AddRow(New Object() {CInt(info.MIVOTRAIsInSelection), info.Caption, sNew, sCurrent,
                                  info.SharedPhoneStatus, CInt(bSearchField), CInt(info.MIVOTRAFieldID), info.MIVOTRAFieldCategory,
                                  If(info.MIVOTRAAttribute Is Nothing, "", ToXML(info.MIVOTRAAttribute))})
    End Sub

#End Region

#Region "Toggle VIsibility of Checkall"
    ''' <summary>
    ''' Toggle the visibility of all check all controls on the form.
    ''' </summary>
    ''' <param name="bVisible">Boolean to set visiblity, true will show, false will hide.</param>
    ''' <remarks></remarks>

    Private Sub ToggleSelectAllCheckBoxVisibility(ByVal bVisible As Boolean)
        Dim aChecks() As CheckBox = {CheckBoxAddressAll, CheckBoxAttributesAll, CheckBoxBioAll, CheckBoxPriBusAll, CheckBoxSpouseAll}

        If aChecks IsNot Nothing AndAlso aChecks.Count > 0 Then
            For Each oCheckBox As CheckBox In aChecks
                If oCheckBox IsNot Nothing Then oCheckBox.Visible = bVisible
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unlike GridHasUpdatesForProcessing, this ignores checks. A tab counts only while HideTabPage
    ''' has not removed it and its grid has at least one row.
    ''' </summary>
    Private Function TabHasUpdates(ByVal oCurrentTabPage As TabPage, ByVal oCurrentGrid As AxGridWrapper) As Boolean
        If oCurrentTabPage IsNot Nothing AndAlso
            TabControl1.TabPages.Contains(oCurrentTabPage) AndAlso
            oCurrentGrid IsNot Nothing AndAlso
            oCurrentGrid.RowCount > 0 Then
            Return True
        End If
        Return False
    End Function

#End Region

    Private Sub LinkLabelPageLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        If TypeOf (sender) Is System.Windows.Forms.LinkLabel Then
            With CType(sender, LinkLabel)
                .LinkVisited = True
                ' Starts whatever the label's Tag holds through the shell, so the Tag must hold a
                ' path or URL.
                Process.Start(.Tag)
            End With
        End If
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Switching tabs clears any validation message left on the shared status label.
        If TabControl1.SelectedTab IsNot Nothing AndAlso Me.ToolStripActive Then ToolStripStatusLabel1.Text = DEFAULT_STATUS_BAR_TEXT
    End Sub

#Region "HideTabPage"

    Private Sub HideTabPage(ByVal tp As TabPage)
        ' A removed page must be added back to TabPages before it can show again. Calling this on
        ' a page already removed does nothing.
        If TabControl1.TabPages.Contains(tp) Then TabControl1.TabPages.Remove(tp)
    End Sub

#End Region

    Private Function MetaObjectForCategory(ByVal iCategoryId As ConstituentDataProvider.EConstituentFieldCategories) As IBBMetaField
        ' Metadata is resolved against this control's CMetaRecord, so lookups depend on the record
        ' currently loaded.
        Return ConstituentTransactionType.MetaObjectForCategory(iCategoryId, CMetaRecord)
    End Function

    Public Function IsConstituentFieldValidForTransactionType(ByVal iFldID As ConstituentDataProvider.EConstituentFieldsDorrivo) As Boolean
        ' For transaction types other than the constituent type, only the five preferred-address
        ' fields are allowed. The constituent type allows every field.
        If Not TypeOf TransactionType Is ConstituentTransactionType Then
            For Each id As ConstituentDataProvider.EConstituentFieldsDorrivo In ConstituentFieldsForNonConstituentTransactions
                If iFldID = id Then Return True
            Next
            Return False
        End If
        Return True
    End Function

    Public Shared ReadOnly Property ConstituentFieldsForNonConstituentTransactions As ConstituentDataProvider.EConstituentFieldsDorrivo()
        Get
            ' Each read of the property builds a new array.
            Return {ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressLine1,
                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressCity,
                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressCountry,
                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressState,
                    ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressZip}
        End Get
    End Property

    Private Sub SetConstituentNameDisplayText(value As String)
        ' The full name is kept so that each resize truncates again from the complete text, not
        ' from an already shortened one.
        msCurrentConstituentName = value
        ResizeConstituentNameDisplayText()
    End Sub

    Private Sub ResizeConstituentNameDisplayText()
        ' String.Copy is needed because ModifyString makes MeasureText rewrite the string it is
        ' given in place. Without the copy, the stored full name would be altered too.
        Dim sDisplayText As String = String.Copy(msCurrentConstituentName)
        If sDisplayText.Length > 0 Then
            ' Subtracting one character's width from the label width leaves a margin, so the
            ' ellipsis version fits without being clipped.
            Dim iFinalCharacterWidth = TextRenderer.MeasureText(sDisplayText.Substring(sDisplayText.Length - 1), LabelConstitName.Font).Width
            TextRenderer.MeasureText(sDisplayText,
                                     LabelConstitName.Font,
                                     New Size(LabelConstitName.Width - iFinalCharacterWidth, 0),
                                     TextFormatFlags.EndEllipsis Or TextFormatFlags.ModifyString Or TextFormatFlags.NoPadding)
        End If
        LabelConstitName.Text = sDisplayText
        ' When the measured text differs from the stored name, it was truncated, and the tooltip
        ' then shows the full name.
        If sDisplayText.Length = 0 OrElse sDisplayText = msCurrentConstituentName Then
            ' Full display name already visible
            ConstitNameToolTip.SetToolTip(LabelConstitName, "")
        Else
            ' Text was truncated, provide tooltip
            ConstitNameToolTip.SetToolTip(LabelConstitName, msCurrentConstituentName)
        End If
    End Sub

    Private Sub ctrl_TransactionProcessor_Constituent_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ResizeConstituentNameDisplayText()
    End Sub

    ''' <summary>
    ''' Does nothing when there is no transaction. Plain rows compare the contents with the
    ''' provider's value for the column 7 field ID. Attribute rows deserialize the column 9 XML and
    ''' compare with the attribute's Value. Any difference sets both the dirty and the user-modified
    ''' flags.
    ''' </summary>
    Private Sub CheckAndSetDirty(ByVal o As AxGridWrapper, ByVal row As Long, ByVal contents As String)
        If Me.Transaction Is Nothing Then Return

        If String.IsNullOrEmpty(o.getText(row, 9)) Then
            ' This is a simple column, NOT an attribute row
            If contents <> DataProvider.GetFieldById(CType(o.getText(row, 7), ConstituentDataProvider.EConstituentFieldsDorrivo)) Then
                SetDirtyFlag()
                SetUserModified()
            End If
        Else
            ' This IS an attribute row
            Dim attrib As AttributeData
            attrib = CType(FromXML(o.getText(row, 9), GetType(AttributeData)), AttributeData)
            If attrib IsNot Nothing Then
                If contents <> attrib.Value Then
                    SetDirtyFlag()
                    SetUserModified()
                End If
            End If
        End If
    End Sub

    Private Sub SetDirtyFlag()
        ' Records the current user as the one who dirtied the transaction. Nothing is marked until
        ' mbFormLoaded is set, so the grids can be filled without the transaction becoming dirty.
        If mbFormLoaded Then
            Me.Transaction.IsDirty = True ' for save enabling
            Me.Transaction.DirtyUserID = Plugin.SessionContext.CurrentUserID
        End If
    End Sub

    Private Sub SetUserModified()
        ' And evaluates both operands, but nothing is dereferenced before the Nothing check, so
        ' the result is unaffected.
        If mbFormLoaded And Me.Transaction IsNot Nothing Then
            Transaction.UserModified = True
        End If
    End Sub

    Partial Private Class UpdateInfo
        Private _SystemCurrentValue As String
        Private _MIVOTRAChangedToValue As String
        ''' <summary>
        ''' AddRow turns these fields into a grid row. MIVOTRAIsInSelection becomes the initial
        ''' column 1 check, and MIVOTRAAttribute, when set, is serialized to XML in column 9.
        ''' </summary>
        Friend MIVOTRAIsInSelection As Boolean
        Friend Caption As String
        Friend SharedPhoneStatus As String
        Friend MIVOTRAFieldID As ConstituentDataProvider.EConstituentFieldsDorrivo
        ''' <summary>
        ''' Stored in column 8 and read back with CInt in ProcessGrid_CellLostFocus, so it must hold
        ''' numeric text.
        ''' </summary>
        Friend MIVOTRAFieldCategory As String
        Friend MIVOTRAAttribute As AttributeData
    End Class

End Class
