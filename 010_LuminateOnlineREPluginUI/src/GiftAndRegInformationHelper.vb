' Wraps the gift carried by an online transaction and exposes it to the plugin UI. The properties
' read and write through to the wrapped GiftInformation, and the Build*Block functions turn that
' gift, and the back-office records it points to, into multi-line display text. Other helpers find
' or create bank relationships and tributes in the back-office database. The Transaction
' constructors pick the gift object by transaction type, and almost every instance member then
' dereferences mGiftInformation, so they need that resolution to have succeeded. Bank lookups run
' in a fixed order: GetBankIDFromRouting, then FindConstituentBankID, then
' AddConstituentBankRelationship when no relationship exists.
Imports Eltelix.PIA.RE7.ConstitData
Imports System.Text
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.PIA.RE7.RELibA
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.WebServices.Adapter.Common
Imports Eltelix.Web.Content.Common
Imports Eltelix.Web.Content.Common.Encryption
Imports Eltelix.WebServices.Adapter.RE.LO
Imports Eltelix.WebServices.Adapter.RE.LO.Data

''' <summary>
''' Wrapper class to provide gift information to frm_SplitGifts.
''' </summary>
<CLSCompliant(False)>
Public Class GiftAndRegInformationHelper

  ''' <summary>
  ''' The value is kept on the gift's DirectDebit object, not in a field of this class. Without
  ''' direct-debit data the getter returns 0 and the setter discards the value, so set
  ''' DirectDebitInformation first.
  ''' </summary>
  Public Property ConstituentBankID As Integer
    Get
      If DirectDebitInformation IsNot Nothing Then
        Return DirectDebitInformation.ConstituentBankID
      End If
      Return 0
    End Get
    Set(value As Integer)
      If DirectDebitInformation IsNot Nothing Then
        DirectDebitInformation.ConstituentBankID = value
      End If
    End Set
  End Property

  ''' <summary>
  ''' A plain flag held for callers; no member of this class reads or sets it.
  ''' </summary>
  Public Property PendingCreateNewConstituent As Boolean

  ''' <summary>
  ''' Gets if the Gift has a tribute to be created
  ''' </summary>
  ''' <value>Boolean</value>
  Public Property PendingCreateNewTribute As Boolean
    Get
      ' Reads and writes the tribute object directly. OpenAdvancedTribute sets it to False once
      ' the tribute dialog is accepted.
      Return Me.mGiftInformation.Tribute.PendingCreateNewTribute
    End Get
    Set(value As Boolean)
      Me.mGiftInformation.Tribute.PendingCreateNewTribute = value
    End Set
  End Property

  ''' <summary>
  ''' Check if the WebService information object is initialized
  ''' </summary>
  Friend ReadOnly Property IsInitialized() As Boolean
    Get
      ' False after the plugin-only constructors, or after a Transaction constructor whose gift
      ' lookup threw, until mGiftInformation is assigned.
      Return Not mGiftInformation Is Nothing
    End Get
  End Property
  ''' <summary>
  ''' Common gift object available (just wraps)
  ''' 
  ''' HUGE PROBLEM:  Need a way to manage "inheritance" between the various online
  ''' event pathways that is connected to entities (since the pledge, etc. might be light)
  ''' -- or we need sync logic to update the linked records.
  ''' </summary>
  Public Property mGiftInformation As Eltelix.WebServices.Adapter.RE.LO.Data.GiftInformation

  ''' <summary>
  ''' LookupBankRelationships uses this as the constituent when it searches for an existing bank
  ''' relationship.
  ''' </summary>
  Public Property ConstituentID As Integer
  Public Property OrganizationID As Integer
  ''' <summary>
  ''' Only the getter reads the private field, so a pledge ID that arrives on the gift itself is not
  ''' reflected here. The setter mirrors the value onto the gift. For example, 1234 writes "1234" to
  ''' ExistingPledgeBackOfficeID and sets IsPaymentTowardsExistingPledge to True. Setting 0 writes
  ''' "0" and clears the flag.
  ''' </summary>
  Public Property PledgeID() As Integer
     Get
        Return miREPledgeID
     End Get
     Set(ByVal value As Integer)
        miREPledgeID = value
        mGiftInformation.ExistingPledgeBackOfficeID = value.ToString()
        mGiftInformation.IsPaymentTowardsExistingPledge = value > 0
     End Set
  End Property
  Public Property OrganizationRelationshipID As Integer

  ''' <summary>
  ''' Returns 0 when the gift has no tribute, and the setter silently drops the value in that case.
  ''' </summary>
  Public Property TributeID() As Integer
     Get
        If mGiftInformation.Tribute Is Nothing Then
           Return 0
        End If
        Return mGiftInformation.Tribute.TributeID
     End Get
     Set(ByVal value As Integer)
        If mGiftInformation.Tribute IsNot Nothing Then
           mGiftInformation.Tribute.TributeID = value
        End If
     End Set
  End Property

  ''' <summary>
  ''' This is the record ID of the honored constituent; BuildTributeBlockFromRE loads that record.
  ''' The getter and setter handle a missing tribute the same way TributeID does.
  ''' </summary>
  Public Property TributeRecordID() As Integer
     Get
        If mGiftInformation.Tribute Is Nothing Then
           Return 0
        End If
        Return mGiftInformation.Tribute.TributeRecordID
     End Get
     Set(ByVal value As Integer)
        If mGiftInformation.Tribute IsNot Nothing Then
           mGiftInformation.Tribute.TributeRecordID = value
        End If
     End Set
  End Property

  Public Property MatchingGiftID As Integer

  ''' <summary>
  ''' Acts as a cache: LookupBankRelationships does nothing once this is greater than 0.
  ''' </summary>
  Public Property BankID As Integer

  Public Property IsBulkProcessing As Boolean

  ''' <summary>
  ''' True when any one of the nine text fields holds non-blank text. A tribute object whose fields
  ''' are all blank counts as no tribute.
  ''' </summary>
  Public ReadOnly Property HasTribute() As Boolean
     Get
        If mGiftInformation.Tribute Is Nothing Then
           Return False
        End If
        With mGiftInformation.Tribute
           Return Not String.IsNullOrWhiteSpace(.Name) OrElse
              Not String.IsNullOrWhiteSpace(.TributeType) OrElse
              Not String.IsNullOrWhiteSpace(.Description) OrElse
              Not String.IsNullOrWhiteSpace(.Acknowledgee.FullName) OrElse
              Not String.IsNullOrWhiteSpace(.Acknowledgee.EmailAddress) OrElse
              Not String.IsNullOrWhiteSpace(.Acknowledgee.Address.StreetAddress) OrElse
              Not String.IsNullOrWhiteSpace(.Acknowledgee.Address.City) OrElse
              Not String.IsNullOrWhiteSpace(.Acknowledgee.Address.State) OrElse
              Not String.IsNullOrWhiteSpace(.Acknowledgee.Address.ZIP)
        End With
     End Get
  End Property

  ''' <summary>
  ''' Check if the gift has any bank confirmation information
  ''' </summary>
  Public ReadOnly Property HasConstitBankInfo() As Boolean
     Get
        ' Both conditions are required, so a DirectDebit object left on a gift paid by another
        ' method yields False.
        Return mGiftInformation.DirectDebit IsNot Nothing AndAlso mGiftInformation.PaymentMethod = GiftInformation.EPaymentMethod.DirectDebit
     End Get
  End Property

  Public ReadOnly Property HasDesignations() As Boolean
     Get
        ' An empty array is treated the same as Nothing.
        Return mGiftInformation.Designations IsNot Nothing AndAlso mGiftInformation.Designations.Length > 0
     End Get
  End Property

  Public ReadOnly Property HasAttributes() As Boolean
     Get
        Return mGiftInformation.Attributes IsNot Nothing AndAlso mGiftInformation.Attributes.Length > 0
     End Get
  End Property

  ''' <summary>
  ''' Assigning replaces the whole tribute object on the gift; nothing is merged.
  ''' </summary>
  Public Property TributeInformation() As GiftInformation.TributeInformation
     Get
        Return mGiftInformation.Tribute
     End Get
     Set(ByVal value As GiftInformation.TributeInformation)
        mGiftInformation.Tribute = value
     End Set
  End Property

  Public Property DirectDebitInformation() As GiftInformation.DirectDebitInformation
     Get
        Return mGiftInformation.DirectDebit
     End Get
     Set(ByVal value As GiftInformation.DirectDebitInformation)
        mGiftInformation.DirectDebit = value
     End Set
  End Property

  ''' <summary>
  ''' Reflects the flag on the gift, whether the PledgeID setter set it or it arrived already set.
  ''' </summary>
  Public ReadOnly Property IsPledgePayment() As Boolean
     Get
        Return mGiftInformation.IsPaymentTowardsExistingPledge
     End Get
  End Property

  Public Property Designations() As GiftInformation.DesignationInformation()
     Get
        Return mGiftInformation.Designations
     End Get
     Set(ByVal value As GiftInformation.DesignationInformation())
        mGiftInformation.Designations = value
     End Set
  End Property

  ''' <summary>
  ''' Both Gift and Event transaction types count as gift transactions here.
  ''' </summary>
  Friend Shared ReadOnly Property IsGiftTransaction(ByVal eTransactionType As BuiltinTransactionType.EBuiltinTransactionType) As Boolean
     Get
        Return (eTransactionType = BuiltinTransactionType.EBuiltinTransactionType.Gift OrElse eTransactionType = BuiltinTransactionType.EBuiltinTransactionType.Event)
     End Get
  End Property

  ''' <summary>
  ''' Default constructor.
  ''' </summary>
  Public Sub New(ByVal oPlugin As LuminateOnlineREPluginUI.Plugin)
     ' Single-transaction use: bulk processing is off.
     Me.New(oPlugin, False)

  End Sub

  ''' <summary>
  ''' Default constructor.
  ''' </summary>
  Public Sub New(ByVal oPlugin As LuminateOnlineREPluginUI.Plugin, ByVal bBulk As Boolean)

     ' Plugin must be set before any member that reaches SessionContext or CommonCode. The gift
     ' stays Nothing here, so IsInitialized is False until it is assigned.
     Me.Plugin = oPlugin
     Me.IsBulkProcessing = bBulk

  End Sub
  ''' <summary>
  ''' Special taught buildout.
  ''' </summary>
  ''' <remarks>
  '''   *could* manage expansion with OInstallAttributes configuration, but then this module
  '''   would depend on that deeply (since required expansion would be executed against whatever
  '''   attributes are configured)
  ''' </remarks>
  Public Sub New(ByVal oPlugin As LuminateOnlineREPluginUI.Plugin, ByVal oTran As Transaction)
     Me.New(oPlugin, oTran, False)
  End Sub

  Public Sub New(ByVal oPlugin As LuminateOnlineREPluginUI.Plugin, ByVal oTran As Transaction, ByVal bBulk As Boolean)
     ' The chained constructor sets IsBulkProcessing to False. The assignment after the Try then
     ' overwrites it with the requested value.
     Me.New(oPlugin)
     moNetCommunityTran = oTran
     ' Each of the two type strings maps to a registration transaction class whose gift sits
     ' inside RegistrationFee. Any other type is read as a plain gift transaction. The comparison
     ' ignores case.
     Try
        If String.Equals(oTran.TransactionType, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", StringComparison.OrdinalIgnoreCase) Then
           mGiftInformation = CType(oTran.GetDorrivoTransactionObject(Of TeamRaiserRegistrationTransaction), Eltelix.WebServices.Adapter.RE.LO.Data.LOEventRegistrationTransaction).RegistrationFee.Gift
        ElseIf String.Equals(oTran.TransactionType, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", StringComparison.OrdinalIgnoreCase) Then
           mGiftInformation = CType(oTran.GetDorrivoTransactionObject(Of LOCalendarEventRegistrationTransaction), Eltelix.WebServices.Adapter.RE.LO.Data.LOEventRegistrationTransaction).RegistrationFee.Gift
        Else
           mGiftInformation = oTran.GetDorrivoTransactionObject(Of GiftTransaction).Gift
        End If
     Catch ex As Exception
     End Try

     Me.IsBulkProcessing = bBulk

  End Sub


  ''' <summary>
  ''' Get the data block that can be displayed in the grid for a gift.
  ''' </summary>
  Friend Overridable Function BuildGiftDataBlock() As String

     ' BuildGiftInfoBlock always ends with a line break, so the payment text starts on its own
     ' line.
     Return BuildGiftInfoBlock() + BuildPaymentBlock(mGiftInformation, Plugin)


  End Function

  ''' <summary>
  ''' Get the information for gift amount as a formatted string and additional information for currency conversion
  ''' </summary>
  Friend Overridable Function BuildGiftInfoBlock() As String

     ' The layout is built in this order: the amount with conversion text, an optional recurrence
     ' note, a line break, an optional pledge or recurring-payment line, a line break, then the
     ' date, funds, solicitor, anonymous flag, appeal and gift aid lines.
     Dim sbGiftInfoBlock As New StringBuilder
     With mGiftInformation
        sbGiftInfoBlock.Append(BBFormatCurrency(.Amount, mGiftInformation, Plugin.Options))
        sbGiftInfoBlock.Append(ConversionAmount(.Amount, mGiftInformation, Plugin.Options, LocaleCurrencyType()))

        If .Recurrence IsNot Nothing Then
           ' The frequency is shown through the enum value's ToString text.
           sbGiftInfoBlock.Append(" Recurring gift (" & .Recurrence.Frequency.ToString() & ")")

           ' The first-payment note is added only for recurring gifts whose first payment was
           ' processed immediately.
           If .Recurrence.ProcessNow Then
              sbGiftInfoBlock.Append(vbCrLf & "First payment processed")
           End If
        End If

        sbGiftInfoBlock.Append(vbCrLf)

        ' Pledge payments take priority over recurring-gift payments. The back-office ID must be
        ' numeric text, as the PledgeID setter writes it, or CInt throws. An ID of "0" prints no
        ' line.
        If .IsPaymentTowardsExistingPledge AndAlso Not String.IsNullOrEmpty(.ExistingPledgeBackOfficeID) AndAlso CInt(.ExistingPledgeBackOfficeID) > 0 Then
           sbGiftInfoBlock.AppendLine("This is a pledge payment")
        ElseIf .IsPaymentTowardsExistingRecurringGift AndAlso Not String.IsNullOrEmpty(.ExistingRecurringGiftBackOfficeID) AndAlso CInt(.ExistingRecurringGiftBackOfficeID) > 0 Then
           sbGiftInfoBlock.AppendLine("This is a recurring gift payment")
        End If

        sbGiftInfoBlock.Append(vbCrLf)
        sbGiftInfoBlock.AppendLine(FormatGiftDate(.GiftDate).ToShortDateString())
        sbGiftInfoBlock.AppendLine(GetFunds(mGiftInformation, Plugin))
        ' The solicitor line needs the originating transaction, so it appears only when a
        ' Transaction constructor was used. It also requires a gift-type transaction that carries
        ' a solicitor.
        If moNetCommunityTran IsNot Nothing Then
           If GiftsAndRegistrationsTransactionType.IsGiftTransaction(moNetCommunityTran.TransactionType) Then
              If moNetCommunityTran.DorrivoTransactionObject.Solicitor IsNot Nothing Then
                 sbGiftInfoBlock.AppendLine(Plugin.StringLocalizer.BBString("Solicitor") & ": " & Plugin.CommonCode.GetConstituentName(moNetCommunityTran.DorrivoTransactionObject.Solicitor.RecordsID))
              End If
           End If
        End If

        If .Anonymous Then
           sbGiftInfoBlock.AppendLine("Anonymous")
        End If
        If .AppealID > 0 Then
           sbGiftInfoBlock.AppendLine(Plugin.CommonCode.Appeal_GetAppealDescription(.AppealID, Plugin.CommonCode.APPEAL_UseShortDesc()))
        End If
        ' Gift aid is reported only on UK installations.
        If Plugin.SessionContext.InstalledCountry = bbInstalledCountries.bbCountryUK AndAlso .GiftAid Then
           sbGiftInfoBlock.AppendLine("Tax declaration ticked")
        End If

     End With
     Return sbGiftInfoBlock.ToString()
  End Function


  ''' <summary>
  ''' Designations take precedence over the gift-level FundID, and an empty array falls back to
  ''' FundID. A line break goes only between entries, so two designations give "A" line break "B"
  ''' with no trailing break.
  ''' </summary>
  Friend Shared Function GetFunds(ByVal giftInfo As GiftInformation, ByVal plugin As Plugin) As String

     Dim sbFundBlock As New StringBuilder
     With giftInfo
        If .Designations IsNot Nothing AndAlso .Designations.Length > 0 Then
           For Each oDesignation As GiftInformation.DesignationInformation In .Designations
              ' An unprocessed write-in name is shown as typed. Designations with no write-in name
              ' and no back-office ID produce no line at all.
              If Not String.IsNullOrEmpty(oDesignation.WriteInName) AndAlso Not oDesignation.WriteInNameProcessed Then
                 If sbFundBlock.Length > 0 Then sbFundBlock.AppendLine()

                 sbFundBlock.Append(oDesignation.WriteInName)
              ElseIf oDesignation.BackOfficeID > 0 Then
                 If sbFundBlock.Length > 0 Then sbFundBlock.AppendLine()
                 sbFundBlock.Append(plugin.CommonCode.Fund_GetFundDescription(oDesignation.BackOfficeID, plugin.CommonCode.Fund_UseShortDesc()))
              End If
           Next
        Else
           sbFundBlock.Append(plugin.CommonCode.Fund_GetFundDescription(.FundID, plugin.CommonCode.Fund_UseShortDesc()))
        End If
     End With
     Return sbFundBlock.ToString

  End Function

  ''' <summary>
  ''' Builds one section per payment method. Methods not listed in the Select produce an empty
  ''' string.
  ''' </summary>
  Friend Shared Function BuildPaymentBlock(ByVal giftInfo As GiftInformation, ByVal plugin As Plugin) As String
     Dim sbPaymentBlock As New StringBuilder
     With giftInfo
        Select Case .PaymentMethod
           Case GiftInformation.EPaymentMethod.CreditCard
              If Not String.IsNullOrWhiteSpace(.CardHolderName) Then
                 sbPaymentBlock.AppendLine(.CardHolderName)
              End If

              If Not String.IsNullOrWhiteSpace(.CreditType) AndAlso Not String.IsNullOrWhiteSpace(.CreditCardNumber) Then
                 ' Masking asterisks are removed before the last four characters are taken. For
                 ' example, "************1234" with type "X" gives "X ending in 1234".
                 sbPaymentBlock.AppendLine(.CreditType & " ending in " & Microsoft.VisualBasic.Right(.CreditCardNumber.Replace("*", ""), 4))
              ElseIf Not String.IsNullOrWhiteSpace(.CreditType) Then
                 sbPaymentBlock.AppendLine(.CreditType)
              ElseIf Not String.IsNullOrWhiteSpace(.CreditCardNumber) Then
                 sbPaymentBlock.AppendLine(.CreditCardNumber)
              End If

           Case GiftInformation.EPaymentMethod.DirectDebit
              ' Assumes DirectDebit is present whenever the payment method is DirectDebit;
              ' HasConstitBankInfo checks both conditions.
              With .DirectDebit
                 sbPaymentBlock.AppendLine("Direct Debit")
                 If Not String.IsNullOrWhiteSpace(.FinancialInstitution) Then
                    sbPaymentBlock.AppendLine("   " & .FinancialInstitution)
                 End If

                 ' The routing number is labelled Sort Code on UK installations and Routing#
                 ' elsewhere.
                 If plugin.SessionContext.InstalledCountry = bbInstalledCountries.bbCountryUK Then
                    If Not String.IsNullOrWhiteSpace(.RoutingNumber) Then
                       sbPaymentBlock.AppendLine("   Sort Code: " & .RoutingNumber)
                    End If
                 Else
                    If Not String.IsNullOrWhiteSpace(.RoutingNumber) Then
                       sbPaymentBlock.AppendLine("   Routing# " & .RoutingNumber)
                    End If
                 End If

                 If Not String.IsNullOrWhiteSpace(.AccountNumber) Then
                    ' The account number is shortened to its last four characters in the same way
                    ' as the card number.
                    sbPaymentBlock.AppendLine("   Account ending in " & Microsoft.VisualBasic.Right(.AccountNumber.Replace("*", ""), 4))
                 End If

                 If Not String.IsNullOrWhiteSpace(.AccountHolderName) Then
                    sbPaymentBlock.AppendLine("   " & .AccountHolderName)
                 End If
              End With
           Case GiftInformation.EPaymentMethod.Pledge  ' only set presently if the IsPledge flag is set
              sbPaymentBlock.AppendLine("Pledge")

           Case GiftInformation.EPaymentMethod.Cash
              sbPaymentBlock.AppendLine("Cash")

           Case GiftInformation.EPaymentMethod.Check
              If .Check IsNot Nothing AndAlso .Check.Number IsNot Nothing _
               AndAlso Not String.IsNullOrWhiteSpace(.Check.Number) Then
                 sbPaymentBlock.AppendLine("Check# " & .Check.Number)
              Else
                 sbPaymentBlock.AppendLine("Check")
              End If

           Case GiftInformation.EPaymentMethod.None
              ' No payment method with an amount of 0 or less reads as a free registration. A
              ' positive amount shows the credit type text if there is any, otherwise nothing.
              If giftInfo.Amount <= 0 Then
                 sbPaymentBlock.AppendLine("Free registration")
              ElseIf Not String.IsNullOrWhiteSpace(giftInfo.CreditType) Then
                 sbPaymentBlock.AppendLine(giftInfo.CreditType)
              End If

        End Select
     End With

     Return sbPaymentBlock.ToString
  End Function

  ''' <summary>
  ''' Encrypts gift information and bank information (this function is needed so
  ''' this functionality doesn't have to be present in every virtual plugin.)
  ''' </summary>
  ''' <param name="oGift"></param>
  ''' <remarks>
  ''' Need to check the namespace wherein this plugin lives.
  ''' </remarks>
  Friend Shared Function EncrytPaymentInfo(ByVal oGift As GiftInformation) As GiftInformation
     ' Changes the passed object in place and returns the same instance. Card fields are encrypted
     ' only for recurring gifts, so one-time card gifts keep their values. Direct-debit routing
     ' and account numbers are always encrypted, and other payment methods are untouched.
     With oGift
        Select Case .PaymentMethod
           Case GiftInformation.EPaymentMethod.CreditCard
              If .Recurrence IsNot Nothing Then
                 ' EncryptCCNumber leaves numbers that are already masked unchanged.
                 .CreditCardNumber = EncryptCCNumber(.CreditCardNumber)
                 .ExpirationMonth = Encryptor.Encrypt192(.ExpirationMonth)
                 .ExpirationYear = Encryptor.Encrypt192(.ExpirationYear)
              End If

           Case GiftInformation.EPaymentMethod.DirectDebit
              With .DirectDebit
                 .RoutingNumber = Encryptor.Encrypt192(.RoutingNumber)
                 .AccountNumber = Encryptor.Encrypt192(.AccountNumber)
              End With
        End Select
     End With

     Return oGift
  End Function

  Private Shared Function EncryptCCNumber(ByVal decString As String) As String
     ' The value is trimmed before the first four characters are checked. A masked number is
     ' returned untrimmed and is never encrypted.
     If Microsoft.VisualBasic.Left(Microsoft.VisualBasic.Trim(decString), 4) = "****" Then
        Return decString
     End If

     Return Encryptor.Encrypt192(decString)

  End Function

  ''' <summary>
  ''' Mirrors EncrytPaymentInfo branch for branch. Data must be decrypted under the same payment
  ''' method and recurrence state it was encrypted under, or fields are skipped or decrypted
  ''' wrongly.
  ''' </summary>
  Friend Shared Function DecryptPaymentInfo(ByVal oGift As GiftInformation) As GiftInformation
     With oGift
        Select Case .PaymentMethod
           Case GiftInformation.EPaymentMethod.CreditCard
              If .Recurrence IsNot Nothing Then
                 .CreditCardNumber = DecryptCCNumber(.CreditCardNumber)
                 .ExpirationMonth = DecryptNumericString(.ExpirationMonth, 2) 'Pass  in 2 for the number of unencrypted digits to be expected
                 .ExpirationYear = DecryptNumericString(.ExpirationYear, 4)   'Pass  in 4 for the number of unencrypted digits to be expected
              End If

           Case GiftInformation.EPaymentMethod.DirectDebit
              With .DirectDebit
                 .RoutingNumber = Encryptor.Decrypt192(.RoutingNumber)
                 .AccountNumber = Encryptor.Decrypt192(.AccountNumber)
              End With
        End Select
     End With

     Return oGift
  End Function

  Private Shared Function DecryptCCNumber(ByVal encString As String) As String
     ' Masked numbers pass through unchanged. A decryption failure returns the input, so plain
     ' card numbers also come back as they are.
     If encString.StartsWith("****") Then
        Return encString
     End If

     Try
        Return Encryptor.Decrypt192(encString)
     Catch ex As Exception
        Return encString
     End Try
  End Function

  ''' <summary>
  ''' A short numeric value counts as already plain. With a limit of 4, "1234" is returned as is,
  ''' while "12345" or non-numeric text is decrypted. Empty input, or a decryption that throws,
  ''' gives "0".
  ''' </summary>
  Private Shared Function DecryptNumericString(ByVal encString As String, ByVal unCryptedLength As Integer) As String

     If Len(encString) > 0 Then
        If IsNumeric(encString) AndAlso Len(encString) <= unCryptedLength Then
           ' it's not encrypted
           Return encString
        Else
           Try
              Return Encryptor.Decrypt192(encString)
           Catch
           End Try
        End If
     End If

     Return "0"

  End Function

  ''' <summary>
  ''' UK output shows the sort code and account number. Elsewhere only the routing number is shown,
  ''' and the account type line appears only on US installations, so other countries show neither
  ''' account number nor type. The holder line is added only when the holder is non-blank.
  ''' </summary>
  Private Function BuildBankBlock(ByVal bankName As String, ByVal routing As String, ByVal accountNum As String, ByVal accountHolder As String, ByVal accountType As String)
     Dim sbBankBlock As New StringBuilder
     sbBankBlock.AppendLine(bankName)

     If Plugin.SessionContext.InstalledCountry = bbInstalledCountries.bbCountryUK Then
        sbBankBlock.AppendLine("Sort Code: " & routing)
        sbBankBlock.AppendLine("Account Number: " & accountNum)
     Else
        sbBankBlock.AppendLine("Routing Number: " & routing)
     End If

     If Not String.IsNullOrWhiteSpace(accountHolder) Then
        sbBankBlock.AppendLine("Account Holder: " & accountHolder)
     End If

     If Plugin.SessionContext.InstalledCountry = bbInstalledCountries.bbCountryUS Then
        sbBankBlock.AppendLine(accountType)
     End If

     Return sbBankBlock.ToString()

  End Function

  ''' <summary>
  ''' Uses only the gift's direct-debit data, without a database lookup. Returns an empty string
  ''' when there is no gift or no direct-debit data.
  ''' </summary>
  Public Function BuildLOBankBlock() As String
     Dim bankblock As String = String.Empty

     'Get the bank info from the Lo Object
     If Me.mGiftInformation IsNot Nothing Then

        If Me.mGiftInformation.DirectDebit IsNot Nothing Then
           'Get the information from the Luminate
           With Me.mGiftInformation.DirectDebit
              bankblock = BuildBankBlock(.FinancialInstitution, .RoutingNumber, .AccountNumber, .AccountHolderName, .AccountType.ToString())

           End With
        End If
     End If
     Return bankblock
  End Function

  ''' <summary>
  ''' Without a bank ID, returns an empty string. Without a constituent bank relationship, it
  ''' combines the bank table name with the gift's direct-debit details. Otherwise it shows the
  ''' stored relationship's own fields. Both IDs are ByRef so that a failed relationship load can
  ''' reset them to 0.
  ''' </summary>
  Public Function BuildREBankBlock(ByRef bankID As Integer, ByRef constituentBankID As Integer) As String

     If bankID <= 0 Then
        Return ""
     End If

     If constituentBankID <= 0 Then
        Dim bankName As String = GetBankName(bankID)

        ' A bank ID with no name in the bank table yields an empty block rather than partial text.
        If String.IsNullOrWhiteSpace(bankName) Then
           '' There are 4 types of information that can be displayed here:
           ''
           'BankName
           'RoutingNumber
           'AccountNumber
           'AccountType
           '
           'We want to display the bankname provided BankID in crm. If bankid is not in the table, we use the fallback below.
           'The GF PageBuilder page guessses at a bank id to pass based on the RN...
           'If that matches a table entry, it all works. Otherwise, we will use the fallback to show what was submitted.
           Return ""
        Else
           ' Needs DirectDebitInformation to be set, because its fields are read without a Nothing
           ' check.
           Return BuildBankBlock(bankName, DirectDebitInformation.RoutingNumber, DirectDebitInformation.AccountNumber, DirectDebitInformation.AccountHolderName, DirectDebitInformation.AccountType.ToString())
        End If

     End If

     Dim value As String = String.Empty

     Dim financial As CFinancial2 = Nothing

     Try
        ' CloseDown in Finally runs whether the load succeeds or throws.
        financial = New CFinancial2Class

        With financial
           .Init(Plugin.SessionContext)
           .Load(constituentBankID, True)

           value = BuildBankBlock(.Fields(EFINANCIAL2Fields.BankName), .Fields(EFINANCIAL2Fields.RoutingNumber), .Fields(EFINANCIAL2Fields.AccountNumber), .Fields(EFINANCIAL2Fields.AccountHolder), .Fields(EFINANCIAL2Fields.AccountType))
        End With
     Catch ex As Exception
        'When failed, reset ids and fall back to backend version
        bankID = 0
        constituentBankID = 0
     Finally

        If financial IsNot Nothing Then
           financial.CloseDown()

           financial = Nothing
        End If
     End Try

     ' Stays empty when the load failed, and the caller sees both IDs reset to 0.
     Return value

  End Function

  'Old Implementation - recreated from MIVOTRA 10876
  ''' <summary>
  ''' Add a bank relationship for the constituent.
  ''' </summary>
  ''' <param name="bankID">ID of the bank record in the table.</param>
  ''' <param name="constitID">ConstituentID to whom this bank record is to be attached.</param>
  ''' <returns>ID of the constituent bank relationship that was added.</returns>
  Public Function AddConstituentBankRelationship(ByVal bankID As Integer, ByVal constitID As Integer, ByVal directDebit As GiftInformation.DirectDebitInformation) As Integer
     ' An existing relationship for this bank, constituent and account is reused. A new
     ' relationship is created only when FindConstituentBankID returns 0 or less.
     Dim constitBankID As Integer = FindConstituentBankID(bankID, constitID, directDebit)
     If constitBankID <= 0 Then
        Dim oFin2 As New CFinancial2Class
        With oFin2
           .Init(Plugin.SessionContext)
           .Fields(EFINANCIAL2Fields.ConstitId) = constitID
           .Fields(EFINANCIAL2Fields.BankId) = bankID
           ' UK relationships store the holder and account number. Elsewhere only the account type
           ' text is stored, and the bank itself is linked through BankId.
           If Plugin.SessionContext.InstalledCountry = bbInstalledCountries.bbCountryUK Then
              If Not String.IsNullOrWhiteSpace(directDebit.AccountHolderName) Then
                 .Fields(EFINANCIAL2Fields.AccountHolder) = directDebit.AccountHolderName
              End If
              If Not String.IsNullOrWhiteSpace(directDebit.AccountNumber) Then
                 .Fields(EFINANCIAL2Fields.AccountNumber) = directDebit.AccountNumber
              End If

           Else
              Select Case directDebit.AccountType
                 Case GiftInformation.DirectDebitInformation.EAccountType.Checking
                    .Fields(EFINANCIAL2Fields.AccountType) = "Checking"
                 Case GiftInformation.DirectDebitInformation.EAccountType.Savings
                    .Fields(EFINANCIAL2Fields.AccountType) = "Savings"
                 Case GiftInformation.DirectDebitInformation.EAccountType.Other
                    .Fields(EFINANCIAL2Fields.AccountType) = "Other"
              End Select
           End If

           .Save()
           ' The record's Id is read after Save, since that is when the new relationship is
           ' written and receives its ID.
           constitBankID = .Fields(EFINANCIAL2Fields.Id)
        End With

        'dis allow bulk persisting of remote sessions
        oFin2.CloseDown()
     End If

     Return constitBankID
  End Function

  ''' <summary>
  ''' UK lookups compare stored account numbers exactly, one relationship at a time, because one
  ''' bank can hold several accounts for a constituent. Other countries match by account type and
  ''' take the relationship with the lowest account number.
  ''' </summary>
  Public Function FindConstituentBankID(ByVal bankID As Integer, ByVal constitID As Integer, ByVal directDebit As GiftInformation.DirectDebitInformation) As Integer

     If Plugin.SessionContext.InstalledCountry = bbInstalledCountries.bbCountryUK Then
        Dim sSql As String = "select id from dbo.constituent_bank " _
               & " where branch_id=" & bankID _
               & " and constit_id=" & constitID
        Dim ds As DataSet = (New REDataBaseAccess(Plugin.SessionContext)).ExecuteDataset(sSql, False)
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
           Dim dt As DataTable = ds.Tables(0)
           If dt.Rows.Count > 0 Then
              'if multiple accounts are linked to same bank, iterate thru.
              For Each dr As DataRow In dt.Rows
                 Dim constitBankID As Object = dr(0)
                 Dim financial As New CFinancial2Class
                 With financial
                    .Init(Plugin.SessionContext)
                    .Load(constitBankID, False)
                    If .Fields(EFINANCIAL2Fields.AccountNumber) = directDebit.AccountNumber Then
                       ' Closed here because the Return skips the CloseDown at the end of the
                       ' loop.
                       .CloseDown()
                       Return constitBankID
                    End If
                 End With
                 financial.CloseDown()
              Next
           End If
        End If
        ' No relationship for this bank and constituent, or none with the same account number,
        ' gives 0.
        Return 0
     Else
        ' The stored account type is compared with the enum value minus one, so an enum value of 2
        ' matches a stored 1.
        Dim sSql As String = "SELECT top 1 ID" _
            & " FROM dbo.CONSTITUENT_BANK " _
            & " WHERE BRANCH_ID=" & bankID _
            & " AND CONSTIT_ID=" & constitID _
            & " AND ACCOUNTTYPE=" & (directDebit.AccountType - 1) _
            & " ORDER BY ACCOUNT_NO ASC"

        Return (New REDataBaseAccess(Plugin.SessionContext)).ExecuteScalar(sSql)
     End If

  End Function

  ''' <summary>
  ''' Needs DirectDebitInformation to be set and ConstituentID to be filled. When the routing number
  ''' resolves to no bank, ConstituentBankID is left unchanged.
  ''' </summary>
  Friend Sub LookupBankRelationships()
     If Me.BankID > 0 Then
        Exit Sub
     End If

     Me.BankID = GetBankIDFromRouting(DirectDebitInformation.RoutingNumber)
     If Me.BankID > 0 Then
        ConstituentBankID = FindConstituentBankID(Me.BankID, ConstituentID, DirectDebitInformation)
     End If
  End Sub

  Public Function GetBankIDFromRouting(ByVal routingNum As String) As Integer

     'First, convert to integer if possible...
     Dim intRoutingNumber As Integer
     ' Text that is not an integer, or a routing number too large for Integer, leaves the value 0
     ' and the function returns 0. Leading zeros are lost in the conversion, so "012345" becomes
     ' 12345.
     Integer.TryParse(routingNum, intRoutingNumber)
     If intRoutingNumber > 0 Then
        ' Keeps the first eight digits of the number's text. For example, 123456789 becomes
        ' 12345678, which is then matched against stored codes ending in those digits.
        intRoutingNumber = Microsoft.VisualBasic.Left(intRoutingNumber, 8)
        ' running the select with the actual routing number format supplied and with the 8 digit number supplied
        ' is redundant since the routing numbers are stored in the database by BB as 8 digit numbers.
        Dim sSql As String = "SELECT TOP 1 BANK.ID" _
               & " FROM dbo.BANK" _
               & " WHERE BANK.SORT_CODE like '%" & intRoutingNumber & "'" _
               & "OR BANK.SORT_CODE_RAW like '%" & intRoutingNumber & "'"

        Dim dbAccess As New REDataBaseAccess(Plugin.SessionContext)

        Return dbAccess.ExecuteScalar(sSql)
     Else
        Return 0
     End If
  End Function

  ''' <summary>
  ''' Load errors are swallowed, and any bank object created is closed in Finally. A missing or
  ''' unloadable bank yields an empty string, which BuildREBankBlock treats as having no bank.
  ''' </summary>
  Public Function GetBankName(ByVal bankID As Integer) As String
     If bankID <= 0 Then Return String.Empty

     Dim bankName As String = String.Empty
     Dim bank As CBankClass = Nothing

     Try
        bank = New CBankClass
        With bank
           .Init(Plugin.SessionContext)
           .Load(bankID, False)
           bankName = .Fields(EBANKFields.Name)
        End With
     Catch
     Finally
        If bank IsNot Nothing Then
           bank.CloseDown()
        End If
     End Try

     Return bankName
  End Function

  ''' <summary>
  ''' Edit the funds/linked funds for a gift
  ''' </summary>
  Public Sub EditSplitGiftFunds()
     ' Does nothing on an uninitialized wrapper. The designations are replaced only when the
     ' dialog returns OK, so cancelling leaves the gift unchanged.
     If mGiftInformation Is Nothing Then Exit Sub
     Try
        Using frmSplitGifts As New frm_SplitGifts
           frmSplitGifts.Plugin = Me.Plugin
           frmSplitGifts.Designations = mGiftInformation.Designations
           frmSplitGifts.ISO4217 = GetGiftISO4217(mGiftInformation)
           If frmSplitGifts.ShowDialog() = DialogResult.OK Then
              mGiftInformation.Designations = frmSplitGifts.Designations
           End If
        End Using
     Catch ex As Exception
        Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, IsBulkProcessing)
     End Try
  End Sub

  ''' <summary>
  ''' Unlike GetFunds, a gift-level FundID greater than 0 takes precedence over designations.
  ''' Designations are numbered one per line, each marked Linked, Not Linked or Write-In, with the
  ''' amount in parentheses when requested.
  ''' </summary>
  Public Shared Function BuildFundBlock(ByVal oGiftInformation As GiftInformation, ByVal plugin As Plugin, Optional ByVal IncludeAmount As Boolean = False) As String
     Dim sbFundBlock As New StringBuilder
     If oGiftInformation IsNot Nothing Then
        With oGiftInformation
           If .FundID > 0 Then
              Dim sAmount As String
              If IncludeAmount Then
                 sAmount = String.Format(" ({0})", BBFormatCurrency(.Amount, oGiftInformation, plugin.Options))
              Else
                 sAmount = String.Empty
              End If
              sbFundBlock.Append(String.Format("Linked: {0}{1}", plugin.CommonCode.Fund_GetFundDescription(.FundID, False), sAmount))
           ElseIf .Designations IsNot Nothing Then
              For Each oDesignation As GiftInformation.DesignationInformation In .Designations
                 'get the fund's description
                 If sbFundBlock.Length > 0 Then
                    sbFundBlock.Append(vbCrLf)
                 End If
                 Dim sFund As String = plugin.CommonCode.Fund_GetFundDescription(oDesignation.BackOfficeID, plugin.CommonCode.Fund_UseShortDesc())

                 'if the description is nothing, set the fund to 0 for un-linked
                 If Len(sFund) <= 0 Then
                    ' This changes the gift itself: a designation whose fund has no description is
                    ' marked unlinked for later processing.
                    oDesignation.BackOfficeID = 0
                 End If

                 Dim sAmount As String
                 If IncludeAmount Then
                    sAmount = String.Format(" ({0})", BBFormatCurrency(System.Convert.ToDouble(oDesignation.Amount), oGiftInformation, plugin.Options))
                 Else
                    sAmount = String.Empty
                 End If

                 'add to the grid
                 If Not (String.IsNullOrEmpty(oDesignation.WriteInName) OrElse oDesignation.WriteInNameProcessed) Then
                    sbFundBlock.Append(String.Format("Not Linked. Write-In: {0}{1}", oDesignation.WriteInName, sAmount))
                 ElseIf oDesignation.BackOfficeID > 0 Then
                    sbFundBlock.Append(String.Format("Linked: {0}{1}", sFund, sAmount))
                 Else
                    sbFundBlock.Append(String.Format("Not Linked {0}", sAmount))
                 End If
              Next
           End If
        End With
     End If
     Return sbFundBlock.ToString()

  End Function

  ''' <summary>
  ''' Deals with the acknowledge information for the gift if it exists
  ''' </summary>
  Public Sub ProcessAcknowledgeeInformation()
     ' Exits when the gift has no tribute or no acknowledgee.
     Dim tribute As GiftInformation.TributeInformation = mGiftInformation.Tribute

     If tribute Is Nothing OrElse tribute.Acknowledgee Is Nothing Then
        Exit Sub
     End If

     ' The tribute form is never shown here. It loads the honoree record and adds the acknowledgee
     ' to the tribute with this ID, and Finally closes it even if either step throws.
     Dim _tribute As New frm_Tribute(Plugin)
     _tribute.Tribute = tribute
     _tribute.AckRelationshipID = _linkedRelationshipId

     Try
        _tribute.LoadHonorMemorial(tribute.TributeRecordID)

        _tribute.AddTributeAcknowledgee(tribute.TributeID)

     Finally
        _tribute.Close()
     End Try
     _tribute = Nothing
  End Sub

  ''' <summary>
  ''' The getter returns 0 when there is no tribute or no acknowledgee. The setter creates an
  ''' acknowledgee when one is missing but expects the tribute to exist.
  ''' </summary>
  Private Property _linkedRelationshipId As Integer
     Get
        If mGiftInformation.Tribute IsNot Nothing AndAlso mGiftInformation.Tribute.Acknowledgee IsNot Nothing Then
           Return mGiftInformation.Tribute.Acknowledgee.LinkedRelationshipID
        Else
           Return 0
        End If
     End Get
     Set(value As Integer)
        If mGiftInformation.Tribute.Acknowledgee Is Nothing Then mGiftInformation.Tribute.Acknowledgee = New GiftInformation.TributeInformation.AcknowledgeeInformation
        mGiftInformation.Tribute.Acknowledgee.LinkedRelationshipID = value
     End Set
  End Property

  ''' <summary>
  ''' Advanced tribute options dialog
  ''' </summary>
  Public Sub OpenAdvancedTribute()
     ' On OK, the edited tribute replaces the gift's tribute before the relationship ID is
     ' written. That order puts the ID on the new tribute's acknowledgee.
     Try
        Dim _tribute As New frm_Tribute(Plugin)
        _tribute.Tribute = mGiftInformation.Tribute
        _tribute.AckRelationshipID = _linkedRelationshipId
        If _tribute.ShowDialog() = DialogResult.OK Then
           mGiftInformation.Tribute = _tribute.Tribute
           _linkedRelationshipId = _tribute.AckRelationshipID
           ' Clearing the flag records that the dialog has settled the tribute.
           PendingCreateNewTribute = False
        End If
        _tribute = Nothing
     Catch ex As Exception
        Plugin.HandleException(ex, Plugin.SessionContext.MsgBoxCaption, IsBulkProcessing)
     End Try
  End Sub

  ''' <summary>
  ''' Build a tribute datablock.
  ''' </summary>
  Public Function BuildTributeBlockFromLO() As String
     ' Built from the online gift data alone, with no database access.
     Dim sbTribute As New StringBuilder

     If mGiftInformation.Tribute IsNot Nothing Then
        With mGiftInformation.Tribute
           If Not String.IsNullOrWhiteSpace(.Name) Then
              sbTribute.AppendLine(.Name)
           End If
           If Not String.IsNullOrWhiteSpace(.TributeType) Then
              sbTribute.AppendLine(.TributeType)
           End If
           If Not String.IsNullOrWhiteSpace(.Description) Then
              sbTribute.AppendLine(.Description)
           End If

           ' Reads the acknowledgee and its address without a Nothing check, so both must exist
           ' whenever a tribute is present.
           Dim hasAddress As Boolean = Not String.IsNullOrWhiteSpace(.Acknowledgee.Address.StreetAddress) OrElse
                      Not String.IsNullOrWhiteSpace(.Acknowledgee.Address.City) OrElse
                      Not String.IsNullOrWhiteSpace(.Acknowledgee.Address.State) OrElse
                      Not String.IsNullOrWhiteSpace(.Acknowledgee.Address.ZIP)

           ' The acknowledgee section appears only when a name, an email address or some address
           ' part is present.
           If hasAddress OrElse
           Not String.IsNullOrWhiteSpace(.Acknowledgee.FullName) OrElse
           Not String.IsNullOrWhiteSpace(.Acknowledgee.EmailAddress) Then
              sbTribute.AppendLine()
              sbTribute.AppendLine("Acknowledgee:")

              If Not String.IsNullOrWhiteSpace(.Acknowledgee.FullName) Then
                 sbTribute.AppendLine(.Acknowledgee.FullName)
              End If
              If hasAddress Then
                 sbTribute.AppendLine(New ConstituentHelper(Plugin).FormattedAddress(.Acknowledgee.Address))
              End If
              If Not String.IsNullOrWhiteSpace(.Acknowledgee.EmailAddress) Then
                 sbTribute.AppendLine(.Acknowledgee.EmailAddress)
              End If
           End If
        End With
     End If
     Return sbTribute.ToString()
  End Function

  ''' <summary>
  ''' Build a tribute datablock.
  ''' </summary>
  Public Function BuildTributeBlockFromRE() As String

     ' Built from back-office records. Returns an empty string when there is no tribute or no
     ' honoree record ID.
     Dim tributeInfo As GiftInformation.TributeInformation = mGiftInformation.Tribute
     If tributeInfo Is Nothing OrElse tributeInfo.TributeRecordID = 0 Then
        Return String.Empty
     End If
     Dim sbTribute As New StringBuilder
     Dim tributeRecord As CRecord = New CRecordClass
     With tributeRecord
        ' The record is opened through the bypass context that CommonCode builds from this flag
        ' value and Plugin.SDLK1, not through the plain session context.
        .Init(Plugin.CommonCode.GetBypassContext(CType(41439, BYPASS_FLAG), Plugin.SDLK1))
        .Load(tributeInfo.TributeRecordID, False)
        sbTribute.AppendLine(.Fields(ERECORDSFields.RECORD_NAME))
        Dim preferredAddress As String = .PreferredAddress.Fields(ECONSTIT_ADDRESSFields.FORMATTED_ADDRESS)
        If Not String.IsNullOrWhiteSpace(preferredAddress) Then
           sbTribute.AppendLine(preferredAddress)
        End If
        sbTribute.Append("ConstitID: ").Append(.Fields(ERECORDSFields.ID))
        ' Type, description and acknowledgee lines are added only when the honoree record holds a
        ' tribute with the gift's TributeID.
        If .Tributes.IsMember(tributeInfo.TributeID) Then
           sbTribute.Append(vbCrLf)
           With .Tributes.Item(CStr(tributeInfo.TributeID))
              sbTribute.AppendLine(.Fields(ETributeFields.TRIBUTE_TYPE))
              If Not String.IsNullOrWhiteSpace(tributeInfo.Description) Then
                 sbTribute.AppendLine(tributeInfo.Description)
              End If
              If tributeInfo.Acknowledgee IsNot Nothing Then
                 sbTribute.Append(vbCrLf)
                 sbTribute.AppendLine("Acknowledgee: ")
                 ' The acknowledgee is resolved in this order: self-acknowledge first. Next comes
                 ' a back-office acknowledgee with a relationship, then one without, which is
                 ' shown as the honoree record. Then the gift's linked relationship, and last the
                 ' online name and address.
                 If tributeInfo.Acknowledgee.SelfAcknowledge Then
                    sbTribute.AppendLine("Self-acknowledge")
                 Else
                    Dim ackID As Integer = tributeInfo.Acknowledgee.AcknowledgeeID
                    If ackID > 0 AndAlso .Acknowledgees.IsMember(ackID) Then
                       Dim ackRelationshipID As Integer = Val(.Acknowledgees.Item(CStr(ackID)).Fields(ETributeAcknowledgeeFields.INDIVIDUAL_RELATION_ID))
                       If ackRelationshipID > 0 Then
                          BuildTributeAckBlock(tributeInfo.TributeRecordID, ackRelationshipID, sbTribute)
                       Else
                          sbTribute.AppendLine(tributeRecord.Fields(ERECORDSFields.RECORD_NAME))
                          sbTribute.AppendLine(tributeRecord.PreferredAddress.Fields(ECONSTIT_ADDRESSFields.FORMATTED_ADDRESS))
                          If Not String.IsNullOrWhiteSpace(tributeRecord.Fields(ERECORDSFields.ID)) Then
                             sbTribute.Append("Constit ID: ").AppendLine(tributeRecord.Fields(ERECORDSFields.ID))
                          End If
                       End If
                    ElseIf _linkedRelationshipId > 0 Then
                       BuildTributeAckBlock(tributeInfo.TributeRecordID, _linkedRelationshipId, sbTribute)
                    Else
                       sbTribute.AppendLine(tributeInfo.Acknowledgee.FullName)
                       sbTribute.AppendLine(New ConstituentHelper(Plugin).FormattedAddress(tributeInfo.Acknowledgee.Address))
                    End If
                 End If
              End If
           End With
        End If
     End With
     tributeRecord.CloseDown()
     tributeRecord = Nothing
     Return sbTribute.ToString()
  End Function

  ''' <summary>
  ''' Appends nothing when the relationship cannot be loaded or belongs to a different record.
  ''' Otherwise it closes the individual after reading it.
  ''' </summary>
  Private Sub BuildTributeAckBlock(ByVal tributeRecordID As Integer, ByVal ackRelationshipID As Integer, ByVal sb As StringBuilder)
     Dim acknowledgee As CIndividual2 = GetIndividualFromRelationId(tributeRecordID, ackRelationshipID)
     If acknowledgee IsNot Nothing Then
        With acknowledgee
           sb.AppendLine(.Fields(EINDIVIDUAL2Fields.FormattedName))
           sb.AppendLine(.Address.Fields(ECONSTIT_ADDRESSFields.FORMATTED_ADDRESS))
           If Not String.IsNullOrWhiteSpace(.Fields(EINDIVIDUAL2Fields.ConstitID)) Then
              sb.Append("Constit ID: ").AppendLine(.Fields(EINDIVIDUAL2Fields.ConstitID))
           End If
           .CloseDown()
        End With
        acknowledgee = Nothing
     End If
  End Sub


  ''' <summary>
  ''' Given a RecordID and RelationshipID, get the acknowledgee relationship record (CIndividual2 object).
  ''' </summary>
  ''' <param name="recordID">ConsTITUENT (not relationship!) record ID who is normally a member of an organization.</param>
  ''' <param name="relationshipID">Acknowledgee's relationship ID (different from recordID).</param>
  ''' <returns>CIndividual2 object or Nothing if the acknowledgee is not of this record or is not found.</returns>
  Public Function GetIndividualFromRelationId(ByVal recordID As Integer, ByVal relationshipID As Integer) As CIndividual2
     ' A matching individual is returned still open, and the caller must call CloseDown on it, as
     ' BuildTributeAckBlock does. On a mismatch or a load error, the object is closed and Nothing
     ' is returned.
     Dim individual As CIndividual2 = New CIndividual2Class
     With individual
        .Init(Plugin.SessionContext)
        Try
           .Load(relationshipID, True)
           If Val(.Fields(EINDIVIDUAL2Fields.RecordID)) = recordID Then
              Return individual
           End If
           .CloseDown()
        Catch ex As Exception
           .CloseDown()
        End Try
     End With
     individual = Nothing
     Return Nothing
  End Function

  ''' <summary>
  ''' The host record a tribute honors: the selected constituent, or, without one, a new
  ''' individual named after the online tribute (parsed like the tribute search does).
  ''' </summary>
  Public Function CreateTributeRecord(ByVal tribute As GiftInformation.TributeInformation, ByVal oRecord As CRecord) As CRecord
     ' A supplied record is returned unchanged and the tribute is not read.
     If oRecord IsNot Nothing Then Return oRecord

     Dim giveName As String = Nothing
     Dim keyName As String = Nothing
     ' Only the given and key name outputs are requested from the parser.
     Plugin.CommonCode.ParseName(tribute.Name, , giveName, , keyName)
     ' The new record is only initialized and filled, not saved; SetTributeInformation saves it
     ' when it adds a tribute.
     oRecord = New CRecord
     oRecord.Init(Plugin.SessionContext)
     oRecord.Fields(ERECORDSFields.CONSTITUENT_TYPE_CODE) = bbKeyIndicator.biPrimary
     oRecord.Fields(ERECORDSFields.FIRST_NAME) = giveName
     oRecord.Fields(ERECORDSFields.KEY_NAME) = keyName
     Return oRecord
  End Function

  ''' <summary>
  ''' Resolves the gift's TributeID against the honoree record. An existing ID is looked up
  ''' directly. Otherwise the first tribute with the same type text is used. If none is found, a new
  ''' tribute is added and saved. The gift's tribute must exist and the record must be loaded.
  ''' </summary>
  Public Sub SetTributeInformation(ByVal oTributeRecord As CRecord)
     Dim foundTribute As CTribute = Nothing
     With mGiftInformation.Tribute
        ' The default type is set before the search, so a blank type matches an existing
        ' default-type tribute.
        If String.IsNullOrWhiteSpace(.TributeType) Then
           .TributeType = Luminate_InHonorOf
        End If
        If .TributeID > 0 Then
           ' The tribute collection is keyed by the tribute ID as text.
           foundTribute = oTributeRecord.Tributes.Item(CStr(.TributeID))
        Else
           '' so we are working with a Code Table now... gross.
           For Each tribute As CTribute In oTributeRecord.Tributes
              If tribute.Fields(ETributeFields.TRIBUTE_TYPE) = .TributeType Then
                 foundTribute = tribute
                 Exit For
              End If
           Next
        End If

        If foundTribute Is Nothing Then
           '' FB 42380 - AWP - Add the tribute type code table entry for data integrity
           If Not CodeTable.IsTableEntry(Plugin, ECodeTableNumbers.ETRIBUTE_TYPE, .TributeType, 0) Then
              ' The code will throw here next. The way AWP used to work, since everything ran as SYSTEM - it never had this issue
              If Not Plugin.SessionContext.Security.AccessToCodeTables(ECodeTableNumbers.ETRIBUTE_TYPE) Then
                 ' Throws before any change to the record when the type is missing from the code
                 ' table and the user cannot add it.
                 Throw New Exception("User does not have rights to add the tribute type code table entry. Please contact your administrator.")
              End If

              CodeTable.EnsureTableEntry(Plugin, ECodeTableNumbers.ETRIBUTE_TYPE, .TributeType, False, True)
           End If

           Dim newTribute As CTribute = oTributeRecord.Tributes.Add()
           newTribute.Fields(ETributeFields.TRIBUTE_TYPE) = .TributeType
           ' The record is saved before the ID is read, since that is when the new tribute is
           ' written and receives its ID.
           oTributeRecord.Save()
           .TributeID = newTribute.Fields(ETributeFields.Id)
           newTribute = Nothing
        Else
           .TributeID = foundTribute.Fields(ETributeFields.Id)
        End If
     End With

  End Sub

  ''' <summary>
  ''' Overwrites the title, first, middle, full and key name fields with the parsed parts, including
  ''' any part the parser returns as Nothing.
  ''' </summary>
  Private Sub PopulateRecord(ByRef m_oRecord As CRecord, ByVal recInfo As GiftInformation.TributeInformation)
     Dim sConstitTitle As String = Nothing
     Dim sConstitFirstName As String = Nothing
     Dim sConstitFullName As String = Nothing
     Dim sConstitMiddleName As String = Nothing
     Dim sConstitLastName As String = Nothing
     Dim sConstitOrder As String = Nothing
     Dim sConstitKeyword As String = Nothing

     Plugin.CommonCode.ParseName(recInfo.Name, sConstitFullName, sConstitFirstName, sConstitMiddleName, sConstitTitle, sConstitLastName, sConstitOrder, sConstitKeyword)
     With m_oRecord
        .Fields(ERECORDSFields.NAME_TITLE) = sConstitTitle
        .Fields(ERECORDSFields.FIRST_NAME) = sConstitFirstName
        .Fields(ERECORDSFields.MIDDLE_NAME) = sConstitMiddleName
        .Fields(ERECORDSFields.FULL_NAME) = sConstitFullName
        .Fields(ERECORDSFields.KEY_NAME) = sConstitLastName
     End With

  End Sub

  ''' <summary>
  ''' Updates or adds a phone. The first phone of the given type gets the new number, and only when
  ''' the type is absent is a phone added. With duplicate types, only the first one changes.
  ''' </summary>
  Friend Shared Sub PopulatePhoneRecord(ByVal phoneNumber As String, ByVal phoneType As String, ByVal phones As CConstitAddressPhones)
     Dim foundPhone As CConstitAddressPhone = Nothing
     For Each oPhone As CConstitAddressPhone In phones
        If oPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.PhoneType) = phoneType Then
           foundPhone = oPhone
           Exit For
        End If
     Next

     If foundPhone Is Nothing Then
        foundPhone = phones.Add()
     End If

     foundPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.PhoneType) = phoneType
     foundPhone.Fields(ECONSTIT_ADDRESS_PHONEFields.Phone) = phoneNumber
     foundPhone = Nothing

  End Sub

  ''' <summary>
  ''' Set by every constructor; used for session context, code lookups, dialogs and error reporting.
  ''' </summary>
  Friend Plugin As Plugin
  ''' <summary>
  ''' Link to netCommunity transaction being considered.
  ''' </summary>
  Private moNetCommunityTran As LuminateOnlineREPluginUI.Transaction
  ''' <summary>
  ''' Backing value for PledgeID, starting at 0 until the setter runs.
  ''' </summary>
  Private miREPledgeID As Integer = 0

  Private Const Luminate_InMemoryOf As String = "In Memory of"
  ''' <summary>
  ''' The default tribute type SetTributeInformation assigns when the online tribute has none.
  ''' </summary>
  Private Const Luminate_InHonorOf As String = "In Honor of"

End Class
