' Shared helpers for a plugin's user interface. The module functions read and write the host
' database through the plugin's session context, copy incoming transaction address fields onto a
' constituent address, and format and convert gift currencies. They also ask the user to confirm
' batches that hold foreign or unmapped currencies. Most helpers take the Plugin so they can reach
' its SessionContext, code table server or field formatter, and the module keeps no state of its
' own. COM objects are released through LateBoundCloseDown, which RE7SearchScreen.Show calls on
' its wrapped screen after each search form closes.
Option Strict Off
Option Explicit On


Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.ConstitUI
Imports Eltelix.PIA.RE7.RELibA
Imports Eltelix.PIA.RE7.SuperData7_2
Imports Eltelix.PIA.RE7.REAPI
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.PIA.RE7.RELibUI
Imports Eltelix.PIA.RE7.DefaultsUI7
Imports Eltelix.PIA.RE7.ExportData
Imports Eltelix.PIA.RE7.EventData
Imports Eltelix.PIA.RE7.GiftData
Imports Eltelix.PIA.RE7.BatchData
Imports Eltelix.PIA.RE7.ConfigData
Imports Eltelix.WebServices.Adapter.RE

Imports System.Reflection

Module modPlugin

    ''' <summary>
    ''' Looks up the attribute type whose description matches attribute exactly. Single quotes are
    ''' doubled so the text stays one SQL literal; for example, O'Brien is sent as 'O''Brien'. The
    ''' scalar goes through CInt and then CStr, so the ID comes back as digits in a string.
    ''' </summary>
    Friend Function GetLuminateAttributeTypeID(plugin As Plugin, attribute As String) As String

        Dim data As New REDataBaseAccess(plugin.SessionContext)

        Dim sql As String = "select ATTRIBUTETYPESID from AttributeTypes where [DESCRIPTION] = '" & Replace(attribute, "'", "''") & "'"
        Return CStr(CInt(data.ExecuteScalar(sql)))

    End Function

    ''' <summary>
    ''' Compares two strings using the invariant culture, ignoring case.
    ''' </summary>
    ''' <param name="s1">First string.</param>
    ''' <param name="s2">Second string.</param>
    Public Function EqualsIgnoreCase(s1 As String, s2 As String) As Boolean
        ' String.Equals is null-aware: two Nothing values compare equal, and Nothing against any
        ' text compares unequal.
        Return String.Equals(s1, s2, StringComparison.InvariantCultureIgnoreCase)
    End Function

    ''' <summary>
    ''' CDate parses the text with the current culture, so unparseable text throws. The result is
    ''' marked as local time and then converted to UTC. Blank input returns Nothing, which for a
    ''' DateTime is DateTime.MinValue rather than a null.
    ''' </summary>
    Public Function FormatGiftDate(sDate As String) As DateTime
        If String.IsNullOrWhiteSpace(sDate) Then Return Nothing
        Return DateTime.SpecifyKind(CDate(sDate), DateTimeKind.Local).ToUniversalTime
    End Function

    ''' <summary>
    ''' Copies each non-blank field of the transaction address onto oAddr and keeps the existing
    ''' value wherever the incoming field is blank or whitespace. If oTransactionAddr is Nothing,
    ''' the method does nothing.
    ''' </summary>
    Public Sub UpdateAddress(oCC As CCommonCode, oCTS As CCodeTablesServer, oTransactionAddr As LO.Data.AddressInformation, oAddr As CConstitAddress, addressInfoSourceID As Integer, plugin As Plugin)

        If oTransactionAddr IsNot Nothing Then

            If Not String.IsNullOrWhiteSpace(oTransactionAddr.Country) AndAlso oAddr.Fields(ECONSTIT_ADDRESSFields.cuf_country_8) <> oTransactionAddr.Country Then
                oAddr.Fields(ECONSTIT_ADDRESSFields.constit_address_line6) = ""
            End If

            If Not String.IsNullOrWhiteSpace(oTransactionAddr.Country) Then
                oAddr.Fields(ECONSTIT_ADDRESSFields.cuf_country_8) = oTransactionAddr.Country
            End If

            If Not String.IsNullOrWhiteSpace(oTransactionAddr.StreetAddress) Then
                ' Bare line feeds become CR LF pairs, so "1 Main St" & vbLf & "Apt 2" is stored as
                ' two lines with Windows line endings.
                oAddr.Fields(ECONSTIT_ADDRESSFields.constit_address_line1) = Replace(oTransactionAddr.StreetAddress, vbLf, vbCrLf)
            End If

            If Not String.IsNullOrWhiteSpace(oTransactionAddr.City) Then
                oAddr.Fields(ECONSTIT_ADDRESSFields.constit_address_city) = oTransactionAddr.City
            End If

            If Not String.IsNullOrWhiteSpace(oTransactionAddr.ZIP) Then
                oAddr.Fields(ECONSTIT_ADDRESSFields.constit_address_ZIP) = oTransactionAddr.ZIP
            End If

            If Not String.IsNullOrWhiteSpace(oTransactionAddr.County) Then
                oAddr.Fields(ECONSTIT_ADDRESSFields.constit_address_county) = oTransactionAddr.County
            End If

            If Not String.IsNullOrWhiteSpace(oTransactionAddr.NZCity) Then
                oAddr.Fields(ECONSTIT_ADDRESSFields.cuf_NZCity_14) = oTransactionAddr.NZCity
            End If

            If Not String.IsNullOrWhiteSpace(oTransactionAddr.NZSuburb) Then
                oAddr.Fields(ECONSTIT_ADDRESSFields.cuf_NZSub_15) = oTransactionAddr.NZSuburb
            End If

            ' A state value longer than three characters is first ensured in the states code table
            ' and then replaced by that table's formatted entry. This writes back into
            ' oTransactionAddr, so the caller also sees the changed State. Values of three
            ' characters or fewer pass through unchanged.
            If Len(oTransactionAddr.State) > 3 Then
                CodeTable.EnsureTableEntry(plugin, Eltelix.PIA.RE7.BBInterfaces.ECodeTableNumbers.tableConstitStates, oTransactionAddr.State, False, True)
                oTransactionAddr.State = CodeTable.FormatCodeTableEntry(plugin, Eltelix.PIA.RE7.BBInterfaces.ECodeTableNumbers.tableConstitStates, oTransactionAddr.State)
            End If
            If Not String.IsNullOrWhiteSpace(oTransactionAddr.State) Then
                oAddr.Fields(ECONSTIT_ADDRESSFields.constit_address_state) = oTransactionAddr.State
            End If

            ' The source is set only for positive IDs. It stores the code table entry's
            ' description, not the ID itself.
            If addressInfoSourceID > 0 Then
                oAddr.Fields(ECONSTIT_ADDRESSFields.constit_address_source) = oCTS.GetTableEntryDescription(addressInfoSourceID, ECodeTableNumbers.tableAddressInfoSources, False)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Copies a ConstitData by serialising it to XML and reading it back as the same type. It
    ''' returns Nothing when the input is Nothing or when serialisation yields empty text.
    ''' </summary>
    Public Function CloneConstitData(ByVal oConstit As LO.Data.ConstitData) As LO.Data.ConstitData

        If oConstit IsNot Nothing Then
            Dim sXML As String = ToXML(oConstit)
            If Len(sXML) > 0 Then
                Return CType(FromXML(sXML, GetType(LO.Data.ConstitData)), LO.Data.ConstitData)
            End If
        End If

        Return Nothing

    End Function


    ''' <summary>
    ''' Serialises with Encoding.Unicode (UTF-16). FromXML is the reverse step and needs the target
    ''' type passed in explicitly.
    ''' </summary>
    Public Function ToXML(ByVal Value As Object) As String
        ' Returns the object as an XML string
        Return LO.Data.XData.ObjectToXML(Value, System.Text.Encoding.Unicode)
    End Function

    Public Function FromXML(ByVal sXML As String, ByVal t As Type) As Object
        Return LO.Data.XData.ObjectFromXML(t, sXML)
    End Function

    ''' <summary>
    ''' The code comes from the current region settings; for example, a United States region gives
    ''' "USD". Gifts whose currency type is Locale use this value.
    ''' </summary>
    Public Function LocaleCurrencyType() As String
        Return Globalization.RegionInfo.CurrentRegion.ISOCurrencySymbol
    End Function

    ''' <summary>
    ''' Resolves the gift's currency code and formats with the overload below. Any exception, such
    ''' as GiftInfo being Nothing, falls back to FormatCurrency, which uses the current culture's
    ''' symbol.
    ''' </summary>
    Public Function BBFormatCurrency(ByVal amt As Double, ByVal GiftInfo As LO.Data.GiftInformation, ByVal Options As LO.Options) As String

        Try

            Return BBFormatCurrency(amt, GetGiftISO4217(GiftInfo), Options)

        Catch ex As Exception

            ' Punt!
            Return FormatCurrency(amt)

        End Try

    End Function

    ''' <summary>
    ''' The symbol comes from the Options.Countries entry keyed by the ISO code, and an unknown code
    ''' gives no symbol. For example, 1234.5 with the symbol "£" gives "£1,234.50". The group and
    ''' decimal separators follow the current culture.
    ''' </summary>
    Public Function BBFormatCurrency(ByVal amt As Double, ByVal sISO4217 As String, ByVal Options As LO.Options) As String
        Dim sSymbol As String = ""
        If Options.Countries.ContainsKey(sISO4217) Then
            sSymbol = Options.Countries(sISO4217).Symbol
        End If

        Return sSymbol & amt.ToString("#,##0.00")
    End Function

    ''' <summary>
    ''' Shows the actual funds processed against the entered batch amount.
    ''' </summary>
    ''' <param name="sSystemISO4217">System currency</param>
    Public Function ConversionAmount(ByVal amt As Double, ByVal GiftInfo As LO.Data.GiftInformation, ByVal Options As LO.Options, ByVal sSystemISO4217 As String) As String
        ' Returns an empty string when the gift and system currencies match, or on any error.
        ' Otherwise it multiplies amt by the mapped country's Rate, which stays 1 when no mapping
        ' exists. For example, amt 100, Rate 1.25 and system "USD" give " (" & FormatCurrency(125)
        ' & " USD) ". The leading and trailing spaces let the text sit between other words.
        Dim sAdditionalAmount As String
        Dim rate As Double = 1

        Try

            Dim sGiftISO4217 As String = GetGiftISO4217(GiftInfo)

            If sGiftISO4217 <> sSystemISO4217 Then

                If Options.Countries.ContainsKey(sGiftISO4217) AndAlso Options.Countries(sGiftISO4217) IsNot Nothing Then
                    rate = Options.Countries(sGiftISO4217).Rate
                End If

                sAdditionalAmount = " (" & FormatCurrency(amt * rate) & " " & sSystemISO4217 & ") "

            Else
                sAdditionalAmount = ""
            End If

        Catch ex As Exception
            sAdditionalAmount = ""
        End Try

        Return sAdditionalAmount

    End Function

    ''' <summary>
    ''' Returns the ISO 4217 code of the gift's currency, using the system locale for locale-based gifts.
    ''' </summary>
    Public Function GetGiftISO4217(GiftInfo As LO.Data.GiftInformation) As String
        ' For non-Locale types the enum member's name is returned as is. The other helpers in this
        ' module use that name directly as the key into Options.Countries.
        If GiftInfo.CurrencyType = LO.Data.GiftInformation.eCurrencyType.Locale Then
            Return LocaleCurrencyType()
        Else
            Return GiftInfo.CurrencyType.ToString
        End If
    End Function
    ''' <summary>
    ''' Checks for CurrenciesInBatch. When this is returned as unique and containing more than the system currency
    ''' or if there are non-iso currencies then inform the user and ask whether to proceed with entering the batch.
    ''' </summary>
    ''' <param name="CurrenciesInBatch">All ISO4217 currencies in batch</param>
    ''' <param name="LocaleISO4217">System currency</param>
    ''' <param name="oSC">system context for message box title</param>
    ''' <param name="Options">Access currency configuration</param>
    ''' <param name="window">lets message box to be modal to the enter batch modal form</param>
    ''' <returns>true if 1. there are multiple currencies or 2. currency is not mapped to re country or nothing in batch entering should proceed.</returns>
    Public Function ConfirmCurrencies(CurrenciesInBatch As List(Of String), LocaleISO4217 As String, oSC As IBBSessionContext, Options As LO.Options, Optional window As IWin32Window = Nothing) As Boolean
        Dim multipleCurrencies, nonIsoCurrencies As Boolean
        Dim messageText As String = Nothing
        ' Any currency other than the system one sets multipleCurrencies. A currency with no key
        ' or a Nothing entry sets nonIsoCurrencies. For example, {"USD","EUR"} with system "USD"
        ' and only USD mapped sets both flags, so the combined message is shown.
        For Each Currency As String In CurrenciesInBatch
            If Currency <> LocaleISO4217 Then multipleCurrencies = True
            If Not Options.Countries.ContainsKey(Currency) OrElse Options.Countries(Currency) Is Nothing Then nonIsoCurrencies = True
        Next
        If multipleCurrencies Then
            messageText = "You are about to create a Raiser's Edge Batch containing gifts in currencies that differ from your system currency." & vbCrLf
            If nonIsoCurrencies Then
                messageText &=
                    vbCrLf &
                    "Additionally, one or more currencies have not been mapped to a Raiser's Edge country." & vbCrLf & "These gifts will be processed as per your Windows Regional settings." & vbCrLf &
                    "To map a currency to a Raiser's Edge country, click the Options link on the" & vbCrLf &
                    "NetCommunity page and choose the Currency Configuration tab." & vbCrLf &
                    vbCrLf
            End If
            messageText &=
                "The amounts entered into the Batch will be an estimation of the actual funds received." & vbCrLf &
                vbCrLf &
                "Do you wish to continue?"
            ' window becomes the owner of the message box, and Nothing leaves it unowned. Only a
            ' Yes answer returns True.
            Return DialogResult.Yes = MessageBox.Show(window, messageText, oSC.MsgBoxCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ElseIf nonIsoCurrencies Then
            messageText = "One or more currencies in the Raiser's Edge Batch have not been mapped to a Raiser's Edge country." & vbCrLf &
                    "These gifts will be processed as per your Windows Regional settings." & vbCrLf &
                    vbCrLf &
                    "Do you wish to continue?"
            Return DialogResult.Yes = MessageBox.Show(window, messageText, oSC.MsgBoxCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        End If
        ' No prompt appears for an empty list, or for a list that holds only the system currency
        ' when that currency is mapped. A system currency with no mapping still triggers the
        ' second prompt.
        Return True
    End Function

    ''' <summary>
    ''' Comparison is case-insensitive through ToUpper. "yes", "True", "t", "1" and "-1" give True.
    ''' Nothing, empty text and anything else, including " yes" with a leading space, give False;
    ''' Len(Nothing) is 0, so Nothing never reaches ToUpper.
    ''' </summary>
    Public Function GetBool(ByVal s As String) As Boolean
        If Len(s) < 1 Then
            Return False
        Else
            Select Case s.ToUpper
                Case "YES", "TRUE", "T", "1", "-1"
                    Return True
                Case Else
                    Return False
            End Select
        End If
    End Function

    Public Function GetYesNo(ByVal b As Boolean) As String
        If b Then
            Return "Yes"
        Else
            Return "No"
        End If
    End Function

    ''' <summary>
    ''' CloseDown is called late-bound, which Option Strict Off allows. Any failure, including
    ''' Nothing or an object without that method, is swallowed. Because o is passed ByVal, setting
    ''' it to Nothing clears only this local copy.
    ''' </summary>
    Public Sub LateBoundCloseDown(ByVal o As Object)

        Try

            o.CloseDown()

        Catch

        Finally

            o = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Finds the named assembly among this assembly's references (ignoring case), loads it, and
    ''' invokes CloseDown on o through the named interface type by reflection. If no reference
    ''' matches, it falls back to the plain late-bound overload. All errors are swallowed.
    ''' </summary>
    Public Sub LateBoundCloseDown(ByVal o As Object, ByVal comInterface As String, ByVal AssemblyName As String)
        Try

            Dim assemblies As System.Reflection.AssemblyName() = Assembly.GetExecutingAssembly().GetReferencedAssemblies
            Dim result As Assembly = Nothing
            For Each assy As System.Reflection.AssemblyName In assemblies
                If EqualsIgnoreCase(assy.Name, AssemblyName) Then
                    result = Assembly.Load(assy)
                    Exit For
                End If
            Next
            If result IsNot Nothing Then
                ' With throwOnError set to True, a missing type throws here instead of returning
                ' Nothing, and control goes to the empty Catch.
                Dim interfaceType As Type = result.GetType(comInterface, True, True)
                Dim closeDownmi As MethodInfo = interfaceType.GetMethod("CloseDown", BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                closeDownmi.Invoke(o, Nothing)
            Else
                LateBoundCloseDown(o)
            End If
        Catch
        Finally
            o = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs two collect-and-wait rounds. Objects finalised in the first round, and whatever they
    ''' released, can then be reclaimed in the second.
    ''' </summary>
    Public Sub ForceGC()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    Public Function GetImageFromResource(ByVal ImageName As String) As System.Drawing.Image
        Dim oAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim AssemblyName As String = oAssembly.GetName.Name
        ' The resource name is the assembly's simple name, a dot and ImageName. An unknown name
        ' makes GetManifestResourceStream return Nothing, and the next line then throws
        ' NullReferenceException.
        Dim oStream As System.IO.Stream = oAssembly.GetManifestResourceStream(AssemblyName & "." & ImageName)
        oStream.Position = 0
        GetImageFromResource = System.Drawing.Image.FromStream(oStream)
    End Function

    ''' <summary>
    ''' Nothing or empty input is returned unchanged. Otherwise the phone type's format is looked up
    ''' and set on the plugin's shared FieldFormatter, so that setting stays in place for later
    ''' formatting calls through the same plugin.
    ''' </summary>
    Public Function FormatPhone(oPlugin As Plugin, sType As String, sPhone As String) As String

        Dim ePhoneType As EST_PhoneType
        Dim eFormat As EST_PhoneFormat

        If Not String.IsNullOrEmpty(sPhone) Then
            oPlugin.CodeTableServer.GetPhoneTypeAndFormat(sType, ePhoneType, eFormat)
            oPlugin.FieldFormatter.PhoneFormat = eFormat
            sPhone = oPlugin.FieldFormatter.FormatField(EFormatDescriptors.formatPhoneNumber, sPhone, False)
        End If
        Return sPhone

    End Function

    ''' <summary>
    ''' Runs the statement through the SuperData object obtained with the plugin's SDLK1 value. If
    ''' that object is Nothing, the statement is silently skipped.
    ''' </summary>
    Public Sub RunNonQuerySQL(oPlugin As Plugin, sql As String)

        Dim oSD As CSuperData = CType(oPlugin.SessionContext.SuperData(oPlugin.SDLK1), CSuperData)
        If oSD IsNot Nothing Then
            oSD.ExecuteSQLStatement(sql)
        End If

    End Sub

    ''' <summary>
    ''' A table entry ID below 1 means the credit card type is not yet in the table. Save errors are
    ''' ignored, and CloseDown runs in Finally whether or not the save succeeds.
    ''' </summary>
    Public Sub AddCreditCardTypeIfNotExists(CreditType As String, plugin As Plugin)

        If plugin.CodeTableServer.GetTableEntryID(CreditType, ECodeTableNumbers.tableCreditCardTypes, False) < 1 Then
            Dim ce As CTableEntry = New CTableEntryClass
            ce.Init(plugin.SessionContext, False)
            ce.Fields(ETableEntryFields.TABLE_ENTRIES_TV_TABLENUMBER) = ECodeTableNumbers.tableCreditCardTypes
            ce.Fields(ETableEntryFields.TABLE_ENTRIES_TV_DESCRIPTION) = CreditType
            Try
                ce.Save()
            Catch
            Finally
                ce.CloseDown()
            End Try
            ce = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Sets the solicitor flag on the loaded record and saves it. CloseDown runs even when setting
    ''' the field or saving throws, and that exception still reaches the caller.
    ''' </summary>
    Public Sub MakeSolicitor(recordsID As Integer, plugin As Plugin)
        ' Make the record a solicitor

        Dim record As CRecordClass = New CRecordClass
        record.Init(plugin.SessionContext)
        record.Load(recordsID, False)
        Try
            record.Fields(ERECORDSFields.constit_records_ra_soliciter_6) = True
            record.Save()
        Finally
            record.CloseDown()
        End Try

    End Sub
    ''' <summary>
    ''' Returns whatever GetEventNameAndID returns. The eventName local only fills its second
    ''' argument and is not used afterwards.
    ''' </summary>
    Public Function GetEventName(eventID As Integer, plugin As IPlugin) As String
        Dim eventName As String = Nothing
        Return plugin.CommonCode.GetEventNameAndID(eventID,
                                               eventName,
                                               True)
    End Function

    ''' <summary>
    ''' Reads the first LUMINATEID linked to recordID; TOP 1 without ORDER BY picks an arbitrary row
    ''' when several exist. A Nothing result, or text that is not an integer (DBNull's text is
    ''' empty), gives 0, so 0 means no link was found. (nolock) reads uncommitted rows.
    ''' </summary>
    Public Function GetConsID(recordID As Integer, plugin As Plugin) As Integer
        Dim sql As String = "SELECT TOP 1 LUMINATEID FROM LUMINATERECORD (nolock) WHERE RECORDID=" & CStr(recordID)
        Dim data As REDataBaseAccess

        data = New REDataBaseAccess(plugin.SessionContext)
        Dim obj As Object = data.ExecuteScalar(sql)

        If obj Is Nothing Then
            Return 0
        Else
            Dim ret As Integer
            If Integer.TryParse(obj.ToString, ret) Then
                Return ret
            Else
                Return 0
            End If
        End If

    End Function

    ''' <summary>
    ''' Does the reverse lookup of GetConsID, with the same rule that 0 means no linked record.
    ''' </summary>
    Public Function GetRecordID(luminateID As Integer, plugin As Plugin) As Integer
        Dim sql As String = "SELECT TOP 1 RECORDID FROM LUMINATERECORD (nolock) WHERE LUMINATEID=" & CStr(luminateID)
        Dim data As REDataBaseAccess

        data = New REDataBaseAccess(plugin.SessionContext)
        Dim obj As Object = data.ExecuteScalar(sql)

        If obj Is Nothing Then
            Return 0
        Else
            Dim ret As Integer
            If Integer.TryParse(obj.ToString, ret) Then
                Return ret
            Else
                Return 0
            End If
        End If

    End Function
    ''' <summary>
    ''' Moves pending transactions (ProcessedDate null, not deleted) of the four listed type IDs
    ''' from oldLuminateID to newLuminateID. Both IDs have their quotes doubled. Because the update
    ''' goes through RunNonQuerySQL, it is silently skipped when no SuperData object is available.
    ''' </summary>
    Public Sub UpdateLinkedPendingGiftsAndReg(newLuminateID As String, oldLuminateID As String, plugin As Plugin)
        Dim sql As String = "update LuminateTransaction set LuminateID = '" & Replace(newLuminateID, "'", "''") &
            "' where ProcessedDate is null and IsDeleted = 0 and TransactionType in('9DC7AD6E-BDAD-4704-A719-4610D665B33A','AB511C88-DD37-4CE6-9E99-18F7E370AAE5','C35B3AFF-E7F3-4940-9F22-914A61982D6F','F15C00B4-E4AA-45cb-BF13-BF3B58D340F1') and LuminateID = '" & Replace(oldLuminateID, "'", "''") & "' "
        RunNonQuerySQL(plugin, sql)
    End Sub


    ''' <summary>
    ''' Returns the id of the first unprocessed, undeleted transaction of a single type for
    ''' luminateID. The query runs on its own user connection, which Finally closes. When no row
    ''' exists, ExecuteScalar returns Nothing and CInt turns that into 0. Errors are shown in a
    ''' message box and also return 0.
    ''' </summary>
    Friend Function GetConstituentTransactionRowForLuminateID(luminateID As Integer, mPlugin As Plugin) As Integer

        Dim db As New REDataBaseAccess(mPlugin.SessionContext)
        Dim cmd As SqlClient.SqlCommand = Nothing

        Try
            Dim dbLocal As New REDataBaseAccess(mPlugin.SessionContext)
            dbLocal.OpenConnection(REDataBaseAccess.EConnectionType.User)
            Dim sqlCmd As String = "select top 1 id from luminatetransaction (nolock) where transactionType='DCEAFCC7-0290-488e-A194-953DE66D6AAB' and luminateId=" & CStr(luminateID) & " and isDeleted=0 and processedDate is null"
            cmd = dbLocal.CreateSqlCommand(sqlCmd)

            cmd.CommandType = CommandType.Text
            Return CInt(cmd.ExecuteScalar())
        Catch ex As Exception
            MsgBox(ex.Message)
            Return 0
        Finally
            If cmd IsNot Nothing AndAlso cmd.Connection IsNot Nothing Then cmd.Connection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Most exceptions are not helpful due to fact they may be dumping out inner exceptions or are raised in response to a user action, such as clicking on grid's sort header
    ''' </summary>
    Friend Function CombineAggregate(ex As Exception) As String
        ' Joins the outer message and each direct inner message with CR LF. For example, an
        ' aggregate with inner messages "A" and "B" gives outer & vbCrLf & "A" & vbCrLf & "B".
        ' Inner aggregates are not expanded further.
        If TypeOf ex Is AggregateException Then
            Dim aEx As AggregateException = ex
            Dim message As String = aEx.Message
            For Each innerEx As Exception In aEx.InnerExceptions
                message &= vbCrLf & innerEx.Message
            Next
            Return message
        Else
            Return ex.Message
        End If
    End Function

    ''' <summary>
    ''' Both bounds are inclusive, so "5" with a range of 1 to 5 is True. Nothing, non-integer text
    ''' such as "5.0", and values outside Int32 all give False.
    ''' </summary>
    Public Function InRange(value As String, min As Integer, max As Integer) As Boolean
        Dim val As Integer
        If Integer.TryParse(value, val) Then
            If val < min OrElse val > max Then Return False
            Return True
        End If
        Return False
    End Function

End Module


''' <summary>
''' Wraps a COM search screen created for one session context. Show initialises and configures the
''' screen, displays it, and then closes it down.
''' </summary>
Public Class RE7SearchScreen
    Private _screen As IBBSearchScreen
    Private _sc As IBBSessionContext
    Public Sub New(sc As IBBSessionContext)

        Dim paths As New CPaths
        paths.RegRoot = sc.RegRoot
        ' CreateObject resolves the ProgID for the search screen DLL and class through CPaths
        ' rooted at the session's registry root, and "" means a local server.
        _screen = CType(CreateObject(paths.GetProgIDForDLL(bbOLEDlls.bbODSearchScreen, "CSearchScreen"), ""), IBBSearchScreen)
        _sc = sc
        paths = Nothing

    End Sub

    ''' <summary>
    ''' Returns the selected data object only when the form reports success and the user chose Edit.
    ''' Any other outcome returns Nothing.
    ''' </summary>
    Public Function Show(seachType As bbSearchTypes, Optional configureScreen As Action(Of IBBSearchScreen) = Nothing) As IBBDataObject

        Dim result As IBBDataObject = Nothing

        With _screen
            .Init(_sc)
            .AllowAddNew(bbSearchTypes.SearchAll) = True
            .ClearSearchTypes()
            .AllowAddNew(bbSearchTypes.SearchAll) = False
            .AddSearchType(seachType)

            ' The callback runs after the single search type is added and before the form is
            ' shown, so it can override the settings made above.
            If configureScreen IsNot Nothing Then
                configureScreen.Invoke(_screen)
            End If

            If .ShowSearchForm() Then
                Select Case .SelectedOption
                    Case bbSearchScreenOption.Edit
                        result = .SelectedDataObject
                    Case Else
                        Exit Select
                End Select
            End If

            ' CloseDown runs on every path through the With block, whether or not anything was
            ' selected, through the reflection overload using the named interface and assembly.
            modPlugin.LateBoundCloseDown(_screen, "Eltelix.PIA.RE7.BBInterfaces.IBBSearchScreen", "Eltelix.PIA.RE7.BBInterfaces")
        End With

        Return result

    End Function
End Class
