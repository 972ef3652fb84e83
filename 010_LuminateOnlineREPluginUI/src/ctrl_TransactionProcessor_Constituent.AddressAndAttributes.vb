' Carries the address and attribute rows that the user selected in two grids onto the constituent
' record. A row is applied when its column 1 is checked or when bulk processing is on.
' UpdateAddress makes two passes over the address grid. The first pass chooses between adding a
' new preferred address, which takes some fields and phones from the old one, and editing the
' primary address in place. The second pass writes each row's value by field id, and phone rows by
' phone type. On the attributes side, LoadAttributesInGrid fills the grid from the attribute
' server that GetCurrentAttributeServer builds, UpdateAttributes applies the rows and deletes
' them, and LoadAttributesEditor sets up the cell editor when a cell is clicked.
Imports System.Text
Imports System.Xml.Serialization
Imports System.Collections.Generic
Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.LO_SCWrap
Imports AxEltelix.PIA.RE7.LO_SCWrap
Imports Newtonsoft.Json

Imports Eltelix.WebServices.Adapter.RE.LO
Imports Eltelix.WebServices.Adapter.RE.LO.Data

Imports BBWebServicesRE = Eltelix.WebServices.Adapter.RE
Imports BBWebServicesADP = Eltelix.WebServices.Adapter.Common

#Disable Warning IDE1006 ' Naming Styles
Partial Public Class ctrl_TransactionProcessor_Constituent
#Enable Warning IDE1006 ' Naming Styles
    Inherits System.Windows.Forms.UserControl
    Implements ISupportsResolveAndContinue

    ''' <summary>
    ''' Prefix removed from an address grid label in column 2 to get the phone type. For example,
    ''' "Phone type: Home" gives "Home", which is then used both as the lookup key and as the code
    ''' table entry.
    ''' </summary>
    Private Const PhoneTypeHeader As String = "Phone type: "

    Private WithEvents TabPagePrefAddress As AxHostTabPage
    ''' <summary>
    ''' Each "all" checkbox is wired through its Handles clause to SelectAll on its own grid, so it
    ''' toggles the selection column of every row at once.
    ''' </summary>
    Private WithEvents CheckBoxAddressAll As CheckBox
    Private WithEvents TabPageAttributes As AxHostTabPage
    Private WithEvents grd_Attributes As AxGridWrapper
    Private WithEvents CheckBoxAttributesAll As CheckBox

    ''' <summary>
    ''' Updates address record
    ''' </summary>
    ''' <returns>Boolean success</returns>
    Private Function UpdateAddress() As Boolean
        ' Returns True at once when the address tab has nothing pending. Every return in this
        ' method is True, so a caller only learns about trouble through an exception.
        If TabHasUpdates(TabPagePrefAddress, grd_Address) = False Then Return True
        ' AddressAdded is set only by non-phone field writes in the second pass. It decides
        ' whether address field 8 and constituent field 62 are set after the loop.
        Dim AddressAdded As Boolean = False, EmailSeparate As Boolean, CurrentAddress As CConstitAddress

        With grd_Address
            Dim UpdateObject As Boolean

            Dim i As Integer
            Dim FieldDefAddressType As IBBMetaField

            Dim OldPreferredAddress As CConstitAddress

            ' EmailSeparate starts True when the plugin does not report AtLeastRE794. Otherwise it
            ' turns True only when a selected row's field belongs to the preferred-address
            ' category.
            EmailSeparate = Not Me.Plugin.AtLeastRE794
            ' The first pass only records whether any row is selected (UpdateObject) and whether
            ' EmailSeparate holds. It stops at the first selected row that finds both true, so
            ' when EmailSeparate starts True the loop ends on the first selected row.
            For i = 1 To .RowCount
                If CBool(.getText(i, 1)) OrElse Me.IsBulkProcessing Then
                    UpdateObject = True
                    ' Column 7 holds the numeric field id. A value of zero or less means the row
                    ' has no field mapping and can never flip EmailSeparate.
                    Dim iFieldPosition As Integer = CInt(.getText(i, 7))
                    If Not EmailSeparate AndAlso iFieldPosition > 0 AndAlso ConstituentDataProvider.GetDorrivoCategoryForDorrivoFieldID(CType(iFieldPosition, ConstituentDataProvider.EConstituentFieldsDorrivo)) = ConstituentDataProvider.EConstituentFieldCategories.EFldCatPreferredAddress Then
                        EmailSeparate = True
                    End If
                    If UpdateObject AndAlso EmailSeparate Then Exit For
                End If
            Next

            ' With no selected rows, and bulk processing off, nothing is written. A grid with zero
            ' rows also ends here, even during bulk processing.
            If Not UpdateObject Then Return True

            'get the preferred address type field to reuse it with all updated address fields (FRB 1611)
            FieldDefAddressType = MetaObjectForCategory(ConstituentDataProvider.EConstituentFieldCategories.EFldCatPreferredAddress)

            ' Adds a new address when there is no primary address, or when the user asked for one
            ' and either a preferred-address field was selected or the plugin is not AtLeastRE794.
            ' For example, with AtLeastRE794 true, the add option checked and only phone rows
            ' selected, the existing primary address is edited instead.
            If (PrimaryAddress() Is Nothing) OrElse (opt_AddNewAddress.Checked AndAlso (EmailSeparate OrElse Me.Plugin.AtLeastRE794 = False)) Then
                'add a new preferred address
                OldPreferredAddress = Nothing

                ' The new entry in the constituent's address collection becomes CurrentAddress,
                ' which is the target of every field write in the second pass.
                CurrentAddress = Constituent.Addresses.Add

                'copy over the type and void by header for and broker fields
                If (Not (Constituent Is Nothing)) AndAlso (Not (Constituent.PreferredAddress Is Nothing)) Then
                    ' Copies a fixed set of fields from the old preferred address so that the new
                    ' address starts with them filled. Field 10 instead takes the incoming
                    ' send-mail value, passed through GetBool and then written as an integer
                    ' string.
                    OldPreferredAddress = Constituent.PreferredAddress
                    'FRB 1640
                    CurrentAddress.Fields(CType(22, ECONSTIT_ADDRESSFields)) = OldPreferredAddress.Fields(CType(22, ECONSTIT_ADDRESSFields))
                    CurrentAddress.Fields(CType(24, ECONSTIT_ADDRESSFields)) = OldPreferredAddress.Fields(CType(24, ECONSTIT_ADDRESSFields))
                    CurrentAddress.Fields(CType(25, ECONSTIT_ADDRESSFields)) = OldPreferredAddress.Fields(CType(25, ECONSTIT_ADDRESSFields))
                    CurrentAddress.Fields(CType(26, ECONSTIT_ADDRESSFields)) = OldPreferredAddress.Fields(CType(26, ECONSTIT_ADDRESSFields))
                    CurrentAddress.Fields(CType(33, ECONSTIT_ADDRESSFields)) = OldPreferredAddress.Fields(CType(33, ECONSTIT_ADDRESSFields))
                    CurrentAddress.Fields(CType(27, ECONSTIT_ADDRESSFields)) = OldPreferredAddress.Fields(CType(27, ECONSTIT_ADDRESSFields))
                    CurrentAddress.Fields(CType(29, ECONSTIT_ADDRESSFields)) = OldPreferredAddress.Fields(CType(29, ECONSTIT_ADDRESSFields))
                    CurrentAddress.Fields(CType(34, ECONSTIT_ADDRESSFields)) = OldPreferredAddress.Fields(CType(34, ECONSTIT_ADDRESSFields))
                    CurrentAddress.Fields(CType(10, ECONSTIT_ADDRESSFields)) = CInt(modPlugin.GetBool(Me.DataProvider.GetFieldById(ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressSendMailToThisAddress, 0, Nothing, ""))).ToString
                    ' This writes the dropdown text to field 14 of the constituent's
                    ' PreferredAddress object, not to CurrentAddress, and only when the dropdown
                    ' is enabled.
                    If ddAddressType.Enabled Then
                        Constituent.PreferredAddress.Fields(CType(14, ECONSTIT_ADDRESSFields)) = ddAddressType.Text
                    End If
                End If

                'also copy over the phone numbers
                If (Me.Plugin.AtLeastRE794 = False) AndAlso (Not (Constituent Is Nothing)) AndAlso (Not (Constituent.PreferredAddress Is Nothing)) AndAlso (Not (Constituent.PreferredAddress.Phones Is Nothing)) Then
                    ' Only when the plugin is not AtLeastRE794, each phone on the old preferred
                    ' address is duplicated onto the new address with four of its fields. Incoming
                    ' phone rows later add to or override these by type.
                    Dim newPhone As CConstitAddressPhone
                    For Each oldPhone As CConstitAddressPhone In Constituent.PreferredAddress.Phones
                        newPhone = CurrentAddress.Phones.Add
                        'add phone type/phone/extension
                        newPhone.Fields(CType(6, ECONSTIT_ADDRESS_PHONEFields)) = oldPhone.Fields(CType(6, ECONSTIT_ADDRESS_PHONEFields))
                        newPhone.Fields(CType(7, ECONSTIT_ADDRESS_PHONEFields)) = oldPhone.Fields(CType(7, ECONSTIT_ADDRESS_PHONEFields))
                        newPhone.Fields(CType(10, ECONSTIT_ADDRESS_PHONEFields)) = oldPhone.Fields(CType(10, ECONSTIT_ADDRESS_PHONEFields))
                        newPhone.Fields(CType(13, ECONSTIT_ADDRESS_PHONEFields)) = oldPhone.Fields(CType(13, ECONSTIT_ADDRESS_PHONEFields))
                    Next
                End If

                ' Field 15 is set on the new address only, and only when the make-primary option
                ' is checked. The existing-address branch never touches it.
                If chk_MakeNewPrimAddr.Checked Then
                    CurrentAddress.Fields(CType(15, ECONSTIT_ADDRESSFields)) = True
                End If
            Else
                'get current address
                CurrentAddress = PrimaryAddress()

                ' Runs before any field is written, so every write in the second pass goes to the
                ' address after its link has been broken. The value of field 6 is passed to
                ' BreakLink to identify the link.
                If (CheckBoxUpdateSharedPrimAddress.Visible) Then
                    'if the CheckBoxUpdateSharedPrimAddress is visible to be checked/unchecked
                    If Not CheckBoxUpdateSharedPrimAddress.Checked Then
                        'unchecked - remove the address from the address link, making it an individual address for this constituent
                        Constituent.PreferredAddress.Links.BreakLink(CInt(Constituent.PreferredAddress.Fields(CType(6, ECONSTIT_ADDRESSFields))))
                    End If
                End If

            End If

            'put any field we update here (since we don't check for fields already updated in plug-in fields)
            For i = 1 To .RowCount
                ' The second pass uses the same selection rule as the first, so the rows written
                ' here are exactly the rows that drove the add-or-edit choice.
                If CBool(.getText(i, 1)) OrElse Me.IsBulkProcessing Then
                    Dim iFieldPosition As ConstituentDataProvider.EConstituentFieldsDorrivo = CType(CInt(.getText(i, 7)), ConstituentDataProvider.EConstituentFieldsDorrivo)

                    If iFieldPosition > 0 Then
                        ' Converts the field id into the index that CurrentAddress.Fields expects.
                        ' This index is used by every branch except the phone branch.
                        Dim runtimeFieldID As Integer = ConstituentDataProvider.GetRERecordIDFromDorrivoID(iFieldPosition, False)
                        ' Several phone rows share this one field id and differ only by their
                        ' label. That is why the value is fetched with the phone type rather than
                        ' by id alone.
                        If iFieldPosition = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPhoneOrEmail Then
                            Dim sPhoneType As String = .getText(i, 2).Replace(PhoneTypeHeader, "").Trim()
                            Dim sPhone As String = Me.DataProvider.GetFieldById(iFieldPosition, 0, Nothing, sPhoneType)

                            ' An empty incoming number removes the phone of that type from the
                            ' address. Otherwise GetConstituentPhoneByType is called with True and
                            ' the number, and field 2 of the phone it returns receives the number.
                            If String.IsNullOrEmpty(sPhone) Then
                                Eltelix.WebServices.Adapter.RE.LO.ConstituentProcessor.RemoveConstituentPhoneByType(Me.Constituent, CurrentAddress, sPhoneType, Me.Plugin.SessionContext, False)
                            Else
                                Eltelix.WebServices.Adapter.RE.LO.ConstituentProcessor.GetConstituentPhoneByType(CurrentAddress, sPhoneType, True, sPhone, 0).Fields(CType(2, EPhonesFields)) = sPhone
                                'always add it to the code table (if it exists already, loading it will not affect it)
                                CodeTable.EnsureTableEntry(Plugin, CType(5014, ECodeTableNumbers), sPhoneType, False, True)
                            End If
                        Else
                            ' Address lines are rebuilt as a whole by GetAddressLines, preferred
                            ' or business. Send-mail is converted to a Boolean. Every other field
                            ' is formatted through FormatUpdatedValueToUserPrefs, using the
                            ' address type field definition fetched before the branch split.
                            Select Case iFieldPosition
                                Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressLine1
                                    AddressAdded = True
                                    CurrentAddress.Fields(runtimeFieldID) = DataProvider.GetAddressLines(ConstituentDataProvider.EAddressType.Preferred)
                                Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessAddressLine1
                                    AddressAdded = True
                                    CurrentAddress.Fields(runtimeFieldID) = DataProvider.GetAddressLines(ConstituentDataProvider.EAddressType.PrimaryBusiness)
                                Case ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressSendMailToThisAddress
                                    AddressAdded = True
                                    CurrentAddress.Fields(runtimeFieldID) = GetBool(DataProvider.GetFieldById(iFieldPosition, 0, Nothing, ""))
                                Case Else
                                    CurrentAddress.Fields(runtimeFieldID) = FormatUpdatedValueToUserPrefs(FieldDefAddressType, runtimeFieldID, DataProvider.GetFieldById(iFieldPosition, 0, Nothing, ""))
                                    AddressAdded = True
                            End Select
                        End If
                    End If
                End If
            Next

            ' Address field 8 gets the long description of the configured code table entry. This
            ' happens only when a non-phone address field was written and the configured entry id
            ' is positive.
            If AddressAdded AndAlso Me.Plugin.Options.AddressCodeTableEntryID > 0 Then
                'set address field
                CurrentAddress.Fields(CType(8, ECONSTIT_ADDRESSFields)) = Me.Plugin.CodeTableServer.GetTableEntryLongDescription(Me.Plugin.Options.AddressCodeTableEntryID, False)
            End If

            ' Constituent field 62 is set to False whenever at least one non-phone address field
            ' was written. Phone-only updates leave it as it was.
            If AddressAdded Then
                Constituent.Fields(CType(62, ERECORDSFields)) = False
            End If

            'update structure from controls
            UpdateGrid(grd_Address, TabPagePrefAddress)

            ' UpdateGrid has already refreshed the grid and tab from the controls at this point.
            ' The result is always True.
            UpdateAddress = True
        End With
    End Function

    ''' <summary>
    ''' Keeps the address grid's selection column in step with the "all" checkbox on every check or
    ''' uncheck.
    ''' </summary>
    Private Sub Address_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAddressAll.CheckedChanged
        SelectAll(grd_Address, CheckBoxAddressAll.Checked)
    End Sub


    ''' <summary>
    ''' Adds one row for each attribute type in the transaction, skipping any type whose description
    ''' is empty. Each row carries the updated AttributeData object, which may be Nothing, along
    ''' with its changed-to and changed-from strings. Nothing is added when the server or its type
    ''' list is Nothing or empty.
    ''' </summary>
    Private Sub LoadAttributesInGrid(ByVal oCurrentGrid As AxGridWrapper, ByVal oMIVOTRAAttributeServer As MIVOTRAAttributeServer)
        If oMIVOTRAAttributeServer Is Nothing = False Then
            If oMIVOTRAAttributeServer.AttributeTypesInTransaction Is Nothing = False AndAlso oMIVOTRAAttributeServer.AttributeTypesInTransaction.Length > 0 Then
                For Each nAttributeTypeID As Integer In oMIVOTRAAttributeServer.AttributeTypesInTransaction
                    Dim oObject As Object = Nothing
                    Dim AttributeData As AttributeData = Nothing

                    ' GetAttributeForGrid may return Nothing. In that case the row is still added,
                    ' but with no attached AttributeData.
                    oObject = oMIVOTRAAttributeServer.GetAttributeForGrid(nAttributeTypeID, MIVOTRAAttributeServer.EAttributeCollectionType.MIVOTRAUpdatedData)
                    If oObject Is Nothing = False Then
                        AttributeData = CType(oObject, AttributeData)
                    End If

                    Dim sAttributeDescription As String = Me.Plugin.AttributeTypeServer.GetAttributeTypeDescription(nAttributeTypeID)

                    If Len(sAttributeDescription) > 0 Then
                        Dim oUpdateInfo As New UpdateInfo(sAttributeDescription, -1, 100, AttributeData)

                        With oUpdateInfo
                            .MIVOTRAChangedToValue = oMIVOTRAAttributeServer.BuildAttributeString(nAttributeTypeID, MIVOTRAAttributeServer.EAttributeCollectionType.MIVOTRAUpdatedData)
                            .MIVOTRAChangedFromValue = oMIVOTRAAttributeServer.BuildAttributeString(nAttributeTypeID, MIVOTRAAttributeServer.EAttributeCollectionType.MIVOTRAOriginalData)
                            ' The current value is shown only for an existing constituent. When
                            ' ConstituentID is zero or less, that column stays unset.
                            If ConstituentID > 0 Then
                                .SystemCurrentValue = oMIVOTRAAttributeServer.BuildAttributeString(nAttributeTypeID, MIVOTRAAttributeServer.EAttributeCollectionType.REAttributes)
                            End If
                            ' Every row added here starts with MIVOTRAIsInSelection set to True.
                            .MIVOTRAIsInSelection = True
                        End With

                        Call AddRow(oCurrentGrid, oUpdateInfo, True)
                    End If
                Next
            End If

            ' Column sizing is turned on even when no rows were added. Setting the parameter to
            ' Nothing affects only this method's local reference.
            oCurrentGrid.AutoAdjustColumnSize = True
            oMIVOTRAAttributeServer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' bIncludePreProfile is a local that is always True. The current and pre-profile attribute
    ''' arrays are loaded only for constituent servers whose transaction type matches the fixed
    ''' identifier. In every other case the server receives Nothing for both arrays, plus the
    ''' constituent's attributes when a constituent exists.
    ''' </summary>
    Private Function GetCurrentAttributeServer(ByVal eAttributeType As EAttributeServerType) As MIVOTRAAttributeServer
        Dim bIncludePreProfile As Boolean = True
        Dim oREAttributes As BBInterfaces.IBBAttributesAPI = Nothing
        Dim oMIVOTRACurrentAttributeData() As AttributeData = Nothing
        Dim oMIVOTRAPreProfileAttributeData() As AttributeData = Nothing

        Select Case eAttributeType
            Case EAttributeServerType.EConstituent
                ' The comparison ignores case, so the identifier matches whatever letter case the
                ' transaction type arrives in.
                If bIncludePreProfile AndAlso String.Equals("DCEAFCC7-0290-488e-A194-953DE66D6AAB", Me.Transaction.TransactionType, StringComparison.OrdinalIgnoreCase) Then
                    oMIVOTRACurrentAttributeData = Me.DataProvider.GetConstituentAttributes()

                    oMIVOTRAPreProfileAttributeData = Me.PreProfileUpdateDataProvider.GetConstituentAttributes()
                End If
                If Me.Constituent Is Nothing = False Then oREAttributes = Me.Constituent.Attributes
        End Select

        Return New MIVOTRAAttributeServer(Me.Plugin.AttributeTypeServer, oMIVOTRACurrentAttributeData, oMIVOTRAPreProfileAttributeData, oREAttributes)
    End Function

    ''' <summary>
    ''' Applies the selected attribute rows to the constituent and then removes them from the grid.
    ''' Only EConstituent assigns a grid and a tab page. Every path that reaches the end returns
    ''' True.
    ''' </summary>
    Private Function UpdateAttributes(ByVal eAttributeType As EAttributeServerType) As Boolean
        Dim oCurrentTabPage As TabPage = Nothing
        Dim oCurrentGrid As AxGridWrapper = Nothing
        Dim oAttribute As IBBAttribute = Nothing
        Dim oNewAttribute As IBBAttribute = Nothing
        Dim nAttributeType As BBInterfaces.bbAttributeTypes
        Dim sSingleAttributeValue As String
        Dim nCount As Integer
        Dim nValueCount As Integer
        Dim sAttributeValues() As String, sAttributeValue As String
        Dim bDeleteOriginal As Boolean
        Dim oMIVOTRAAttributeServer As MIVOTRAAttributeServer
        Dim nRowsToDelete As New List(Of Integer)

        Select Case eAttributeType
            Case EAttributeServerType.EConstituent
                oCurrentGrid = Me.grd_Attributes
                oCurrentTabPage = Me.TabPageAttributes
        End Select

        ' A tab with nothing pending counts as success, and no attribute server is built.
        If TabHasUpdates(oCurrentTabPage, oCurrentGrid) = False Then
            UpdateAttributes = True
            Exit Function
        End If

        ' The server is built fresh on every call, so its existing-attribute lookups see the
        ' constituent's attributes as they are now.
        oMIVOTRAAttributeServer = GetCurrentAttributeServer(eAttributeType)

        If oCurrentGrid.RowCount > 0 Then
            Dim i As Integer
            For i = 1 To oCurrentGrid.RowCount
                'There are different rows in the grid
                'If the row is not attribute, skip it. 
                If Len(oCurrentGrid.getText(i, 9)) > 0 Then
                    Dim bElementUpdate As Boolean = False
                    Dim oMIVOTRAAttributeData As AttributeData = Nothing

                    ' If deserialization yields Nothing, bElementUpdate stays False and the row is
                    ' left untouched.
                    oMIVOTRAAttributeData = FromXML(oCurrentGrid.getText(i, 9), GetType(AttributeData))
                    If Not (oMIVOTRAAttributeData Is Nothing) Then
                        bElementUpdate = (CBool(oCurrentGrid.getText(i, 1)) OrElse Me.IsBulkProcessing)
                    End If

                    If bElementUpdate Then
                        nAttributeType = CType(oMIVOTRAAttributeData.AttributeDataType, BBInterfaces.bbAttributeTypes)
                        Select Case nAttributeType
                            ' Looks for an attribute of the same type and trimmed value. If none
                            ' is found, a new attribute is added with the type id in field 2 and
                            ' the Boolean in field 3. If one is found, a non-empty cell updates
                            ' its value and an empty cell removes it from the constituent.
                            Case BBInterfaces.bbAttributeTypes.attBoolean  'ATT_BOOL = 5
                                Dim bUniqueAttributeType As Boolean
                                Dim sCurrentAttributeValue As String
                                bUniqueAttributeType = Me.Plugin.AttributeTypeServer.AttributeMustBeUnique(oMIVOTRAAttributeData.AttributeTypeID)
                                sCurrentAttributeValue = oCurrentGrid.getText(i, 3)
                                oNewAttribute = oMIVOTRAAttributeServer.ExistingConstitAttribute(oMIVOTRAAttributeData.AttributeTypeID, sCurrentAttributeValue.Trim, bUniqueAttributeType)
                                If oNewAttribute Is Nothing Then
                                    If (eAttributeType = EAttributeServerType.EConstituent) Then
                                        oAttribute = Me.Constituent.Attributes.Add
                                    End If
                                    oAttribute.Fields(CType(2, EattributeFields)) = oMIVOTRAAttributeData.AttributeTypeID
                                    oAttribute.Fields(CType(3, EattributeFields)) = GetBool(sCurrentAttributeValue.Trim)
                                Else
                                    If Len(sCurrentAttributeValue) > 0 Then
                                        oNewAttribute.Fields(CType(3, EattributeFields)) = GetBool(sCurrentAttributeValue.Trim)
                                    Else
                                        If (eAttributeType = EAttributeServerType.EConstituent) Then
                                            Me.Constituent.Attributes.Remove(oNewAttribute)
                                        End If
                                    End If
                                End If
                            Case BBInterfaces.bbAttributeTypes.attMultiSelect 'ATT_MULTISELECT = 6
                                ' Cells written by LoadAttributesEditor end with "; ", so the last
                                ' piece is blank and is skipped. For example, "Red; Blue; " splits
                                ' into "Red", " Blue" and " ", which gives two values.
                                sAttributeValues = oCurrentGrid.getText(i, 3).Split(";"c)
                                For nValueCount = 0 To sAttributeValues.Length - 1
                                    sAttributeValue = sAttributeValues(nValueCount)
                                    If sAttributeValue.Trim.Length > 0 Then
                                        bDeleteOriginal = Me.Plugin.AttributeTypeServer.AttributeMustBeUnique(oMIVOTRAAttributeData.AttributeTypeID)
                                        ' For a type that must be unique, the lookup and the
                                        ' written value both use the whole cell text rather than
                                        ' the current piece. The update-or-add step therefore
                                        ' repeats once for each non-blank piece.
                                        If bDeleteOriginal Then
                                            sSingleAttributeValue = oCurrentGrid.getText(i, 3)
                                            oNewAttribute = oMIVOTRAAttributeServer.ExistingConstitAttribute(oMIVOTRAAttributeData.AttributeTypeID, sSingleAttributeValue.Trim, bDeleteOriginal)

                                            If (Not (oNewAttribute Is Nothing)) Then
                                                oNewAttribute.Fields(CType(3, EattributeFields)) = sSingleAttributeValue.Trim
                                            Else
                                                'Update items added in the grid and attribtes with new values that came in from online form
                                                If (eAttributeType = EAttributeServerType.EConstituent) Then
                                                    oAttribute = Me.Constituent.Attributes.Add
                                                End If

                                                oAttribute.Fields(CType(2, EattributeFields)) = oMIVOTRAAttributeData.AttributeTypeID
                                                oAttribute.Fields(CType(3, EattributeFields)) = sSingleAttributeValue.Trim
                                            End If
                                        Else
                                            ' For a type that need not be unique, a piece is added
                                            ' only when no attribute with that trimmed value
                                            ' exists. Existing matches are left as they are.
                                            oNewAttribute = oMIVOTRAAttributeServer.ExistingConstitAttribute(oMIVOTRAAttributeData.AttributeTypeID, sAttributeValue.Trim, False)
                                            If (oNewAttribute Is Nothing) Then
                                                If (eAttributeType = EAttributeServerType.EConstituent) Then
                                                    oAttribute = Me.Constituent.Attributes.Add
                                                End If

                                                oAttribute.Fields(CType(2, EattributeFields)) = oMIVOTRAAttributeData.AttributeTypeID
                                                oAttribute.Fields(CType(3, EattributeFields)) = sAttributeValue.Trim
                                            End If
                                        End If
                                    End If
                                    ' oAttribute is cleared only after the whole row is done. A
                                    ' piece that matched an existing attribute can therefore still
                                    ' copy the comment onto an attribute added for an earlier
                                    ' piece.
                                    If oAttribute IsNot Nothing Then oAttribute.Fields(EattributeFields.COMMENTS) = oMIVOTRAAttributeData.Comments
                                Next nValueCount
                            Case Else
                                bDeleteOriginal = Me.Plugin.AttributeTypeServer.AttributeMustBeUnique(oMIVOTRAAttributeData.AttributeTypeID)
                                sSingleAttributeValue = oCurrentGrid.getText(i, 3)
                                ' A unique type is updated in place when a match is found, and
                                ' added otherwise. A non-unique type always gets a new attribute,
                                ' with no lookup at all.
                                If (bDeleteOriginal) Then
                                    oNewAttribute = oMIVOTRAAttributeServer.ExistingConstitAttribute(oMIVOTRAAttributeData.AttributeTypeID, sSingleAttributeValue.Trim, bDeleteOriginal)

                                    If (Not (oNewAttribute Is Nothing)) Then
                                        oNewAttribute.Fields(CType(3, EattributeFields)) = sSingleAttributeValue.Trim
                                    Else
                                        'Update items added in the grid and attribtes with new values that came in from online form
                                        If (eAttributeType = EAttributeServerType.EConstituent) Then
                                            oAttribute = Me.Constituent.Attributes.Add
                                        End If

                                        oAttribute.Fields(CType(2, EattributeFields)) = oMIVOTRAAttributeData.AttributeTypeID
                                        oAttribute.Fields(CType(3, EattributeFields)) = sSingleAttributeValue.Trim
                                    End If
                                Else
                                    If eAttributeType = EAttributeServerType.EConstituent Then
                                        oAttribute = Me.Constituent.Attributes.Add
                                        oAttribute.Fields(CType(2, EattributeFields)) = oMIVOTRAAttributeData.AttributeTypeID
                                        oAttribute.Fields(CType(3, EattributeFields)) = sSingleAttributeValue.Trim
                                    End If
                                End If
                        End Select
                        ' A new attribute keeps the online attribute's comment.
                        If oAttribute IsNot Nothing Then oAttribute.Fields(EattributeFields.COMMENTS) = oMIVOTRAAttributeData.Comments

                        ' The row is queued for deletion once it has been applied, whichever
                        ' branch ran.
                        nRowsToDelete.Add(i)

                        ' Clearing both references stops the next row's comment check from
                        ' reaching this row's attribute.
                        If (oAttribute Is Nothing = False) Then oAttribute = Nothing
                        If (oNewAttribute Is Nothing = False) Then oNewAttribute = Nothing
                    End If
                End If
            Next i
        End If

        If nRowsToDelete.Count > 0 Then
            ' Rows are deleted from the highest queued index down, so each deletion leaves the
            ' remaining indices valid. For example, queued rows 2 and 5 are deleted in the order
            ' 5, then 2.
            For nCount = (nRowsToDelete.Count - 1) To 0 Step -1
                oCurrentGrid.DeleteRow(nRowsToDelete(nCount))
            Next
        End If

        ' When every row has been applied and removed, the attributes tab is hidden.
        If oCurrentGrid.RowCount <= 0 Then
            'If there are no more attribtes. Then, hide
            'the tab page.
            HideTabPage(oCurrentTabPage)
        End If

        UpdateAttributes = True
    End Function

    ''' <summary>
    ''' Keeps the attributes grid's selection column in step with the "all" checkbox.
    ''' </summary>
    Private Sub CheckBoxAttributesAll_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAttributesAll.CheckedChanged
        SelectAll(Me.grd_Attributes, Me.CheckBoxAttributesAll.Checked)
    End Sub

    ''' <summary>
    ''' Build the Attributes Editor when opened from within a grid
    ''' </summary>
    ''' <param name="oCurrentGrid">Grid object pased into the function.  The grid event that calls this</param>
    ''' <param name="e">Grid Cell Click event.  Provided by the event calling this</param>
    ''' <returns>Boolean value: True unless the cell text was already set here.</returns>
    ''' <remarks>Creates Attributes Editor, reformats grid as needed with user's selected values</remarks>
    Private Function LoadAttributesEditor(ByVal oCurrentGrid As AxGridWrapper, ByVal e As __GridWrapper_CellClickEvent) As Boolean
        Dim sAttributeValue As String, sAttributeValues() As String
        Dim sb As StringBuilder
        Dim oAttributeEditor As frmAttributesEditor
        Dim bAllowCellUpdate As Boolean = True
        Dim oMIVOTRAAttributeData As AttributeData = Nothing

        ' Column 9 of the clicked row decides the editor. A row without AttributeData leaves the
        ' cell type unchanged and returns True.
        oMIVOTRAAttributeData = FromXML(oCurrentGrid.getText(e.lRow, 9), GetType(AttributeData))

        If (Not (oMIVOTRAAttributeData Is Nothing)) Then
            Select Case oMIVOTRAAttributeData.AttributeDataType
                ' Boolean cells get a Yes=1 / No=0 combo, and the current text is normalized
                ' through GetBool and GetYesNo. The method returns False because it has set the
                ' text itself.
                Case BBInterfaces.bbAttributeTypes.attBoolean
                    oCurrentGrid.set_CellType(e.lRow, 3, CType(2, sgColTypes))
                    oCurrentGrid.ComboClear(e.lRow, e.lCol)
                    oCurrentGrid.AddComboItemByCell(e.lRow, e.lCol, "Yes", 1)
                    oCurrentGrid.AddComboItemByCell(e.lRow, e.lCol, "No", 0)
                    bAllowCellUpdate = False
                    oCurrentGrid.setText(e.lRow, e.lCol, GetYesNo(GetBool(e.sText)))
                ' Multi-select cells open a dialog seeded with the current text split on ";". On
                ' OK the chosen values are joined with "; " after each one, so "A" and "B" become
                ' "A; B; ", and an empty choice clears the cell. On cancel the cell is left alone
                ' and True is returned.
                Case BBInterfaces.bbAttributeTypes.attMultiSelect
                    oCurrentGrid.set_CellType(e.lRow, 3, CType(0, sgColTypes))

                    oAttributeEditor = New frmAttributesEditor(e.sText.Split(";"c), oMIVOTRAAttributeData.AttributeTypeID, Me.Plugin.SessionContext)
                    If (oAttributeEditor.ShowDialog() = DialogResult.OK) Then
                        sAttributeValues = oAttributeEditor.AttributeValues
                        If (Not (sAttributeValues Is Nothing) AndAlso sAttributeValues.Length > 0) Then
                            sb = New StringBuilder
                            For Each sAttributeValue In sAttributeValues
                                sb.Append(String.Concat(sAttributeValue, "; "))
                            Next
                            bAllowCellUpdate = False
                            oCurrentGrid.setText(e.lRow, e.lCol, sb.ToString)
                        Else
                            bAllowCellUpdate = False
                            oCurrentGrid.setText(e.lRow, e.lCol, "")
                        End If
                    End If
                    ' The dialog is closed and disposed whatever its result was.
                    oAttributeEditor.Close()
                    oAttributeEditor.Dispose()
                ' The remaining data types only change the cell type of column 3. The text is left
                ' to the caller, so True is returned.
                Case 4
                    oCurrentGrid.set_CellType(e.lRow, 3, CType(5, sgColTypes))
                Case 3
                    oCurrentGrid.set_CellType(e.lRow, 3, CType(4, sgColTypes))
                Case 1, 2
                    oCurrentGrid.set_CellType(e.lRow, 3, CType(1, sgColTypes))
            End Select
        End If

        ' A False result tells the calling grid event that the cell text was already set here, so
        ' it must not apply its own update.
        LoadAttributesEditor = bAllowCellUpdate
    End Function
End Class
