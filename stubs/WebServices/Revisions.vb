' Stand-in for the online service adapter's database revisions (Eltelix.WebServices.Adapter.RE.LO.Revisions):
' the scripts that create the plug-in's own tables and procedures in the host's database, in their plainest
' working form. 010's Revisions.RunLatestRevisions runs IDs 0..155 on every load, so each script is guarded
' (tables) or may fail once it exists (procedures, FailOnError False). IDs without a script give Nothing.
Namespace Eltelix.WebServices.Adapter.RE.LO

    Public NotInheritable Class Revisions

        Public Class Revision
            Public ID As Integer
            Public Command As String
            Public FailOnError As Boolean
        End Class

        Private Shared Function Table(name As String, columns As String) As String
            Return "IF NOT EXISTS (SELECT * FROM sys.objects WHERE name = '" & name & "') CREATE TABLE dbo." & name & " (" & columns & ")"
        End Function

        Public Shared Function GetRevision(id As Integer) As Revision
            Dim command As String
            Dim failOnError As Boolean = True
            Select Case id
                Case 1
                    command = Table("LuminateOptions", "ID int NOT NULL PRIMARY KEY, Data nvarchar(max)")
                Case 2
                    command = Table("GENERAL_INFORMATION_CM", "RADIX nvarchar(100), CurrentDBVersion int")
                Case 3
                    ' The data encryption key (RADIX) is made once, when the row is missing.
                    command = "IF NOT EXISTS (SELECT * FROM dbo.GENERAL_INFORMATION_CM) INSERT INTO dbo.GENERAL_INFORMATION_CM (RADIX, CurrentDBVersion) VALUES (NEWID(), 1)"
                Case 4
                    command = Table("LuminateTransaction", "ID int IDENTITY(1,1) PRIMARY KEY, TransactionType nvarchar(50) NOT NULL, Data nvarchar(max), " &
                        "DownloadDate datetime, ProcessedDate datetime, ProcessedUserID int, IsDeleted bit NOT NULL DEFAULT 0, IsDirty bit NOT NULL DEFAULT 0, " &
                        "DirtyUserID int, CheckedOutDate datetime, CheckedOutUserID int, RecordID int NOT NULL DEFAULT 0, ProfileInfoProcessed bit NOT NULL DEFAULT 0, " &
                        "BatchHeaderID int, LuminateID nvarchar(50), LuminateGiftID nvarchar(50), LuminateLinkedRecurringGiftID nvarchar(50), " &
                        "LuminateRegistrationID nvarchar(50), UniversalVersion int NOT NULL DEFAULT 0, LocalVersion int NOT NULL DEFAULT 0, MatchID int NOT NULL DEFAULT 0, " &
                        "OriginalLuminateID nvarchar(50), OriginalRecordID int NOT NULL DEFAULT 0, OriginalUniversalVersion int NOT NULL DEFAULT 0, " &
                        "OriginalLocalVersion int NOT NULL DEFAULT 0, Online bit NOT NULL DEFAULT 0, IsEncrypted bit NOT NULL DEFAULT 0")
                Case 5
                    ' One row per linked host record: its online ID, versions, sync state and online user name/password (ui/up).
                    command = Table("LuminateRecord", "RecordID int NOT NULL PRIMARY KEY, LuminateID nvarchar(50), Dirty bit NOT NULL DEFAULT 0, " &
                        "Action int NOT NULL DEFAULT 0, REVersion int NOT NULL DEFAULT 0, LOVersion int NOT NULL DEFAULT 0, DateModified datetime, " &
                        "DateSent datetime, DateConfirmed datetime, ui nvarchar(255), up nvarchar(255)")
                Case 6
                    command = Table("LuminateLog", "ID int IDENTITY(1,1) PRIMARY KEY, DateModified datetime, Message nvarchar(max), Type int")
                Case 7
                    command = Table("LuminateAttributeType", "AttributeTypesID int NOT NULL PRIMARY KEY")
                Case 8
                    command = Table("LuminatePhoneTypeMapping", "TableEntriesID int NOT NULL PRIMARY KEY, UniversalName nvarchar(100)")
                Case 9
                    command = Table("LuminateEmailTypeMapping", "TableEntriesID int NOT NULL PRIMARY KEY, UniversalName nvarchar(100)")
                Case 10
                    command = Table("LuminateEventAttendee", "ID int IDENTITY(1,1) PRIMARY KEY, LuminateGiftID int, REEventID int, TicketType nvarchar(255), " &
                        "AmountTotal nvarchar(50), CountType nvarchar(50), SurveyData nvarchar(max), LuminateID nvarchar(50), ReceiptAmount nvarchar(50), UnitIdentifier nvarchar(100)")
                Case 11
                    ' The online IDs a host record also answers to (set by Common.SetLuminateIDAlias).
                    command = Table("LuminateAlias", "RecordID int NOT NULL, LuminateID nvarchar(50) NOT NULL")
                Case 12
                    command = "IF NOT EXISTS (SELECT * FROM sys.indexes WHERE name = 'IX_LuminateTransaction_Type') CREATE INDEX IX_LuminateTransaction_Type ON dbo.LuminateTransaction (TransactionType, IsDeleted, ProcessedDate)"
                Case 13
                    ' Links the host record to the online ID (Nothing unlinks it): the ID leaves any other record, and the
                    ' record's REVersion goes up so that the record is sent again.
                    failOnError = False
                    command = "CREATE PROCEDURE dbo.USP_LUMINATE_SETLUMINATEID @RECORDID int, @LUMINATEID nvarchar(50) AS BEGIN " &
                        "UPDATE dbo.LuminateRecord SET LuminateID = NULL WHERE LuminateID = @LUMINATEID AND RecordID <> @RECORDID " &
                        "IF EXISTS (SELECT * FROM dbo.LuminateRecord WHERE RecordID = @RECORDID) " &
                        "UPDATE dbo.LuminateRecord SET LuminateID = @LUMINATEID, REVersion = REVersion + 1, DateModified = GETDATE() WHERE RecordID = @RECORDID " &
                        "ELSE INSERT INTO dbo.LuminateRecord (RecordID, LuminateID, REVersion, DateModified) VALUES (@RECORDID, @LUMINATEID, 1, GETDATE()) END"
                Case 14
                    ' After a merge the merged-away online ID is no alias of the kept record any more.
                    failOnError = False
                    command = "CREATE PROCEDURE dbo.USP_LUMINATE_CLEAR_ALIAS @SOURCEID nvarchar(50), @DESTINATIONID nvarchar(50) AS BEGIN " &
                        "DELETE FROM dbo.LuminateAlias WHERE LuminateID = @SOURCEID END"
                Case Else
                    Return Nothing
            End Select
            Return New Revision With {.ID = id, .Command = command, .FailOnError = failOnError}
        End Function

    End Class

End Namespace
