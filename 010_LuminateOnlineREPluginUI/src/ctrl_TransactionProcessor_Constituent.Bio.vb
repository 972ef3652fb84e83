' Builds a before-and-after review grid for a constituent's biographical data, then writes the
' rows the user keeps back into the constituent record. LoadBioGrid fills grd_BioBefore with
' UpdateInfo rows. Each row pairs the pre-profile value, the incoming value and the system's
' current value for a bio or organization field, the online username and each phone on the primary
' address. UpdateBio later walks the same grid by row and column: column 1 is the selection flag,
' column 2 the label, column 3 the value or combo and column 7 the field id. It applies selected
' rows to Constituent and its preferred address. LoadBioGrid must have filled the grid first, and
' both methods share UserName, Password and the username flags.
Imports RalsaTec
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.LO_SCWrap
Imports AxEltelix.PIA.RE7.LO_SCWrap
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.WebServices.Adapter.Common
Imports Eltelix.WebServices.Adapter.RE.LO
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Eltelix.WebServices.DTO.RE

Imports System.CodeDom

Imports Eltelix.PIA.RE7.DefaultsUI7
Imports Eltelix.PIA.RE7.ExportData
Imports Eltelix.WebServices.Adapter.RE
Imports Eltelix.PIA.RE7.REAPI
Imports Eltelix.PIA.RE7.BatchData
Imports Eltelix.PIA.RE7.REQUEX
Imports Eltelix.PIA.RE7.SuperData7_2
Imports Eltelix.OpenAPI.Proxy
Imports Eltelix.PIA.RE7.RELibUI
Imports System.Security.Cryptography

Partial Public Class ctrl_TransactionProcessor_Constituent
    Inherits UserControl

    ''' <summary>
    ''' The tab that UpdateBio hands to TabHasUpdates and UpdateGrid together with grd_BioBefore.
    ''' </summary>
    Private WithEvents TabPageBio As AxHostTabPage
    ''' <summary>
    ''' The single grid shared by LoadBioGrid, which adds rows, and UpdateBio, which reads them back
    ''' by position.
    ''' </summary>
    Private WithEvents grd_BioBefore As AxGridWrapper

#Region "BIO"

    ''' <summary>
    ''' Adds one row per mapped field, an optional username row and, on RE 7.9.4 and later, one row
    ''' per incoming phone, then sizes the columns.
    ''' </summary>
    Private Sub LoadBioGrid()
        Dim UpdateInfo As UpdateInfo
        Dim recObj As IBBDataObject
        recObj = MetaObjectForCategory(ConstituentDataProvider.EConstituentFieldCategories.EFldCatBio)

        Dim grid As AxGridWrapper = grd_BioBefore

        Dim intRecord As Integer

        Dim constituentCategory As ConstituentDataProvider.EConstituentFieldCategories

        ' A pre-profile key indicator of "o" in either case switches to the organization field
        ' list, so an incoming "O" loads organization fields instead of individual bio fields.
        If PreProfileUpdateDataProvider IsNot Nothing AndAlso
            PreProfileUpdateDataProvider.ConstituentData IsNot Nothing AndAlso
            PreProfileUpdateDataProvider.ConstituentData.Biographical IsNot Nothing AndAlso
            PreProfileUpdateDataProvider.ConstituentData.Biographical.Key_Indicator IsNot Nothing AndAlso
            (PreProfileUpdateDataProvider.ConstituentData.Biographical.Key_Indicator.Value.ToLower() = "o") Then
            constituentCategory = ConstituentDataProvider.EConstituentFieldCategories.EFldCatOrg
        Else
            constituentCategory = ConstituentDataProvider.EConstituentFieldCategories.EFldCatBio
        End If

        For Each eBio As ConstituentDataProvider.EConstituentFieldsDorrivo In ConstituentDataProvider.GetFieldsForCategory(constituentCategory)
            ' Fields whose RE record id maps to zero or less get no row.
            intRecord = ConstituentDataProvider.GetRERecordIDFromDorrivoID(eBio, False)
            If intRecord > 0 Then

                ' The row label comes from the bio meta object's display text for the RE field id,
                ' even when the organization category was chosen.
                UpdateInfo = New UpdateInfo(recObj.MetaField.DisplayText(intRecord), eBio, constituentCategory)


                With UpdateInfo
                    ' Without a pre-profile provider the changed-from value keeps whatever
                    ' UpdateInfo starts with.
                    If (PreProfileUpdateDataProvider IsNot Nothing) Then .MIVOTRAChangedFromValue = PreProfileUpdateDataProvider.GetFieldById(eBio, 0, Nothing, "")
                    .MIVOTRAChangedToValue = DataProvider.GetFieldById(eBio, 0, Nothing, "")

                    ' The system's current value is read only for a loaded constituent with a
                    ' positive id, so new records show none.
                    If Constituent IsNot Nothing AndAlso ConstituentID > 0 Then .SystemCurrentValue = Constituent.Fields(intRecord)
                    .MIVOTRAIsInSelection = True

                    Select Case eBio
                        Case _
                            ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioGender,
                            ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioRequestNoEmail,
                            ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioDeceased
                            ' These fields are preselected only when an incoming value exists, so
                            ' an empty incoming value does not overwrite what the system holds.
                            .MIVOTRAIsInSelection = Not String.IsNullOrEmpty(.MIVOTRAChangedToValue)

                        Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioBirthDate
                            Dim oSysFZDate As New BBDate(.SystemCurrentValue)

                            ' A full system birth date stays selected. A partial one is selected
                            ' only if a new value arrives, so partial date "1970" with no incoming
                            ' value stays unchecked.
                            .MIVOTRAIsInSelection = Not oSysFZDate.IsPartial OrElse Not String.IsNullOrEmpty(.MIVOTRAChangedToValue)
                    End Select
                End With

                'Don't include the constituendID
                If Constituent Is Nothing OrElse eBio <> ConstituentDataProvider.EConstituentFieldsDorrivo.EFLDBioConstituentID Then
                    ' The constituent-id field is skipped once a constituent is loaded. The third
                    ' argument is the provider's own selection state for the field.
                    AddRow(grid, UpdateInfo, DataProvider.GetFieldSelectedById(eBio, 0, Nothing, ""))
                End If
            End If
        Next eBio

        ' Cleared on every load, so it holds an existing name only when the username row below is
        ' built.
        _originalUsername = String.Empty

        ' Display the "Luminate UserName" row if one exists, or has been otherwise modified to include new account information.
        If Constituent IsNot Nothing AndAlso TypeOf TransactionType Is ConstituentTransactionType AndAlso ConstituentTransaction IsNot Nothing Then
            Dim s_UserName = ConstituentTransaction.OnlineUsername
            Dim s_Password = ConstituentTransaction.OnlineEncryptedPassword

            ' The username row is considered only when the transaction carries both a username and
            ' an encrypted password.
            If Not String.IsNullOrEmpty(s_UserName) AndAlso Not String.IsNullOrEmpty(s_Password) Then
                Dim sExistingUserName As String = String.Empty

                ' The current online username for this constituent is read back from
                ' sExistingUserName after this call.
                GetUserNameInformation(ConstituentID, sExistingUserName)

                ' Since this was an "authentication service" transaction, grab plugin user info and mark IsSelected.
                If Not String.IsNullOrEmpty(ConstituentTransaction.OnlineUsername) AndAlso sExistingUserName <> s_UserName Then
                    Dim eUserField = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioUserName

                    ' UpdateBio recognizes this row by the literal label "Luminate Username", so
                    ' the two strings must change together.
                    UpdateInfo = New UpdateInfo("Luminate Username", eUserField, constituentCategory)
                    UpdateInfo.MIVOTRAChangedFromValue = sExistingUserName
                    With UpdateInfo
                        ' Credentials are kept on the control so UpdateBio and later saving can
                        ' use them even if the row is unchecked.
                        UserName = ConstituentTransaction.OnlineUsername
                        Password = ConstituentTransaction.OnlineEncryptedPassword

                        .MIVOTRAChangedToValue = ConstituentTransaction.OnlineUsername

                        .SystemCurrentValue = sExistingUserName
                        .MIVOTRAIsInSelection = True
                    End With

                    AddRow(grid, UpdateInfo, True)

                    If (Not String.IsNullOrEmpty(sExistingUserName)) Then
                        ' An empty existing name leaves _originalUsername empty.
                        _originalUsername = sExistingUserName
                    End If
                End If
            End If
        End If

        ' Phone rows exist only on RE 7.9.4 and later. UpdateBio's phone branch depends on these
        ' rows and on the primary address set up there.
        If Plugin.AtLeastRE794 Then
            Dim oAddressData As AddressData = DataProvider.GetPrimaryAddressRecord()
            If oAddressData IsNot Nothing AndAlso oAddressData.Phones IsNot Nothing Then
                'Now add phones.

                For Each oPhone As PhoneData In oAddressData.Phones
                    If oPhone IsNot Nothing Then
                        Dim sExistingPhoneNum As String = String.Empty
                        Dim sSharedPhoneStatus As String = String.Empty
                        Dim sFromPhone As String = String.Empty
                        Dim oExistingPhone As IBBPhone = Nothing
                        Dim oPhoneCategory As UpdateInfo = Nothing

                        'First, grab the old value from the pre-profile update provider's phone data to display on the grid
                        If PreProfileUpdateDataProvider IsNot Nothing Then
                            ' The earlier value is the pre-profile phone of the same type on the
                            ' preferred address.
                            Dim preProfUpdatePhone As PhoneData = PreProfileUpdateDataProvider.GetPhoneDataByType(oPhone.Phone_type, ConstituentDataProvider.EAddressType.Preferred)
                            If preProfUpdatePhone IsNot Nothing Then
                                Try
                                    ' Any formatting failure falls back to the raw number, so a
                                    ' bad number still shows instead of stopping the load.
                                    sFromPhone = FormatPhone(Plugin, preProfUpdatePhone.Phone_type, preProfUpdatePhone.Phone_number)
                                Catch ex As Exception
                                    sFromPhone = preProfUpdatePhone.Phone_number
                                End Try

                            End If
                        End If

                        'Then, grab the existing value to display on the grid
                        Dim lConstituentPhoneIndex As Integer = 0
                        ' On RE 7.9.5 and later the local lookup below picks the primary phone of
                        ' the type. Older versions use the processor's lookup with an index
                        ' argument.
                        If Plugin.AtLeastRE795 Then
                            oExistingPhone = GetTopConstituentPhoneByType(PrimaryAddress, oPhone.Phone_type, False, sFromPhone)
                        Else
                            oExistingPhone = ConstituentProcessor.GetConstituentPhoneByType(PrimaryAddress, oPhone.Phone_type, False, sFromPhone, lConstituentPhoneIndex)
                        End If

                        If oExistingPhone IsNot Nothing Then

                            sExistingPhoneNum = oExistingPhone.Fields(EPhonesFields.cpPHONE)


                            If (sExistingPhoneNum IsNot Nothing) Then
                                ' Values containing "@" are treated as email addresses and
                                ' lowercased for display.
                                If (sExistingPhoneNum.Contains("@")) Then
                                    sExistingPhoneNum = sExistingPhoneNum.ToLower()
                                End If

                                ' Val yields 0 for empty or non-numeric text, so only a nonzero
                                ' shared flag shows "Cannot be Shared". Otherwise the
                                ' shared-confirmed field is shown as is.
                                If Val(oExistingPhone.Fields(EPhonesFields.cpSHARED)) <> 0 Then
                                    sSharedPhoneStatus = "Cannot be Shared"
                                Else
                                    sSharedPhoneStatus = oExistingPhone.Fields(EPhonesFields.cpSHAREDISCONFIRMED)
                                End If
                            End If

                            oExistingPhone = Nothing
                        End If

                        'Finally, add it to the grid
                        oPhoneCategory = New UpdateInfo(PhoneTypeHeader & oPhone.Phone_type, 1008, 20)
                        ' The label is PhoneTypeHeader followed by the type. UpdateBio strips the
                        ' header to recover the type, so a label built from "Home" yields "Home"
                        ' there.
                        With oPhoneCategory
                            .MIVOTRAIsInSelection = True
                            .SharedPhoneStatus = sSharedPhoneStatus
                            .MIVOTRAChangedFromValue = sFromPhone
                            Try
                                .MIVOTRAChangedToValue = FormatPhone(Plugin, oPhone.Phone_type, oPhone.Phone_number)
                            Catch e As Exception
                                .MIVOTRAChangedToValue = oPhone.Phone_number
                            End Try

                            .SystemCurrentValue = sExistingPhoneNum
                        End With
                        ' Phone rows are always added as selected.
                        AddRow(grid, oPhoneCategory, True)
                    End If
                Next
            End If
        End If

        grid.AutoAdjustColumnSize = True

    End Sub

    ''' <summary>
    ''' Updating RE 7.9.5 primary phone finding to use Country as a filter.
    ''' </summary>
    Private Function GetTopConstituentPhoneByType(ByVal oAddress As CConstitAddress, ByVal sPhoneTypeToSearch As String, Optional ByVal bCreateIfNotFound As Boolean = False, Optional ByVal incomingPhone As String = "") As CConstitAddressPhone
        ' Returns phone type record if type found.
        ' The primary record of that type is returned if available, otherwise the record matching the incoming phone or the first record of that type.
        Dim oPhone As CConstitAddressPhone = Nothing
        ' Phones of the searched type are compared case-insensitively. A primary one wins, and if
        ' several are primary the last wins. Otherwise the phone whose number matches
        ' incomingPhone is returned, else the first of that type. With home phones A, B (primary)
        ' and C (number equals incomingPhone), B is returned, and C is returned if B is not
        ' primary. A missing address, empty phone list or no match returns Nothing.
        Dim primaryPhone As CConstitAddressPhone = Nothing

        If oAddress IsNot Nothing Then
            If oAddress.Phones IsNot Nothing Then

                If oAddress.Phones.Count > 0 Then

                    For Each testPhone As CConstitAddressPhone In oAddress.Phones
                        If UCase(testPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.cadphPHONE)) = UCase(sPhoneTypeToSearch) Then
                            If UCase(testPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.cadphPRIMARY)) = UCase(1) Then
                                primaryPhone = testPhone
                            ElseIf UCase(testPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.cadphPHONENUM)) = UCase(incomingPhone) Then
                                oPhone = testPhone
                            ElseIf oPhone Is Nothing Then
                                oPhone = testPhone
                            End If
                        End If
                    Next testPhone
                End If
            End If
        End If

        If primaryPhone IsNot Nothing Then Return primaryPhone
        If oPhone IsNot Nothing Then Return oPhone

        Return Nothing
    End Function

    ''' <summary>
    ''' Applies checked grid rows to Constituent and returns False only when the user declines to
    ''' create a missing linked constituent. Every other path returns True.
    ''' </summary>
    Private Function UpdateBio() As Boolean
        Dim grid As AxGridWrapper

        Dim oTabPage As TabPage

        grid = Me.grd_BioBefore
        oTabPage = Me.TabPageBio


        ' No positive id means the constituent is saved as a new record.
        If ConstituentID <= 0 Then
            mbNewRecord = True
        Else
            If Not Me.Plugin.CommonCode.IsConstituent(ConstituentID) Then
                ' Answering Yes keeps the old id on the new record, so the link to this
                ' transaction survives.
                If MsgBox("The linked constituent could not be found.  Would you like to create a new constituent?", MsgBoxStyle.YesNo, Me.Plugin.SessionContext.MsgBoxCaption) = MsgBoxResult.Yes Then
                    Constituent.Fields(ERECORDSFields.IUniqueID) = ConstituentID
                    mbNewRecord = True
                Else
                    Return False
                End If
            End If
        End If

        'Get the address to copy email, phone and cell to
        Dim oPrimaryAddress As CConstitAddress
        ' On RE 7.9.4 and later phones go to the preferred address, or to a newly added address
        ' when none exists. On older versions oPrimaryAddress stays Nothing.
        If Plugin.AtLeastRE794 Then
            If Constituent IsNot Nothing AndAlso Constituent.PreferredAddress IsNot Nothing Then
                oPrimaryAddress = Constituent.PreferredAddress
            Else
                oPrimaryAddress = Constituent.Addresses.Add()
            End If

            'Copy phones from the existing preferred address to the address in the constituent object
            If Not Plugin.AtLeastRE794 Then
                If Constituent IsNot Nothing AndAlso Constituent.PreferredAddress IsNot Nothing AndAlso Constituent.PreferredAddress.Phones IsNot Nothing Then
                    Dim oPhones As CConstitAddressPhones = Constituent.PreferredAddress.Phones

                    For Each oPhone As CConstitAddressPhone In oPhones
                        Dim oNewAddressPhone As CConstitAddressPhone = oPrimaryAddress.Phones.Add()
                        oNewAddressPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.cadphPHONE) = oPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.cadphPHONE)
                        oNewAddressPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.cadphPHONENUM) = oPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.cadphPHONENUM)
                        oNewAddressPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.cadphSHARED) = oPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.cadphSHARED)
                        oNewAddressPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.cadphSOLICIT) = oPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.cadphSOLICIT)
                        oPhone = Nothing
                    Next oPhone
                End If
            End If
        End If

        ' The online id alias is set before the update check, so it applies even when no grid row
        ' changed.
        If Transaction IsNot Nothing Then
            ' Set Constituent LuminateID Alias with the LuminateID from the Transaction.
            Eltelix.WebServices.Adapter.RE.LO.Common.SetLuminateIDAlias(Constituent, Transaction.LuminateID)
        End If

        ' With no updates on the tab nothing is applied, yet the method still succeeds.
        If TabHasUpdates(oTabPage, grid) Then

            Dim MetaObj As IBBMetaField = MetaObjectForCategory(ConstituentDataProvider.EConstituentFieldCategories.EFldCatBio)

            ' Grid rows are 1-based and follow the order LoadBioGrid added them.
            For iRow As Integer = 1 To grid.RowCount

                Dim sValue As String

                ' Column 1 holds the row's checkbox. Bulk processing applies every row whatever
                ' its checkbox says.
                If CBool(grid.getText(iRow, 1)) Or IsBulkProcessing Then
                    'Have to parse the value based on RE ID
                    Dim eBio As Integer = grid.getText(iRow, 7)

                    ' Column 7 holds the field id. Address fields are skipped here, and the
                    ' username row has its own branch below.
                    If eBio > 0 AndAlso eBio <> ConstituentDataProvider.EConstituentFieldsDorrivo.EFLDBioPrimaryAddress AndAlso eBio <> ConstituentDataProvider.EConstituentFieldsDorrivo.EFLDBioSecondaryAddress AndAlso eBio <> ConstituentDataProvider.EConstituentFieldsDorrivo.EFLDBioUserName Then

                        Dim intREFieldID As Integer = ConstituentDataProvider.GetRERecordIDFromDorrivoID(eBio, False)
                        ' Get the tableNumber of the field
                        Dim iTable As Integer = MetaObj.TableNumber(intREFieldID)
                        ' For UserTables get tableNumber and then RE 7.8 and earlier do not set the tableNumber - therefore we have to do it manually
                        If iTable <= 0 AndAlso MetaObj.UserLookup(intREFieldID) Then iTable = MetaObj.UserTableNumber(intREFieldID)

                        sValue = DataProvider.GetFieldById(eBio, 0, Nothing, "")

                        ' The incoming value is added to the field's code table when missing, so
                        ' the record can accept it.
                        If iTable > 0 Then CodeTable.EnsureTableEntry(Me.Plugin, iTable, sValue, False, True)

                        Select Case eBio

                            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioRequestNoEmail, ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioDeceased
                                ' Boolean-style fields are converted with GetBool before being
                                ' stored.
                                sValue = GetBool(sValue)

                            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioBirthDate
                                'Fuzzy date meets with both RE and MIVOTRA expectations for the default for partial birthdates
                                sValue = Me.Plugin.FixupFuzzyDate(sValue)

                            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioPrimaryAddressee
                                ' Column 3's combo item data holds a system format id. A positive
                                ' id selects that stored addressee. Otherwise the text becomes a
                                ' custom formula, flagged custom only when non-empty.
                                Dim lSysID As Integer = grid.get_ComboItemData(iRow, 3)
                                If lSysID > 0 Then
                                    Constituent.Fields(ERECORDSFields.Addressee_SysID) = lSysID
                                Else
                                    Constituent.Fields(ERECORDSFields.Addressee_CustomFormat) = Not String.IsNullOrEmpty(sValue)
                                    Constituent.Fields(ERECORDSFields.Addressee_Formula) = sValue
                                End If

                            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioPrimarySalutation
                                ' Same rule as the addressee: a positive combo id picks a stored
                                ' salutation, otherwise the text becomes the custom formula.
                                Dim lSysID As Integer = grid.get_ComboItemData(iRow, 3)
                                If lSysID > 0 Then
                                    Constituent.Fields(ERECORDSFields.Salutation_SysID) = lSysID
                                Else
                                    Constituent.Fields(ERECORDSFields.Salutation_CustomFormat) = Not String.IsNullOrEmpty(sValue)
                                    Constituent.Fields(ERECORDSFields.Salutation_Formula) = sValue
                                End If

                            Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPhoneOrEmail

                                ' Column 2 holds the phone row label, from which the phone type is
                                ' recovered.
                                Dim sPhoneCell As String = grid.getText(iRow, 2)
                                'Strip out the phone type
                                sPhoneCell = sPhoneCell.Replace(PhoneTypeHeader, "").Trim

                                sValue = DataProvider.GetFieldById(eBio, 0, Nothing, sPhoneCell)

                                ' An empty incoming phone removes that phone type from the primary
                                ' address instead of storing a blank.
                                If String.IsNullOrEmpty(sValue) Then
                                    'Phone is empty so remove it
                                    ConstituentProcessor.RemoveConstituentPhoneByType(Me.Constituent, oPrimaryAddress, sPhoneCell, Me.Plugin.SessionContext, False)
                                Else
                                    ' On RE 7.9.5 and later GetSPhoneType returns the type to use.
                                    ' Older versions write the number into the phone found or
                                    ' created for that type.
                                    If Plugin.AtLeastRE795 Then
                                        'need to get the phone type here
                                        sPhoneCell = GetSPhoneType(sValue, sPhoneCell, Constituent)
                                    Else
                                        CType(ConstituentProcessor.GetConstituentPhoneByType(oPrimaryAddress, sPhoneCell, True, sValue, 0), IBBPhone).Fields(EPhonesFields.cpPHONE) = sValue
                                    End If

                                    CodeTable.EnsureTableEntry(Me.Plugin, 5014, sPhoneCell, False, True)

                                End If

                        End Select

                        If Constituent IsNot Nothing Then
                            If intREFieldID > 0 Then
                                ' The value is also written to the record field for the RE id,
                                ' whenever the id is positive.
                                Constituent.Fields(intREFieldID) = sValue
                            End If
                        End If


                    ElseIf eBio = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBioUserName Then
                        ' Process Luminate UserName
                        If grid.getText(iRow, 2) = "Luminate Username" AndAlso Not String.IsNullOrEmpty(grid.getText(iRow, 3)) Then
                            ' We won't have a ConstituentTransaction object, because we don't have a transaction to save.
                            ' Just set the UserName and Password here.
                            UserName = grid.getText(iRow, 3)
                            ' No transaction exists at this point, so the credentials come from
                            ' the grid cell and the password already held by the control.
                            Password = Password

                            ' Set HasFlag and IsUpdated Booleans.
                            _hasUserName = True
                            ' These flags tell the block below, and later saving, that a username
                            ' row was applied.
                            _isUpdatedUser = True
                        End If
                    End If
                End If
            Next iRow

            ' _hasUserName is not reset in this method, so credentials are cleared only if no
            ' username row has set it.
            If Not _hasUserName Then
                UserName = ""
                Password = ""
            End If

            ' The grid is refreshed against the tab after all rows are applied.
            UpdateGrid(grd_BioBefore, oTabPage)

            Return True
        Else
            Return True
        End If
    End Function


#End Region

End Class
