Imports System.Windows.Forms
Imports System.Data.SqlClient

Imports Eltelix.PIA.RE7.ConstitData
Imports BBInterfaces = Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.LO_SCWrap
Imports AxEltelix.PIA.RE7.LO_SCWrap
Imports Eltelix.PIA.RE7.ConstitUI
Imports Eltelix.PIA.RE7.GiftData
Imports Eltelix.PIA.RE7.RELibB
Partial Public Class ctrl_TransactionProcessor_Constituent
    Inherits System.Windows.Forms.UserControl
    Implements BBInterfaces.IBBMoveServer
    Implements IPluginTransactionProcessor
    Implements ISupportsResolveAndContinue

#Region "Properties"

#End Region

#Region "Form Level Variables"

#End Region

#Region "Update"

    ''' <summary>
    ''' Returns True when there is nothing to apply or the changes saved, and False after the
    ''' database changes were rolled back, so callers can tell whether to go on.
    ''' </summary>
    Private Function UpdateSpouse() As Boolean
        '!!! BE Careful - since the spouse does not exist in the grid until these updates happen, you have to send it the same grid as the person with the same row'
        Dim oCurrentGrid As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
        Dim oTab As System.Windows.Forms.TabPage
        Dim lSpouseGiftAidIndicator As Boolean
        Dim lSpouseId As Integer
        Dim sLastName As String

        oTab = TabPageSpouse
        oCurrentGrid = grd_Spouse

        ' A tab or grid with no pending updates counts as success, so an untouched spouse tab
        ' never blocks the rest of the transaction.
        If Not TabHasUpdates(oTab, oCurrentGrid) Then
            Return True
        End If

        If Not GridHasUpdatesForProcessing(oCurrentGrid) Then
            Return True
        End If


        Try
            'If you get to this point there is at least one line'
            'Get the constituent record'

            Dim bCurrentConstitHasSpouse As Boolean = CInt(Val(Constituent.Fields(BBInterfaces.ERECORDSFields.EFldRECORDSSpouseRecID))) > 0

            'Do the SPOUSE update here - return so the rest executes'
            'First update or create the spouse record there is no sync button here
            If Me.DataProvider.RemoveSpouse Then
                ' In bulk processing the check box in column 1 is ignored and the first row is
                ' acted on as if selected.
                If CBool(oCurrentGrid.getText(1, 1)) Or Me.IsBulkProcessing Then
                    If CInt(oCurrentGrid.getText(1, 7)) = 600 Then
                        '"Remove" the Spouse record
                        If bCurrentConstitHasSpouse Then
                            ' Removal runs only when the constituent's spouse record ID is above
                            ' zero; a blank or non-numeric value gives 0 through Val and counts as
                            ' no spouse.
                            DoRemoveSpouse(Spouse())
                        End If
                    End If
                End If
            Else
                '1. if spouse last name is empty, then throw error
                sLastName = DataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldSpouseLastName, 0, Nothing, "")
                ' Len of Nothing is 0, so a missing last name fails the same way as an empty one,
                ' and the Catch below rolls back.
                If Len(sLastName) <= 0 Then Throw New ArgumentException("Spouse last name: Required")
                '2. get the giftaid indicator for the spouse record'
                If Not Spouse() Is Nothing Then
                    'Get the current gift aid declaration value on the spouse record if it exists, we'll want to use
                    'the same for the updated values here
                    lSpouseGiftAidIndicator = CBool(Spouse.Fields(EINDIVIDUAL2Fields.EFldINDIVIDUAL2GiftAidDecl))
                    lSpouseId = CInt(Spouse.Fields(EINDIVIDUAL2Fields.EFldINDIVIDUAL2SpouseRecID))
                End If
                'There is a spouse - add or update'
                If Not bCurrentConstitHasSpouse Then
                    'Add a spouse record'
                    moSpouse = New CIndividual2Class
                    ' Init has to come before any field is set on the new record.
                    moSpouse.Init(Me.Plugin.SessionContext)

                    For i As Integer = 1 To oCurrentGrid.RowCount
                        Dim iEnum As Integer = CInt(oCurrentGrid.getText(i, 7))
                        If iEnum > 0 AndAlso ConstituentDataProvider.GetRERecordIDFromDorrivoID(CType(iEnum, ConstituentDataProvider.EConstituentFieldsDorrivo), False) = CInt(EINDIVIDUAL2Fields.EFldINDIVIDUAL2FirstName) Then
                            moSpouse.Fields(EINDIVIDUAL2Fields.EFldINDIVIDUAL2FirstName) = DataProvider.GetFieldById(CType(iEnum, ConstituentDataProvider.EConstituentFieldsDorrivo), 0, Nothing, "")
                        End If
                    Next
                    ' The new relationship is the constituent's, as its spouse.
                    moSpouse.Fields(EINDIVIDUAL2Fields.eIndividual2RelatedrecordID) = Constituent.Fields(BBInterfaces.ERECORDSFields.RECORDS_ID)
                    moSpouse.Fields(EINDIVIDUAL2Fields.IS_SPOUSE) = True
                    'New records should be added with no match to avoid duplicate prompts'
                    moSpouse.Fields(EINDIVIDUAL2Fields.EFldINDIVIDUAL2NoMatch) = True
                    ' These defaults are set before the grid copy, so any selected grid row for
                    ' the same field overwrites them.
                    moSpouse.Fields(EINDIVIDUAL2Fields.EFldINDIVIDUAL2LastName) = sLastName
                    'Update only selected fields (fields should be set before copying)'
                    DoUpdateSpouseRecord(oCurrentGrid, moSpouse)
                    Try
                        moSpouse.Save()
                        ' The constituent's spouse field names the saved relationship (Spouse() loads it from there).
                        Constituent.Fields(BBInterfaces.ERECORDSFields.RECORDSSpouseCNH) = moSpouse.Fields(EINDIVIDUAL2Fields.INDIVIDUAL2Id)
                    Catch oEx As Exception
                        ' The Source marks which record failed for the exception handler, and
                        ' Throw keeps the original stack trace.
                        oEx.Source = " (Spouse) "
                        Throw
                    Finally
                        ' The record is closed and released whether or not Save succeeded, so
                        ' moSpouse is always Nothing after this block.
                        moSpouse.CloseDown()
                        moSpouse = Nothing
                    End Try

                    'Mark as dirty'
                    mbTransactionIsDirty = True

                Else 'Modify exisiting record
                    If lSpouseGiftAidIndicator Then
                        'Load the spouse's own record and update it
                        Dim oExistingSpouse As CRecord = New CRecordClass
                        oExistingSpouse = New CRecordClass
                        oExistingSpouse.Init(Me.Plugin.SessionContext)

                        ' lSpouseId stays 0 when Spouse() returned Nothing.
                        oExistingSpouse.Load(lSpouseId, False)

                        'Update only selected fields (fields should be set before copying)'
                        DoUpdateSpouseRecord(oCurrentGrid, oExistingSpouse)
                        Try
                            oExistingSpouse.Save()
                        Catch oEx As Exception
                            oEx.Source = " (Spouse) "
                            Throw
                        Finally
                            oExistingSpouse.CloseDown()
                            oExistingSpouse = Nothing
                        End Try
                    Else
                        'Update only selected fields (fields should be set before copying)'
                        DoUpdateSpouseRecord(oCurrentGrid, moSpouse)
                        Try
                            moSpouse.Save()
                        Catch oEx As Exception
                            oEx.Source = " (Spouse) "
                            Throw
                        Finally
                            moSpouse.CloseDown()
                            moSpouse = Nothing
                        End Try
                    End If
                End If
            End If

            ' The constituent is saved after the spouse and in every branch, including removal. If
            ' this save fails, the Catch rolls back the spouse save as well.
            Constituent.Save()

            'Transfer the fields to the grid'
            UpdateGrid(oCurrentGrid, oTab)

            Return True

        Catch oEx As Exception
            'This will rollback any database changes!'
            Me.Plugin.HandleException(oEx, Me.Plugin.SessionContext.MsgBoxCaption, Me.IsBulkProcessing)
            ' The rollback is labelled with the class and method name, here
            ' "ctrl_TransactionProcessor_Constituent.UpdateSpouse". The user sees the error before
            ' the rollback runs.
            DBTransactionWrapper.Rollback(Me.Plugin, String.Concat(System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.Name, ".", System.Reflection.MethodBase.GetCurrentMethod().Name))
            'This update failed so make sure we try again'
            moCurrentConstit = Nothing
            Return False
        End Try

    End Function 'UpdateSpouse


    ''' <summary>
    ''' Update the spouse record with the values from the grid
    ''' </summary>
    ''' <param name="oCurrentGrid">Grid prepared for the update</param>
    ''' <remarks></remarks>
    Private Sub DoUpdateSpouseRecord(oCurrentGrid As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper, ByRef oSpouseToUpdate As CIndividual2)

        'This will copy over values from the column area of the grid to'
        'the protected field in the CIndividual2 record'
        If Not oSpouseToUpdate Is Nothing Then
            'We only want to get the meta object once - as passing it results in a new one being created'
            Dim oMeta As BBInterfaces.IBBMetaField = Me.MetaObjectForCategory(ConstituentDataProvider.EConstituentFieldCategories.EFldCatSpouse)
            'Constituent now has the values from the grid'
            oSpouseToUpdate.ReadOnlyMode = False
            ' Grid rows are 1-based. Column 1 holds the selection flag and column 7 the field
            ' enum. Rows whose enum is 0 or less carry no field and are skipped.
            For i As Integer = 1 To oCurrentGrid.RowCount
                '-1 Is True'
                If CBool(oCurrentGrid.getText(i, 1)) Or Me.IsBulkProcessing Then
                    Dim iEnum As Integer = CInt(oCurrentGrid.getText(i, 7))
                    If iEnum > 0 Then
                        ' False here and True in the CRecord overload pick the ID set that matches
                        ' the cast below (EINDIVIDUAL2Fields here, ERECORDSFields there), so each
                        ' flag must stay paired with its cast.
                        Dim iRe As Integer = ConstituentDataProvider.GetRERecordIDFromDorrivoID(CType(iEnum, ConstituentDataProvider.EConstituentFieldsDorrivo), False)
                        ' The value is formatted with the spouse category meta object before it is
                        ' stored, so it matches the user's display preferences.
                        Dim sFormattedUpdatedValue As String = FormatUpdatedValueToUserPrefs(oMeta, iRe, Me.DataProvider.GetFieldById(CType(iEnum, ConstituentDataProvider.EConstituentFieldsDorrivo), 0, Nothing, ""))
                        'copy the selected fields from this constituent to that constituent'
                        oSpouseToUpdate.Fields(CType(iRe, EINDIVIDUAL2Fields)) = sFormattedUpdatedValue
                    End If
                End If
            Next
        End If

    End Sub 'DoUpdateSpouseRecord


    ''' <summary>
    ''' Update a spouse record with the values from the grid
    ''' </summary>
    ''' <param name="oCurrentGrid">Grid prepared for the update</param>
    ''' <remarks></remarks>
    Private Sub DoUpdateSpouseRecord(oCurrentGrid As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper, ByRef oSpouseToUpdate As CRecord)

        'This will copy over values from the column area of the grid to'
        'the fields of the CRecord record'
        If Not oSpouseToUpdate Is Nothing Then
            'We only want to get the meta object once - as passing it results in a new one being created'
            Dim oMeta As BBInterfaces.IBBMetaField = Me.MetaObjectForCategory(ConstituentDataProvider.EConstituentFieldCategories.EFldCatBio)
            'Constituent now has the values from the grid'
            oSpouseToUpdate.ReadOnlyMode = False
            For i As Integer = 1 To oCurrentGrid.RowCount
                '-1 Is True'
                If CBool(oCurrentGrid.getText(i, 1)) Or Me.IsBulkProcessing Then
                    Dim iEnum As Integer = CInt(oCurrentGrid.getText(i, 7))
                    If iEnum > 0 Then
                        ' True gives an ERECORDSFields ID for the spouse's own constituent record,
                        ' and the meta object comes from the Bio category rather than Spouse.
                        Dim iRe As Integer = ConstituentDataProvider.GetRERecordIDFromDorrivoID(CType(iEnum, ConstituentDataProvider.EConstituentFieldsDorrivo), True)
                        Dim sFormattedUpdatedValue As String = FormatUpdatedValueToUserPrefs(oMeta, iRe, Me.DataProvider.GetFieldById(CType(iEnum, ConstituentDataProvider.EConstituentFieldsDorrivo), 0, Nothing, ""))
                        'copy the selected fields from this constituent to that constituent'
                        oSpouseToUpdate.Fields(CType(iRe, BBInterfaces.ERECORDSFields)) = sFormattedUpdatedValue
                    End If
                End If
            Next
        End If

    End Sub 'DoUpdateSpouseRecord

    Default Friend ReadOnly Property SharedPhoneStatus(ByVal x As BBInterfaces.EST_PhoneShareStatus) As String
        Get
            ' Turns a phone share status into its display text from the static code table.
            Return Me.Plugin.CodeTableServer.StaticTableTranslation(BBInterfaces.EStaticTableNumbers.ESTPhoneShareStatus, CInt(x))
        End Get
    End Property

#End Region

#Region "General Errors"


    Private Sub Spouse_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Every row of the spouse grid follows the state of the select-all check box.
        Me.SelectAll(Me.grd_Spouse, Me.CheckBoxSpouseAll.Checked)

    End Sub


    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            ' ReleaseForm runs only on an explicit Dispose, not from a finalizer; the base Dispose
            ' runs in both cases.
            ReleaseForm()

        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
