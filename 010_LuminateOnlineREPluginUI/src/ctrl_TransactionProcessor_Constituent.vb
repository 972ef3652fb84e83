' Declares the state and child controls of a user control that implements the plugin
' transaction-processor and resolve-and-continue interfaces, and builds its preferred-address
' comparison grid. LoadAddressGrid fills each row of grd_Address with three values: a changed-from
' value from PreProfileUpdateDataProvider, a changed-to value from DataProvider, and the value now
' saved on the loaded constituent. It can also add phone rows, and it ends by calling
' SetPrimaryAddressOptions and filling the address-type dropdown. SetPrimaryAddressOptions works
' out which address options are enabled and checked. It depends on whether a constituent is loaded
' and on the add-new and make-primary choices. The two radio-button handlers rerun it and then
' call SetUserModified.
Imports Eltelix.CoreUI
Imports Eltelix.CoreUI.Controls
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.ConstitUI
Imports Eltelix.PIA.RE7.DefaultsUI7
Imports Eltelix.PIA.RE7.EventData
Imports Eltelix.PIA.RE7.REAPI
Imports Eltelix.PIA.RE7.REQUEX
Imports Eltelix.PIA.RE7.RELibA
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.PIA.RE7.RELibUI
Imports Eltelix.WebServices.Adapter.RE
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows.Forms

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<System.CLSCompliant(False)>
Partial Public Class ctrl_TransactionProcessor_Constituent
    Inherits UserControl
    Implements Eltelix.PIA.RE7.BBInterfaces.IBBMoveServer
    Implements IPluginTransactionProcessor
    Implements ISupportsResolveAndContinue

    ''' <summary>
    ''' Events required by IPluginTransactionProcessor, through which the host learns that this
    ''' control is closing, needs a reload, or that the transaction's deleted or processed state
    ''' changed.
    ''' </summary>
    Public Event ControlClosing As IPluginTransactionProcessor.ControlClosingEventHandler Implements IPluginTransactionProcessor.ControlClosing
    Public Event ReloadControl As IPluginTransactionProcessor.ReloadControlEventHandler Implements IPluginTransactionProcessor.ReloadControl
    Public Event TransactionDeletedChanged As IPluginTransactionProcessor.TransactionDeletedChangedEventHandler Implements IPluginTransactionProcessor.TransactionDeletedChanged
    Public Event TransactionProcessChanged As IPluginTransactionProcessor.TransactionProcessChangedEventHandler Implements IPluginTransactionProcessor.TransactionProcessChanged

    Private mPrimaryOrg As COrganization2
    Private mbPrimBusIsConstit As Boolean
    Private mbPrimaryOrganizationNameIsInTransaction As Boolean
    Private mbCreatedNewSpouse As Boolean
    Private moSpouse As CIndividual2
    Private miMatchGridCurrentRow As Integer
    Private mbCreatedNewConstituent As Boolean
    Private mbAutoCompleteTransaction As Boolean
    Private CMetaRecord As CRecord
    Private mbNewRecord As Boolean
    Private mbFormReleased As Boolean
    Private mbFormLoaded As Boolean
    Private mbBypassSaveOnClose As Boolean
    Private save_doMerge As Boolean
    Const AUTO_ADD_CODETABLE_ENTRY As Boolean = True
    Private mbNeedsLinking As Boolean
    Private mbNeedsUnlinking As Boolean

    Private Const Changed As String = "Changed"
    Private Const Removed As String = "Removed"
    Private Const Added As String = "Added"

    Private Const AUTO_MATCH_NO_UPDATES As String = "There are no differences between the new constituent record and the auto-matched constituent record."
    Private moCurrentConstit As CRecord
    Private _OldConstitData As Eltelix.WebServices.Adapter.RE.LO.Data.ConstitData

    Private Const DEFAULT_STATUS_BAR_TEXT As String = "Luminate Online Constituent"
    Private Const DATA_NOT_FOUND As String = "Data Not Found"
    Private Const PLUGIN_HAS_NO_UPDATES_TEXT As String = "There are no differences between this update and the constituent record."
    Private Const RESET_LINK_CONSTITUENT As String = "Are you sure you wish to reset this constituent link?"
    ''' <summary>
    ''' Link-state captions, each paired with the tooltip text that follows.
    ''' </summary>
    Private Const LINKING_AUTOMATCHED As String = "Auto-matched"
    Private Const LINKING_LINKED As String = "Linked"
    Private Const LINKING_DUPLICATESFOUND As String = "Duplicates found"
    Private Const TOOLTIP_TEXT_AUTOMATCHED As String = "The constituent was auto-matched" & vbCrLf & "based on the criteria set in the options."
    Private Const TOOLTIP_TEXT_LINKED As String = "The constituent has been explicitly linked."
    Private Const TOOLTIP_TEXT_DUPLICATESFOUND As String = "The constituent could not be matched." & vbCrLf & "Multiple records were found based on the criteria set in the options."
    Private Const TRANSACTION_DIRTY_ALERT As String = "This constituent has changed. Do you wish to use this changed data?" & vbCrLf & "Selecting 'No' will revert back to the unmodified constituent data."
    Private Const StaticnumDuplicatePhoneOption As Integer = 249
    Private Const SbrDuplicatePhoneOption As Integer = 222
    Private Const SbrDuplicateEmailOption As Integer = 223

    Private mbTransactionIsDirty As Boolean

    Private mbHasUnprocessedUpdates As Boolean

    Private moConstituentHelper As ConstituentHelper

    Private components As System.ComponentModel.IContainer

    Private Grid_Matching As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
    Private ProgressBar1 As System.Windows.Forms.ProgressBar
    Private ToolStrip_Profile As System.Windows.Forms.ToolStrip
    Private ToolStripButton_Profile_DeleteTran As System.Windows.Forms.ToolStripButton
    Private ToolStripButton_Profile_Close As System.Windows.Forms.ToolStripButton
    Private ToolStripButton_Profile_RecordLinking As System.Windows.Forms.ToolStripDropDownButton
    Private ToolStrip_Update As System.Windows.Forms.ToolStrip
    Private ToolStripButton_Update_SaveClose As System.Windows.Forms.ToolStripButton
    Private ToolStripButton_Update_OpenConstit As System.Windows.Forms.ToolStripButton
    Private ToolStripButton_Update_Close As System.Windows.Forms.ToolStripButton
    Private ToolStrip_Search As System.Windows.Forms.ToolStrip
    Private ToolStripDropDownButton_Search_LinkConstit As System.Windows.Forms.ToolStripDropDownButton
    Private ToolStripMenuItem_Search_LinkNew As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem_LinkSelected As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripButton_LinkSelected As System.Windows.Forms.ToolStripButton
    Private ToolStripButton_Search_OpenConstit As System.Windows.Forms.ToolStripButton
    Private ToolStripButton_Search_ClearCriteria As System.Windows.Forms.ToolStripButton
    Private ToolStripButton_Search_Close As System.Windows.Forms.ToolStripButton
    Private ToolStripButton_Profile_Complete As System.Windows.Forms.ToolStripSplitButton
    Private ToolStripButton_Profile_CompleteAndOpen As System.Windows.Forms.ToolStripButton
    Private ToolStripMenuItem_DoNotMarkCompleted As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem_MarkCompleted As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Private ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Private ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Private ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Private ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Private ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Private RemoveRelationshipToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private DeleteTransactionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private StatusStrip1 As System.Windows.Forms.StatusStrip
    Private ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Private ToolStripMenuItem_Profile_Find As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem_Profile_OpenConstit As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripMenuItem_Profile_Unlink As System.Windows.Forms.ToolStripMenuItem
    Private ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Private ToolStripMenuItem_Profile_CreateNewAndProcess As System.Windows.Forms.ToolStripMenuItem
    Private TabControl2 As System.Windows.Forms.TabControl
    Private TabPageMain As AxHostTabPage
    Private ButtonSearch As System.Windows.Forms.Button
    Private CheckBoxMatchExact As System.Windows.Forms.CheckBox
    Private CheckBoxIncludeDeceased As System.Windows.Forms.CheckBox
    Private CheckBoxIncludeInactive As System.Windows.Forms.CheckBox
    Private LabelSearchTitle As System.Windows.Forms.Label
    Private PanelMatching As System.Windows.Forms.Panel
    Private PanelMatchingParent As System.Windows.Forms.Panel
    Private LabelConstitName As System.Windows.Forms.Label
    Private LabelSearchCriteria As System.Windows.Forms.Label
    Private ImageList1 As System.Windows.Forms.ImageList
    Private ImageList2 As System.Windows.Forms.ImageList
    Private pnl_Top As System.Windows.Forms.Panel
    Private TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelAutoMatch_Constit As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ConstitNameToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents lblTableLayoutSpacer As Label
    Friend WithEvents lnkViewMatches As LinkLabel
    ''' <summary>
    ''' The grid LoadAddressGrid fills. Each row compares one preferred-address field, or one phone,
    ''' across the prior data, the incoming data and the saved record.
    ''' </summary>
    Private WithEvents grd_Address As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper
    Private WithEvents PanelPrimAddressShared As Panel
    Private WithEvents CheckBoxUpdateSharedPrimAddress As CheckBox
    Private WithEvents ddAddressType As ComboBox
    Private WithEvents chk_MakeNewPrimAddr As CheckBox
    Private WithEvents opt_MakePrefAddr As RadioButton
    Private WithEvents opt_AddNewAddress As RadioButton
    Private WithEvents PrevAddrTypeLabel As Label

    ''' <summary>
    ''' Returns the preferred address of the loaded constituent, or Nothing when no constituent is
    ''' loaded, so callers must check for Nothing before reading fields.
    ''' </summary>
    Private Function PrimaryAddress() As CConstitAddress
        If Constituent IsNot Nothing Then
            Return Constituent.PreferredAddress
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Adds one grid row per preferred-address field of the incoming data. When Plugin.AtLeastRE794
    ''' is false it also adds one row per phone on the incoming primary address record. Finally it
    ''' sets the address option controls and the address-type dropdown.
    ''' </summary>
    Private Sub LoadAddressGrid()
        Dim category As ConstituentDataProvider.EConstituentFieldCategories = ConstituentDataProvider.EConstituentFieldCategories.EFldCatPreferredAddress
        Dim fields() As ConstituentDataProvider.EConstituentFieldsDorrivo = ConstituentDataProvider.GetFieldsForCategory(category)
        PrimaryAddress()
        Dim grid As AxEltelix.PIA.RE7.LO_SCWrap.AxGridWrapper = grd_Address
        Dim metaObject As Eltelix.PIA.RE7.BBInterfaces.IBBDataObject = MetaObjectForCategory(ConstituentDataProvider.EConstituentFieldCategories.EFldCatPreferredAddress)
        Dim isSharedAddress As Boolean
        ' The panel shows only when this preferred-address field is truthy. With no constituent or
        ' no preferred address, isSharedAddress keeps its default False and the panel stays
        ' hidden.
        If PrimaryAddress() IsNot Nothing Then
            isSharedAddress = CBool(PrimaryAddress().Fields(CType(32, Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields)))
        End If
        PanelPrimAddressShared.Visible = isSharedAddress
        ' An empty or Nothing field list adds no field rows, but the phone rows and option setup
        ' below still run.
        If fields IsNot Nothing AndAlso fields.Count() > 0 Then
            For Each field As ConstituentDataProvider.EConstituentFieldsDorrivo In fields
                Dim fieldID As Integer = ConstituentDataProvider.GetRERecordIDFromDorrivoID(field, False)
                ' Fields with no positive RE record ID get no row, because the display text and
                ' the saved value are both looked up by that ID.
                If fieldID > 0 Then
                    Dim info As New UpdateInfo(metaObject.MetaField.DisplayText(fieldID), CInt(field), CInt(category))
                    With info
                        ' Changed-from values are only filled when a prior data provider exists;
                        ' otherwise the row has no previous value.
                        If PreProfileUpdateDataProvider IsNot Nothing Then
                            If field = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessAddressLine1 Then
                                .MIVOTRAChangedFromValue = PreProfileUpdateDataProvider.GetAddressLines(ConstituentDataProvider.EAddressType.PrimaryBusiness)
                            ElseIf field = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressLine1 Then
                                .MIVOTRAChangedFromValue = PreProfileUpdateDataProvider.GetAddressLines(ConstituentDataProvider.EAddressType.Preferred)
                            Else
                                .MIVOTRAChangedFromValue = PreProfileUpdateDataProvider.GetFieldById(field, 0, Nothing, "")
                            End If
                        End If
                        If field = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldBusinessAddressLine1 Then
                            .MIVOTRAChangedToValue = DataProvider.GetAddressLines(ConstituentDataProvider.EAddressType.PrimaryBusiness)
                        ElseIf field = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressLine1 Then
                            .MIVOTRAChangedToValue = DataProvider.GetAddressLines(ConstituentDataProvider.EAddressType.Preferred)
                        Else
                            .MIVOTRAChangedToValue = DataProvider.GetFieldById(field, 0, Nothing, "")
                        End If
                        .MIVOTRAIsInSelection = True
                        ' Country and send-mail rows start selected only when the incoming value
                        ' is non-empty. For example, a blank incoming country gives a row that is
                        ' not in the selection, while every other field row starts selected.
                        If field = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressCountry OrElse field = ConstituentDataProvider.EConstituentFieldsDorrivo.EFldPreferredAddressSendMailToThisAddress Then
                            .MIVOTRAIsInSelection = Not String.IsNullOrEmpty(.MIVOTRAChangedToValue)
                        End If
                        ' The current saved value is shown only for a constituent that exists in
                        ' the database (ConstituentID > 0) and has a preferred address. New
                        ' records leave it unset.
                        If Constituent IsNot Nothing AndAlso Constituent.PreferredAddress IsNot Nothing AndAlso ConstituentID > 0 Then
                            .SystemCurrentValue = CStr(Constituent.PreferredAddress.Fields(CType(fieldID, Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields)))
                        End If
                    End With
                    AddRow(grid, info, True)
                End If
            Next
        End If
        If Not Me.Plugin.AtLeastRE794 Then
            Dim primaryAddressRecord As AddressData = DataProvider.GetPrimaryAddressRecord()
            If primaryAddressRecord IsNot Nothing AndAlso primaryAddressRecord.Phones IsNot Nothing Then
                For Each phone As PhoneData In primaryAddressRecord.Phones
                    If phone IsNot Nothing Then
                        Dim currentValue As String = String.Empty
                        Dim sharedStatus As String = String.Empty
                        Dim previousValue As String = String.Empty
                        Dim rePhone As Eltelix.PIA.RE7.BBInterfaces.IBBPhone
                        Dim phoneInfo As UpdateInfo
                        Dim previousPhone As PhoneData
                        ' The previous phone is looked up by phone type on the preferred address
                        ' of the prior data. If formatting throws, the raw number is used instead,
                        ' so a bad number never aborts the grid load.
                        If PreProfileUpdateDataProvider IsNot Nothing Then
                            previousPhone = PreProfileUpdateDataProvider.GetPhoneDataByType(phone.Phone_type, ConstituentDataProvider.EAddressType.Preferred)
                            If previousPhone IsNot Nothing Then
                                Try
                                    previousValue = modPlugin.FormatPhone(Me.Plugin, previousPhone.Phone_type, previousPhone.Phone_number)
                                Catch ex As Exception
                                    previousValue = previousPhone.Phone_number
                                End Try
                            End If
                        End If
                        ' The previous value is passed to the lookup along with the type, so it
                        ' can help pick the saved phone that matches the one being compared.
                        rePhone = LO.ConstituentProcessor.GetConstituentPhoneByType(PrimaryAddress(), phone.Phone_type, False, previousValue, 0)
                        If rePhone IsNot Nothing Then
                            currentValue = CStr(rePhone.Fields(CType(2, Eltelix.PIA.RE7.BBInterfaces.EPhonesFields)))
                            If currentValue IsNot Nothing Then
                                ' Values containing "@" are lower-cased so that email-like entries
                                ' compare the same regardless of case.
                                If currentValue.Contains("@") Then
                                    currentValue = currentValue.ToLower()
                                End If
                                ' A non-zero value in this phone field overrides the stored shared
                                ' status with the text "Cannot be Shared". Otherwise the stored
                                ' status text is shown as is.
                                If Val(rePhone.Fields(CType(8, Eltelix.PIA.RE7.BBInterfaces.EPhonesFields))) <> 0 Then
                                    sharedStatus = "Cannot be Shared"
                                Else
                                    sharedStatus = CStr(rePhone.Fields(CType(7, Eltelix.PIA.RE7.BBInterfaces.EPhonesFields)))
                                End If
                            End If
                            ' The reference to the saved phone object is released once its values
                            ' have been copied into local strings.
                            rePhone = Nothing
                        End If
                        ' The row header joins PhoneTypeHeader with the phone type, giving each
                        ' phone type its own row. Phone rows are always selected.
                        phoneInfo = New UpdateInfo(PhoneTypeHeader & phone.Phone_type, 1008, 20)
                        With phoneInfo
                            .MIVOTRAIsInSelection = True
                            .SharedPhoneStatus = sharedStatus
                            .MIVOTRAChangedFromValue = previousValue
                            ' As with the previous value, a formatting failure falls back to the
                            ' raw incoming number.
                            Try
                                .MIVOTRAChangedToValue = modPlugin.FormatPhone(Me.Plugin, phone.Phone_type, phone.Phone_number)
                            Catch ex As Exception
                                .MIVOTRAChangedToValue = phone.Phone_number
                            End Try
                            .SystemCurrentValue = currentValue
                        End With
                        AddRow(grd_Address, phoneInfo, True)
                    End If
                Next
            End If
        End If
        ' Options are set after the rows are added. The code table must be loaded before the
        ' dropdown text is assigned, so that the assigned text can match a loaded entry.
        SetPrimaryAddressOptions()
        CodeTable.LoadCodeTableDD(Me.Plugin, ddAddressType, CType(5015, Eltelix.PIA.RE7.BBInterfaces.ECodeTableNumbers), 0)
        ' The dropdown starts at the saved preferred address's type. With no constituent or no
        ' preferred address it defaults to "Home".
        If Constituent IsNot Nothing AndAlso Constituent.PreferredAddress IsNot Nothing Then
            ddAddressType.Text = CStr(Constituent.PreferredAddress.Fields(CType(14, Eltelix.PIA.RE7.BBInterfaces.ECONSTIT_ADDRESSFields)))
        Else
            ddAddressType.Text = "Home"
        End If
        grid.AutoAdjustColumnSize = True
    End Sub

    ''' <summary>
    ''' Recomputes the enabled and checked states of the address options. It runs after the grid
    ''' loads and again whenever either address radio button changes.
    ''' </summary>
    Private Sub SetPrimaryAddressOptions()
        ' A constituent counts as missing when none is loaded or when this record field is blank
        ' or whitespace.
        Dim noConstituent As Boolean = Constituent Is Nothing OrElse String.IsNullOrWhiteSpace(CStr(Constituent.Fields(CType(5, Eltelix.PIA.RE7.BBInterfaces.ERECORDSFields))))
        ddAddressType.Enabled = Not noConstituent
        chk_MakeNewPrimAddr.Enabled = Not noConstituent
        CheckBoxUpdateSharedPrimAddress.Enabled = Not noConstituent
        opt_AddNewAddress.Enabled = Not noConstituent
        PrevAddrTypeLabel.Enabled = Not noConstituent
        ' The lines below overwrite the enabled state of the make-primary box, the previous-type
        ' label and the dropdown. The no-constituent check above therefore decides only the
        ' shared-update box and the add-new option.
        Dim addNewAddress As Boolean = opt_AddNewAddress.Checked
        chk_MakeNewPrimAddr.Enabled = addNewAddress
        PrevAddrTypeLabel.Enabled = addNewAddress
        PanelPrimAddressShared.Enabled = Not addNewAddress
        ' Adding a new address leaves the existing shared address untouched, so the shared-update
        ' box is cleared and its panel disabled.
        If addNewAddress Then
            CheckBoxUpdateSharedPrimAddress.Checked = False
        End If
        ' Writing this value back clears a leftover make-primary check whenever add-new is off.
        ' For example, add-new off with the box checked gives a cleared box and a disabled
        ' dropdown; add-new on with the box checked keeps both active.
        Dim makeNewPrimary As Boolean = addNewAddress AndAlso chk_MakeNewPrimAddr.Checked
        chk_MakeNewPrimAddr.Checked = makeNewPrimary
        ddAddressType.Enabled = makeNewPrimary
    End Sub

    ''' <summary>
    ''' Reapplies the option rules and flags the transaction as changed by the user.
    ''' </summary>
    Private Sub opt_AddNewAddress_CheckedChanged(sender As Object, e As EventArgs) Handles opt_AddNewAddress.CheckedChanged
        SetPrimaryAddressOptions()
        SetUserModified()
    End Sub

    Private Sub opt_MakePrefAddr_CheckedChanged(sender As Object, e As EventArgs) Handles opt_MakePrefAddr.CheckedChanged
        ' The shared-update box follows the make-preferred option. This is set before
        ' SetPrimaryAddressOptions runs, which clears the box again if add-new is checked.
        CheckBoxUpdateSharedPrimAddress.Checked = opt_MakePrefAddr.Checked
        SetPrimaryAddressOptions()
        SetUserModified()
    End Sub

End Class
