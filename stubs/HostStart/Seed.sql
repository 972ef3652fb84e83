-- Seed data of the host database for the start (HostStart) and its tests: users (Clerk lacks
-- right 487), products, countries, three host records linked online (the online-service
-- stand-in's constituents 1001-1003), and the transactions the online service left: three
-- constituent updates and three gifts, two of them the same online gift (G-5001), of which
-- TransactionCleanup soft-deletes the older. Runs after the plug-in's revision scripts.
INSERT INTO USERS (ID, NAME, SUPERVISOR) VALUES (1, 'Supervisor', 1), (2, 'Clerk', 0)
GO
-- The users' colours (OLE) for text boxes (white) and required fields (light yellow)
INSERT INTO USER_PREFS (USER_ID, PREF, VALUE) VALUES (1, 1, 16777215), (2, 1, 16777215), (1, 2, 12648447), (2, 2, 12648447)
GO
INSERT INTO PRODUCTS (ID, NAME, INSTALLED) VALUES (1, 'Constituent experience', 1), (2, 'Events', 1), (3, 'Tribute', 1), (4, 'EFT', 1)
GO
INSERT INTO GENERAL_INFORMATION (ID, COUNTRY, INSTALLED_COUNTRY) VALUES (1, 1, 0)
GO
INSERT INTO COUNTRY_CODES (ID, COUNTRYCODESID, DESCRIPTION, NLSISO3CODE, CURRENCYSYMBOL) VALUES (1, 1, 'United States', 'USA', '$'), (2, 2, 'Canada', 'CAN', '$')
GO
INSERT INTO DBTEXTSTREAMS (NAME, TEXT) VALUES ('Eltelix.WebServices.Settings', '<Settings><Extension>lo</Extension></Settings>')
GO
INSERT INTO RECORDS (ID, CONSTITUENT_ID, KEY_INDICATOR, FIRST_NAME, LAST_NAME, FULL_NAME, SORT_NAME, DATE_ADDED, DATE_LAST_CHANGED) VALUES
  (1, '1', 'I', 'John', 'Doe', 'John Doe', 'Doe, John', GETDATE(), GETDATE()),
  (2, '2', 'I', 'Jon', 'Doe', 'Jon Doe', 'Doe, Jon', GETDATE(), GETDATE()),
  (3, '3', 'I', 'Ann', 'Smith', 'Ann Smith', 'Smith, Ann', GETDATE(), GETDATE())
GO
INSERT INTO LuminateRecord (RecordID, LuminateID, REVersion, LOVersion, DateModified) VALUES (1, '1001', 1, 1, GETDATE()), (2, '1002', 1, 1, GETDATE()), (3, '1003', 1, 1, GETDATE())
GO
INSERT INTO LuminateTransaction (TransactionType, DownloadDate, RecordID, LuminateID, LuminateGiftID, UniversalVersion, LocalVersion, Online, Data) VALUES
  ('DCEAFCC7-0290-488e-A194-953DE66D6AAB', GETDATE(), 1, '1001', NULL, 1, 2, 1, '<ConstituentTransaction xmlns="urn:eltelix.RE7.XDATA"><Origin><TransactionDate>2025-01-15T10:00:00</TransactionDate></Origin><RERecordID>1</RERecordID><Linked>true</Linked><OnlineUsername>jdoe</OnlineUsername><Data><Biographical><System_ID>1</System_ID><First_Name>John</First_Name><Last_Name>Doe</Last_Name></Biographical></Data></ConstituentTransaction>'),
  ('DCEAFCC7-0290-488e-A194-953DE66D6AAB', GETDATE(), 3, '1003', NULL, 1, 2, 1, '<ConstituentTransaction xmlns="urn:eltelix.RE7.XDATA"><Origin><TransactionDate>2025-01-15T10:00:00</TransactionDate></Origin><RERecordID>3</RERecordID><Linked>true</Linked><OnlineUsername>asmith</OnlineUsername><Data><Biographical><System_ID>3</System_ID><First_Name>Ann</First_Name><Last_Name>Smith-Jones</Last_Name></Biographical></Data></ConstituentTransaction>'),
  ('DCEAFCC7-0290-488e-A194-953DE66D6AAB', GETDATE(), 0, '1004', NULL, 1, 1, 1, '<ConstituentTransaction xmlns="urn:eltelix.RE7.XDATA"><Origin><TransactionDate>2025-01-15T10:00:00</TransactionDate></Origin><RERecordID>0</RERecordID><Linked>false</Linked><OnlineUsername>mmajor</OnlineUsername><Data><Biographical><First_Name>Mary</First_Name><Last_Name>Major</Last_Name></Biographical></Data></ConstituentTransaction>'),
  ('9DC7AD6E-BDAD-4704-A719-4610D665B33A', GETDATE(), 1, '1001', 'G-5001', 0, 0, 1, '<GiftTransaction xmlns="urn:eltelix.RE7.XDATA"><Origin><TransactionDate>2025-01-15T10:00:00</TransactionDate></Origin><LuminateID>1001</LuminateID><RERecordID>1</RERecordID><IsOnlineTransation>1</IsOnlineTransation><Donor><BackOfficeID>1</BackOfficeID><FirstName>John</FirstName><LastName>Doe</LastName></Donor><Gift><Amount>25</Amount><GiftDate>2025-01-15T10:00:00</GiftDate><LuminateGiftID>G-5001</LuminateGiftID></Gift></GiftTransaction>'),
  ('9DC7AD6E-BDAD-4704-A719-4610D665B33A', GETDATE(), 1, '1001', 'G-5001', 0, 0, 1, '<GiftTransaction xmlns="urn:eltelix.RE7.XDATA"><Origin><TransactionDate>2025-01-15T10:00:00</TransactionDate></Origin><LuminateID>1001</LuminateID><RERecordID>1</RERecordID><IsOnlineTransation>1</IsOnlineTransation><Donor><BackOfficeID>1</BackOfficeID><FirstName>John</FirstName><LastName>Doe</LastName></Donor><Gift><Amount>25</Amount><GiftDate>2025-01-15T10:00:00</GiftDate><LuminateGiftID>G-5001</LuminateGiftID></Gift></GiftTransaction>'),
  ('9DC7AD6E-BDAD-4704-A719-4610D665B33A', GETDATE(), 3, '1003', 'G-5002', 0, 0, 1, '<GiftTransaction xmlns="urn:eltelix.RE7.XDATA"><Origin><TransactionDate>2025-01-15T10:00:00</TransactionDate></Origin><LuminateID>1003</LuminateID><RERecordID>3</RERecordID><IsOnlineTransation>1</IsOnlineTransation><Donor><BackOfficeID>3</BackOfficeID><FirstName>Ann</FirstName><LastName>Smith</LastName></Donor><Gift><Amount>25</Amount><GiftDate>2025-01-15T10:00:00</GiftDate><LuminateGiftID>G-5002</LuminateGiftID></Gift></GiftTransaction>')
GO
-- As the download leaves them, the transactions also keep the link and versions they came with.
UPDATE LuminateTransaction SET OriginalRecordID = RecordID, OriginalLuminateID = LuminateID, OriginalUniversalVersion = UniversalVersion, OriginalLocalVersion = LocalVersion
GO
-- Phone types (code table 5014; PHONETYPE 1 phone, 3 e-mail), which the export template and the editors list
INSERT INTO CODETABLES (CODETABLESID, NAME) VALUES (5014, 'Phone Types')
GO
INSERT INTO TABLEENTRIES (TABLEENTRIESID, CODETABLESID, LONGDESCRIPTION, SHORTDESCRIPTION, SEQUENCE, PHONETYPE) VALUES
  (501401, 5014, 'Home', 'Home', 1, 1), (501402, 5014, 'Business', 'Business', 2, 1), (501403, 5014, 'Email', 'Email', 3, 3)
GO
