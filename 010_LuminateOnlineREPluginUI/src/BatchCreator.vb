' Turns unprocessed online donations and event registrations into a gift batch. CreateBatch reads
' the local currency, starts the business rules and code table servers, and calls SetupBatch.
' SetupBatch creates or reuses a batch header, adds every column the row writers use, saves it and
' loads it into a temporary batch. PutGiftsInBatch then runs, and the header is saved again or
' deleted depending on how many temp rows exist. Row columns are 1-based positions in the header's
' BatchFields, found by meta-object, field number and attribute type ID and cached in two
' dictionaries, so a column must be added before it is written. PromptToShowBatch reports the
' outcome after CreateBatch and can open the saved batch.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Eltelix.PIA.RE7
Imports Eltelix.PIA.RE7.BatchData
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.ConstitData
Imports Eltelix.PIA.RE7.EventData
Imports Eltelix.PIA.RE7.GiftData
Imports Eltelix.PIA.RE7.RELibA
Imports Eltelix.PIA.RE7.RELibB
Imports CFA = Eltelix.PIA.RE7.CFAData
Imports Eltelix.WebServices.Adapter.RE
Imports Eltelix.WebServices.Adapter.RE.LO
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Eltelix.WebServices.DTO.RE.Events

Partial Friend NotInheritable Class BatchCreator

    ''' <summary>
    ''' Names of gift attribute types that GetGiftAttributeID looks up and creates when absent. The
    ''' tribute names get header columns and values only when the tribute product is not installed,
    ''' so tribute details then travel as plain gift attributes.
    ''' </summary>
    Friend Const ATTR_TRIBUTENAME As String = "Tribute Name"
    Friend Const ATTR_TRIBUTETYPE As String = "Tribute Type"
    Friend Const ATTR_TRIBUTEDESCRIPTION As String = "Tribute Description"
    Friend Const ATTR_TRIBUTEACKNAME As String = "Tribute Acknowledgee Name"
    Friend Const ATTR_TRIBUTEACKADDRESSLINES As String = "Tribute Acknowledgee Address Lines"
    Friend Const ATTR_TRIBUTEACKCITY As String = "Tribute Acknowledgee City"
    Friend Const ATTR_TRIBUTEACKSTATE As String = "Tribute Acknowledgee State"
    Friend Const ATTR_TRIBUTEACKZIP As String = "Tribute Acknowledgee Postal Code"
    Friend Const ATTR_TRIBUTEACKCOUNTRY As String = "Tribute Acknowledgee Country"
    Friend Const ATTR_TRIBUTEACKEMAIL As String = "Tribute Acknowledgee Email Address"

    ''' <summary>
    ''' Attribute type names for details about where an online gift came from. Each becomes a gift
    ''' attribute column under meta-object 723, field 3, keyed by the type ID found or created for
    ''' the name. The gift ID and recurring gift ID columns are added hidden.
    ''' </summary>
    Private Const ATTR_LUMINATEDONATIONTYPE As String = "Luminate Online Donation Type"
    Private Const ATTR_LUMINATEDONATIONFORMNAME As String = "Luminate Online Donation Form Name"
    Private Const ATTR_LUMINATETEAMNAME As String = "Luminate Online Team Name"
    Private Const ATTR_LUMINATEEVENTNAME As String = "Luminate Online Event Name"
    Private Const ATTR_LUMINATETICKETDESCRIPTION As String = "Luminate Online Ticket Description"
    Friend Const ATTR_LUMINATEGIFTID As String = "Luminate Online Gift ID"
    Friend Const ATTR_LUMINATERECURRINGGIFTID As String = "Luminate Online Recurring Gift ID"
    Private Const BatchGiftID As String = "BatchGiftID"
    ''' <summary>
    ''' Used as a gift attribute type name, not as a field name. It gets its own hidden attribute
    ''' column in SetupBatchHeaderFields and is looked up like the other attribute names.
    ''' </summary>
    Private Const AutoreconciliationGiftTransactionID As String = "REGiftTransactionID"

    ''' <summary>
    ''' Gift note type entry that HandleTribute makes sure exists in the gift note code table before
    ''' writing it into each tribute row's note type column.
    ''' </summary>
    Private Const LO_TributeMessage As String = "LO Tribute Message"

    Private Plugin As Plugin
    ''' <summary>
    ''' One wrapper per constructor input, in the same order. The projections, the attribute scan
    ''' and the survey scan all iterate this array before any row is written.
    ''' </summary>
    Private moTrans() As GiftAndRegistrationTransactionData
    ''' <summary>
    ''' Created in SetupBatch and possibly replaced inside LoadExistingBatch. CreateBatch's Finally
    ''' closes it and sets it to Nothing, so it is only usable during one CreateBatch call.
    ''' </summary>
    Private moBatchHeader As CBatchHeader
    Private moBatchTemp As CBatchTemp
    ''' <summary>
    ''' Row collection taken from the header after the temp batch is loaded. CreateBatch keeps the
    ''' batch only when its Count is above 1.
    ''' </summary>
    Private moTempRecords As CTempRecords
    Private moBusinessRules As Eltelix.PIA.RE7.BBInterfaces.IBBSystemBusinessRule
    Private mAttrServer As CAttributeTypeServer
    Private mCTServer As CCodeTablesServer = Nothing
    ''' <summary>
    ''' Stays 0 unless CreateBatch saves a batch. PromptToShowBatch treats 0 as nothing to open and
    ''' shows only a plain message.
    ''' </summary>
    Private miBatchID As Integer
    ''' <summary>
    ''' When True, LoadExistingBatch copies the setup of the named batch into the header instead of
    ''' loading that batch itself. It is also set to True after a direct load.
    ''' </summary>
    Private mbLoadDefaults As Boolean
    ''' <summary>
    ''' Read when too few gift rows result. If set, CreateBatch still reports success with the
    ''' pseudo number FREEEVENT, and PromptToShowBatch shows a notice about fee-free registrations.
    ''' </summary>
    Private mbFreeRegistrations As Boolean

    ''' <summary>
    ''' Currency code of the local setup, read at the start of CreateBatch. GetCurrencyConverter
    ''' converts only gifts whose code differs from it.
    ''' </summary>
    Private mLocaleISO4217 As String
    ''' <summary>
    ''' Maps "attributeTypeID:valueIndex" to the 1-based header column for that attribute type.
    ''' AddOtherGiftAttributesToHeader fills it and AddOtherGiftAttributes reads it for each row.
    ''' </summary>
    Private mGiftAttributes As Hashtable
    ''' <summary>
    ''' Maps survey question text to the value used as a field index when writing survey answers.
    ''' AddSurveyDataToHeader resets it to empty, and AddSurveyDataAttributes writes nothing while
    ''' it stays empty.
    ''' </summary>
    Private _constituentAttributes As Hashtable

    ''' <summary>
    ''' Input and output. A number set before CreateBatch makes SetupBatch load that batch.
    ''' Afterwards it holds the number read back from the saved header, or FREEEVENT when only
    ''' fee-free registrations were handled.
    ''' </summary>
    Public Property BatchNumber() As String
        Get
            Return _BatchNumber
        End Get
        Set(ByVal Value As String)
            _BatchNumber = Value
        End Set
    End Property
    Private _BatchNumber As String

    Public ReadOnly Property BatchHeaderID() As Integer
        Get
            Return miBatchID
        End Get
    End Property

    Public WriteOnly Property LoadDefaults() As Boolean
        Set(ByVal Value As Boolean)
            mbLoadDefaults = Value
        End Set
    End Property

    ''' <summary>
    ''' When above zero, PromptToShowBatch adds a line with this count before the open-batch
    ''' question. A count of 1 says "transaction" and higher counts say "transactions".
    ''' </summary>
    Friend Property GiftUnmappedWriteInCount() As Integer
        Get
            Return _GiftUnmappedWriteInCount
        End Get
        Set(ByVal value As Integer)
            _GiftUnmappedWriteInCount = value
        End Set
    End Property
    Private _GiftUnmappedWriteInCount As Integer

    ''' <summary>
    ''' Copies the input into moTrans in order, wrapping each element. UBound of an empty array is
    ''' -1, so ReDim leaves moTrans empty and the loop does not run.
    ''' </summary>
    Friend Sub New(ByVal oPlugin As Plugin, ByVal trans() As UnprocessedDonationOrReg)
        Me.Plugin = oPlugin
        ReDim moTrans(UBound(trans))

        For i As Integer = 0 To UBound(trans)
            moTrans(i) = New GiftAndRegistrationTransactionData(trans(i))
        Next
    End Sub

    ''' <summary>
    ''' Meant to run after CreateBatch. With no saved batch it only shows the fee-free message box.
    ''' Otherwise it builds a combined message and offers to open the new batch in the standard
    ''' batch window.
    ''' </summary>
    Friend Sub PromptToShowBatch()
        Dim MessageText As String = Nothing

        If mbFreeRegistrations Then
            MessageText = "Event registrations for which no fee was collected have been processed."
        End If

        If miBatchID = 0 Then
            MsgBox(MessageText, MsgBoxStyle.OkOnly, Plugin.SessionContext.MsgBoxCaption)
        Else
            If GiftUnmappedWriteInCount > 0 Then
                'If there are write-in designations in Luminate Online that don't have designation # correspondence
                'in Banner then we want to display a message to the user.
                If Len(MessageText) > 0 Then MessageText &= vbCrLf
                ' E.g. a count of 2 gives "2 transactions did not process because…" followed by a
                ' line break, so the batch question starts on its own paragraph.
                MessageText &= CStr(GiftUnmappedWriteInCount) & " transaction"
                If GiftUnmappedWriteInCount > 1 Then MessageText &= "s"
                MessageText &= " did not process because there are write-in fund donations that need to be linked to the appropriate fund in The Raiser’s Edge." & vbCrLf
            End If

            ' A blank line separates any earlier notice from the open-batch question; with no
            ' notice the question stands alone.
            If Len(MessageText) > 0 Then MessageText &= vbCrLf
            MessageText &= "Batch #" & BatchNumber & " was created.  Do you want to open the batch now?"

            Dim confirmForm As New frm_ConfirmOpenBatch
            confirmForm.Message = MessageText
            If confirmForm.ShowDialog = DialogResult.Yes Then

                ' The wait cursor covers only the UI object's creation and Init. It is reset
                ' before the batch window is shown, and CloseDown runs after that window returns.
                Cursor.Current = Cursors.WaitCursor
                Dim oMiscUI As Eltelix.PIA.RE7.BBInterfaces.IBBMiscUI = New Eltelix.PIA.RE7.RELibUI.CMiscUI
                oMiscUI.Init(Plugin.SessionContext)
                Cursor.Current = Cursors.Default
                oMiscUI.ShowUIForDataObject(Eltelix.PIA.RE7.BBInterfaces.bbDataObjConstants.dataObjBatchHeader, miBatchID)
                oMiscUI.CloseDown()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when a batch was saved, or when no gift rows resulted but fee-free
    ''' registrations were handled. Otherwise it deletes the header and returns False. Any exception
    ''' is rethrown, and the Finally closes the header, temp batch, business rules, attribute server
    ''' and code table server in every case.
    ''' </summary>
    Friend Function CreateBatch() As Boolean
        ' Must come before SetupBatch, because the projected amount computed there calls
        ' GetCurrencyConverter, which compares each gift's currency to this value.
        mLocaleISO4217 = LocaleCurrencyType()

        Dim oPaths As CPaths = New CPaths
        oPaths.RegRoot = Plugin.SessionContext.RegRoot
        Try
            ' The business rules object is created late-bound from a ProgID resolved under the
            ' session's registry root, then initialised with the session.
            moBusinessRules = CreateObject(oPaths.GetProgIDForDLL(bbOLEDlls.bbBusRules, "CBBSystemBusinessRule"), "")
            moBusinessRules.Init(Plugin.SessionContext)

            mCTServer = New CCodeTablesServer
            ' The code table server runs under a bypass context built by the common code object,
            ' with the flag value and key passed as they stand.
            mCTServer.Init(CType(Plugin.CommonCode, _CCommonCode).GetBypassContext(CType(8320, BYPASS_FLAG), Plugin.SDLK1))

            ' Order matters. SetupBatch creates moBatchHeader, moBatchTemp and moTempRecords and
            ' adds the header columns, and the row-filling step that follows needs all of them.
            SetupBatch()
            PutGiftsInBatch()

            ' A Count of 0 or 1 is treated as no gifts added; only then are the fee-free and
            ' delete branches considered.
            If moTempRecords.Count > 1 Then
                System.Windows.Forms.Application.DoEvents()

                moBatchHeader.Save()
                ' Number and ID are read back after Save so they describe the stored batch,
                ' including a fresh header created after LoadExistingBatch offered the next
                ' available number.
                Me.BatchNumber = CType(moBatchHeader.Fields(BatchData.EBATCHHEADERFields.Batch_Number), String)
                miBatchID = CType(moBatchHeader.Fields(BatchData.EBATCHHEADERFields.Batch_ID), Integer)
                CreateBatch = True
            ElseIf mbFreeRegistrations Then
                ' The temp batch is closed before its header is deleted; the header is discarded
                ' because no gift rows were kept.
                If moBatchTemp IsNot Nothing Then moBatchTemp.CloseDown()
                moBatchHeader.Delete()
                Me.BatchNumber = "FREEEVENT"
                miBatchID = 0
                CreateBatch = True
            Else
                moBatchHeader.Delete()
                CreateBatch = False
            End If

        Catch
            ' Rethrow keeps the original exception, and the Finally below still runs.
            Throw

        Finally
            ' Each object is closed down and cleared. The column position caches are left as
            ' they are.
            If moBatchHeader IsNot Nothing Then moBatchHeader.CloseDown() : moBatchHeader = Nothing
            If moBatchTemp IsNot Nothing Then moBatchTemp.CloseDown() : moBatchTemp = Nothing
            If moBusinessRules IsNot Nothing Then moBusinessRules.CloseDown() : moBusinessRules = Nothing
            If mAttrServer IsNot Nothing Then mAttrServer.CloseDown() : mAttrServer = Nothing
            If mCTServer IsNot Nothing Then mCTServer.CloseDown() : mCTServer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The optional ObjectID defaults to 0, which TryGetHeaderFieldLocation treats as any object
    ''' ID.
    ''' </summary>
    Private Function ContainsHeaderField(ByVal MetaObjectId As Integer, ByVal FieldNumber As Integer, Optional ByVal ObjectID As Integer = Nothing) As Boolean
        Dim location As Integer
        Return TryGetHeaderFieldLocation(MetaObjectId, FieldNumber, ObjectID, location)
    End Function

    ''' <summary>
    ''' Plain concatenation with no separator, e.g. (722, 4, 0) gives "72240" and (723, 3, 57) gives
    ''' "723357".
    ''' </summary>
    Private Shared Function CacheKey(MetaObjectId As Integer, FieldNumber As Integer, ObjectID As Integer) As String
        Return MetaObjectId & FieldNumber & ObjectID
    End Function

    ''' <summary>
    ''' Holds only successful lookups. A miss is not stored, so a column added later by
    ''' AddHeaderFieldIfNotExists is found on the next lookup.
    ''' </summary>
    Private headerFieldsCache As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Walks the header's BatchFields in order with a 1-based counter, matching meta-object and
    ''' field number. The object ID is matched only when one above 0 is given. The first match's
    ''' position is cached and returned; positions are the column indexes used with
    ''' CTempRecord.Fields throughout this class.
    ''' </summary>
    Private Function TryGetHeaderFieldLocation(ByVal MetaObjectId As Integer, ByVal FieldNumber As Integer, ByVal ObjectID As Integer, ByRef location As Integer) As Boolean
        Dim key = CacheKey(MetaObjectId, FieldNumber, ObjectID)
        If headerFieldsCache.TryGetValue(key, location) Then
            ' A cached position is at least 1, so this is True; the comparison is against 0.
            Return location <> Nothing
        End If
        Dim fieldIndex As Integer = 1
        For Each oBatchHeaderField As CBatchField In moBatchHeader.BatchFields
            If oBatchHeaderField.Fields(BatchData.EBatchFieldFields.MetaObjectID) = MetaObjectId AndAlso oBatchHeaderField.Fields(BatchData.EBatchFieldFields.BatchFieldNumber) = FieldNumber Then
                ' Val turns a blank or non-numeric ObjectID into 0, so such a field matches only
                ' when the requested ObjectID is 0 or less.
                If ObjectID <= 0 OrElse CInt(Val(oBatchHeaderField.Fields(BatchData.EBatchFieldFields.ObjectID))) = ObjectID Then
                    location = fieldIndex
                    headerFieldsCache.Add(key, location)
                    Return True
                End If
            End If
            fieldIndex += 1
        Next

        Return False
    End Function

    ''' <summary>
    ''' Throws when the column is absent, so callers depend on SetupBatchHeaderFields or
    ''' AddOtherGiftAttributesToHeader having added it first.
    ''' </summary>
    Private Function HeaderFieldLocation(ByVal MetaObjectId As Integer, ByVal FieldNumber As Integer, Optional ByVal ObjectID As Integer = Nothing) As Integer
        Dim fieldLocation As Integer
        If TryGetHeaderFieldLocation(MetaObjectId, FieldNumber, ObjectID, fieldLocation) Then
            Return fieldLocation
        End If

        Throw New Exception("Header field location not found.")
    End Function

    ''' <summary>
    ''' Second cache keyed by enum value, on top of the string-keyed one. It stores whatever
    ''' HeaderFieldLocationCache returns, including 0 from its Case Else.
    ''' </summary>
    Private BatchFieldCache As New Dictionary(Of EBatchFields, Integer)
    Private Function HeaderFieldLocation(ByVal eBatchField As EBatchFields) As Integer
        Dim fieldLocation As Integer
        If BatchFieldCache.TryGetValue(eBatchField, fieldLocation) Then
            Return fieldLocation
        Else
            fieldLocation = HeaderFieldLocationCache(eBatchField)
            BatchFieldCache.Add(eBatchField, fieldLocation)
            Return fieldLocation
        End If
    End Function

    ''' <summary>
    ''' Translates an enum value into the meta-object, field number and, for attribute columns,
    ''' attribute type ID that identify a header column. Attribute cases call GetGiftAttributeID,
    ''' which creates a missing type. Some columns are added by SetupBatchHeaderFields only under a
    ''' condition, such as receipt stack, tax method, EFT processed and the tribute attributes.
    ''' Requesting one of these makes HeaderFieldLocation throw when that condition was false.
    ''' </summary>
    Private Function HeaderFieldLocationCache(ByVal eBatchField As EBatchFields) As Integer
        Select Case eBatchField
            Case EBatchFields.Amount
                Return HeaderFieldLocation(722, 4)
            Case EBatchFields.Anonymous
                Return HeaderFieldLocation(722, 8)
            Case EBatchFields.Appeal
                Return HeaderFieldLocation(722, 15)
            Case EBatchFields.TributeNameAsAttribute
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_TRIBUTENAME))
            Case EBatchFields.TributeTypeAsAttribute
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_TRIBUTETYPE))
            Case EBatchFields.TributeDescriptionAsAttribute
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_TRIBUTEDESCRIPTION))
            Case EBatchFields.TributeAckNameAsAttribute
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKNAME))
            Case EBatchFields.TributeAckAddressAsAttribute
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKADDRESSLINES))
            Case EBatchFields.TributeAckCityAsAttribute
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKCITY))
            Case EBatchFields.TributeAckStateAsAttribute
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKSTATE))
            Case EBatchFields.TributeAckZipAsAttribute
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKZIP))
            Case EBatchFields.TributeAckCountryAsAttribute
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKCOUNTRY))
            Case EBatchFields.TributeAckEmailAsAttribute
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKEMAIL))
            Case EBatchFields.Authorization_Code
                Return HeaderFieldLocation(722, 9)
            Case EBatchFields.ConstituentBankID
                Return HeaderFieldLocation(722, 10)
            Case EBatchFields.Campaign
                Return HeaderFieldLocation(722, 13)
            Case EBatchFields.Cardholder_Name
                Return HeaderFieldLocation(722, 133)
            Case EBatchFields.Check_Date
                Return HeaderFieldLocation(722, 17)
            Case EBatchFields.Check_Number
                Return HeaderFieldLocation(722, 18)
            Case EBatchFields.Constit_ID
                Return HeaderFieldLocation(722, 22)
            Case EBatchFields.Credit_Card_Number
                Return HeaderFieldLocation(722, 25)
            Case EBatchFields.Credit_Type
                Return HeaderFieldLocation(722, 26)
            Case EBatchFields.Expires_On
                Return HeaderFieldLocation(722, 35)
            Case EBatchFields.Fund
                Return HeaderFieldLocation(722, 14)
            Case EBatchFields.Gift_Date
                Return HeaderFieldLocation(722, 34)
            Case EBatchFields.Package
                Return HeaderFieldLocation(722, 16)
            Case EBatchFields.Payment_Type
                Return HeaderFieldLocation(722, 49)
            Case EBatchFields.Post_Date
                Return HeaderFieldLocation(722, 50)
            Case EBatchFields.Post_Status
                Return HeaderFieldLocation(722, 51)
            Case EBatchFields.ReceiptAmount
                Return HeaderFieldLocation(722, 54)
            Case EBatchFields.ReceiptFlag
                Return HeaderFieldLocation(722, 55)
            Case EBatchFields.ReceiptNumber
                Return HeaderFieldLocation(722, 56)
            Case EBatchFields.ReceiptDate
                Return HeaderFieldLocation(722, 57)
            Case EBatchFields.ReceiptStack
                Return HeaderFieldLocation(722, 138)
            Case EBatchFields.TaxMethod
                Return HeaderFieldLocation(722, 172)
            Case EBatchFields.Type
                Return HeaderFieldLocation(722, 82)
            Case EBatchFields.SubType
                Return HeaderFieldLocation(722, 81)
            Case EBatchFields.EFT_Processed
                Return HeaderFieldLocation(722, 92)
            Case EBatchFields.Finder_Number
                Return HeaderFieldLocation(722, 211)
            Case EBatchFields.Reference
                Return HeaderFieldLocation(722, 58)
            Case EBatchFields.Attribute_LuminateDonationType
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_LUMINATEDONATIONTYPE))
            Case EBatchFields.Attribute_LuminateDonationFormName
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_LUMINATEDONATIONFORMNAME))
            Case EBatchFields.Attribute_LuminateTeamName
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_LUMINATETEAMNAME))
            Case EBatchFields.Attribute_LuminateEventName
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_LUMINATEEVENTNAME))
            Case EBatchFields.Attribute_LuminateTicketDescription
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_LUMINATETICKETDESCRIPTION))
            Case EBatchFields.Attribute_LuminateGiftID
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_LUMINATEGIFTID))
            Case EBatchFields.Attribute_LuminateRecurringGiftID
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(ATTR_LUMINATERECURRINGGIFTID))
            Case EBatchFields.Attribute_AutoreconciliationID
                Return HeaderFieldLocation(723, 3, GetGiftAttributeID(AutoreconciliationGiftTransactionID))

            Case EBatchFields.GiftNotes_Desc
                Return HeaderFieldLocation(724, 5)
            Case EBatchFields.GiftNotes_Message
                Return HeaderFieldLocation(724, 15)
            Case EBatchFields.GiftNotes_Type
                Return HeaderFieldLocation(724, 2)

            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Private keys for the enum overload of HeaderFieldLocation. The numbers serve only as cache
    ''' keys and are not column positions.
    ''' </summary>
    Private Enum EBatchFields
        Constit_ID = 1
        Amount = 2
        ReceiptAmount = 3
        Gift_Date = 4
        Fund = 5
        Type = 6
        SubType = 7
        Post_Date = 8
        Post_Status = 9
        Credit_Card_Number = 10
        Credit_Type = 11
        Authorization_Code = 12
        Expires_On = 13
        Cardholder_Name = 14
        Payment_Type = 15
        Anonymous = 16
        Appeal = 17
        Package = 18
        Campaign = 19
        ConstituentBankID = 20
        Check_Number = 21
        Check_Date = 22
        TributeNameAsAttribute = 23
        TributeTypeAsAttribute = 24
        TributeDescriptionAsAttribute = 25
        TributeAckNameAsAttribute = 26
        TributeAckAddressAsAttribute = 27
        TributeAckCityAsAttribute = 28
        TributeAckStateAsAttribute = 29
        TributeAckZipAsAttribute = 30
        TributeAckCountryAsAttribute = 31
        TributeAckEmailAsAttribute = 32
        TaxMethod = 33
        ReceiptFlag = 34
        EFT_Processed = 35
        ReceiptNumber = 36
        ReceiptDate = 37
        Finder_Number = 38
        Reference = 39
        Attribute_LuminateDonationType = 40
        Attribute_LuminateDonationFormName = 41
        Attribute_LuminateTeamName = 42
        Attribute_LuminateEventName = 43
        Attribute_LuminateTicketDescription = 44
        Attribute_LuminateGiftID = 45
        Attribute_LuminateRecurringGiftID = 46
        ReceiptStack = 47
        Attribute_AutoreconciliationID = 48
        GiftNotes_Message = 49
        GiftNotes_Type = 50
        GiftNotes_Desc = 51
    End Enum

    ''' <summary>
    ''' Loads the batch named by msBatchNumber into moBatchHeader, or copies its setup when
    ''' mbLoadDefaults is True. A committed batch (status above 0) or one with a non-zero
    ''' Total_Count is closed, and the user is asked whether to continue with a fresh header;
    ''' answering No throws. A load failure without those conditions gives a fresh header carrying
    ''' the requested number.
    ''' </summary>
    Private Sub LoadExistingBatch(ByVal msBatchNumber As String)
        Dim lBatchStatus As Integer
        Dim bErr As Boolean
        Dim bPostStatus As Boolean
        Dim sMsg As String = Nothing

        Try
            If mbLoadDefaults Then
                Dim batchHeaderDefault As CBatchHeader = New CBatchHeader()
                Try
                    batchHeaderDefault.Init(Plugin.SessionContext)
                    batchHeaderDefault.LoadByField(bbBATCHUniqueFields.BATCH_fld_BATCH_NUMBER, msBatchNumber)
                    ' Copies the existing batch's setup into moBatchHeader by the default batch's
                    ' ID. The number the header now holds is then used in the messages below.
                    moBatchHeader.LoadFromExistingBatch(CInt(batchHeaderDefault.Fields(EBATCHHEADERFields.Batch_ID)))
                    msBatchNumber = CStr(moBatchHeader.Fields(EBATCHHEADERFields.Batch_Number))
                Catch ex As Exception
                    bErr = True
                    sMsg = "The specified default batch could not be loaded.  Please specify a valid default batch number."
                Finally
                    ' The helper header is closed whether or not the copy worked. A failure here
                    ' also sets sMsg, so the method throws at the end even after building a
                    ' replacement header.
                    batchHeaderDefault.CloseDown()
                    batchHeaderDefault = Nothing
                End Try
            Else
                moBatchHeader.LoadByField(bbBATCHUniqueFields.BATCH_fld_BATCH_NUMBER, msBatchNumber)
                ' After a direct load the flag is set, so a later call on this object copies setup
                ' instead of loading the batch again.
                mbLoadDefaults = True
            End If

            ' Val turns a blank status into 0, so an unset status counts as not committed.
            lBatchStatus = CInt(Val(moBatchHeader.Fields(EBATCHHEADERFields.Batch_Status)))
            ' A non-zero Total_Count is the condition the user is told means the batch was
            ' deleted.
            bPostStatus = (Val(moBatchHeader.Fields(EBATCHHEADERFields.Total_Count)) <> 0)

        Catch e As Exception
            bErr = True
        End Try

        If bErr OrElse lBatchStatus > 0 OrElse bPostStatus Then
            moBatchHeader.CloseDown()
            moBatchHeader = Nothing

            If lBatchStatus > 0 Then
                Select Case MsgBox("The batch number specified (" & msBatchNumber & ") has already been committed. Using committed batches is not supported." & vbCrLf & "Would you like to use the next available batch number for this process?", MsgBoxStyle.YesNo, Plugin.SessionContext.MsgBoxCaption)
                    Case vbYes
                        moBatchHeader = New CBatchHeader
                        moBatchHeader.Init(Plugin.SessionContext)
                        ' Only this ByVal copy is cleared; the BatchNumber property keeps its
                        ' value until CreateBatch reads the saved number back.
                        msBatchNumber = ""
                    Case vbNo
                        sMsg = "Batch number specified is invalid."
                End Select
            ElseIf bPostStatus Then
                Dim Response As MsgBoxResult

                Response = MsgBox("The batch number specified (" & msBatchNumber & ") has been deleted." & vbCrLf & "Would you like to use the next available batch number for this process?", MsgBoxStyle.YesNo, Plugin.SessionContext.MsgBoxCaption)

                Select Case Response
                    Case MsgBoxResult.Yes
                        moBatchHeader = New CBatchHeader
                        moBatchHeader.Init(Plugin.SessionContext)
                        msBatchNumber = ""
                    Case MsgBoxResult.No
                        sMsg = "Batch number specified is invalid."
                End Select
            Else
                ' Reached only on a load error without a committed or deleted status; the
                ' replacement header carries the requested batch number.
                If bErr Then
                    moBatchHeader = New CBatchHeader
                    moBatchHeader.Init(Plugin.SessionContext)
                    moBatchHeader.Fields(EBATCHHEADERFields.Batch_Number) = msBatchNumber
                End If
            End If
        End If

        ' Len of Nothing is 0, so only the two No answers and the default-batch failure reach this
        ' throw.
        If Len(sMsg) > 0 Then
            Throw New Exception(sMsg)
        End If
    End Sub

    ''' <summary>
    ''' Builds the header in this order: new or loaded header, batch type, projections, fixed
    ''' columns, per-gift attribute columns, survey data, then Save. Only after saving is the temp
    ''' batch loaded from it and the row collection taken. Every later column lookup relies on the
    ''' columns added here.
    ''' </summary>
    Private Sub SetupBatch()
        moBatchHeader = New CBatchHeader
        moBatchHeader.Init(Plugin.SessionContext)

        ' Len of an unset BatchNumber is 0, so a new header is used unless a number was supplied.
        If Len(BatchNumber) > 0 Then
            LoadExistingBatch(BatchNumber)
        End If

        moBatchHeader.Fields(EBATCHHEADERFields.Batch_Type) = "Luminate Online Gifts"

        ' Projections are set only when there are transactions. E.g. a projected amount of 12.5 is
        ' stored as "12.50" by the F2 format.
        If moTrans.Length > 0 Then
            moBatchHeader.Fields(EBATCHHEADERFields.Projected_Item_Qty) = GetProjectedNumberOfRows()
            moBatchHeader.Fields(EBATCHHEADERFields.Projected_Total_Amount) = GetProjectedAmount.ToString("F2")
        End If

        SetupBatchHeaderFields()
        AddOtherGiftAttributesToHeader()
        AddSurveyDataToHeader()

        moBatchHeader.Save()

        moBatchTemp = New CBatchTemp
        moBatchTemp.Init(Plugin.SessionContext, moBatchHeader, "")
        moBatchTemp.LoadBatchIntoTempDB()

        moTempRecords = moBatchHeader.TempRecords(moBatchTemp)
    End Sub

    ''' <summary>
    ''' Checks existence against moBatchHeader through the location cache, but adds to the
    ''' collection passed in, which every caller gives as moBatchHeader.BatchFields. A zero object
    ''' ID, zero sequence and False hidden leave those properties unset on the new field.
    ''' </summary>
    Private Sub AddHeaderFieldIfNotExists(ByVal oBatchHeaderFields As CBatchFields, ByVal metaObjectId As Integer, ByVal fieldNumber As Integer, Optional ByVal objectID As Integer = 0, Optional ByVal objectSequence As Integer = 0, Optional ByVal hidden As Boolean = False)
        If Not ContainsHeaderField(metaObjectId, fieldNumber, objectID) Then
            Dim oHeaderField As CBatchField = oBatchHeaderFields.Add()
            oHeaderField.Fields(BatchData.EBatchFieldFields.MetaObjectID) = metaObjectId
            oHeaderField.Fields(BatchData.EBatchFieldFields.BatchFieldNumber) = fieldNumber
            If objectID > 0 Then oHeaderField.Fields(BatchData.EBatchFieldFields.ObjectID) = objectID
            If objectSequence > 0 Then oHeaderField.Fields(BatchData.EBatchFieldFields.ObjectSequence) = objectSequence
            If hidden Then oHeaderField.Fields(BatchData.EBatchFieldFields.Hidden) = True
            oHeaderField = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Adds each column the row writers use, skipping ones already present in a loaded batch. Some
    ''' columns depend on the install: receipt stack only for the UK version, tax method and finder
    ''' columns only for the standard version, EFT processed only with the EFT product, and tribute
    ''' attributes only without the tribute product. Attribute columns call GetGiftAttributeID
    ''' first, which creates any missing attribute type.
    ''' </summary>
    Private Sub SetupBatchHeaderFields()

        Dim oBatchHeaderFields As CBatchFields = moBatchHeader.BatchFields

        'add these fields to the batch if they doesn't exists.
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 22) 'constit_id 
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 4)  'amount
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 54) 'receipt amount
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 55) 'receipt flag
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 56) 'receipt number
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 57) 'receipt date

        If Plugin.SessionContext.InstalledCountry = Eltelix.PIA.RE7.BBInterfaces.bbInstalledCountries.bbUKVersion Then
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 138) 'receipt stack (UK Only)
        End If
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 34) 'gift_date
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 14) 'Fund
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 82) 'type
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 81) 'subtype
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 50) 'post_date
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 51) 'post_status
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 25) 'credit_card_number
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 26) 'credit_type
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 9) 'authorization_code
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 35) 'expires_on
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 133) 'constituent cardholder name on credit card
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 49) 'payment_type
        If Plugin.ProductIsEFT Then
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 92) 'EFT Processed
        End If
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 8)  'Anonymous
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 15) 'appeal
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 16) 'package 
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 13) 'campaign
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 10) 'constituent_bank_id(only in Australia installation)
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 18) 'Check_number(only in uk installation)
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 17) 'check_date_(only in uk installation)
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 58) 'reference

        ' With the tribute product, HandleTributeWithModule is used instead, so these attribute
        ' columns are needed only without it.
        If Not Plugin.ProductIsTribute Then
            'Tribute attributes
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_TRIBUTENAME), 1) 'Batch Gift Information Attribute Tribute Name
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_TRIBUTETYPE), 1) 'Batch Gift Information Attribute Tribute Type
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_TRIBUTEDESCRIPTION), 1) 'Batch Gift Information Attribute Tribute description
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKNAME), 1) 'Batch Gift Information Attribute Tribute acknowledgee full name
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKADDRESSLINES), 1) 'Batch Gift Information Attribute Tribute acknowledgee address lines
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKCITY), 1) 'Batch Gift Information Attribute Tribute acknowledgee city
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKSTATE), 1) 'Batch Gift Information Attribute Tribute acknowledgee state
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKZIP), 1) 'Batch Gift Information Attribute Tribute acknowledgee zip
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKCOUNTRY), 1) 'Batch Gift Information Attribute Tribute acknowledgee country
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_TRIBUTEACKEMAIL), 1) 'Batch Gift Information Attribute Tribute acknowledgee email
        End If

        'Extra gift attributes
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_LUMINATEDONATIONTYPE), 1) 'Batch Gift Information Attribute Luminate Online Donation Type
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_LUMINATEDONATIONFORMNAME), 1) 'Batch Gift Information Attribute Luminate Online Donation Form Name
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_LUMINATETEAMNAME), 1) 'Batch Gift Information Attribute Luminate Online Team Name
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_LUMINATEEVENTNAME), 1) 'Batch Gift Information Attribute Luminate Online Event Name
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_LUMINATETICKETDESCRIPTION), 1) 'Batch Gift Information Attribute Luminate Online Ticket Name
        ' The final True adds these two ID columns hidden, using sequence 1 like the visible
        ' attribute columns.
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_LUMINATEGIFTID), 1, True) 'Batch Gift Information Attribute Luminate Online Gift ID - added as hidden field, but visible in summary 
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(ATTR_LUMINATERECURRINGGIFTID), 1, True) 'Batch Gift Information Attribute Luminate Online Gift ID - added as hidden field, but visible in summary

        'Finder number (US version only)
        If Plugin.SessionContext.InstalledCountry = Eltelix.PIA.RE7.BBInterfaces.bbInstalledCountries.bbStandardVersion Then
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 172) 'Tax mehod
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 127) 'Finder number (US version only)
            AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 722, 126) 'Finder number flag (US version only)
        End If

        'Autoreconciliation ID
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, GetGiftAttributeID(AutoreconciliationGiftTransactionID), 1, True)

        ' Meta-object 724 columns for note message, description and type, which HandleTribute
        ' writes. Object ID 0 lets an existing column with any object ID count as present.
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 724, 15, 0)
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 724, 5, 0)
        AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 724, 2, 0)
    End Sub

    ''' <summary>
    ''' Created on first use with a bypass context. CreateBatch's Finally closes it down and
    ''' drops the reference.
    ''' </summary>
    Private ReadOnly Property AttrServer() As CAttributeTypeServer
        Get
            If mAttrServer Is Nothing Then
                mAttrServer = New CAttributeTypeServer
                mAttrServer.Init(CType(Plugin.CommonCode, _CCommonCode).GetBypassContext(CType(41439, BYPASS_FLAG), Plugin.SDLK1))
            End If
            Return mAttrServer
        End Get
    End Property

    ''' <summary>
    ''' A type counts as existing when the server reports a data type above 0; the must-be-unique
    ''' output is ignored here.
    ''' </summary>
    Private Function AttributeExists(ByVal attribTypeID As Integer) As Boolean
        Dim bMustBeUnique As Boolean = False
        Return (AttrServer.GetAttributeDataType(attribTypeID, bMustBeUnique) > 0)
    End Function

    ''' <summary>
    ''' Adds no header columns. It handles each transaction without calendar-registration surveys
    ''' that is a donation tied to an event (event ID above 0) and has related attendees. For those
    ''' it reads the attendee rows for that gift and event and stores the surveys parsed from the
    ''' first row's JSON on the transaction's gift. It also resets _constituentAttributes to an
    ''' empty table.
    ''' </summary>
    Private Sub AddSurveyDataToHeader()
        _constituentAttributes = New Hashtable

        For Each Tran As GiftAndRegistrationTransactionData In moTrans

            If Tran.CalendarRegistration Is Nothing OrElse Tran.CalendarRegistration.Surveys Is Nothing Then
                If Tran.Donation IsNot Nothing Then
                    If Tran.Donation.Data.EEREEventID > 0 Then
                        If Not String.IsNullOrEmpty(Tran.Donation.Data.Gift.RelatedAttendees) Then
                            Dim giftid As Integer = CInt(Tran.Donation.Data.Gift.LuminateGiftID)
                            Dim eventid As Integer = Tran.Donation.Data.EEREEventID

                            ' Only items(0) is used; when several distinct rows come back, the
                            ' survey data of the others is ignored.
                            Dim items As List(Of EventAttendee) = RetrieveRegistrationItemsByGiftId(eventid, giftid)
                            If items.Count > 0 Then
                                Dim jsonsurveydata As String = items(0).SurveyData
                                Dim surveys As GiftInformation.SurveyDataInformation() = GetSurveyData(jsonsurveydata)
                                Tran.Gift.Surveys = surveys
                            End If

                        End If
                    End If
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Parses survey JSON into question and answer entries, returning an empty array for blank
    ''' input or a result without Data. Field names are matched case-insensitively via ToUpper, and
    ''' a repeated name keeps its last value. An entry is kept only when both question and answer
    ''' are non-blank; e.g. NAME "A", SURVEYQUESTION "Size", SURVEYANSWER "" is dropped.
    ''' </summary>
    Public Function GetSurveyData(jsonValue As String) As GiftInformation.SurveyDataInformation()
        Dim results = New List(Of GiftInformation.SurveyDataInformation)()
        If String.IsNullOrWhiteSpace(jsonValue) Then

            Return results.ToArray()
        End If

        Dim donors As Serializer.Data = Serializer.Data.DeserializeJson(jsonValue)

        If donors Is Nothing OrElse donors.Data Is Nothing Then
            Return results.ToArray()
        End If

        ' Skips Nothing entries and entries without a Fields list, so a partly filled payload
        ' still yields its complete entries.
        For Each _source As Serializer.Data In donors.Data.Where(Function(x) x IsNot Nothing AndAlso x.Fields IsNot Nothing)
            Dim attendeeName As String = String.Empty
            Dim surveyQuestion As String = String.Empty
            Dim surveyAnswer As String = String.Empty

            For Each field As Serializer.Field In _source.Fields.Where(Function(x) Not String.IsNullOrWhiteSpace(x.Name))
                Select Case field.Name.ToUpper()
                    Case "NAME"
                        attendeeName = field.Value
                    Case "SURVEYQUESTION"
                        surveyQuestion = field.Value
                    Case "SURVEYANSWER"
                        surveyAnswer = field.Value
                End Select
            Next

            If Not String.IsNullOrWhiteSpace(surveyQuestion) And Not String.IsNullOrWhiteSpace(surveyAnswer) Then
                results.Add(New GiftInformation.SurveyDataInformation() With {
                    .Name = attendeeName,
                    .SurveyQuestion = surveyQuestion,
                    .SurveyAnswer = surveyAnswer
                    })
            End If
        Next

        Return results.ToArray()
    End Function

    ''' <summary>
    ''' Returns an empty list without touching the database when either ID is 0 or below. Otherwise
    ''' it runs a parameterized query against the attendee table with isnull defaults. Columns are
    ''' read by ordinal, so the reader indexes must stay in step with the SELECT list order.
    ''' </summary>
    Private Function RetrieveRegistrationItemsByGiftId(eventid As Integer, giftId As Integer) As List(Of EventAttendee)
        Dim _items As New List(Of EventAttendee)
        If eventid <= 0 OrElse giftId <= 0 Then
            Return _items
        End If
        Dim sqlAccess As New REDataBaseAccess(Plugin.SessionContext)
        sqlAccess.OpenConnection(REDataBaseAccess.EConnectionType.User)
        ' The Using blocks dispose the connection, command and reader even on error;
        ' CloseConnection runs only after a successful read.
        Using conn As SqlConnection = sqlAccess.SQLConnection
            Using cmd As SqlCommand = conn.CreateCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "select distinct isnull(tickettype,'')  , isnull(amounttotal,0), isnull(counttype,0) , isnull(surveydata,'') , isnull(luminateid,0) , isnull(reeventid,0), isnull(receiptamount,0), isnull(unitidentifier,'')  from LuminateEventAttendee (nolock) where luminategiftid=@LUMINATEID and reeventid=@REEVENTID"
                cmd.Parameters.AddWithValue("@LUMINATEID", giftId)
                cmd.Parameters.AddWithValue("@REEVENTID", eventid)

                Using reader As SqlDataReader = cmd.ExecuteReader
                    While reader.Read
                        Dim item As New EventAttendee
                        item.TicketType = reader.GetString(0)
                        item.AmountTotal = Convert.ToDecimal(reader.GetString(1))
                        item.CountType = Convert.ToInt32(reader.GetString(2))
                        item.SurveyData = reader.GetString(3)
                        item.LuminateID = Convert.ToInt32(reader.GetString(4))
                        item.EventID = reader.GetInt32(5)
                        item.ReceiptAmount = Convert.ToDecimal(reader.GetString(6))
                        item.UnitIdentifier = reader.GetString(7)
                        _items.Add(item)
                    End While
                End Using
            End Using
        End Using
        sqlAccess.CloseConnection()
        Return _items
    End Function

    ''' <summary>
    ''' Creates one header column per existing gift attribute type seen in any transaction and
    ''' records it under "typeID:index" keys for every value index. For types that may repeat, it
    ''' rewrites oAttr.Data in place, turning semicolons into tabs. AddOtherGiftAttributes splits on
    ''' tabs only and relies on this whenever it gets the same attribute objects. E.g. type 57 with
    ''' Data "a;b" becomes "a", tab, "b", with keys "57:0" and "57:1" both pointing at the single
    ''' 723/3/57 column.
    ''' </summary>
    Private Sub AddOtherGiftAttributesToHeader()
        mGiftAttributes = New Hashtable

        For Each oTran As GiftAndRegistrationTransactionData In moTrans
            If oTran.Gift IsNot Nothing AndAlso oTran.Gift.Attributes IsNot Nothing AndAlso oTran.Gift.Attributes.Length > 0 Then
                For Each oAttr As AttributeInformation In oTran.Gift.Attributes
                    If AttributeExists(oAttr.AttributeTypeID) Then
                        'oAttr contains the attribute type format, let's see if it's multivalue or not
                        Dim aValues() As String
                        If Not AttrServer.AttributeMustBeUnique(oAttr.AttributeTypeID) Then
                            'multivalue
                            oAttr.Data = Replace(oAttr.Data, ";", vbTab)
                            aValues = Split(oAttr.Data, vbTab)
                        Else
                            'single value. We create an array of size one
                            aValues = {oAttr.Data}
                        End If
                        ' Guard so each attribute records at least the key "typeID:0".
                        If aValues Is Nothing OrElse aValues.Length = 0 Then
                            aValues = {""}
                        End If

                        Dim i As Integer
                        For i = 0 To aValues.Length - 1
                            Dim key As String = oAttr.AttributeTypeID & ":" & i.ToString
                            If Not mGiftAttributes.ContainsKey(key) Then
                                AddHeaderFieldIfNotExists(moBatchHeader.BatchFields, 723, 3, oAttr.AttributeTypeID, 1)
                                ' Every index of one type maps to the same column, because the
                                ' header holds only one column per attribute type.
                                mGiftAttributes.Add(key, HeaderFieldLocation(723, 3, oAttr.AttributeTypeID))
                            End If
                        Next
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the ID of the gift attribute type with this name, creating it when the lookup gives
    ''' 0 or less. A new type is repeatable, inactive and of character type, with the name as its
    ''' description. Its ID is read after Save.
    ''' </summary>
    Private Function GetGiftAttributeID(ByVal attrName As String) As Integer
        Dim lAttrID As Integer

        lAttrID = AttrServer.GetAttributeTypeID(attrName, bbAttributeRecordTypes.bbARTGift)
        If lAttrID <= 0 Then
            Dim oAttrTypes As CAttributeTypes
            Dim oAttrType As CAttributeType

            oAttrTypes = AttrServer.AttributeTypes(bbAttributeRecordTypes.bbARTGift)
            oAttrType = oAttrTypes.Add
            oAttrType.Fields(EAttributeTypeFields.ART_fld_ATTRIBUTE_RECORD_TYPE) = bbAttributeRecordTypes.bbARTGift
            oAttrType.Fields(EAttributeTypeFields.ART_fld_MAY_REPEAT) = True
            oAttrType.Fields(EAttributeTypeFields.ART_fld_ACTIVE) = False
            oAttrType.Fields(EAttributeTypeFields.ART_fld_ATTRIBUTE_TYPE) = bbAttributeTypes.bbATChar
            oAttrType.Fields(EAttributeTypeFields.ART_fld_CATEGORY_DESCRIPTION) = attrName
            oAttrTypes.Save()
            lAttrID = CInt(oAttrType.Fields(EAttributeTypeFields.Attribute_Type_ID))
            oAttrTypes.CloseDown()
        End If

        Return lAttrID
    End Function

    ''' <summary>
    ''' Same find-or-create pattern as GetGiftAttributeID, but for participant attribute types.
    ''' </summary>
    Private Function GetParticipantAttributeID(ByVal attrName As String) As Integer
        Dim lAttrID As Integer

        lAttrID = AttrServer.GetAttributeTypeID(attrName, bbAttributeRecordTypes.bbARTParticipant)
        If lAttrID <= 0 Then
            Dim oAttrTypes As CAttributeTypes
            Dim oAttrType As CAttributeType

            oAttrTypes = AttrServer.AttributeTypes(bbAttributeRecordTypes.bbARTParticipant)
            oAttrType = oAttrTypes.Add
            oAttrType.Fields(EAttributeTypeFields.ART_fld_ATTRIBUTE_RECORD_TYPE) = bbAttributeRecordTypes.bbARTParticipant
            oAttrType.Fields(EAttributeTypeFields.ART_fld_MAY_REPEAT) = True
            oAttrType.Fields(EAttributeTypeFields.ART_fld_ACTIVE) = False
            oAttrType.Fields(EAttributeTypeFields.ART_fld_ATTRIBUTE_TYPE) = bbAttributeTypes.bbATChar
            oAttrType.Fields(EAttributeTypeFields.ART_fld_CATEGORY_DESCRIPTION) = attrName
            oAttrTypes.Save()
            lAttrID = CInt(oAttrType.Fields(EAttributeTypeFields.Attribute_Type_ID))
            oAttrTypes.CloseDown()
        End If

        Return lAttrID
    End Function

    ''' <summary>
    ''' Writes survey answers into the row only when _constituentAttributes has entries, using the
    ''' value stored for each question as the field index. Calendar-registration surveys take
    ''' precedence; donation gift surveys are used only when there are none. A question missing from
    ''' the table gives Nothing, which converts to index 0, and a repeated question overwrites the
    ''' earlier answer.
    ''' </summary>
    Private Sub AddSurveyDataAttributes(ByVal oTempRecord As CTempRecord, ByVal oTran As GiftAndRegistrationTransactionData)
        If _constituentAttributes.Count > 0 Then
            If oTran.CalendarRegistration IsNot Nothing AndAlso oTran.CalendarRegistration.Surveys IsNot Nothing Then
                For Each survey As GiftInformation.SurveyDataInformation In oTran.CalendarRegistration.Surveys
                    ' DoEvents keeps the UI responsive between answers.
                    System.Windows.Forms.Application.DoEvents()
                    Dim attrTypeID As Integer = CType(_constituentAttributes(survey.SurveyQuestion), Integer)
                    ' Survey is a mulit-value answer so we add the attribute when the data set exclists vs update an existing attribute
                    oTempRecord.Fields(attrTypeID) = survey.SurveyAnswer
                Next
            ElseIf oTran.Donation IsNot Nothing AndAlso oTran.Donation.Data.Gift IsNot Nothing AndAlso oTran.Donation.Data.Gift.Surveys IsNot Nothing Then
                For Each survey As GiftInformation.SurveyDataInformation In oTran.Donation.Data.Gift.Surveys
                    ' Survey is a mulit-value answer so we add the attribute when the data set exclists vs update an existing attribute
                    System.Windows.Forms.Application.DoEvents()
                    Dim attrTypeID As Integer = CType(_constituentAttributes(survey.SurveyQuestion), Integer)
                    oTempRecord.Fields(attrTypeID) = survey.SurveyAnswer
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills each gift attribute column for one row. Values are split on tabs and looked up by
    ''' "typeID:index". All indexes of a type share one column, so the last value wins; e.g. "a",
    ''' tab, "b" leaves "b". Boolean types store CStr(CInt(GetBool(value))), so a True result is
    ''' written as "-1", because VB converts True to -1.
    ''' </summary>
    Private Sub AddOtherGiftAttributes(ByVal oTempRecord As CTempRecord, ByVal oTran As GiftAndRegistrationTransactionData)

        If oTran.Gift.Attributes IsNot Nothing AndAlso oTran.Gift.Attributes.Length > 0 Then
            For Each oAttr As AttributeInformation In oTran.Gift.Attributes
                Dim aValues() As String = Split(oAttr.Data, vbTab)
                If aValues IsNot Nothing AndAlso aValues.Length > 0 Then
                    Dim i As Integer

                    For i = 0 To aValues.Length - 1
                        Dim key As String = oAttr.AttributeTypeID & ":" & i.ToString
                        If mGiftAttributes.ContainsKey(key) Then
                            Dim lOrigFieldNumber As Integer = CType(mGiftAttributes(key), Integer)
                            'check if it's a boolean
                            Dim bMustBeUnique As Boolean
                            Dim attributeType As bbAttributeTypes = Plugin.AttributeTypeServer.GetAttributeDataType(oAttr.AttributeTypeID, bMustBeUnique)
                            If attributeType = bbAttributeTypes.bbATBool Then
                                oTempRecord.Fields(lOrigFieldNumber) = CStr(CInt(GetBool(aValues(i))))
                            Else
                                oTempRecord.Fields(lOrigFieldNumber) = aValues(i)
                            End If
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Counts the rows the batch is expected to hold, mirroring SeparateFeesRegGift. A registration
    ''' yields one row for a fee above 0 and one for an extra gift above 0; anything else yields one
    ''' row. E.g. fee 25 plus extra gift 10 gives 2, and a free registration with no extra gift
    ''' gives 0.
    ''' </summary>
    Private Function GetProjectedNumberOfRows() As Integer
        Dim Ret As Integer = 0

        For Each Tran As GiftAndRegistrationTransactionData In moTrans
            If Tran.Registration IsNot Nothing Then
                If Tran.Registration.ExtraGift IsNot Nothing AndAlso Tran.Registration.ExtraGift.Gift.Amount > 0 Then
                    Ret += 1
                End If
                If Tran.Registration.RegistrationFee.Gift.Amount > 0 Then
                    Ret += 1
                End If

            ElseIf Tran.CalendarRegistration IsNot Nothing Then
                If Tran.CalendarRegistration.ExtraGift IsNot Nothing AndAlso Tran.CalendarRegistration.ExtraGift.Gift.Amount > 0 Then
                    Ret += 1
                End If

                If Tran.CalendarRegistration.RegistrationFee.Gift.Amount > 0 Then
                    Ret += 1
                End If
            Else
                Ret += 1
            End If
        Next

        Return Ret
    End Function

    ''' <summary>
    ''' Sums each gift amount and any registration extra gift amount, converted at the gift's rate.
    ''' GetCurrencyConverter leaves Rate at 0 when no conversion applies, so the fallback to 1 keeps
    ''' same-currency gifts at face value. E.g. 100 at rate 0.8 adds 80, and 100 with no conversion
    ''' adds 100.
    ''' </summary>
    Private Function GetProjectedAmount() As Double
        Dim Ret As Double

        For Each Tran As GiftAndRegistrationTransactionData In moTrans
            Dim rate As Double = GetCurrencyConverter(Tran).Rate
            If rate <= 0 Then rate = 1
            If Tran.Gift IsNot Nothing Then
                Ret += Tran.Gift.Amount * rate
            End If
            If Tran.Registration IsNot Nothing AndAlso Tran.Registration.ExtraGift IsNot Nothing Then
                Ret += Tran.Registration.ExtraGift.Gift.Amount * rate
            ElseIf Tran.CalendarRegistration IsNot Nothing AndAlso Tran.CalendarRegistration.ExtraGift IsNot Nothing Then
                Ret += Tran.CalendarRegistration.ExtraGift.Gift.Amount * rate
            End If
        Next

        Return Ret
    End Function

    ''' <summary>
    ''' Expands the input into one entry per batch row, in input order. A team or calendar
    ''' registration is kept as a fee-only entry. When it has an extra gift, a new registration-only
    ''' entry built from that gift and linked back to the registration follows it. A donation tied
    ''' to an event is marked fee-only, and other gifts pass through unchanged. The parameter hides
    ''' the moTrans field inside this method.
    ''' </summary>
    Private Function SeparateFeesRegGift(ByVal moTrans() As GiftAndRegistrationTransactionData) As List(Of GiftAndRegistrationTransactionData)

        Dim TranList As New List(Of GiftAndRegistrationTransactionData)

        For Each Tran As GiftAndRegistrationTransactionData In moTrans
            If Tran.Registration IsNot Nothing Then
                ' Registration transactions must carry an UnprocessedEventReg as their Donation;
                ' any other type makes this cast throw.
                CType(Tran.Donation, UnprocessedEventReg).onlyFee = True
                CType(Tran.Donation, UnprocessedEventReg).onlyReg = False
                TranList.Add(Tran) 'We’re going to do only one RegFee per batch with the Online Registration Tag in column 24.
                If Tran.Registration.ExtraGift IsNot Nothing Then 'if there is an extra gift amount, we will create another entry that contains all of the non-fee data 
                    'and has null values for the fee related items until we know if TR uses the multiple gift records.

                    Dim oDono As New UnprocessedEventReg
                    oDono.Data = Tran.Registration.ExtraGift
                    oDono.RegData = Tran.Registration
                    oDono.onlyReg = True
                    oDono.onlyFee = False

                    ' The second entry keeps the extra gift apart from the fee row. E.g. a plain
                    ' gift, a registration with an extra gift and a calendar registration without
                    ' one give four entries in total.
                    TranList.Add(New GiftAndRegistrationTransactionData(oDono))
                End If
            ElseIf Tran.CalendarRegistration IsNot Nothing Then
                CType(Tran.Donation, UnprocessedEventReg).onlyFee = True
                CType(Tran.Donation, UnprocessedEventReg).onlyReg = False
                TranList.Add(Tran) 'We’re going to do only one RegFee per batch with the Online Registration Tag in column 24.
                If Tran.CalendarRegistration.ExtraGift IsNot Nothing Then 'if there is an extra gift amount, we will create another entry that contains all of the non-fee data 
                    'and has null values for the fee related items until we know if TR uses the multiple gift records.

                    Dim oDono As New UnprocessedEventReg
                    oDono.Data = Tran.CalendarRegistration.ExtraGift
                    oDono.CalRegData = Tran.CalendarRegistration
                    oDono.onlyReg = True
                    oDono.onlyFee = False

                    TranList.Add(New GiftAndRegistrationTransactionData(oDono))
                End If
            ElseIf (Tran.Donation IsNot Nothing) And (Tran.Donation.Data.EEREEventID > 0) Then
                Tran.Donation.onlyFee = True
                Tran.Donation.onlyReg = False
                TranList.Add(Tran) 'We’re going to do only one RegFee per batch with the Online Registration Tag in column 24.
                If Tran.Registration IsNot Nothing AndAlso Tran.Registration.ExtraGift IsNot Nothing Then 'if there is an extra gift amount, we will create another entry that contains all of the non-fee data 
                    'and has null values for the fee related items until we know if TR uses the multiple gift records.

                    Dim oDono As New UnprocessedEventReg
                    oDono.Data = Tran.Registration.ExtraGift
                    oDono.RegData = Tran.Registration
                    oDono.onlyReg = True
                    oDono.onlyFee = False

                    TranList.Add(New GiftAndRegistrationTransactionData(oDono))
                End If

            Else
                'A gift or transaction
                TranList.Add(Tran)
            End If
        Next

        Return TranList

    End Function

    ''' <summary>
    ''' Does nothing for a Nothing tribute. Otherwise it writes tribute details through the tribute
    ''' module or as attributes and ensures the note type code table entry exists. It then fills the
    ''' three note columns: message from the description, description from the tribute type, and the
    ''' fixed note type.
    ''' </summary>
    Private Sub HandleTribute(ByVal oTempRecord As CTempRecord, ByVal tribute As GiftInformation.TributeInformation)
        If tribute IsNot Nothing Then
            If Plugin.ProductIsTribute Then
                HandleTributeWithModule(oTempRecord, tribute)
            Else
                HandleTributeWithAttributes(oTempRecord, tribute)
            End If

            LO.Common.EnsureTableEntry(Plugin.SessionContext, Plugin.CodeTableServer, ECodeTableNumbers.ctGiftNoteMessages, LO_TributeMessage, False, False, True)

            oTempRecord.Fields(HeaderFieldLocation(EBatchFields.GiftNotes_Message)) = tribute.Description
            oTempRecord.Fields(HeaderFieldLocation(EBatchFields.GiftNotes_Desc)) = tribute.TributeType
            oTempRecord.Fields(HeaderFieldLocation(EBatchFields.GiftNotes_Type)) = LO_TributeMessage
        End If
    End Sub

    ''' <summary>
    ''' Writes tribute details into the tribute attribute columns, each cut to 255 characters. It is
    ''' used only when the tribute product is absent, which matches when SetupBatchHeaderFields
    ''' added these columns. Address columns are written only when the acknowledgee has an address,
    ''' while name and email are written for any acknowledgee.
    ''' </summary>
    Private Sub HandleTributeWithAttributes(ByVal oTempRecord As CTempRecord, ByVal tribute As GiftInformation.TributeInformation)
        With oTempRecord

            .Fields(HeaderFieldLocation(EBatchFields.TributeNameAsAttribute)) = Left(tribute.Name, 255)
            .Fields(HeaderFieldLocation(EBatchFields.TributeTypeAsAttribute)) = Left(tribute.TributeType, 255)
            .Fields(HeaderFieldLocation(EBatchFields.TributeDescriptionAsAttribute)) = Left(tribute.Description, 255)

            If tribute.Acknowledgee IsNot Nothing Then 'user wants to send a message
                .Fields(HeaderFieldLocation(EBatchFields.TributeAckNameAsAttribute)) = Left(tribute.Acknowledgee.FullName, 255)
                If tribute.Acknowledgee.Address IsNot Nothing Then
                    ' Line feeds in the cut street address become spaces, so "Line one" LF "Line
                    ' two" becomes "Line one Line two"; carriage returns are not replaced.
                    .Fields(HeaderFieldLocation(EBatchFields.TributeAckAddressAsAttribute)) = Replace(Left(tribute.Acknowledgee.Address.StreetAddress, 255), vbLf, " ")
                    .Fields(HeaderFieldLocation(EBatchFields.TributeAckCityAsAttribute)) = Left(tribute.Acknowledgee.Address.City, 255)
                    .Fields(HeaderFieldLocation(EBatchFields.TributeAckStateAsAttribute)) = Left(tribute.Acknowledgee.Address.State, 255)
                    .Fields(HeaderFieldLocation(EBatchFields.TributeAckZipAsAttribute)) = Left(tribute.Acknowledgee.Address.ZIP, 255)
                    .Fields(HeaderFieldLocation(EBatchFields.TributeAckCountryAsAttribute)) = Left(tribute.Acknowledgee.Address.Country, 255)
                End If

                .Fields(HeaderFieldLocation(EBatchFields.TributeAckEmailAsAttribute)) = Left(tribute.Acknowledgee.EmailAddress, 255)

            End If

        End With
    End Sub

    ''' <summary>
    ''' Chooses the fund source. No designations means the gift's own fund, campaign, appeal and
    ''' package IDs are used. Exactly one means that designation's back-office ID is the fund. An
    ''' empty array or several designations go to the split handler.
    ''' </summary>
    Private Sub HandleDesignations(cTempRecord As CTempRecord, oTran As GiftAndRegistrationTransactionData)
        If IsNothing(oTran.Gift.Designations) Then
            HandledesignationsFromIDS(cTempRecord, oTran)
        ElseIf oTran.Gift.Designations.Length = 1 Then
            HandleSingleDesignationFromDesignations(cTempRecord, oTran)
        Else
            HandleSplitDesignationFromDesignations(cTempRecord, oTran)
        End If
    End Sub

    ''' <summary>
    ''' Fund is always written from the gift's fund ID. Campaign and appeal come from the gift's own
    ''' IDs when above 0; otherwise the fund's defaults are used, written only when
    ''' OverwriteFieldValue allows. Package is written only for an ID above 0, so a value already in
    ''' the row otherwise stays.
    ''' </summary>
    Private Sub HandledesignationsFromIDS(cTempRecord As CTempRecord, oTran As GiftAndRegistrationTransactionData)
        'Use only top-level IDs
        With cTempRecord
            .Fields(HeaderFieldLocation(EBatchFields.Fund)) = Plugin.CommonCode.Fund_GetFundDescription(oTran.Gift.FundID, Plugin.CommonCode.Fund_UseShortDesc, 0, 0)

            If oTran.Gift.CampaignID > 0 Then
                .Fields(HeaderFieldLocation(EBatchFields.Campaign)) = Plugin.CommonCode.Campaign_GetCampaignDescription(oTran.Gift.CampaignID, Plugin.CommonCode.Campaign_UseShortDesc, 0, 0)
            Else
                Dim sCampaign As String = GetCampaignForFund(oTran.Gift.FundID)
                If OverwriteFieldValue(.Fields(HeaderFieldLocation(EBatchFields.Campaign)), sCampaign) Then .Fields(HeaderFieldLocation(EBatchFields.Campaign)) = sCampaign
            End If

            If oTran.Gift.AppealID > 0 Then
                .Fields(HeaderFieldLocation(EBatchFields.Appeal)) = Plugin.CommonCode.Appeal_GetAppealDescription(oTran.Gift.AppealID, Plugin.CommonCode.APPEAL_UseShortDesc, 0, 0)
            Else
                Dim sAppeal As String = GetAppealForFund(oTran.Gift.FundID)
                If OverwriteFieldValue(.Fields(HeaderFieldLocation(EBatchFields.Appeal)), sAppeal) Then .Fields(HeaderFieldLocation(EBatchFields.Appeal)) = sAppeal
            End If

            If oTran.Gift.PackageID > 0 Then
                .Fields(HeaderFieldLocation(EBatchFields.Package)) = Plugin.CommonCode.Package_GetPackageDescription(oTran.Gift.PackageID, CBool(Plugin.CommonCode.Package_UseShortDesc))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same campaign, appeal and package rules as HandledesignationsFromIDS. The fund and its
    ''' defaults come from the single designation's back-office ID, and a write-in name is copied
    ''' into the Reference column.
    ''' </summary>
    Private Sub HandleSingleDesignationFromDesignations(cTempRecord As CTempRecord, oTran As GiftAndRegistrationTransactionData)
        With cTempRecord
            Dim fundid As Integer = oTran.Gift.Designations(0).BackOfficeID
            .Fields(HeaderFieldLocation(EBatchFields.Fund)) = Plugin.CommonCode.Fund_GetFundDescription(fundid, Plugin.CommonCode.Fund_UseShortDesc, 0, 0)

            If oTran.Gift.CampaignID > 0 Then
                .Fields(HeaderFieldLocation(EBatchFields.Campaign)) = Plugin.CommonCode.Campaign_GetCampaignDescription(oTran.Gift.CampaignID, Plugin.CommonCode.Campaign_UseShortDesc, 0, 0)
            Else
                Dim sCampaign As String = GetCampaignForFund(fundid)
                If OverwriteFieldValue(.Fields(HeaderFieldLocation(EBatchFields.Campaign)), sCampaign) Then .Fields(HeaderFieldLocation(EBatchFields.Campaign)) = sCampaign
            End If

            If oTran.Gift.AppealID > 0 Then
                .Fields(HeaderFieldLocation(EBatchFields.Appeal)) = Plugin.CommonCode.Appeal_GetAppealDescription(oTran.Gift.AppealID, Plugin.CommonCode.APPEAL_UseShortDesc, 0, 0)
            Else
                Dim sAppeal As String = GetAppealForFund(fundid)
                If OverwriteFieldValue(.Fields(HeaderFieldLocation(EBatchFields.Appeal)), sAppeal) Then .Fields(HeaderFieldLocation(EBatchFields.Appeal)) = sAppeal
            End If

            If oTran.Gift.PackageID > 0 Then
                .Fields(HeaderFieldLocation(EBatchFields.Package)) = Plugin.CommonCode.Package_GetPackageDescription(oTran.Gift.PackageID, CBool(Plugin.CommonCode.Package_UseShortDesc))
            End If

            If oTran.Gift.Designations(0).WriteInName IsNot Nothing Then
                .Fields(HeaderFieldLocation(EBatchFields.Reference)) = oTran.Gift.Designations(0).WriteInName
            End If
        End With

    End Sub

    ''' <summary>
    ''' Sets the payment columns by method. Cash and method value 6 write the literal "Cash", and
    ''' check writes the localized check type with number and date. The PayPal method acts only when
    ''' the credit type text is "PAYPAL" in any case. Credit card and PayPal take static
    ''' payment-method entry 4 and direct debit takes entry 6. Methods not listed leave the columns
    ''' untouched.
    ''' </summary>
    Private Sub AddPaymentTypeFieldsToBatch(ByVal cTempRecord As CTempRecord, oTran As GiftAndRegistrationTransactionData)
        With cTempRecord
            Select Case oTran.Gift.PaymentMethod
                Case GiftInformation.EPaymentMethod.Cash, CType(6, GiftInformation.EPaymentMethod)
                    .Fields(HeaderFieldLocation(EBatchFields.Payment_Type)) = "Cash"
                Case GiftInformation.EPaymentMethod.Check
                    .Fields(HeaderFieldLocation(EBatchFields.Payment_Type)) = _
                      Plugin.StringLocalizer.BBString("Personal Check~")
                    .Fields(HeaderFieldLocation(EBatchFields.Check_Number)) = oTran.Gift.Check.Number
                    .Fields(HeaderFieldLocation(EBatchFields.Check_Date)) = CType(oTran.Gift.Check.Date, String)

                Case GiftInformation.EPaymentMethod.PayPal
                    If oTran.Gift.CreditType IsNot Nothing AndAlso oTran.Gift.CreditType.ToUpper() = "PAYPAL" Then

                        If Not String.IsNullOrWhiteSpace(oTran.Gift.CreditType) Then
                            ' Makes sure the credit type exists as a code before it is written to
                            ' the Credit_Type column.
                            AddCreditCardTypeIfNotExists(oTran.Gift.CreditType, Plugin)
                        End If

                        .Fields(HeaderFieldLocation(EBatchFields.Payment_Type)) = Plugin.CodeTableServer.StaticTableTranslation(EStaticTableNumbers.StaticTableGiftPymtMethod, 4)
                        .Fields(HeaderFieldLocation(EBatchFields.Credit_Type)) = oTran.Gift.CreditType
                    End If
                Case GiftInformation.EPaymentMethod.CreditCard

                    If oTran.Gift.PaymentMethod = GiftInformation.EPaymentMethod.CreditCard Then
                        If Not String.IsNullOrWhiteSpace(oTran.Gift.CreditType) Then
                            AddCreditCardTypeIfNotExists(oTran.Gift.CreditType, Plugin)
                        End If
                    End If

                    .Fields(HeaderFieldLocation(EBatchFields.Payment_Type)) = Plugin.CodeTableServer.StaticTableTranslation(EStaticTableNumbers.StaticTableGiftPymtMethod, 4)

                    .Fields(HeaderFieldLocation(EBatchFields.Credit_Type)) = oTran.Gift.CreditType

                    ' Cardholder name is cut to 60 characters; Truncate turns Nothing into an
                    ' empty string.
                    .Fields(HeaderFieldLocation(EBatchFields.Cardholder_Name)) = Truncate(oTran.Gift.CardHolderName, 60)
                    If Not String.IsNullOrWhiteSpace(oTran.Gift.CreditCardNumber) Then
                        ' Only an already masked number, starting with "*", is stored as given,
                        ' and only then is an expiry written. Any other non-blank number is stored
                        ' as sixteen asterisks.
                        If oTran.Gift.CreditCardNumber.StartsWith("*") Then
                            .Fields(HeaderFieldLocation(EBatchFields.Credit_Card_Number)) = oTran.Gift.CreditCardNumber
                            ' Expiry requires month 1–12 and year 1999–2099. The day is fixed to
                            ' 1, and the order follows the culture: a short date pattern starting
                            ' with "y" gives year/month, anything else month/year, with month 3
                            ' shown as 03.
                            If InRange(oTran.Gift.ExpirationMonth, 1, 12) And InRange(oTran.Gift.ExpirationYear, 1999, 2099) Then
                                If DateTimeFormatInfo.CurrentInfo.ShortDatePattern.StartsWith("y") Then
                                    .Fields(HeaderFieldLocation(EBatchFields.Expires_On)) = New DateTime(CInt(oTran.Gift.ExpirationYear), CInt(oTran.Gift.ExpirationMonth), 1).ToString("yyyy/MM")
                                Else
                                    .Fields(HeaderFieldLocation(EBatchFields.Expires_On)) = New DateTime(CInt(oTran.Gift.ExpirationYear), CInt(oTran.Gift.ExpirationMonth), 1).ToString("MM/yyyy")
                                End If
                            End If
                        Else
                            .Fields(HeaderFieldLocation(EBatchFields.Credit_Card_Number)) = "****************"
                        End If
                        ' EFT processed is set only with the EFT product and only when a card
                        ' number was present; the EFT condition is the same one under which that
                        ' column was added.
                        If Plugin.ProductIsEFT Then
                            .Fields(HeaderFieldLocation(EBatchFields.EFT_Processed)) = CStr(-1) ' Boolean(True) (Not a typo; -1 is True in this context)
                        End If
                    End If

                Case GiftInformation.EPaymentMethod.DirectDebit
                    ' Direct debit stores the constituent bank ID as text; SetupBatchHeaderFields
                    ' always adds this column.
                    .Fields(HeaderFieldLocation(EBatchFields.ConstituentBankID)) = CStr(oTran.Gift.DirectDebit.ConstituentBankID)
                    .Fields(HeaderFieldLocation(EBatchFields.Payment_Type)) = Plugin.CodeTableServer.StaticTableTranslation(EStaticTableNumbers.StaticTableGiftPymtMethod, 6)
                    If Plugin.ProductIsEFT Then
                        .Fields(HeaderFieldLocation(EBatchFields.EFT_Processed)) = CStr(-1) ' Boolean(True) (Not a typo; -1 is True in this context)
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Cuts value to at most length characters. Nothing gives "", shorter text is returned whole,
    ''' ("abcdef", 3) gives "abc", and a negative length makes Substring throw.
    ''' </summary>
    Public Function Truncate(ByVal value As String, ByVal length As Integer) As String
        If value Is Nothing Then
            Return String.Empty
        ElseIf length > value.Length Then
            Return value
        End If
        Return value.Substring(0, length)
    End Function

    ''' <summary>
    ''' Allows a write when the row value is empty or the new value is not, so a blank fund default
    ''' never clears an existing value. Current "A" with new "" keeps "A", current "A" with new "B"
    ''' writes "B", and an empty current value always accepts.
    ''' </summary>
    Private Shared Function OverwriteFieldValue(ByVal currentValue As String, ByVal newValue As String) As Boolean
        Return Len(currentValue) = 0 OrElse Len(newValue) > 0
    End Function

    ''' <summary>
    ''' Copies each header field's default into the same 1-based row column when that column is
    ''' still empty, so values already in the row win over defaults. Position i follows the same
    ''' BatchFields order as TryGetHeaderFieldLocation.
    ''' </summary>
    Private Sub AddDefaultDataToRow(ByRef record As CTempRecord)
        Dim i As Integer = 1

        For Each oBatchHeaderField As CBatchField In moBatchHeader.BatchFields
            If oBatchHeaderField.Fields(BatchData.EBatchFieldFields.DefaultValue) IsNot Nothing Then
                If Len(CType(record.Fields(i), String)) = 0 Then
                    record.Fields(i) = oBatchHeaderField.Fields(BatchData.EBatchFieldFields.DefaultValue).ToString
                End If
            End If

            i += 1
        Next
    End Sub

    ''' <summary>
    ''' Loads the relationship by ID and returns its Relation_ID, with Val turning a blank into 0.
    ''' Any load failure is swallowed and 0 is returned; the Finally closes the organization object
    ''' on both paths.
    ''' </summary>
    Private Function GetRelationID(ByVal relationshipID As Integer) As Integer
        Dim org As COrganization2 = New COrganization2

        org.Init(Plugin.SessionContext)
        Try
            org.Load(relationshipID, True)
            Return CInt(Val(org.Fields(EORGANIZATION2FIELDS.Relation_ID)))
        Catch ex As Exception
            'in this case we assume it's a primary constituent
        Finally
            org.CloseDown()
        End Try
        org = Nothing
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the fund's default campaign and appeal onto the split; a Nothing split does nothing.
    ''' A failure while loading or copying is swallowed, leaving the split unchanged or with only
    ''' the campaign set.
    ''' </summary>
    Private Sub PopulateDefaultSplitFundInfo(ByVal fundID As Integer, ByVal oSplit As CGiftSplit)
        If oSplit IsNot Nothing Then
            Dim oFund As CFA.CFund = New CFA.CFund

            oFund.Init(Plugin.SessionContext)
            Try
                oFund.Load(fundID, False)
                oSplit.Fields(EGiftSplitFields.Campaign_Lookup_ID) = oFund.Fields(CFA.EfundFields.FUND_fld_DEFAULT_CAMPAIGN)
                oSplit.Fields(EGiftSplitFields.Appeal) = oFund.Fields(CFA.EfundFields.Fund_fld_DEFAULT_APPEAL)
            Catch ex As Exception
            Finally
                If oFund IsNot Nothing Then oFund.CloseDown() : oFund = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the fund's default campaign text, or "" when loading fails; the Finally closes the
    ''' fund even when the Try returns.
    ''' </summary>
    Private Function GetCampaignForFund(ByVal fundID As Integer) As String
        Dim oFund As New CFA.CFund
        oFund.Init(Plugin.SessionContext)
        Try
            oFund.Load(fundID, False)
            Return CStr(oFund.Fields(CFA.EfundFields.FUND_fld_DEFAULT_CAMPAIGN))
        Catch ex As Exception
        Finally
            oFund.CloseDown()
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Same as GetCampaignForFund, but returns the fund's default appeal.
    ''' </summary>
    Private Function GetAppealForFund(ByVal fundID As Integer) As String
        Dim oFund As CFA.CFund = New CFA.CFund
        oFund.Init(Plugin.SessionContext)
        Try
            oFund.Load(fundID, False)
            Return CStr(oFund.Fields(CFA.EfundFields.Fund_fld_DEFAULT_APPEAL))
        Catch ex As Exception
        Finally
            oFund.CloseDown()
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the first event price whose unit text equals the fee's unit, ignoring case, or
    ''' Nothing when none does.
    ''' </summary>
    Private Function MatchRegFeeToEventPrice(ByVal oEvent As CSpecialEvent, ByVal oFee As RegistrationFee) As CEventPrice
        For Each oPrice As CEventPrice In oEvent.Prices
            If StrComp(CStr(oPrice.Fields(EEventPricesFields.EXT_fld_Unit)), oFee.Unit, CompareMethod.Text) = 0 Then
                Return oPrice
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Matches the part of unitIdentifier before the first colon against each price's EntryID as
    ''' text, e.g. "57:anything" matches EntryID 57. An empty leading part, or no match, returns
    ''' Nothing.
    ''' </summary>
    Private Function MatchRegFeeToEventPrice(unitIdentifier As String, priceList As List(Of EventPrice)) As EventPrice
        Dim unitIdentiferArray As String() = unitIdentifier.Split(CType(":", Char))
        If Not String.IsNullOrEmpty(unitIdentiferArray(0)) Then
            For Each _price As EventPrice In priceList
                If StrComp(CStr(_price.EntryID.Value), unitIdentiferArray(0), CompareMethod.Text) = 0 Then
                    Return _price
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads every price row of one event, joining prices and their unit descriptions. Columns are
    ''' read by ordinal, and the selected event ID is not read. Any exception is swallowed and
    ''' whatever was collected so far is returned. An event with no prices yields one row of nulls
    ''' from the outer join, whose conversion throws, so the result is then an empty list.
    ''' </summary>
    Private Function RetrieveEventPriceByEvent(eventid As Integer) As List(Of EventPrice)

        Dim priceList As New List(Of EventPrice)()

        Try
            Dim sqlAccess As New REDataBaseAccess(Plugin.SessionContext)
            sqlAccess.OpenConnection(REDataBaseAccess.EConnectionType.User)
            Using conn As SqlConnection = sqlAccess.SQLConnection
                Using cmd As SqlCommand = conn.CreateCommand
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = "SELECT T.TableEntriesID, SEE.id ,  T.LONGDESCRIPTION [Price Unit], SEE.GIFTAMOUNT, SEE.RECEIPTAMOUNT, SE.ID [EVENTID] " &
                                      "FROM DBO.SPECIAL_EVENT SE (nolock) " &
                                      "LEFT OUTER JOIN DBO.EVENTPRICES SEE (nolock) " & vbTab & "ON SE.ID=SEE.EVENTID " &
                                      "LEFT OUTER JOIN DBO.TABLEENTRIES T (nolock) " & vbTab & "ON SEE.UNIT=T.TABLEENTRIESID " &
                                      "WHERE ((SE.ID = @EVENTID)) "

                    cmd.Parameters.AddWithValue("@EVENTID", eventid)
                    Using reader As SqlDataReader = cmd.ExecuteReader

                        While reader.Read

                            Dim price As New EventPrice

                            price.EntryID = Convert.ToInt32(reader.GetValue(0))
                            price.EventPriceID = Convert.ToInt32(reader.GetValue(1))
                            price.Unit = reader.GetString(2)
                            price.GiftAmount = Convert.ToSingle(reader.GetValue(3))
                            price.ReceiptAmount = Convert.ToSingle(reader.GetValue(4))

                            priceList.Add(price)

                        End While
                    End Using

                End Using

            End Using

        Catch ex As Exception

        End Try

        Return priceList

    End Function

    ''' <summary>
    ''' Returns the number of the code table whose description equals category, or 0 when none does;
    ''' AddParticipantAttribute then skips code-table values.
    ''' </summary>
    Private Function GetCodeTableForAttribute(ByVal category As String) As Integer
        For Each ct As CCodeTable In Plugin.CodeTableServer.CodeTables
            If ct.Fields(ECodeTableFields.ctlocDESCRIPTION) = category Then
                Return CInt(ct.Fields(ECodeTableFields.ctlocNUMBER))
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Adds one attribute entry for a non-blank category and a non-Nothing value, finding or
    ''' creating its type through EventParticipantAttribute. Character values must be strings and
    ''' are cut to 255, numbers are added only above 0, booleans must be Boolean, and dates are
    ''' ignored. Code-table values must be non-blank strings whose code table is found by category
    ''' name; they get a code table entry cut to 60. A value of the wrong runtime type adds nothing.
    ''' </summary>
    Private Sub AddParticipantAttribute(ByVal attr As List(Of AttributeInformation), ByVal category As String, value As Object, ByVal type As bbAttributeTypes, ByVal mustBeUnique As Boolean)
        If Not String.IsNullOrWhiteSpace(category) AndAlso value IsNot Nothing Then
            Select Case type
                Case bbAttributeTypes.bbATChar
                    If value.[GetType]() Is GetType(String) Then
                        attr.Add(New AttributeInformation() With {
                            .AttributeTypeID = EventParticipantAttribute(category, type, mustBeUnique),
                            .Data = Left(value.ToString(), 255)
                        })
                    End If
                Case bbAttributeTypes.bbATNumber
                    If value > 0 Then
                        attr.Add(New AttributeInformation() With {
                            .AttributeTypeID = EventParticipantAttribute(category, type, mustBeUnique),
                            .Data = CType(value, String)
                        })
                    End If
                Case bbAttributeTypes.bbATBool
                    If value.[GetType]() Is GetType(Boolean) Then
                        attr.Add(New AttributeInformation() With {
                            .AttributeTypeID = EventParticipantAttribute(category, type, mustBeUnique),
                            .Data = CType(value, String)
                        })
                    End If
                Case bbAttributeTypes.bbATDate
                    Exit Select
                Case bbAttributeTypes.bbATCodeTable
                    If value.[GetType]() Is GetType(String) AndAlso Not [String].IsNullOrWhiteSpace(CType(value, String)) Then
                        ' The attribute type is found or created before the code table lookup, so
                        ' a type can be created even when no entry is added.
                        Dim attributeTypeId As Integer = EventParticipantAttribute(category, type, mustBeUnique)
                        Dim codeTableId As Integer = GetCodeTableForAttribute(category)
                        If codeTableId > 0 Then
                            LO.Common.EnsureTableEntry(Plugin.SessionContext, Plugin.CodeTableServer, CType(codeTableId, ECodeTableNumbers), Left(value.ToString(), 60), False, False, True)
                            attr.Add(New AttributeInformation() With {
                                .AttributeTypeID = attributeTypeId,
                                .Data = Left(value.ToString(), 60)
                            })
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds the participant attributes for one registration. It covers company, page URL, team, a
    ''' captain flag only for captains, participation type, discount amount and code only for a
    ''' discount above 0, one repeatable entry per upsell, and the registration ID.
    ''' AddParticipantAttribute drops blank values.
    ''' </summary>
    Private Function GetParticipantAttributes(ByVal registrationTransaction As TeamRaiserRegistrationTransaction) As List(Of AttributeInformation)
        Dim attr As New List(Of AttributeInformation)()
        AddParticipantAttribute(attr, TeamRaiserRegistrationTransaction.CompanyNameCategory, registrationTransaction.CompanyName, bbAttributeTypes.bbATChar, True)
        AddParticipantAttribute(attr, TeamRaiserRegistrationTransaction.ParticipantPageCategory, registrationTransaction.ParticipantPageURL, bbAttributeTypes.bbATChar, True)
        AddParticipantAttribute(attr, TeamRaiserRegistrationTransaction.TeamNameCategory, registrationTransaction.TeamName, bbAttributeTypes.bbATCodeTable, True)
        If registrationTransaction.IsTeamCaptain Then
            AddParticipantAttribute(attr, TeamRaiserRegistrationTransaction.CaptainCategory, True, bbAttributeTypes.bbATBool, True)
        End If
        AddParticipantAttribute(attr, TeamRaiserRegistrationTransaction.ParticipationTypeCategory, registrationTransaction.ParticipationType, bbAttributeTypes.bbATCodeTable, True)
        If registrationTransaction.DiscountAmount > 0D Then
            AddParticipantAttribute(attr, TeamRaiserRegistrationTransaction.DiscountAmountCategory, registrationTransaction.DiscountAmount, bbAttributeTypes.bbATNumber, True)
            AddParticipantAttribute(attr, TeamRaiserRegistrationTransaction.DiscountCodeCategory, registrationTransaction.DiscountCode, bbAttributeTypes.bbATCodeTable, True)
        End If
        If registrationTransaction.Upsells IsNot Nothing Then
            For Each upsell As UpsellInformation In registrationTransaction.Upsells
                AddParticipantAttribute(attr, TeamRaiserRegistrationTransaction.UpsellCategory, upsell.DisplayValue, bbAttributeTypes.bbATChar, False)
            Next
        End If
        AddParticipantAttribute(attr, TeamRaiserRegistrationTransaction.RegistrationIDCategory, registrationTransaction.RegistrationID, bbAttributeTypes.bbATChar, True)
        Return attr
    End Function

    ''' <summary>
    ''' Turns each calendar-registration survey into a character attribute whose category is the
    ''' question text and whose value is the answer. Each distinct question therefore gets its own
    ''' attribute type, created when missing.
    ''' </summary>
    Private Function GetParticipantSurveyAttributesByCal(registrationTransaction As LOCalendarEventRegistrationTransaction) As List(Of AttributeInformation)
        Dim attr As New List(Of AttributeInformation)()
        If registrationTransaction IsNot Nothing Then
            If registrationTransaction.Surveys IsNot Nothing Then
                For Each survey As GiftInformation.SurveyDataInformation In registrationTransaction.Surveys
                    Dim attrTypeID As Integer = CType(_constituentAttributes(survey.SurveyQuestion), Integer)
                    ' Survey is a mulit-value answer so we add the attribute when the data set exclists vs update an existing attribute
                    AddParticipantAttribute(attr, survey.SurveyQuestion, survey.SurveyAnswer, bbAttributeTypes.bbATChar, True)
                Next
            End If
        End If
        Return attr
    End Function

    ''' <summary>
    ''' Same conversion as GetParticipantSurveyAttributesByCal, reading surveys from the donation's
    ''' gift.
    ''' </summary>
    Private Function GetParticipantSurveyAttributesByDonation(donationTransaction As UnprocessedDonationOrReg) As List(Of AttributeInformation)
        Dim attr As New List(Of AttributeInformation)()
        If donationTransaction IsNot Nothing Then
            If donationTransaction.Data.Gift IsNot Nothing Then
                If donationTransaction.Data.Gift.Surveys IsNot Nothing Then
                    For Each survey As GiftInformation.SurveyDataInformation In donationTransaction.Data.Gift.Surveys
                        Dim attrTypeID As Integer = CType(_constituentAttributes(survey.SurveyQuestion), Integer)
                        ' Survey is a mulit-value answer so we add the attribute when the data set exclists vs update an existing attribute
                        AddParticipantAttribute(attr, survey.SurveyQuestion, survey.SurveyAnswer, bbAttributeTypes.bbATChar, True)
                    Next
                End If
            End If
        End If
        Return attr
    End Function

    ''' <summary>
    ''' Same conversion, reading surveys from the registration fee's gift.
    ''' </summary>
    Private Function GetParticipantSurveyAttributesByRegistration(registrationTransaction As TeamRaiserRegistrationTransaction) As List(Of AttributeInformation)
        Dim attr As New List(Of AttributeInformation)()
        If registrationTransaction IsNot Nothing Then
            If registrationTransaction.RegistrationFee.Gift IsNot Nothing Then
                If registrationTransaction.RegistrationFee.Gift.Surveys IsNot Nothing Then
                    For Each survey As GiftInformation.SurveyDataInformation In registrationTransaction.RegistrationFee.Gift.Surveys
                        Dim attrTypeID As Integer = CType(_constituentAttributes(survey.SurveyQuestion), Integer)
                        ' Survey is a mulit-value answer so we add the attribute when the data set exclists vs update an existing attribute
                        AddParticipantAttribute(attr, survey.SurveyQuestion, survey.SurveyAnswer, bbAttributeTypes.bbATChar, True)
                    Next
                End If
            End If
        End If
        Return attr
    End Function

    ''' <summary>
    ''' For a unique type, any existing attribute of that type counts as a match; for a repeatable
    ''' type, only one with the same value does. A Nothing or empty collection returns Nothing.
    ''' </summary>
    Private Function GetExistingParticipantAttribute(Attributes As IBBAttributes, AttributeTypesID As Integer, AttributeValue As String, bUnique As Boolean) As IBBAttribute
        If Attributes IsNot Nothing AndAlso Attributes.Count > 0 Then
            For Each Attribute1 As IBBAttribute In Attributes
                If Attribute1.Fields(Eltelix.PIA.RE7.BBInterfaces.EattributeFields.Attribute_Type_ID) = AttributeTypesID Then
                    If bUnique Then
                        Return Attribute1
                    Else
                        If Attribute1.Fields(Eltelix.PIA.RE7.BBInterfaces.EattributeFields.Attribute_Value) = AttributeValue Then
                            Return Attribute1
                        End If
                    End If
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Adds each attribute that has non-empty data and an existing type. Repeatable types are split
    ''' on semicolons or tabs, and each non-empty part is added unless the same value is already
    ''' present. A unique type is added only if no attribute of that type exists, and an existing
    ''' value is not changed. E.g. repeatable Data "red;blue" with "red" present adds only "blue".
    ''' </summary>
    Private Sub AddParticipantAttributes(ByVal attributes As IBBAttributesAPI, ByVal dateAdded As DateTime, ByVal NewAttributes As List(Of AttributeInformation))
        If NewAttributes IsNot Nothing Then
            For Each attr As AttributeInformation In NewAttributes
                If Len(attr.Data) > 0 AndAlso AttributeExists(attr.AttributeTypeID) Then
                    Dim pair() As String
                    Dim bMustBeUnique As Boolean = AttrServer.AttributeMustBeUnique(attr.AttributeTypeID)
                    If Not bMustBeUnique Then
                        pair = Split(Replace(attr.Data, ";", vbTab), vbTab)
                    Else
                        pair = {attr.Data}
                    End If
                    Dim i As Integer
                    For i = 0 To pair.Length - 1
                        If Len(pair(i)) > 0 AndAlso GetExistingParticipantAttribute(attributes, attr.AttributeTypeID, pair(i), bMustBeUnique) Is Nothing Then
                            Dim oAttr As IBBAttribute = attributes.Add()
                            oAttr.Fields(EattributeFields.Attribute_Type_ID) = attr.AttributeTypeID
                            oAttr.Fields(EattributeFields.Attribute_Value) = pair(i)
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Answers every continue-save prompt with yes, so participant saves go ahead without asking
    ''' the user.
    ''' </summary>
    Private Sub moParticipant_PromptToContinueSave(ByVal sMsg As String, ByRef bContinueSave As Boolean) Handles moParticipant.PromptToContinueSave
        bContinueSave = True
    End Sub

    ''' <summary>
    ''' Setting bContinue to False refuses the request on every participant save handled here.
    ''' </summary>
    Private Sub moParticipant_RequestPermissionToCreateGift(ByRef bContinue As Boolean) Handles moParticipant.RequestPermissionToCreateGift
        bContinue = False 'design team decision 9/22/11 - don't make reg gifts in banner
    End Sub

    ''' <summary>
    ''' Find-or-create for attribute types of record type bbARTSqueezePlay. A new type is inactive,
    ''' repeatable only when mustBeUnique is False, and uses the given data type. Code-table types
    ''' also get a new code table made from the category.
    ''' </summary>
    Private Function EventParticipantAttribute(ByVal category As String, ByVal type As bbAttributeTypes, ByVal mustBeUnique As Boolean) As Integer
        Dim lAttrID As Integer

        lAttrID = AttrServer.GetAttributeTypeID(category, bbAttributeRecordTypes.bbARTSqueezePlay)
        If lAttrID <= 0 Then
            Dim oAttrTypes As CAttributeTypes
            Dim oAttrType As CAttributeType

            oAttrTypes = AttrServer.AttributeTypes(bbAttributeRecordTypes.bbARTSqueezePlay)
            oAttrType = oAttrTypes.Add
            oAttrType.Fields(EAttributeTypeFields.ART_fld_ATTRIBUTE_RECORD_TYPE) = bbAttributeRecordTypes.bbARTSqueezePlay
            oAttrType.Fields(EAttributeTypeFields.ART_fld_MAY_REPEAT) = Not mustBeUnique
            oAttrType.Fields(EAttributeTypeFields.ART_fld_ACTIVE) = False
            oAttrType.Fields(EAttributeTypeFields.ART_fld_ATTRIBUTE_TYPE) = type
            oAttrType.Fields(EAttributeTypeFields.ART_fld_CATEGORY_DESCRIPTION) = category
            If type = bbAttributeTypes.bbATCodeTable Then
                oAttrType.Fields(EAttributeTypeFields.EDD_fld_ATTRIBUTE_LOOKUP_CODE) = CodeTable.MakeNewCodeTable(Plugin, category)
            End If
            oAttrTypes.Save()
            lAttrID = CInt(oAttrType.Fields(EAttributeTypeFields.Attribute_Type_ID))
            oAttrTypes.CloseDown()
        End If

        Return lAttrID
    End Function

    ''' <summary>
    ''' Result of GetCurrencyConverter; the defaults, Process False and Rate 0, mean no conversion
    ''' applies.
    ''' </summary>
    Private Class CurrencyInfo
        Public Process As Boolean
        Public Rate As Double
        Public Country As String
        Public Amount As Double
        Public ReceiptAmount As Double
    End Class

    ''' <summary>
    ''' Sets up a conversion only when all of these hold: the gift amount is above 0, its currency
    ''' code differs from the local one, the options hold a non-Nothing entry for that code, and its
    ''' rate is above 0. Amount and ReceiptAmount both keep the unconverted gift amount. Any
    ''' exception while reading the rate leaves the default result.
    ''' </summary>
    Private Function GetCurrencyConverter(ByVal oTran As GiftAndRegistrationTransactionData) As CurrencyInfo
        Dim ret As New CurrencyInfo
        Dim sISOCurrency As String = GetGiftISO4217(oTran.Gift)

        If oTran.Gift.Amount > 0 AndAlso StrComp(mLocaleISO4217, sISOCurrency) <> 0 AndAlso Plugin.Options.Countries.ContainsKey(sISOCurrency) AndAlso Plugin.Options.Countries(sISOCurrency) IsNot Nothing Then
            Dim c As CountryWrapper = Plugin.Options.Countries(sISOCurrency)

            Try
                If c.Rate > 0 Then
                    ret.Process = True
                    ret.Rate = c.Rate
                    ret.Country = c.CountryDescription
                    ret.Amount = oTran.Gift.Amount
                    ret.ReceiptAmount = oTran.Gift.Amount
                End If
            Catch exRate As Exception
            End Try
        End If

        Return ret
    End Function

    ''' <summary>
    ''' For each relationship of the gift's constituent flagged as a soft credit on donations, adds
    ''' a soft credit using the gift's transaction ID and the related record's ID. bAddedSC ends
    ''' True only if at least one was added. The relationships collection is closed before
    ''' returning.
    ''' </summary>
    Private Shared Sub AddSoftCredits(ByVal oGift As CGift, ByRef bAddedSC As Boolean, ByVal plugin As Plugin)
        Dim ocredit As CRelationship2
        Dim oCredits As CRelationships2

        oCredits = New CRelationships2
        oCredits.Init(plugin.SessionContext, CInt(oGift.Fields(EGiftFields.Constit_ID)), TopViewFilter_Relationship2.ViewConstitRelationships)

        bAddedSC = False

        For Each ocredit In oCredits
            If CBool(ocredit.Fields(ERelationshipFields.IsSoftCreditOnDonation)) Then
                Dim oSoftCredit As CGiftSoftCredit

                oSoftCredit = oGift.SoftCredits.Add
                oSoftCredit.Fields(EGiftSoftCreditFields.gift_fld_BACK_OFFICE_ID) = oGift.Fields(EGiftFields.Transaction_ID)
                oSoftCredit.Fields(EGiftSoftCreditFields.gift_fld_CONSTIT_ID) = ocredit.Fields(ERelationshipFields.Organization_IDH)
                bAddedSC = True
            End If
        Next
        oCredits.CloseDown()
        oCredits = Nothing

    End Sub

    ''' <summary>
    ''' Shows the batch search limited to one batch type and returns the chosen batch ID when the
    ''' user takes the use-ID option. Any other result, or a cancelled search, returns 0, the
    ''' function's default. The search object is created late-bound and closed the same way.
    ''' </summary>
    Public Shared Function OpenBatchDialoge(ByVal plugin As Plugin) As Integer
        Dim oSearch As Eltelix.PIA.RE7.BBInterfaces.IBBSearchScreen
        Dim oResults As Eltelix.PIA.RE7.BBInterfaces.bbSearchScreenOption
        Dim oPaths As New CPaths

        oPaths.RegRoot = plugin.SessionContext.RegRoot

        oSearch = CreateObject(oPaths.GetProgIDForDLL(bbOLEDlls.bbUIs_ss, "CSearchScreen"), "")
        With oSearch
            .Init(plugin.SessionContext)

            'To clear out the search options but not use it in this context, set 
            'this flag and call ClearSearchTypes...then toggle the option back after
            'clearing the search types. The SearchTypes collection is still empty, so you can call
            'AddSearchType and have the collection only contain your desired search type
            .AllowAddNew() = True
            .ClearSearchTypes()
            .AllowAddNew() = False
            .AddSearchType(Eltelix.PIA.RE7.BBInterfaces.bbSearchTypes.bbSearchTypeBatch)

            ' These custom properties restrict the search to the batch type set on the next line.
            .CustomProperty("UseSpecificBatchTypes") = -1
            .CustomProperty("SpecificBatchTypesToUse") = Eltelix.PIA.RE7.BBInterfaces.EST_BatchType.ST_BATCHTYPE_GiftsReceived

            If .ShowSearchForm Then
                oResults = .SelectedOption()
                Select Case oResults
                    Case Eltelix.PIA.RE7.BBInterfaces.bbSearchScreenOption.OptionUseID
                        OpenBatchDialoge = .SelectedID
                End Select
            End If
        End With

        LateBoundCloseDown(oSearch, "Eltelix.PIA.RE7.BBInterfaces.IBBSearchScreen", "Eltelix.PIA.RE7.BBInterfaces")
        oSearch = Nothing
    End Function

End Class
