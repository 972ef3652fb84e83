' Reads and writes one row of the LuminateTransaction table and exposes it through
' INetCommunityTransaction. Loading decrypts the Data column into an XML string and then runs
' FixUpTransaction, which can deserialize that payload, adjust it and save it back. The payload
' object is deserialized lazily and cached, and Save serializes that cached object again,
' encrypting payment details inside it and then the whole XML string. The check-out columns act as
' a per-user lock: Save and CheckOut only change a row that is free or already held by the current
' session user. Plugin and BuiltInTransactionType must be set, by a constructor or Init, before
' any database or payload access.
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.WebServices.Adapter.RE.LO.Data
Imports Eltelix.WebServices.Adapter.RE
Imports LuminateOnlineREPluginUI.CyneVik
Imports System.Data.SqlClient
Imports RalsaTec.Interfaces.Transactions

<Serializable()> _
<CLSCompliant(False)> Public Class Transaction
	Implements INetCommunityTransaction

#Region "Constants, will be defined once ProfileInfo interface is known"

	Public Const TABLE_NAME As String = "LuminateTransaction"


       ''' <summary>
       ''' RecordID is derived, not read raw. A positive stored RecordID wins. Otherwise, when
       ''' LuminateID is set, the first matching LuminateRecord.RecordID is used, or 0 if there is
       ''' none. Without a LuminateID the value is 0. Example: a row with RecordID 0 and a
       ''' LuminateID that maps to LuminateRecord RecordID 57 reads as 57.
       ''' </summary>
       Public Const SELECT_RECORDID As String = "(case when RecordID > 0 then RecordID when LuminateID is not null then coalesce((select top 1 LuminateRecord.RecordID from dbo.LuminateRecord (nolock) where LuminateRecord.LuminateID = LuminateTransaction.LuminateID), 0) else 0 end) RecordID"
       ''' <summary>
       ''' LoadFromRow reads each of these names by column, so removing one here makes that lookup
       ''' fail. The computed RecordID and the online column are aliased so the reader sees plain
       ''' names, and a NULL online value reads as 0.
       ''' </summary>
       Public Const SELECT_ALL_COLUMNS As String = " ID, TransactionType, Data, DownloadDate, ProcessedDate, ProcessedUserId, IsDeleted, IsDirty, DirtyUserID, CheckedOutDate, CheckedOutUserID, " & SELECT_RECORDID & ", ProfileInfoProcessed, BatchHeaderID, UniversalVersion, LocalVersion, LuminateID, LuminateGiftID, LuminateLinkedRecurringGiftID, OriginalLuminateID, OriginalRecordID, OriginalUniversalVersion, OriginalLocalVersion, isnull(online,0) as Online "
	''' <summary>
	''' The {0} placeholder must be replaced with the schema name through String.Format before this
	''' text can run.
	''' </summary>
	Public Const SELECT_ALL As String = "SELECT " & SELECT_ALL_COLUMNS & " FROM {0}.LuminateTransaction (nolock) "

#End Region

#Region "Internally Used Private Variables"

	' internal use only, not tracked in db
	Dim mbProcessed As Boolean

#End Region

#Region "Public Properties"

#Region "Transaction Type Info"

	''' <summary>
	''' Supplies the payload types used for deserializing (DorrivoTransactionType,
	''' UnProcessedDorrivoTransactionType) and the deletion check. Together with Plugin it decides
	''' IsInitialized.
	''' </summary>
	<System.Xml.Serialization.XmlIgnore()>
	Public Property BuiltInTransactionType As BuiltinTransactionType
       <System.Xml.Serialization.XmlIgnore()>
       Public Property Plugin As Plugin

       ''' <summary>
       ''' Creates the database helper from the plugin's session on first use and reuses it
       ''' afterwards. While Plugin is Nothing it stays Nothing, so every method that reaches for it
       ''' needs Plugin set first.
       ''' </summary>
       Private ReadOnly Property REDBAccess() As REDataBaseAccess
           Get
               If moREDBAccess Is Nothing AndAlso Me.Plugin IsNot Nothing Then
                   moREDBAccess = New REDataBaseAccess(Me.Plugin.SessionContext)
               End If

               Return moREDBAccess
           End Get
       End Property

#End Region

#Region "Dorrivo Objects"

       ''' <summary>
       ''' Deserializes Data into BuiltInTransactionType.DorrivoTransactionType on first read and
       ''' caches the result. It returns Nothing while Data is empty or the object is not
       ''' initialized. Setting it replaces the cached object that Save serializes back into Data.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()>
       Public Property DorrivoTransactionObject() As Object
           Get
               If moDorrivoTransactionObject Is Nothing AndAlso Len(Data) > 0 AndAlso IsInitialized() Then
                   moDorrivoTransactionObject = GetDorrivoTransactionObject(BuiltInTransactionType.DorrivoTransactionType)
               End If
               Return moDorrivoTransactionObject
           End Get
           Set(ByVal Value As Object)
               moDorrivoTransactionObject = Value
           End Set
       End Property

       ''' <summary>
       ''' Shares the cache with DorrivoTransactionObject. Whichever is read first fixes the cached
       ''' object, and a later call with another T casts that same object. Deserialization errors
       ''' are passed on to the caller.
       ''' </summary>
       Public Function GetDorrivoTransactionObject(Of T)() As T
           If moDorrivoTransactionObject Is Nothing AndAlso Len(Data) > 0 AndAlso IsInitialized() Then
               Try
                   moDorrivoTransactionObject = GetDorrivoTransactionObject(GetType(T))
               Catch ex As Exception
                   Throw
               End Try
           End If
           ' If the cached object was created earlier through another type and is not a T, this
           ' cast throws InvalidCastException.
           Return CType(moDorrivoTransactionObject, T)
       End Function

       ''' <summary>
       ''' Builds the wrapper object once and caches it in its own field, apart from
       ''' moDorrivoTransactionObject. GetUnprocessedDorrivoTransactionObject decides which wrapper
       ''' type is built.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()>
       Public ReadOnly Property DorrivoUnprocessedTransactionObject() As Object
           Get
               If moDorrivoUnprocessedTransactionObject Is Nothing AndAlso Len(Data) > 0 AndAlso IsInitialized() Then
                   moDorrivoUnprocessedTransactionObject = GetUnprocessedDorrivoTransactionObject(BuiltInTransactionType.UnProcessedDorrivoTransactionType)
               End If
               Return moDorrivoUnprocessedTransactionObject
           End Get
       End Property

       Private moREDBAccess As REDataBaseAccess
       ''' <summary>
       ''' None of these caches is stored directly. Save writes moDorrivoTransactionObject back into
       ''' Data only when it is not Nothing, so edits made on the deserialized object survive a
       ''' save, while a Nothing cache leaves Data as it was loaded.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()> _
       Private moDorrivoTransactionObject As Object
       <System.Xml.Serialization.XmlIgnore()> _
       Private moDorrivoUnprocessedTransactionObject As Object


#End Region

#End Region

#Region "User modification tracking"

       <System.Xml.Serialization.XmlIgnore()>
       Public Property UserModified As Boolean

#End Region

#Region "INetCommunityTransaction Properties and other INetCommunityTransaction issues"

       ''' <summary>
       ''' Holds the decrypted XML payload. It is Private on the class and reachable from outside
       ''' only through INetCommunityTransaction. The text is encrypted only when it goes to or
       ''' comes from the database.
       ''' </summary>
       Private Property Data As String Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.Data
       Public Property DirtyUserID() As Integer Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.DirtyUserID
       Public Property DownloadDate() As DateTime Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.DownloadDate

       ''' <summary>
       ''' DownloadUserID is not used anywhere in the codebase and all downloaded transactions are created by the system user in LO.
       ''' </summary>
       ''' <value></value>
       ''' <returns></returns>
       ''' <remarks></remarks>
       Public Property DownloadUserID As Integer Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.DownloadUserID
           Get
               Return 0
           End Get
           Set(ByVal value As Integer)

           End Set
       End Property

       Public Property ID As Integer Implements INetCommunityTransaction.ID
       Public Property IsDeleted() As Boolean Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.IsDeleted
       Public Property IsDirty() As Boolean Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.IsDirty
       Public Property ProcessedDate() As DateTime Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.ProcessedDate
       Public Property ProcessedUserID() As Integer Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.ProcessedUserID

       ''' <summary>
       ''' TransactionID is not tracked by Luminate Online. However we do need it from time to time.
       ''' We've left this property here to prevent failures but just always return 0.
       ''' </summary>
       ''' <value></value>
       ''' <returns></returns>
       Public Property TransactionID As Integer Implements INetCommunityTransaction.TransactionID
           Get
               Return 0
           End Get
           Set(value As Integer)

           End Set
       End Property
       Public Property TransactionType() As String Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.TransactionType
       Public Property RecordID As Integer Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.RecordID
       Public Property BatchHeaderID As Integer Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.BatchHeaderID

       ''' <summary>
       ''' The MIVOTRAProcessed property isn't really used by RE. It is a flag for a plugin to check to see if
       ''' it has been processed yet or not. But it is up to the plugin to set the flag when processing is
       ''' complete. All the flag is doing is making sure a second instance of dorrivo (What NC was called
       ''' before RE called it FE, on temporary hack code) doesn't try to process the transaction while
       ''' it is being processed by the first instance.
       ''' 
       ''' If the flag is not used then there is the possiblity of wasted machine resources and unnessary
       ''' overhead. But other then that, there won't be any corruption of data because RE (via Dorrivo) handles
       ''' ensuring to create just 1 Gift or just 1 EventRegistration etc...
       ''' 
       ''' In the past, NC used the ProcessedDate field in addition to the IsDirty field that resulted in a
       ''' situation where IsDirty got turned off and we had no way of knowing if it was just turned off or
       ''' if it was processed. In my opinion if IsDirty is false then that is pretty strong evidence that the
       ''' record has been sucessfully posted to the transaction. And we shouldn't need a 2nd flag. RE (via
       ''' Dorrivo) at least doesn't use the flag by default so rather then create extra traffic to the db we
       ''' made the decision to have this property permanently return false.
       ''' </summary>
       ''' <value></value>
       ''' <returns></returns>
       Public Property MIVOTRAProcessed() As Boolean Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.MIVOTRAProcessed
           Get
               Return False
           End Get
           Set(ByVal value As Boolean)

           End Set
       End Property
       Public Property CheckedOutDate() As DateTime Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.CheckedOutDate
       Public Property CheckedOutUserID() As Integer Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.CheckedOutUserID

       ''' <summary>
       ''' The Integer ID converts implicitly to its string form, so ID 42 yields "42".
       ''' </summary>
       Public ReadOnly Property TransactionIdentifier As String Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.TransactionIdentifier
           Get
               Return ID
           End Get
       End Property
#End Region

       Public Property ProfileInfoProcessed() As Boolean Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.ProfileInfoProcessed

       <System.Xml.Serialization.XmlIgnore()>
       Public Property RecordREVersion() As Integer Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.RecordREVersion
       <System.Xml.Serialization.XmlIgnore()>
       Public Property RecordLuminateVersion() As Integer Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.RecordLuminateVersion
       <System.Xml.Serialization.XmlIgnore()>
       Public Property LuminateID() As String Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.LuminateID
       <System.Xml.Serialization.XmlIgnore()>
       Public Property LuminateGiftID() As String Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.LuminateGiftID
       <System.Xml.Serialization.XmlIgnore()>
       Public Property LuminateLinkedRecurringGiftID() As String Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.LuminateLinkedRecurringGiftID

       <System.Xml.Serialization.XmlIgnore()>
       Public Property OriginalLuminateID() As String Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.OriginalLuminateID
       <System.Xml.Serialization.XmlIgnore()>
       Public Property OriginalRecordID() As Integer Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.OriginalRecordID
       <System.Xml.Serialization.XmlIgnore()>
       Public Property OriginalRecordREVersion() As Integer Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.OriginalRecordREVersion
       <System.Xml.Serialization.XmlIgnore()>
       Public Property OriginalRecordLuminateVersion() As Integer Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.OriginalRecordLuminateVersion

       ''' <summary>
       ''' Comes from the isnull'd Online column, so a NULL row gives 0. FixUpTransaction copies
       ''' this value into the payload's IsOnlineTransation flag.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()>
       Public Property IsOnlineTransaction As Integer Implements RalsaTec.Interfaces.Transactions.INetCommunityTransaction.IsOnlineTransaction

#Region "Clean up the transaction before processing it"
       ''' <summary>
       ''' Loads the newest stored transaction whose LuminateGiftID equals
       ''' LuminateLinkedRecurringGiftID. The lookup is retried only while the cache is Nothing, so
       ''' a miss runs the query again on every read.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()>
       Public Property LinkedRecurringGiftTransaction() As Transaction
           Get
               If moLinkedRecurringGiftTransaction Is Nothing AndAlso Len(Data) > 0 AndAlso IsInitialized() Then
                   moLinkedRecurringGiftTransaction = GetLinkedRecurringGiftTransaction()
               End If
               Return moLinkedRecurringGiftTransaction
           End Get
           Set(ByVal Value As Transaction)
               moLinkedRecurringGiftTransaction = Value
           End Set
       End Property

       <System.Xml.Serialization.XmlIgnore()> _
       Private moLinkedRecurringGiftTransaction As Transaction

#End Region

       ''' <summary>
       ''' Leaves Plugin and the transaction type unset, so IsInitialized is False until Init is
       ''' called.
       ''' </summary>
       Public Sub New()

       End Sub

       Public Sub New(oPlugin As Plugin, oTransactionType As BuiltinTransactionType)
           Plugin = oPlugin
           Me.BuiltInTransactionType = oTransactionType
       End Sub

       ''' <summary>
       ''' An ID above 0 loads the row at once. Loading runs FixUpTransaction, which may save
       ''' adjustments back to the row during construction. An ID of 0 or less gives an empty object
       ''' with no database access.
       ''' </summary>
       Public Sub New(oPlugin As Plugin, oTransactionType As BuiltinTransactionType, iPKID As Integer)
           Me.New(oPlugin, oTransactionType)
           If iPKID > 0 Then
               LoadByID(iPKID)
           End If
       End Sub

       ''' <summary>
       ''' The row must carry every column LoadFromRow reads, as produced by SELECT_ALL_COLUMNS. A
       ''' Nothing row leaves the object empty.
       ''' </summary>
       Public Sub New(oPlugin As Plugin, oTransactionType As BuiltinTransactionType, oRow As DataRow)
           Me.New(oPlugin, oTransactionType)
           If Not oRow Is Nothing Then
               LoadFromRow(oRow)
           End If
       End Sub

       ''' <summary>
       ''' This really should be avoided and we should solely use the new methods of New() but need to remove two
       ''' lines in CreateNewTransaction and GetNetCommuntiyTransaction that explitly call .Init()
       ''' </summary>
       ''' <param name="oPlugin"></param>
       ''' <param name="oTransactionType"></param>
       Friend Sub Init(oPlugin As Plugin, oTransactionType As BuiltinTransactionType)
           ' Sets the same two fields as the two-argument constructor. It does not load anything,
           ' and it does not clear data or caches that are already present.
           Me.Plugin = oPlugin
           Me.BuiltInTransactionType = oTransactionType
       End Sub

       ''' <summary>
       ''' Both are needed because the lazy payload getters use the type's payload types, and all
       ''' decryption uses the plugin's session for the key.
       ''' </summary>
       Friend Function IsInitialized() As Boolean
           Return Plugin IsNot Nothing AndAlso BuiltInTransactionType IsNot Nothing
       End Function

#Region "CRUD"
       ''' <summary>
       ''' Assigns only columns that are not NULL, so a NULL column leaves the property at its prior
       ''' value, which is its default on a new object. The encrypted Data column is decrypted with
       ''' a key taken from the plugin session, so Plugin must already be set.
       ''' </summary>
       Private Sub LoadFromRow(oDR As DataRow)
           If Not oDR Is Nothing Then
               If Not TypeOf oDR("ID") Is DBNull Then ID = CInt(oDR("ID"))
               If Not TypeOf oDR("TransactionType") Is DBNull Then TransactionType = CStr(oDR("TransactionType"))
               If Not TypeOf oDR("Data") Is DBNull Then
                   ' Decrypt the data
                   Dim encryption As New RELOEncryption
                   Dim sKey As String = encryption.GetEncryptionKey(Plugin.SessionContext)
                   Dim xml As String = Eltelix.WebServices.Adapter.RE.LO.Common.DecryptString(CType(oDR("Data"), String), sKey)

                   Me.Data = xml
               End If
               If Not TypeOf oDR("DownloadDate") Is DBNull Then Me.DownloadDate = CDate(oDR("DownloadDate"))
               If Not TypeOf oDR("ProcessedDate") Is DBNull Then Me.ProcessedDate = CDate(oDR("ProcessedDate"))
               If Not TypeOf oDR("ProcessedUserID") Is DBNull Then Me.ProcessedUserID = CInt(oDR("ProcessedUserID"))
               If Not TypeOf oDR("IsDeleted") Is DBNull Then Me.IsDeleted = CBool(oDR("IsDeleted"))
               If Not TypeOf oDR("IsDirty") Is DBNull Then Me.IsDirty = CBool(oDR("IsDirty"))
               If Not TypeOf oDR("DirtyUserID") Is DBNull Then Me.DirtyUserID = CInt(oDR("DirtyUserID"))
               If Not TypeOf oDR("CheckedOutDate") Is DBNull Then Me.CheckedOutDate = CDate(oDR("CheckedOutDate"))
               If Not TypeOf oDR("CheckedOutUserID") Is DBNull Then Me.CheckedOutUserID = CInt(oDR("CheckedOutUserID"))
               ' This is the derived value from SELECT_RECORDID. A later Save writes it into the
               ' row's RecordID column, so a mapped ID such as 57 then becomes stored.
               If Not TypeOf oDR("RecordID") Is DBNull Then RecordID = CInt(oDR("RecordID"))
               If Not TypeOf oDR("ProfileInfoProcessed") Is DBNull Then Me.ProfileInfoProcessed = CBool(oDR("ProfileInfoProcessed"))
               If Not TypeOf oDR("BatchHeaderID") Is DBNull Then Me.BatchHeaderID = CInt(oDR("BatchHeaderID"))
               If Not TypeOf oDR("UniversalVersion") Is DBNull Then Me.RecordREVersion = CInt(oDR("UniversalVersion"))
               If Not TypeOf oDR("LocalVersion") Is DBNull Then Me.RecordLuminateVersion = CInt(oDR("LocalVersion"))
               If Not TypeOf oDR("LuminateID") Is DBNull Then Me.LuminateID = CStr(oDR("LuminateID"))
               If Not TypeOf oDR("LuminateGiftID") Is DBNull Then Me.LuminateGiftID = CStr(oDR("LuminateGiftID"))
               If Not TypeOf oDR("LuminateLinkedRecurringGiftID") Is DBNull Then Me.LuminateLinkedRecurringGiftID = CStr(oDR("LuminateLinkedRecurringGiftID"))

               If Not TypeOf oDR("OriginalLuminateID") Is DBNull Then Me.OriginalLuminateID = CStr(oDR("OriginalLuminateID"))
               If Not TypeOf oDR("OriginalRecordID") Is DBNull Then Me.OriginalRecordID = CInt(oDR("OriginalRecordID"))
               If Not TypeOf oDR("OriginalUniversalVersion") Is DBNull Then Me.OriginalRecordREVersion = CInt(oDR("OriginalUniversalVersion"))
               If Not TypeOf oDR("OriginalLocalVersion") Is DBNull Then Me.OriginalRecordLuminateVersion = CInt(oDR("OriginalLocalVersion"))
               If Not TypeOf oDR("Online") Is DBNull Then Me.IsOnlineTransaction = CInt(oDR("Online"))

               ' Runs after every field is filled, because it tests TransactionType, RecordID and
               ' LuminateLinkedRecurringGiftID and may call Save, which writes all of them.
               FixUpTransaction()
           End If
       End Sub

       ''' <summary>
       ''' Every check-out comparison and dirty or processed stamp uses this session user, so Plugin
       ''' must be set or this throws.
       ''' </summary>
       Private Function CurrentUserID() As Integer
           Return Plugin.SessionContext.CurrentUserID
       End Function

       ''' <summary>
       ''' The integer key is placed directly into the query text. Any exception, including one from
       ''' an unset Plugin, is caught and dropped, and so is an empty result. In both cases the
       ''' object stays as it was, and a caller can spot a miss by ID not changing.
       ''' </summary>
       Public Sub LoadByID(iPKID As Integer)
           Try
               Dim sSQL As String = "SELECT " & SELECT_ALL_COLUMNS & " FROM " & REDBAccess.Schema & ".LuminateTransaction (nolock) " & "WHERE ID = " & iPKID
               Dim oDS As DataSet = REDBAccess.ExecuteDataset(sSQL, False)
               If Not oDS Is Nothing AndAlso oDS.Tables.Count > 0 AndAlso oDS.Tables(0).Rows.Count > 0 Then
                   LoadFromRow(oDS.Tables(0).Rows(0))
               End If
           Catch ex As Exception

           End Try
       End Sub

       ''' <summary>
       ''' Decrypting the gift information after processing the data in GetDorrivoTransactionObject due to expensive calls.
       ''' </summary>
       ''' <param name="oDorrivoTran"></param>
       Private Sub DecryptGiftInformation(ByVal oDorrivoTran As Object)
           ' Only gift-type transactions are touched, as decided by IsGiftTransaction. The object
           ' is late-bound, so .Gift is resolved at run time. A payload without Gift, or a decrypt
           ' that fails, is caught and leaves the object unchanged.
           If ((Not oDorrivoTran Is Nothing) AndAlso _
               (GiftsAndRegistrationsTransactionType.IsGiftTransaction(Me.TransactionType))) Then 'Gift or Event Registration
               Try
                   If Not oDorrivoTran.Gift Is Nothing Then
                       oDorrivoTran.Gift = GiftAndRegInformationHelper.DecryptPaymentInfo(oDorrivoTran.Gift)
                   End If
               Catch ex As Exception

               End Try
           End If
       End Sub

       ''' <summary>
       ''' Encrypting the gift information before the transaction object is serialized into the data.
       ''' </summary>
       ''' <param name="oDorrivoTran"></param>
       Private Sub EncryptGiftInformation(ByVal oDorrivoTran As Object)
           ' Mirror of DecryptGiftInformation: it replaces the payload's Gift with one carrying
           ' encrypted payment data, so Save serializes that data encrypted. If this step fails,
           ' the error is swallowed and Save serializes the gift as it is.
           If ((Not oDorrivoTran Is Nothing) AndAlso _
               (GiftsAndRegistrationsTransactionType.IsGiftTransaction(Me.TransactionType))) Then 'Gift or Event Registration
               Try
                   If Not oDorrivoTran.Gift Is Nothing Then
                       oDorrivoTran.Gift = GiftAndRegInformationHelper.EncrytPaymentInfo(oDorrivoTran.Gift)
                   End If
               Catch ex As Exception

               End Try
           End If
       End Sub

       ''' <summary>
       ''' Writes only when ID is above 0; otherwise nothing happens and iRowsAffected keeps its
       ''' passed value, which is 0 by default. With setDirty the row is flagged dirty by the
       ''' current user. Because of the WHERE clause, a result of 0 rows means the row is missing or
       ''' checked out by someone else. Exceptions reach the caller, and the connection is still
       ''' closed in Finally.
       ''' </summary>
       Public Sub Save(Optional ByRef iRowsAffected As Integer = Nothing, Optional setDirty As Boolean = True)
           If ID > 0 Then
               If setDirty Then
                   IsDirty = True
                   DirtyUserID = CurrentUserID()
               End If

               ' Payment data is encrypted, the object is serialized, and then the same object is
               ' decrypted again. This keeps the cached payload that callers go on reading in
               ' plain form; without the last step they would hold encrypted payment values.
               If Not moDorrivoTransactionObject Is Nothing Then
                   Me.EncryptGiftInformation(moDorrivoTransactionObject)
                   Me.Data = ToXML(moDorrivoTransactionObject)
                   Me.DecryptGiftInformation(moDorrivoTransactionObject)
               End If

               ' Only the columns listed here are written. LuminateGiftID,
               ' LuminateLinkedRecurringGiftID, OriginalLuminateID, OriginalRecordID and
               ' OriginalLocalVersion are loaded but not part of this UPDATE, so changing them on
               ' this object does not change the row.
               Dim sSQL As String = "UPDATE " & REDBAccess.Schema & ".LuminateTransaction SET " &
                   "Data = @Data, " &
                   "DownloadDate = @DownloadDate, " &
                   "ProcessedDate = @ProcessedDate , " &
                   "ProcessedUserID = @ProcessedUserID , " &
                   "IsDeleted = @IsDeleted , " &
                   "IsDirty = @IsDirty , " &
                   "DirtyUserID = @DirtyUserID , " &
                   "CheckedOutDate = @CheckedOutDate , " &
                   "CheckedOutUserID = @CheckedOutUserID, " &
                   "RecordID = @RecordID, " &
                   "ProfileInfoProcessed = @ProfileInfoProcessed, " &
                   "BatchHeaderID = @BatchHeaderID, " &
                   "LuminateID = @LuminateID, " &
                   "UniversalVersion = @UniversalVersion, " &
                   "LocalVersion = @LocalVersion, " &
                   "OriginalUniversalVersion = @OriginalUniversalVersion " &
                   " WHERE ID = @ID " &
                   " AND (CheckedOutUserID IS NULL OR CheckedOutUserID = 0 OR CheckedOutUserID = @CurrentUserID)"

               Try

                   ' Encrypt the data
                   Dim encryptedData As String = GetEncryptedData()

                   REDBAccess.OpenConnection(REDataBaseAccess.EConnectionType.User)
                   Dim oSQLComm As SqlClient.SqlCommand = REDBAccess.CreateSqlCommand(sSQL)
                   oSQLComm.CommandType = CommandType.Text
                   oSQLComm.Parameters.AddWithValue("@Data", encryptedData)
                   ' CDate(Nothing) is DateTime.MinValue, so an unset date is stored as NULL. The
                   ' same applies to CheckedOutDate below.
                   oSQLComm.Parameters.AddWithValue("@DownloadDate", IIf(DownloadDate = CDate(Nothing), System.DBNull.Value, DownloadDate))
                   oSQLComm.Parameters.AddWithValue("@ProcessedDate", IIf(ProcessedDate = CDate(Nothing), System.DBNull.Value, ProcessedDate))
                   oSQLComm.Parameters.AddWithValue("@ProcessedUserID", ProcessedUserID)
                   oSQLComm.Parameters.AddWithValue("@IsDeleted", IsDeleted)
                   oSQLComm.Parameters.AddWithValue("@IsDirty", IsDirty)
                   oSQLComm.Parameters.AddWithValue("@DirtyUserID", DirtyUserID)
                   oSQLComm.Parameters.AddWithValue("@CheckedOutDate", IIf(CheckedOutDate = CDate(Nothing), System.DBNull.Value, CheckedOutDate))
                   oSQLComm.Parameters.AddWithValue("@CheckedOutUserID", CheckedOutUserID)
                   oSQLComm.Parameters.AddWithValue("@RecordID", RecordID)
                   oSQLComm.Parameters.AddWithValue("@ID", ID)
                   oSQLComm.Parameters.AddWithValue("@ProfileInfoProcessed", ProfileInfoProcessed)
                   ' A BatchHeaderID of 0 is stored as NULL, and so is an empty or Nothing
                   ' LuminateID. On reload LoadFromRow skips those NULLs, giving back 0 and
                   ' Nothing.
                   oSQLComm.Parameters.AddWithValue("@BatchHeaderID", IIf(BatchHeaderID = 0, System.DBNull.Value, BatchHeaderID))
                   oSQLComm.Parameters.AddWithValue("@LuminateID", IIf(String.IsNullOrEmpty(LuminateID), System.DBNull.Value, LuminateID))
                   oSQLComm.Parameters.AddWithValue("@UniversalVersion", RecordREVersion)
                   oSQLComm.Parameters.AddWithValue("@LocalVersion", RecordLuminateVersion)
                   oSQLComm.Parameters.AddWithValue("@OriginalUniversalVersion", OriginalRecordREVersion)
                   ' Feeds the check-out guard in the WHERE clause, so a row held by another user
                   ' is not overwritten.
                   oSQLComm.Parameters.AddWithValue("@CurrentUserID", CurrentUserID())
                   iRowsAffected = oSQLComm.ExecuteNonQuery()
               Finally
                   REDBAccess.CloseConnection()
               End Try
           End If
       End Sub

       Private Function GetEncryptedData() As String
           Dim encryption As New RELOEncryption
           Dim sKey As String = encryption.GetEncryptionKey(Plugin.SessionContext)
           Dim encryptedData As String = Eltelix.WebServices.Adapter.RE.LO.Common.EncryptString(Data, sKey)
           Return encryptedData
       End Function

       ''' <summary>
       ''' Takes the row lock for the session user. Without bForce it succeeds only if the row is
       ''' free or already held by this user; with bForce it overwrites another user's hold.
       ''' Example: a row held by user 7 while user 3 is current gives 0 rows and False without
       ''' force, and becomes held by 3 with True when forced. The local fields change only on
       ''' success.
       ''' </summary>
       Public Function CheckOut(Optional bForce As Boolean = False) As Boolean
           ' One timestamp is used for both the database and the local property so the two agree.
           Dim dNow As DateTime = Now
           Dim iUserID As Integer = CurrentUserID()

           Dim sSQL As String = "UPDATE " & REDBAccess.Schema & ".LuminateTransaction SET " &
                                "CheckedOutDate = @CheckedOutDate , " &
                                "CheckedOutUserID = @CheckedOutUserID " &
                                "WHERE ID = @ID"
           If Not bForce Then
               sSQL &= " AND (CheckedOutUserID IS NULL OR CheckedOutUserID = 0 OR CheckedOutUserID = @UserID)"
           End If

           Try
               REDBAccess.OpenConnection(REDataBaseAccess.EConnectionType.User)
               Dim oSQLComm As SqlClient.SqlCommand = REDBAccess.CreateSqlCommand(sSQL)
               oSQLComm.CommandType = CommandType.Text
               oSQLComm.Parameters.AddWithValue("@CheckedOutDate", dNow)
               oSQLComm.Parameters.AddWithValue("@CheckedOutUserID", iUserID)
               oSQLComm.Parameters.AddWithValue("@UserID", iUserID)
               oSQLComm.Parameters.AddWithValue("@ID", ID)
               If oSQLComm.ExecuteNonQuery() > 0 Then
                   CheckedOutDate = dNow
                   CheckedOutUserID = iUserID
                   Return True
               End If
           Finally
               REDBAccess.CloseConnection()
           End Try
           Return False
       End Function

       ''' <summary>
       ''' This overload is only being used where bForce is used in other overload
       ''' </summary>
       ''' <returns></returns>
       Public Function CheckIn() As Boolean
           ' Releases only a hold owned by the current user. A row that is free or held by someone
           ' else is left alone and the result is False. On success CheckedOutDate becomes
           ' DateTime.MinValue and CheckedOutUserID becomes 0.
           Dim dNow As DateTime = Now
           Dim sSQL As String = Nothing
           Dim iUserID As Integer = CurrentUserID()

           sSQL = "UPDATE " & REDBAccess.Schema & ".LuminateTransaction SET " &
                                "CheckedOutDate= NULL, " &
                                "CheckedOutUserID = NULL " &
                                "WHERE ID = @ID AND CheckedOutUserID = @UserID"
           Try
               REDBAccess.OpenConnection(REDataBaseAccess.EConnectionType.User)
               Dim oSQLComm As SqlClient.SqlCommand = REDBAccess.CreateSqlCommand(sSQL)
               oSQLComm.CommandType = CommandType.Text
               oSQLComm.Parameters.AddWithValue("@UserID", iUserID)
               oSQLComm.Parameters.AddWithValue("@ID", ID)
               If oSQLComm.ExecuteNonQuery() > 0 Then
                   CheckedOutDate = Nothing
                   CheckedOutUserID = 0
                   Return True
               End If
           Finally
               REDBAccess.CloseConnection()
           End Try
           Return False
       End Function

       ''' <summary>
       ''' Releases, in one UPDATE, every listed row held by the session user and skips rows held by
       ''' others. It returns True if at least one row changed, so a partial release also reports
       ''' True. A Nothing or empty array returns False without opening a connection.
       ''' </summary>
       Public Shared Function CheckIn(oPlugin As Plugin, iPKIDs() As Integer) As Boolean
           Dim bRet As Boolean = False
           Dim oREDBAccess As REDataBaseAccess = Nothing
           Try
               If Not iPKIDs Is Nothing AndAlso iPKIDs.Length > 0 Then
                   oREDBAccess = New REDataBaseAccess(oPlugin.SessionContext)
                   Dim sSQL As String = Nothing
                   Dim sInClause As String = Nothing
                   oREDBAccess.OpenConnection(REDataBaseAccess.EConnectionType.User)
                   For Each iPKID As Integer In iPKIDs
                       ' Integer keys yield only digits and minus signs, so the IN list needs no
                       ' quoting. Example: {5, 9} builds "5,9," and the trailing comma is then
                       ' trimmed to give "5,9".
                       sInClause &= iPKID & ","
                   Next
                   sInClause = sInClause.TrimEnd(Chr(44)) 'Chr(44) = "," singular, to resolve issue with Fortify - Cross Site Scripting
                   sSQL = "UPDATE " & oREDBAccess.Schema & ".LuminateTransaction SET " &
                                        "CheckedOutDate= NULL, " &
                                        "CheckedOutUserID = NULL " &
                                        "WHERE ID IN (" & sInClause & ") AND CheckedOutUserID = @UserID"
                   Dim oSQLComm As SqlClient.SqlCommand = oREDBAccess.CreateSqlCommand(sSQL)
                   oSQLComm.CommandType = CommandType.Text
                   oSQLComm.Parameters.AddWithValue("@UserID", oPlugin.SessionContext.CurrentUserID)
                   bRet = oSQLComm.ExecuteNonQuery() > 0
               End If
           Finally
               If oREDBAccess IsNot Nothing Then
                   oREDBAccess.CloseConnection()
               End If
           End Try
           Return bRet
       End Function

       ''' <summary>
       ''' Clears the hold on every row of the given transaction type that is not deleted and not
       ''' processed, whichever user holds it, and returns how many rows changed.
       ''' </summary>
       Public Shared Function ForceCheckIn(oPlugin As Plugin, sGUID As String) As Integer
           Dim iRet As Integer = 0
           Dim oREDBAccess As New REDataBaseAccess(oPlugin.SessionContext)
           Try
               Dim sSQL As String = "UPDATE " & oREDBAccess.Schema & ".LuminateTransaction SET " &
                                    "CheckedOutDate= NULL, " &
                                    "CheckedOutUserID = NULL " &
                                    "WHERE IsDeleted = 0 AND ProcessedDate IS NULL AND TransactionType = @GUID"
               oREDBAccess.OpenConnection(REDataBaseAccess.EConnectionType.User)
               Dim oSQLComm As SqlClient.SqlCommand = oREDBAccess.CreateSqlCommand(sSQL)
               oSQLComm.CommandType = CommandType.Text
               oSQLComm.Parameters.AddWithValue("@GUID", sGUID)
               iRet = oSQLComm.ExecuteNonQuery
           Finally
               oREDBAccess.CloseConnection()
           End Try
           Return iRet
       End Function

       ''' <summary>
       ''' Check Out is performed based on user identification stored as property in the Transaction object.
       ''' Because a Plugin object is used when performing the update, this functionality could be transferred
       ''' to a shared function passing user identification as a parameter.
       ''' Consider...
       ''' </summary>
       ''' <param name="plugin">Plugin</param>
       ''' <param name="keys">Integer(s)</param>
       ''' <returns>Boolean</returns>
       ''' <remarks></remarks>
       Public Shared Function CheckOut(plugin As Plugin, keys As Integer()) As Boolean

           ' Claims, in one statement, every listed row that is free or already held by the
           ' session user. The result is True if any row was claimed, even when others stayed held
           ' elsewhere, so the result alone does not show which rows were taken. Nothing or an
           ' empty key list gives False without touching the database.
           Dim access As REDataBaseAccess = Nothing
           Dim sql As String = Nothing
           Dim cmd As SqlCommand = Nothing
           Dim updated As Integer = 0

           Try
               If keys IsNot Nothing AndAlso keys.Length > 0 Then
                   access = New REDataBaseAccess(plugin.SessionContext)
                   access.OpenConnection(REDataBaseAccess.EConnectionType.User)

                   sql = "UPDATE " & access.Schema & ".LuminateTransaction SET " &
                   "CheckedOutDate = @CheckedOutDate, " &
                   "CheckedOutUserID = @CheckedOutUserID " &
                   "WHERE ID IN (" & String.Join(",", keys) & ") " &
                         "AND (CheckedOutUserID IS NULL OR CheckedOutUserID = 0 OR CheckedOutUserID = @UserID)"

                   cmd = access.CreateSqlCommand(sql)
                   cmd.CommandType = CommandType.Text
                   ' The command timeout is 120 seconds instead of the SqlCommand default of 30.
                   cmd.CommandTimeout = 120
                   cmd.Parameters.AddWithValue("@CheckedOutDate", DateTime.Now)
                   cmd.Parameters.AddWithValue("CheckedoutUserID", plugin.SessionContext.CurrentUserID)
                   cmd.Parameters.AddWithValue("@UserID", plugin.SessionContext.CurrentUserID)

                   updated = cmd.ExecuteNonQuery()
                   Return updated > 0
               End If
           Finally
               If access IsNot Nothing Then
                   access.CloseConnection()
               End If
           End Try
           ' Handle case where keys where not passed or number of keys is zero.
           Return False
       End Function

       ''' <summary>
       ''' Stamps ProcessedDate and ProcessedUserID and saves, at most once per instance thanks to
       ''' mbProcessed. The result is True when this call's Save changed a row or an earlier call on
       ''' this instance already ran. Examples: a first call updating one row gives True; a second
       ''' call gives True without database access; a first call blocked by another user's check-out
       ''' gives False. mbProcessed is set even when Save changed nothing, so a repeat call then
       ''' reports True without saving.
       ''' </summary>
       Public Function MarkProcessed(Optional ByVal bByPassUpdateNetCommunity As Boolean = False) As Boolean
           Dim iRowsAffected As Integer
           Dim bWasProcessed As Boolean = mbProcessed
           bByPassUpdateNetCommunity = bByPassUpdateNetCommunity OrElse mbProcessed
           If Not mbProcessed Then
               Me.ProcessedDate = Now
               Me.ProcessedUserID = CurrentUserID()
               ' Save's default setDirty also stamps IsDirty and DirtyUserID, so a processed row
               ' is flagged dirty as well.
               Save(iRowsAffected)
               mbProcessed = True
           End If

           If Not bByPassUpdateNetCommunity AndAlso iRowsAffected > 0 Then
               Return True
           Else
               Return iRowsAffected > 0 OrElse bWasProcessed
           End If

       End Function

       ''' <summary>
       ''' Soft delete: the row remains with IsDeleted set, which ForceCheckIn's filter then skips.
       ''' The result is True only if Save changed the row, and False for ID 0 or a row checked out
       ''' by someone else.
       ''' </summary>
       Public Function Delete(Optional ByVal bypassValidation As Boolean = False) As Boolean
           If Not bypassValidation Then
               ' Runs with the ID before any field changes, so if it throws, the object is left
               ' unmodified.
               Me.BuiltInTransactionType.VerifyTransactionCanBeDeleted(Me.ID)
           End If

           Me.IsDirty = True
           Me.DirtyUserID = CurrentUserID()
           Me.IsDeleted = True
           Dim iRowsAffected As Integer
           Me.Save(iRowsAffected)
           Return iRowsAffected > 0
       End Function

       ''' <summary>
       ''' FromXML deserializes Data into the given type, and then the payment data is decrypted,
       ''' undoing EncryptGiftInformation from Save. Callers store the result in the shared cache.
       ''' </summary>
       Private Function GetDorrivoTransactionObject(oDorrivoTransactionType As Type) As Object
           Dim oRet As Object = FromXML(Me.Data, oDorrivoTransactionType)
           Me.DecryptGiftInformation(oRet)
           Return oRet
       End Function

       ''' <summary>
       ''' For the two registration TransactionType values, compared without regard to case, this
       ''' builds an UnprocessedEventReg holding the fee gift, the full registration and the ID. For
       ''' any other type it creates an instance of the given type and sets Data and ID late-bound,
       ''' so that type needs writable members with those names.
       ''' </summary>
       Private Function GetUnprocessedDorrivoTransactionObject(oUnprocessedDorrivoTransactionType As Type) As Object
           Dim oRet As Object = Nothing
           If String.Equals(TransactionType, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", StringComparison.OrdinalIgnoreCase) Then
               oRet = New UnprocessedEventReg
               With oRet
                   ' Both calls return the same cached object, so the payload is deserialized only
                   ' once.
                   .data = Me.GetDorrivoTransactionObject(Of TeamRaiserRegistrationTransaction).RegistrationFee
                   .regdata = Me.GetDorrivoTransactionObject(Of TeamRaiserRegistrationTransaction)
                   .ID = ID
               End With
           ElseIf String.Equals(TransactionType, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", StringComparison.OrdinalIgnoreCase) Then
               oRet = New UnprocessedEventReg
               With oRet
                   .data = Me.GetDorrivoTransactionObject(Of LOCalendarEventRegistrationTransaction).RegistrationFee
                   .CalRegData = Me.GetDorrivoTransactionObject(Of LOCalendarEventRegistrationTransaction)
                   .ID = ID
               End With
           Else
               ' Activator.CreateInstance needs a public parameterless constructor on the given
               ' type.
               oRet = Activator.CreateInstance(oUnprocessedDorrivoTransactionType)
               With oRet
                   .Data = Me.DorrivoTransactionObject
                   .ID = Me.ID
               End With
               Return oRet
           End If
           Return oRet
       End Function

       ''' <summary>
       ''' Selects the highest-ID row of one fixed transaction type whose LuminateGiftID equals this
       ''' row's linked ID. Apostrophes are doubled, so O'Neil becomes O''Neil inside the literal.
       ''' The match is loaded through the ID constructor with a new
       ''' GiftsAndRegistrationsTransactionType, which runs its own FixUpTransaction and may save
       ''' that row. Any error gives Nothing.
       ''' </summary>
       Private Function GetLinkedRecurringGiftTransaction() As Transaction
           Dim oNetCommunityTransaction As Transaction = Nothing
           If Not String.IsNullOrEmpty(Me.LuminateLinkedRecurringGiftID) Then
               Dim iID As Integer
               Try
                   Dim sSQL As String = "SELECT TOP 1 ID FROM " & REDBAccess.Schema & ".LuminateTransaction (nolock) WHERE TransactionType = '" & _
                       "AB511C88-DD37-4CE6-9E99-18F7E370AAE5" & "' AND LuminateGiftID = '" & _
                       LuminateLinkedRecurringGiftID.Replace("'", "''") & "' ORDER BY ID DESC"
                   Dim oDS As DataSet = REDBAccess.ExecuteDataset(sSQL, False)
                   If Not oDS Is Nothing AndAlso oDS.Tables.Count > 0 AndAlso oDS.Tables(0).Rows.Count > 0 Then
                       iID = CInt(oDS.Tables(0).Rows(0)("ID"))
                       If iID > 0 Then
                           oNetCommunityTransaction = New LuminateOnlineREPluginUI.Transaction(Plugin, New GiftsAndRegistrationsTransactionType(Plugin), iID)
                       End If
                   End If
               Catch ex As Exception
               End Try
           End If
           Return oNetCommunityTransaction
       End Function

       ''' <summary>
       ''' Acts only when the type is GiftsAndRegistrationsTransactionType. It picks the payload
       ''' type from TransactionType and passes each GiftTransaction inside to the overload: the fee
       ''' and optional extra gift for the two registration types, or the whole gift otherwise. The
       ''' typed getter fills the shared cache, so edits to nested gifts land in the object Save
       ''' serializes.
       ''' </summary>
       Private Sub FixUpTransaction()
           If TypeOf Me.BuiltInTransactionType Is GiftsAndRegistrationsTransactionType Then
               If String.Equals(TransactionType, "F15C00B4-E4AA-45cb-BF13-BF3B58D340F1", StringComparison.OrdinalIgnoreCase) Then

                   'time to clean up old event registrations from v1 to be teamraiser registrations instead of just event registrations
                   Dim oDorrivoTransaction As TeamRaiserRegistrationTransaction = Me.GetDorrivoTransactionObject(Of TeamRaiserRegistrationTransaction)
                   FixUpTransaction(oDorrivoTransaction.RegistrationFee)
                   ' Here the online flag is set after the overload runs, so it reaches the row
                   ' only through a later Save. In the plain gift branch it is set first, so any
                   ' Save the overload makes includes it.
                   oDorrivoTransaction.RegistrationFee.IsOnlineTransation = IsOnlineTransaction
                   If oDorrivoTransaction.ExtraGift IsNot Nothing Then
                       FixUpTransaction(oDorrivoTransaction.ExtraGift)
                   End If

               ElseIf String.Equals(TransactionType, "C35B3AFF-E7F3-4940-9F22-914A61982D6F", StringComparison.OrdinalIgnoreCase) Then
                   Dim oDorrivoTransaction As LOCalendarEventRegistrationTransaction = Me.GetDorrivoTransactionObject(Of LOCalendarEventRegistrationTransaction)
                   FixUpTransaction(oDorrivoTransaction.RegistrationFee)
                   oDorrivoTransaction.RegistrationFee.IsOnlineTransation = IsOnlineTransaction
                   If oDorrivoTransaction.ExtraGift IsNot Nothing Then
                       FixUpTransaction(oDorrivoTransaction.ExtraGift)
                   End If
               Else
                   Dim oDorrivoTransaction As GiftTransaction = Me.GetDorrivoTransactionObject(Of GiftTransaction)
                   oDorrivoTransaction.IsOnlineTransation = IsOnlineTransaction
                   FixUpTransaction(oDorrivoTransaction)
               End If
           End If
       End Sub

       ''' <summary>
       ''' Makes up to three adjustments, and each saves when it changes data, which also marks the
       ''' row dirty by the current user.
       ''' </summary>
       Private Sub FixUpTransaction(ByVal oDorrivoTran As GiftTransaction)
           Dim iRowsAffected As Integer
           ' Copies the row's RecordID into both the gift and donor IDs when both are 0. Example:
           ' RecordID 57 with both IDs at 0 sets both to 57 and saves.
           If oDorrivoTran.RERecordID = 0 AndAlso oDorrivoTran.Donor.BackOfficeID = 0 AndAlso RecordID > 0 Then
               oDorrivoTran.RERecordID = Me.RecordID
               oDorrivoTran.Donor.BackOfficeID = Me.RecordID
               Me.Save(iRowsAffected)
           End If

           ' A first payment with no recurrence takes the recurrence from the linked recurring
           ' gift transaction. That transaction is loaded by the property, so this may query and
           ' load another row.
           If oDorrivoTran.Gift.PaymentNumber = 1 AndAlso oDorrivoTran.Gift.Recurrence Is Nothing Then
               If Not Me.LinkedRecurringGiftTransaction Is Nothing Then
                   Dim oRecurrenceTran As GiftTransaction = CType(Me.LinkedRecurringGiftTransaction.DorrivoTransactionObject, GiftTransaction)
                   If Not oRecurrenceTran Is Nothing AndAlso Not oRecurrenceTran.Gift Is Nothing Then
                       oDorrivoTran.Gift.Recurrence = oRecurrenceTran.Gift.Recurrence
                       ' When the installed country is France, ProcessNow is True only for payment
                       ' methods other than credit card; in every other country it is set to True.
                       If Me.Plugin.SessionContext.InstalledCountry = bbInstalledCountries.bbInstalledCountries_France Then
                           oDorrivoTran.Gift.Recurrence.ProcessNow = (oDorrivoTran.Gift.PaymentMethod <> GiftInformation.EPaymentMethod.CreditCard)
                       Else
                           oDorrivoTran.Gift.Recurrence.ProcessNow = True
                       End If
                       Me.Save(iRowsAffected)
                   End If
               End If
           ElseIf oDorrivoTran.Gift.PaymentNumber > 1 AndAlso Not String.IsNullOrEmpty(Me.LuminateLinkedRecurringGiftID) Then
               ' Later payments that carry a linked ID but no existing back-office gift ID search
               ' for one; if one is already known, nothing is done.
               If oDorrivoTran.Gift.ExistingRecurringGiftBackOfficeID <= 0 Then
                   LookupExistingRecurringGift(oDorrivoTran, Me)
               End If
           End If
       End Sub

       ''' <summary>
       ''' Looks for a gift attribute whose text equals the gift's LuminateRecurringGiftID. The
       ''' attribute type is found by its description, Gift.Type must be 30, and the newest
       ''' attribute wins. The gift ID is stored and saved through the passed transaction. Its
       ''' cached payload must be the parent of oDorrivoTran for the change to persist, and the only
       ''' call passes Me.
       ''' </summary>
       Private Sub LookupExistingRecurringGift(ByRef oDorrivoTran As GiftTransaction, ByRef oNetCommunityTransaction As Transaction)
           If Not String.IsNullOrEmpty(oDorrivoTran.Gift.LuminateRecurringGiftID) Then
               Dim sSQL As String = _
                   "select top 1 GiftAttributes.ParentID " & _
                   "from dbo.GiftAttributes " & _
                   "inner join dbo.Gift on Gift.ID = GiftAttributes.ParentID " & _
                   "where GiftAttributes.AttributeTypesID = (select top 1 AttributeTypesID from dbo.AttributeTypes where RecordType=2 and Description='Luminate Online Recurring Gift ID') " & _
                   "and Gift.Type = 30 " & _
                   "and GiftAttributes.Text = '" & oDorrivoTran.Gift.LuminateRecurringGiftID.Replace("'", "''") & "' " & _
                   "order by GiftAttributes.AttributesID desc"
               ' Only a positive ID is stored; any other result leaves the gift unchanged and
               ' unsaved.
               Dim iID As Integer = CInt(REDBAccess.ExecuteScalar(sSQL))
               If iID > 0 Then
                   oDorrivoTran.Gift.ExistingRecurringGiftBackOfficeID = iID
                   oNetCommunityTransaction.Save()
               End If
           End If
       End Sub

       ''' <summary>
       ''' Acts only for one fixed transaction type with a positive recordID. It copies REVersion
       ''' from LuminateRecord into RecordREVersion and saves, so the row's UniversalVersion column
       ''' matches. A revision of 0 or less changes nothing.
       ''' </summary>
       Friend Sub SyncTransactionVersionToRecordVersion(recordID As Integer)
           Dim lorbio = "DCEAFCC7-0290-488e-A194-953DE66D6AAB"
           If String.Equals(Me.TransactionType, lorbio, StringComparison.OrdinalIgnoreCase) AndAlso recordID > 0 Then
               Dim oREDBAccess As New REDataBaseAccess(Plugin.SessionContext)
               Dim revision As Integer = CInt(oREDBAccess.ExecuteScalar("select REVersion from dbo.LuminateRecord (nolock) where RecordID = " & recordID))
               If revision > 0 Then
                   Me.RecordREVersion = revision
                   Me.Save()
               End If
           End If
       End Sub

       ''' <summary>
       ''' Records the processed constituent's link in LuminateRecord: a new link, or a record that
       ''' holds no online ID yet (one just linked), gets the online ID (USP_LUMINATE_SETLUMINATEID)
       ''' and this transaction's versions, the online account
       ''' (ui/up) is stored when given, and an updated username marks the record to be sent
       ''' online. The transaction then points at the record.
       ''' </summary>
       Friend Sub UpdateLuminateRecordFields(recordID As Integer, luminateID As String, isNewLink As Boolean, userName As String, password As String, newUsername As String)
           ' A record ID of 0 or less returns before any database work, leaving RecordID and
           ' LuminateID unchanged.
           If recordID <= 0 Then Return
           Try
               ' Run only creates commands from REDBAccess and does not open a connection itself,
               ' so the connection is opened here first and shared by all three statements.
               REDBAccess.OpenConnection(REDataBaseAccess.EConnectionType.User)
               If (isNewLink OrElse GetConsID(recordID, Plugin) = 0) AndAlso Not String.IsNullOrEmpty(luminateID) Then
                   ' The versions written are this transaction's RecordREVersion and
                   ' RecordLuminateVersion, which Run passes as parameters.
                   Run("exec dbo.USP_LUMINATE_SETLUMINATEID @RECORDID = @RecordID, @LUMINATEID = @LuminateID; " &
                       "update dbo.LuminateRecord set REVersion = @REVersion, LOVersion = @LOVersion where RecordID = @RecordID",
                       recordID, luminateID)
               End If
               If Not String.IsNullOrEmpty(userName) Then
                   Run("update dbo.LuminateRecord set ui = @UserName, up = @Password where RecordID = @RecordID", recordID, luminateID, userName, password)
               End If
               If Not String.IsNullOrEmpty(newUsername) Then
                   ' Marks the record dirty, turns an Action of 0 into 2 while keeping any other
                   ' value, and raises REVersion by one. Example: Action 0 with REVersion 4
                   ' becomes Action 2 with REVersion 5.
                   Run("update dbo.LuminateRecord set Dirty = 1, Action = (case when Action = 0 then 2 else Action end), REVersion = REVersion + 1 where RecordID = @RecordID", recordID, luminateID)
               End If
           Finally
               REDBAccess.CloseConnection()
           End Try
           ' Reached only when every statement succeeded; an exception skips these assignments.
           ' Me. is required because the parameters share the properties' names, and VB names are
           ' case-insensitive.
           Me.RecordID = recordID
           Me.LuminateID = luminateID
       End Sub

       ''' <summary>
       ''' Every statement gets all six parameters whether it uses them or not. Nothing strings
       ''' become DBNull, so a Nothing password stores NULL in up.
       ''' </summary>
       Private Sub Run(sql As String, recordID As Integer, luminateID As String, Optional userName As String = Nothing, Optional password As String = Nothing)
           Dim cmd As SqlCommand = REDBAccess.CreateSqlCommand(sql)
           cmd.Parameters.AddWithValue("@RecordID", recordID)
           cmd.Parameters.AddWithValue("@LuminateID", If(CObj(luminateID), DBNull.Value))
           cmd.Parameters.AddWithValue("@REVersion", RecordREVersion)
           cmd.Parameters.AddWithValue("@LOVersion", RecordLuminateVersion)
           cmd.Parameters.AddWithValue("@UserName", If(CObj(userName), DBNull.Value))
           cmd.Parameters.AddWithValue("@Password", If(CObj(password), DBNull.Value))
           cmd.ExecuteNonQuery()
       End Sub

#End Region
   End Class
