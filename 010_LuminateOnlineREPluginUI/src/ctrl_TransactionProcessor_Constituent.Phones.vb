' Writes an incoming phone or email value onto the constituent's phones, following the database's
' duplicate-phone business rule. GetSPhoneType is the entry point. It classifies the type as email
' or phone through the type mapping tables and counts existing phones of that type with
' GetConstituentPhoneByType. It then does one of four things: promotes a matching address phone
' through SwapPhoneSequence, overwrites the first existing phone, adds a new phone at sequence 1,
' or drops the value. It prompts the user for this choice unless the form is in
' resolve-and-continue mode. IncrementPhoneSequence and IsPrimaryPhoneType keep address-phone
' sequences and primary flags consistent, and the remaining members are small helpers plus a
' cached primary business lookup.
Option Explicit On
Option Infer Off

#Region "Options and Imports"
Imports System
Imports System.Diagnostics
Imports System.Math
Imports Eltelix
Imports Eltelix.PIA
Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.Common
Imports Eltelix.PIA.RE7.ConstitUI
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConfigData
Imports Eltelix.PIA.RE7.SuperData7_2
Imports Eltelix.WebServices.DTO
Imports Eltelix.WebServices.DTO.FieldInfoDTO
Imports LuminateOnlineREPluginUI.Core.ComboHelper
Imports LuminateOnlineREPluginUI.Core.EnumHelper
Imports LuminateOnlineREPluginUI.ModuleREUtility
Imports Eltelix.Web.Content.Common
Imports LuminateOnlineREPluginUI.TransactionProcessor.Constituent.TPConstituent
Imports LuminateOnlineREPluginUI.TransactionProcessor
Imports LuminateOnlineREPluginUI.ConstitExtensions
Imports Eltelix.PIA.RE7.RELibB
#End Region

Partial Public Class ctrl_TransactionProcessor_Constituent
    Inherits System.Windows.Forms.UserControl

#Region "Controls"
    ''' <summary>
    ''' Its Checked state is what Bio_CheckedChanged passes to SelectAll for grd_BioBefore, so
    ''' toggling it selects or clears every row of that grid.
    ''' </summary>
    Private WithEvents CheckBoxBioAll As System.Windows.Forms.CheckBox
#End Region

#Region "Constants"
#End Region

#Region "Sender Organizations"

#End Region

#Region "Duplicate Phone number handling"

    ''' <summary>
    ''' Always returns sPhoneType unchanged; the real work is the side effect on the constituent's
    ''' phone collection, where sData is written as the number unless the update is rejected or an
    ''' existing matching phone was promoted instead.
    ''' </summary>
    Private Function GetSPhoneType(ByVal sData As String, ByVal sPhoneType As String, ByVal constituentRecord As CRecord) As String
        Dim sEntityType As String
        Dim oPhones As CConstitPhones
        Dim oIBBPhone As IBBPhone
        Dim numberOfPhones As Integer = 0

        Dim oCodeTables As New CCodeTablesServer
        oCodeTables.Init(Me.Plugin.SessionContext)

        Dim systemBusRule As IBBSystemBusinessRule = New CBBSystemBusinessRule
        systemBusRule.Init(Me.Plugin.SessionContext)
        ' Holds the duplicate rule chosen below; the email rule is used only when GetEntityType
        ' reports "Email", and the phone rule covers every other result, including an empty string
        ' for unmapped types.
        Dim duplicatePhoneOption As EST_DuplicatePhoneOption
        ' Now we need to determine if this is an Email or a Phone
        sEntityType = Me.GetEntityType(sPhoneType)
        If sEntityType = "Email" Then
            duplicatePhoneOption = oCodeTables.StaticGetItemID(StaticnumDuplicatePhoneOption, systemBusRule.GetRule(SbrDuplicateEmailOption))
            ' Lowercased here because sEntityType is only used from now on inside user messages.
            sEntityType = "email"
        Else
            duplicatePhoneOption = oCodeTables.StaticGetItemID(StaticnumDuplicatePhoneOption, systemBusRule.GetRule(SbrDuplicatePhoneOption))
            sEntityType = "phone"
        End If
        oIBBPhone = Nothing
        ' numberOfPhones must start at zero, because GetConstituentPhoneByType only returns the
        ' first match when the counter is zero on entry and adds to it rather than resetting it.
        oPhones = Constituent.Phones()
        numberOfPhones = 0
        oIBBPhone = Me.GetConstituentPhoneByType(oPhones, sPhoneType, numberOfPhones)
        Dim hasNecessaryAddressPhoneRecords As Boolean = False

        ' Promotion is tried only under the two skip options and only when two or more phones of
        ' the type exist; a True result means the number is already at sequence 1 on the preferred
        ' address, and every later write is skipped.
        If (duplicatePhoneOption = EST_DuplicatePhoneOption.SbrDuplicatePhoneSkipApprovalRequired Or duplicatePhoneOption = EST_DuplicatePhoneOption.SbrDuplicatePhoneSkipNoApprovalRequired) AndAlso numberOfPhones > 1 Then
            hasNecessaryAddressPhoneRecords = CType(SwapPhoneSequence(constituentRecord.PreferredAddress.Phones, sData, sPhoneType, constituentRecord), Boolean)
        End If

        ' This branch only applies under the approval-required option with at least one existing
        ' phone. With zero phones it falls through to the ElseIf below and a new phone is added.
        If (duplicatePhoneOption = EST_DuplicatePhoneOption.SbrDuplicatePhoneSkipApprovalRequired) AndAlso numberOfPhones > 0 AndAlso Not hasNecessaryAddressPhoneRecords Then
            'SbrDuplicatePhoneSkipApprovalRequired equals none.
            If Not oIBBPhone Is Nothing AndAlso numberOfPhones = 1 AndAlso ResolveAndContinueFormDisplayMode <> EResolveAndContinueFormDisplayMode.ResolveAndContinue Then 'duplicate intended to be overwritten
                If MsgBox("Your " & sPhoneType & " settings don't allow duplicate types. " &
                        "Because you only have one entry on record, do you wish to overwrite the existing value for '" & sPhoneType & "'?",
                        MsgBoxStyle.YesNo, Plugin.SessionContext.MsgBoxCaption) = MsgBoxResult.No Then
                    oIBBPhone = Nothing
                End If
            ElseIf Not oIBBPhone Is Nothing AndAlso numberOfPhones > 1 Then 'dialog popped for email, phone and if SbrDuplicatePhoneSkipApprovalRequired option equals none
                ' Fax and web address types default to overwriting the first entry: in
                ' resolve-and-continue mode AndAlso skips the prompt and oIBBPhone is kept.
                If sPhoneType = "Fax" OrElse sPhoneType = "Web address" Then
                    If ResolveAndContinueFormDisplayMode <> EResolveAndContinueFormDisplayMode.ResolveAndContinue AndAlso MsgBox("Your " & sEntityType & " settings don't allow duplicate types. " &
                            "Do you wish to reject the update for '" & sPhoneType & "'? Selecting No will overwrite the first entry.",
                            MsgBoxStyle.YesNo, Plugin.SessionContext.MsgBoxCaption) = MsgBoxResult.Yes Then
                        oIBBPhone = Nothing
                    End If
                Else
                    ' For other types the defaults are reversed: in resolve-and-continue mode
                    ' OrElse short-circuits and the update is rejected without a prompt.
                    If ResolveAndContinueFormDisplayMode = EResolveAndContinueFormDisplayMode.ResolveAndContinue OrElse MsgBox("Your " & sEntityType & " settings don't allow duplicate types. " &
                            "Do you wish to reject the update for '" & sPhoneType & "'? Selecting No will prompt for manual editing.",
                            MsgBoxStyle.YesNo, Plugin.SessionContext.MsgBoxCaption) = MsgBoxResult.Yes Then
                        oIBBPhone = Nothing
                    End If
                End If
            End If
        ElseIf Not hasNecessaryAddressPhoneRecords Then
            ' User may want to overwrite primary with existing secondary.
            Dim response As MsgBoxResult = MsgBoxResult.Yes

            ' Under the no-approval option, Yes later adds a new phone and Cancel rejects; both
            ' clear oIBBPhone here. No keeps the first existing phone so it is overwritten. In
            ' resolve-and-continue mode response stays Yes, so a new phone is added, as it is for
            ' any other rule option.
            If (duplicatePhoneOption = EST_DuplicatePhoneOption.SbrDuplicatePhoneSkipNoApprovalRequired) AndAlso numberOfPhones > 0 Then
                If ResolveAndContinueFormDisplayMode <> EResolveAndContinueFormDisplayMode.ResolveAndContinue Then
                    response = MsgBox("A duplicate " & sPhoneType & " type of '" & sPhoneType & "' may be added to constituent record. " &
                                    "Please select Yes to add, No to overwrite, Cancel to reject the update.",
                                    MsgBoxStyle.YesNoCancel, Plugin.SessionContext.MsgBoxCaption)
                    If response = MsgBoxResult.Yes OrElse response = MsgBoxResult.Cancel Then
                        oIBBPhone = Nothing
                    End If
                End If
            End If

            ' Yes is also the result when no prompt was shown. So under the approval-required
            ' option with no existing phone, or under any option other than the two skip options,
            ' a new phone is always added.
            If response = MsgBoxResult.Yes Then
                oIBBPhone = oPhones.Add()
                oIBBPhone.Fields(EPhonesFields.PHONE_TYPE) = sPhoneType
                'update the sequence of all of the old address phones, the new one gets sequence 1
                IncrementPhoneSequence(constituentRecord.PreferredAddress.Phones)
                ' IncrementPhoneSequence shifts every preferred-address phone by one regardless of
                ' type (1,2 become 2,3), leaving sequence 1 free for the new phone.
                oIBBPhone.Fields(EPhonesFields.SEQUENCE) = 1

                ' Checked after the Add, so it depends only on whether some existing phone of this
                ' type already carries the primary flag; if none does, the new phone stays
                ' non-primary.
                If IsPrimaryPhoneType(constituentRecord, sPhoneType) Then
                    Dim phones As CConstitPhones = CType(constituentRecord.Phones(), CConstitPhones)

                    ' Field 2 is compared with the phone type here; clearing every current primary
                    ' of the type leaves the new phone as the only primary of that type.
                    For Each phone As IBBDataObject In phones
                        If CBool(phone.Fields(EPhonesFields.PRIMARY_FLAG)) _
                            AndAlso CStr(phone.Fields(2)) = sPhoneType Then
                            phone.Fields(EPhonesFields.PRIMARY_FLAG) = False
                        End If
                    Next

                    oIBBPhone.Fields(EPhonesFields.PRIMARY_FLAG) = True
                End If
            End If
        End If

        oPhones = Nothing
        ' oIBBPhone is the first existing phone (overwrite) or the newly added one; Nothing means
        ' rejected. A promoted match also skips the write, so the promoted number is not
        ' duplicated.
        If Not oIBBPhone Is Nothing Then
            If Not hasNecessaryAddressPhoneRecords Then
                oIBBPhone.Fields(EPhonesFields.NUMBER1) = sData
                oIBBPhone = Nothing
                ' Makes sure the phone type exists in the phone type code table so the saved phone
                ' refers to a known entry.
                CodeTable.EnsureTableEntry(Plugin, ECodeTableNumbers.PhoneType, sPhoneType, False, True)
            End If
        End If

        Return sPhoneType
    End Function

    ''' <summary>IncrementPhoneSequence increases the sequence number by 1.</summary>
    ''' <param name="phones">The phones belonging to an address</param>
    ''' <remarks>When a new phone is added to an existing address, the current phones must have their sequence incremented by one.</remarks>
    Public Shared Sub IncrementPhoneSequence(phones As CConstitAddressPhones)
        ' Used when a new phone takes sequence 1. A blank or missing sequence counts as 1, so it
        ' becomes 2, ranking it just behind the new phone.
        For Each phone As CConstitAddressPhone In phones
            If phone.Fields(ECONSTIT_ADDRESS_PHONEFields.SEQUENCE) IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CStr(phone.Fields(ECONSTIT_ADDRESS_PHONEFields.SEQUENCE))) Then
                phone.Fields(ECONSTIT_ADDRESS_PHONEFields.SEQUENCE) = CInt(phone.Fields(ECONSTIT_ADDRESS_PHONEFields.SEQUENCE)) + 1
            Else
                phone.Fields(ECONSTIT_ADDRESS_PHONEFields.SEQUENCE) = 2
            End If
        Next
    End Sub
    ''' <summary>Modifies the sequence value in the ConstitAddressPhone and the Primary_Flag in the ConstitPhone for a specific phone with the provided number, if necessary.</summary>
    ''' <param name="phones">The ConstitAddressPhones to be checked for the provided number.</param>
    ''' <param name="currentPhone">The phone number which is current being updated.</param>
    ''' <param name="phoneType">The type of the phone being updated.</param>
    ''' <param name="constituent">The constituent whose phones are being updated.</param>
    ''' <returns>True if the phone with the provided number is now in the first place.</returns>
    ''' <remarks>This is called when overwriting a duplicate phone. If the phone type is a primary type, the phone with the provided number
    ''' becomes the primary phone of that type.</remarks>
    Public Shared Function SwapPhoneSequence(phones As CConstitAddressPhones, currentPhone As String, phoneType As String, constituent As CRecord)
        ' The function has no declared return type, so this Boolean is returned boxed;
        ' GetSPhoneType converts it back with CType.
        Dim boolResult As Boolean = False
        Try
            ' Primary flags are adjusted before, and independently of, the address-phone search.
            ' The phone of this type whose field 3 equals currentPhone becomes primary and others
            ' of the type lose the flag, even when no address phone matches.
            If IsPrimaryPhoneType(constituent, phoneType) Then
                Dim phoneCol As CConstitPhones = CType(constituent.Phones(), CConstitPhones)

                For Each phone As IBBDataObject In phoneCol
                    If Not CBool(phone.Fields(EPhonesFields.PRIMARY_FLAG)) _
                        AndAlso CStr(phone.Fields(2)) = phoneType _
                        AndAlso phone.Fields(3) = currentPhone Then
                        phone.Fields(EPhonesFields.PRIMARY_FLAG) = True
                    ElseIf CBool(phone.Fields(EPhonesFields.PRIMARY_FLAG)) _
                        AndAlso CStr(phone.Fields(2)) = phoneType _
                        AndAlso phone.Fields(3) <> currentPhone Then
                        phone.Fields(EPhonesFields.PRIMARY_FLAG) = False
                    End If
                Next
            End If


            ' First pass only looks: hasMatch records that an address phone of this type has the
            ' number, and matchIsFirst whether one such phone is already at sequence 1.
            Dim hasMatch As Boolean = False
            Dim matchIsFirst As Boolean = False
            For Each phone As CConstitAddressPhone In phones
                If CStr(phone.Fields(ECONSTIT_ADDRESS_PHONEFields.PHONE_TYPE)) = phoneType AndAlso phone.Fields(ECONSTIT_ADDRESS_PHONEFields.NUMBER1) = currentPhone Then
                    hasMatch = True
                    If phone.Fields(ECONSTIT_ADDRESS_PHONEFields.SEQUENCE) = 1 Then matchIsFirst = True
                End If
            Next
            ' If the match is already first, True is returned and the second loop changes nothing,
            ' since its condition needs Not matchIsFirst.
            boolResult = matchIsFirst

            ' Second pass renumbers only phones of this type; phones of other types keep their
            ' sequences, unlike IncrementPhoneSequence.
            For Each phone As CConstitAddressPhone In phones

                'ConstitAddressPhones
                If hasMatch AndAlso Not matchIsFirst AndAlso CStr(phone.Fields(ECONSTIT_ADDRESS_PHONEFields.PHONE_TYPE)) = phoneType Then
                    ' An address phone of this type whose number matches moves to sequence 1 and
                    ' makes the result True. Every other phone of this type is pushed down by one.
                    ' Nothing is shifted when there is no match or the match is already at 1.
                    ' Example: others at 1 and 2 with the
                    ' match at 3 become 2, 3 and 1.
                    If phone.Fields(ECONSTIT_ADDRESS_PHONEFields.NUMBER1) = currentPhone AndAlso phone.Fields(ECONSTIT_ADDRESS_PHONEFields.SEQUENCE) <> 1 Then
                        'swap sequence
                        phone.Fields(ECONSTIT_ADDRESS_PHONEFields.SEQUENCE) = 1
                        boolResult = True

                    ElseIf phone.Fields(ECONSTIT_ADDRESS_PHONEFields.SEQUENCE) IsNot Nothing Then
                        phone.Fields(ECONSTIT_ADDRESS_PHONEFields.SEQUENCE) = CInt(phone.Fields(ECONSTIT_ADDRESS_PHONEFields.SEQUENCE)) + 1

                    Else
                        phone.Fields(ECONSTIT_ADDRESS_PHONEFields.SEQUENCE) = 2
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any exception is passed on to the caller.
            Throw
        End Try
        ' False when there was no match at all, so the caller falls back to its prompt and
        ' overwrite-or-add logic.
        Return boolResult
    End Function

    ''' <summary>
    ''' True when any phone of the type has the primary flag. The type comparison on field 2 is
    ''' exact and case-sensitive, unlike the UCase match in GetConstituentPhoneByType.
    ''' </summary>
    Private Shared Function IsPrimaryPhoneType(ByVal record As CRecord, ByVal phoneType As String) As Boolean
        Dim phones As CConstitPhones = CType(record.Phones(), CConstitPhones)
        For Each oPhone As IBBDataObject In phones
            If CStr(oPhone.Fields(2)) = phoneType AndAlso CBool(oPhone.Fields(EPhonesFields.PRIMARY_FLAG)) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns "Phone" or "Email" from the database. An empty or Nothing type, or any exception,
    ''' gives an empty string, which the caller treats as a phone.
    ''' </summary>
    Private Function GetEntityType(ByVal sPhoneType As String) As String
        Dim sEntityName As String = String.Empty
        If (Not String.IsNullOrEmpty(sPhoneType)) Then
            Try
                Dim oDataBase As New REDataBaseAccess(Plugin.SessionContext)
                ' Single quotes are doubled because the description is concatenated into the SQL
                ' text rather than passed as a parameter.
                Dim sSafePhoneType As String = sPhoneType.Replace("'", "''")
                ' The phone mapping is checked first, so a description present in both tables is
                ' classified as Phone; a description in neither produces no result row.
                Dim sQuery As String = "if exists( select 'Phone' phonetype " _
                                         & "from luminatephonetypemapping s (nolock) " _
                                         & "join tableentries t (nolock) on s.tableentriesid = t.tableentriesid " _
                                         & "where LONGDESCRIPTION = '" & sSafePhoneType & "') " _
                                         & vbTab & "select 'Phone' PhoneType " _
                                         & "else if exists( select 'Email' phonetype " _
                                         & "from dbo.LuminateEmailTypeMapping s (nolock) " _
                                         & "join tableentries t (nolock) on s.tableentriesid = t.tableentriesid " _
                                         & "where LONGDESCRIPTION = '" & sSafePhoneType & "') " _
                                         & vbTab & "select 'Email' PhoneType "
                sEntityName = CStr(oDataBase.ExecuteScalar(sQuery))
            Catch ex As Exception
                sEntityName = ""
            End Try
        End If
        Return sEntityName
    End Function


#End Region

#Region "Utility Routines"
    ''' <summary>
    ''' Mirrors the header checkbox onto the grid by passing its Checked value to SelectAll.
    ''' </summary>
    Private Sub Bio_CheckedChanged(sender As Object, e As EventArgs)
        Me.SelectAll(grd_BioBefore, CheckBoxBioAll.Checked)
    End Sub

    ''' <summary>
    ''' Fills currentUserName from the first column of the first LuminateRecord row for recordID.
    ''' For a zero or negative ID, or when no row exists, the ByRef argument is left unchanged.
    ''' </summary>
    Private Sub GetUserNameInformation(ByVal recordID As Integer, ByRef currentUserName As String)
        Dim oSuperData As CSuperData = CType(Me.Plugin.SessionContext.SuperData(Me.Plugin.SDLK1), CSuperData)
        If recordID > 0 Then
            ' The ID is an Integer, so concatenating it into the query text cannot inject quotes.
            Dim oRecords As CDataSet = oSuperData.DataSets.Add("select ui,up from dbo.LuminateRecord (nolock) where RecordID = " & recordID)
            oRecords.OpenDataSet()
            If Not oRecords.Eof Then
                ' Only column 0 (ui) is read; MoveLast just moves to the end before the data set
                ' is closed.
                currentUserName = CStr(oRecords.FastFields(CShort(0)))

                oRecords.MoveLast()
            End If
            oRecords.closeDS()
        End If
    End Sub

    ''' <summary>
    ''' Matches types case-insensitively. It returns the first matching phone and reports the total
    ''' number of matches through numberOfPhones. A Nothing collection returns Nothing and leaves
    ''' the count as it was.
    ''' </summary>
    Private Function GetConstituentPhoneByType(ByVal oPhones As CConstitPhones, ByVal phoneTypeToSearch As String, ByRef numberOfPhones As Integer) As IBBPhone
        Dim oResult As IBBPhone = Nothing
        If oPhones IsNot Nothing Then
            For Each oPhone As IBBPhone In oPhones
                If UCase(oPhone.Fields(EPhonesFields.PHONE_TYPE)) = UCase(phoneTypeToSearch) Then
                    ' Written once per matching phone when verbose tracing is on, even though it
                    ' is labelled Exit.
                    Trace.WriteLineIf(PluginListener.PluginTrace().TraceVerbose, (System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.Name + ("." _
                                    + (System.Reflection.MethodBase.GetCurrentMethod().Name + ":Exit"))))
                    ' Only the first match is kept, and only when the caller passed a zero
                    ' counter; a non-zero starting value yields Nothing.
                    If numberOfPhones = 0 Then
                        oResult = oPhone
                    End If
                    numberOfPhones += 1
                End If
            Next
        End If
        Return oResult
    End Function

    ''' <summary>
    ''' Refreshes the primary address options for the new checkbox state before the control is
    ''' marked as changed by the user.
    ''' </summary>
    Private Sub chk_MakeNewPrimAddr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.SetPrimaryAddressOptions()
        SetUserModified()
    End Sub

    Private Sub chk_MakeNewPrimBus_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SetUserModified()
    End Sub

    '''<summary>Get the constituent's primary business on the constituent's record primary address.</summary>
    '''<remarks> 
    '''This procedure uses the loaded constituent record to find the primary business of the constituent.<para />
    '''</remarks>
    Private ReadOnly Property PrimaryBusiness() As COrganization2
        Get
            ' Without a loaded constituent the cached value is returned as is, which may be
            ' Nothing.
            If Constituent Is Nothing Then Return mPrimaryOrg

            ' Lazily finds the primary organization once and caches it in mPrimaryOrg; later calls
            ' reuse it.
            If mPrimaryOrg Is Nothing Then
                Dim intID As Integer
                Dim objOrg As COrganizations2
                Dim oOrg As COrganization2
                objOrg = New COrganizations2
                objOrg.Init(Plugin.SessionContext, Constituent.Fields(ERECORDSFields.RECORDS_ID), TopViewFilter_Organization2.AllRecords, Nothing, True)
                ' Each relationship object is closed as it is visited. The loop stops at the first
                ' one flagged primary, because intID stays set once assigned.
                For Each oOrg In objOrg
                    If CBool(oOrg.Fields(EORGANIZATION2FIELDS.PRIMARY_FLAG)) Then intID = CInt(oOrg.Fields(EORGANIZATION2FIELDS.ID))
                    CloseDown(oOrg)
                    oOrg = Nothing
                    If intID > 0 Then Exit For
                Next
                CloseDown(objOrg)
                objOrg = Nothing

                ' When no relationship is flagged primary, mPrimaryOrg stays Nothing and the
                ' search runs again on the next access.
                If intID > 0 Then
                    mPrimaryOrg = New COrganization2
                    mPrimaryOrg.Init(Plugin.SessionContext)
                    mPrimaryOrg.Load(intID, False)
                End If
            ElseIf Not mPrimaryOrg.Initialized Then
                mPrimaryOrg.Init((Plugin.SessionContext))
                mPrimaryOrg.ReadOnlyMode = False
            End If
            Return mPrimaryOrg
        End Get
    End Property

#End Region
End Class
