Imports System

Namespace Interfaces.Transactions
Public Interface INetCommunityTransaction

   ''' <summary>
   ''' ID and TransactionID are separate Integer properties, so code that looks up a record must
   ''' choose which one to match on.
   ''' </summary>
   Property ID() As Integer
   Property TransactionID() As Integer
   Property TransactionType() As String
   Property Data() As String

   ''' <summary>
   ''' Date is a value type, so an unset date reads as Date.MinValue, not Nothing. The same holds
   ''' for ProcessedDate and CheckedOutDate.
   ''' </summary>
   Property DownloadDate() As Date
   ''' <summary>
   ''' User IDs are Integer value types, so an implementation backed by a plain Integer field reads
   ''' 0, not Nothing, when no user was recorded.
   ''' </summary>
   Property DownloadUserID() As Integer

   Property ProcessedDate() As Date
   Property ProcessedUserID() As Integer

   Property IsDeleted() As Boolean

   Property IsDirty() As Boolean
   Property DirtyUserID() As Integer

   Property CheckedOutDate() As Date
   Property CheckedOutUserID() As Integer
   Property MIVOTRAProcessed() As Boolean

   Property RecordID() As Integer
   Property BatchHeaderID() As Integer
   ''' <summary>
   ''' Callers can only read this value; how it is produced is left to each implementation.
   ''' </summary>
   ReadOnly Property TransactionIdentifier() As String
   Property ProfileInfoProcessed() As Boolean
   Property RecordREVersion() As Integer
   Property RecordLuminateVersion() As Integer
   Property LuminateID() As String
   Property LuminateGiftID() As String
   Property LuminateLinkedRecurringGiftID() As String
   Property OriginalLuminateID() As String
   ''' <summary>
   ''' The Original* properties keep a second set of the record ID, Luminate ID and version numbers,
   ''' separate from the current ones.
   ''' </summary>
   Property OriginalRecordID() As Integer
   Property OriginalRecordREVersion() As Integer
   Property OriginalRecordLuminateVersion() As Integer
   ''' <summary>
   ''' Unlike the other flags, this is typed Integer rather than Boolean.
   ''' </summary>
   Property IsOnlineTransaction() As Integer


End Interface

End Namespace
