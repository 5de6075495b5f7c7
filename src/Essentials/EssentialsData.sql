-- The local cache database the add-in ships (Essentials\EssentialsData.sdf), which SQLCompact copies
-- for each mail profile. Plain SQLite; the build runs this script into a new file.
-- Text compares without case, as in SQL Server Compact. INTEGER PRIMARY KEY columns number themselves.

CREATE TABLE tblVersion (version nvarchar(50) COLLATE NOCASE);
-- The add-in's assembly version (Version in PrivoRio.vbproj); AutoUpdateDB_deleteIfNoVersiontable looks it up.
INSERT INTO tblVersion (version) VALUES ('4.0.66.0');

CREATE TABLE tblOptions (OptionName nvarchar(100) COLLATE NOCASE, OptionValue nvarchar(4000) COLLATE NOCASE);
-- SaveOption only updates, so every option the add-in saves has its row here.
INSERT INTO tblOptions (OptionName, OptionValue) VALUES ('SupportID', '');
INSERT INTO tblOptions (OptionName, OptionValue) VALUES ('EmpID', '');
INSERT INTO tblOptions (OptionName, OptionValue) VALUES ('EmpIDGuid', '');
INSERT INTO tblOptions (OptionName, OptionValue) VALUES ('OfficeID', '');
INSERT INTO tblOptions (OptionName, OptionValue) VALUES ('EmailHandling', 'Off');
INSERT INTO tblOptions (OptionName, OptionValue) VALUES ('EmailHandlingInbox', '');
INSERT INTO tblOptions (OptionName, OptionValue) VALUES ('EmailHandlingSent', '');
INSERT INTO tblOptions (OptionName, OptionValue) VALUES ('FolderPath', '');
INSERT INTO tblOptions (OptionName, OptionValue) VALUES ('FolderEID', '');
INSERT INTO tblOptions (OptionName, OptionValue) VALUES ('FolderStoreID', '');

CREATE TABLE tblSenderContent (ContentData image);

CREATE TABLE tblActionTemplates (templateID uniqueidentifier, templateName nvarchar(255) COLLATE NOCASE);

CREATE TABLE tblOutlookEmailRouter (
    RouteID INTEGER PRIMARY KEY, EmpID bigint, RouteToClientID bigint, RouteType nvarchar(50) COLLATE NOCASE,
    EmailAddress nvarchar(255) COLLATE NOCASE, SearchWords nvarchar(4000) COLLATE NOCASE,
    LastWordBeforePhone nvarchar(255) COLLATE NOCASE, EffectiveDate datetime DEFAULT (datetime('now', 'localtime')));

CREATE TABLE tblOutlookRouteToClient (RouteToClientID bigint, RecordName nvarchar(255) COLLATE NOCASE);

CREATE TABLE tblHandleEmailMoves (
    EmailID bigint, ActionID bigint, ClientID bigint, EmpID bigint, ReceivedOn datetime,
    InFolder nvarchar(50) COLLATE NOCASE, SentOn datetime, Senderemailaddress nvarchar(255) COLLATE NOCASE,
    EntryID nvarchar(255) COLLATE NOCASE, userState uniqueidentifier, FileName nvarchar(1000) COLLATE NOCASE);

CREATE TABLE tblRehandleEmail (EntryID nvarchar(255) COLLATE NOCASE, IsInboxItem bit, EmailAddress nvarchar(255) COLLATE NOCASE);

CREATE TABLE tblCorrespondenceWizardSkipStream (ActionID bigint, EmailID bigint);

CREATE TABLE tblCache (Cache ntext);

CREATE TABLE tblSMTPLookup (SMTPAddress nvarchar(255) COLLATE NOCASE, ExchangeAddress nvarchar(1000) COLLATE NOCASE);

CREATE TABLE tblOutlookListFolders (
    EmpID bigint, Path nvarchar(1000) COLLATE NOCASE, StoreID nvarchar(1000) COLLATE NOCASE,
    FolderID nvarchar(1000) COLLATE NOCASE, DefaultItemType int, NonJXClientsCount int, JXClientsCount int);

CREATE TABLE tblEmailAddressLookup (
    EmailAddressID int, ClientGuidID uniqueidentifier, ClientID int, EmailAddress nvarchar(255) COLLATE NOCASE,
    ClientName nvarchar(255) COLLATE NOCASE, IsDeleted bit, TableTS bigint);

CREATE TABLE tblOutlookContactsSync (
    ID INTEGER PRIMARY KEY, ClientID int, restricted int, FolderStoreID nvarchar(1000) COLLATE NOCASE, EmpID int,
    CustomerID nvarchar(50) COLLATE NOCASE, LastModificationTime datetime, SelectedMailingAddress nvarchar(50) COLLATE NOCASE,
    Title nvarchar(50) COLLATE NOCASE, FirstName nvarchar(100) COLLATE NOCASE, MiddleName nvarchar(100) COLLATE NOCASE,
    LastName nvarchar(100) COLLATE NOCASE, Nickname nvarchar(100) COLLATE NOCASE, Spouse nvarchar(100) COLLATE NOCASE,
    CompanyName nvarchar(255) COLLATE NOCASE, JobTitle nvarchar(100) COLLATE NOCASE,
    BusinessAddressStreet nvarchar(255) COLLATE NOCASE, BusinessAddressPostOfficeBox nvarchar(50) COLLATE NOCASE,
    BusinessAddressCity nvarchar(100) COLLATE NOCASE, BusinessAddressState nvarchar(50) COLLATE NOCASE,
    BusinessAddressPostalCode nvarchar(20) COLLATE NOCASE, BusinessAddressCountry nvarchar(100) COLLATE NOCASE,
    HomeAddressStreet nvarchar(255) COLLATE NOCASE, HomeAddressPostOfficeBox nvarchar(50) COLLATE NOCASE,
    HomeAddressCity nvarchar(100) COLLATE NOCASE, HomeAddressState nvarchar(50) COLLATE NOCASE,
    HomeAddressPostalCode nvarchar(20) COLLATE NOCASE, HomeAddressCountry nvarchar(100) COLLATE NOCASE,
    OtherAddressStreet nvarchar(255) COLLATE NOCASE, OtherAddressPostOfficeBox nvarchar(50) COLLATE NOCASE,
    OtherAddressCity nvarchar(100) COLLATE NOCASE, OtherAddressState nvarchar(50) COLLATE NOCASE,
    OtherAddressPostalCode nvarchar(20) COLLATE NOCASE, OtherAddressCountry nvarchar(100) COLLATE NOCASE,
    AssistantTelephoneNumber nvarchar(50) COLLATE NOCASE, BusinessFaxNumber nvarchar(50) COLLATE NOCASE,
    BusinessTelephoneNumber nvarchar(50) COLLATE NOCASE, Business2TelephoneNumber nvarchar(50) COLLATE NOCASE,
    CallbackTelephoneNumber nvarchar(50) COLLATE NOCASE, CarTelephoneNumber nvarchar(50) COLLATE NOCASE,
    MobileTelephoneNumber nvarchar(50) COLLATE NOCASE, CompanyMainTelephoneNumber nvarchar(50) COLLATE NOCASE,
    HomeFaxNumber nvarchar(50) COLLATE NOCASE, HomeTelephoneNumber nvarchar(50) COLLATE NOCASE,
    Home2TelephoneNumber nvarchar(50) COLLATE NOCASE, ISDNNumber nvarchar(50) COLLATE NOCASE,
    OtherFaxNumber nvarchar(50) COLLATE NOCASE, OtherTelephoneNumber nvarchar(50) COLLATE NOCASE,
    PagerNumber nvarchar(50) COLLATE NOCASE, PrimaryTelephoneNumber nvarchar(50) COLLATE NOCASE,
    RadioTelephoneNumber nvarchar(50) COLLATE NOCASE, TTYTDDTelephoneNumber nvarchar(50) COLLATE NOCASE,
    TelexNumber nvarchar(50) COLLATE NOCASE, AssistantName nvarchar(100) COLLATE NOCASE,
    Email1Address nvarchar(255) COLLATE NOCASE, Email2Address nvarchar(255) COLLATE NOCASE,
    Email3Address nvarchar(255) COLLATE NOCASE, WebPage nvarchar(255) COLLATE NOCASE,
    Profession nvarchar(100) COLLATE NOCASE, Initials nvarchar(20) COLLATE NOCASE, Anniversary datetime, Birthday datetime,
    Mode nvarchar(10) COLLATE NOCASE, Categories nvarchar(1000) COLLATE NOCASE, SyncCommand nvarchar(50) COLLATE NOCASE,
    TableTS bigint, JxOwner uniqueidentifier, Processed bit NOT NULL DEFAULT 0);
