-- Stands in for the CRM database's tables (SQL Server), as SQLite: only the tables and columns the
-- add-in's procedures and SQL text use. Column types are SQL Server type names: the stand-in
-- server sends them to SqlClient with those types. Dates are stored as text 'yyyy-MM-dd HH:mm:ss'.

-- Employees (users of the CRM); EmpID is the add-in's s_EmpID.
CREATE TABLE tblEmployees (
  EmpID integer PRIMARY KEY,
  FirstName nvarchar(50),
  LastName nvarchar(50),
  EmailAddress nvarchar(100)
);

-- Clients (the CRM's contact records). EmpID is the owner; Deleted = 1 hides the client.
CREATE TABLE tblClients (
  ClientID integer PRIMARY KEY,
  EmpID bigint,
  CustomerID nvarchar(50),
  Title nvarchar(255), FirstName nvarchar(255), MiddleName nvarchar(255), LastName nvarchar(255),
  Nickname nvarchar(50), Spouse nvarchar(50), CompanyName nvarchar(255), JobTitle nvarchar(255),
  SelectedMailingAddress nvarchar(20),
  BusinessAddressStreet nvarchar(255), BusinessAddressPostOfficeBox nvarchar(255), BusinessAddressCity nvarchar(255),
  BusinessAddressState nvarchar(255), BusinessAddressPostalCode nvarchar(255), BusinessAddressCountry nvarchar(255),
  HomeAddressStreet nvarchar(255), HomeAddressPostOfficeBox nvarchar(255), HomeAddressCity nvarchar(255),
  HomeAddressState nvarchar(255), HomeAddressPostalCode nvarchar(255), HomeAddressCountry nvarchar(255),
  OtherAddressStreet nvarchar(255), OtherAddressPostOfficeBox nvarchar(255), OtherAddressCity nvarchar(255),
  OtherAddressState nvarchar(255), OtherAddressPostalCode nvarchar(255), OtherAddressCountry nvarchar(255),
  AssistantTelephoneNumber nvarchar(255), BusinessFaxNumber nvarchar(255), BusinessTelephoneNumber nvarchar(255),
  Business2TelephoneNumber nvarchar(255), CallbackTelephoneNumber nvarchar(255), CarTelephoneNumber nvarchar(255),
  MobileTelephoneNumber nvarchar(255), CompanyMainTelephoneNumber nvarchar(255), HomeFaxNumber nvarchar(255),
  HomeTelephoneNumber nvarchar(255), Home2TelephoneNumber nvarchar(255), ISDNNumber nvarchar(255),
  OtherFaxNumber nvarchar(255), OtherTelephoneNumber nvarchar(255), PagerNumber nvarchar(255),
  PrimaryTelephoneNumber nvarchar(255), RadioTelephoneNumber nvarchar(255), TTYTDDTelephoneNumber nvarchar(255),
  TelexNumber nvarchar(255), AssistantName nvarchar(255),
  Anniversary datetime, Birthday datetime,
  Email1Address nvarchar(100), Email2Address nvarchar(100), Email3Address nvarchar(100),
  WebPage nvarchar(255), Profession nvarchar(50), Initials nvarchar(6), Classification nvarchar(500),
  ClientFolder nvarchar(255),
  InGroup bit DEFAULT 0,
  Deleted bit DEFAULT 0,
  Created datetime DEFAULT (datetime('now','localtime'))
);

-- Actions (a client's matters); the action ID is the token in mail bodies.
CREATE TABLE tblClientActions (
  ClientActionID integer PRIMARY KEY,
  ClientID bigint,
  EmpID bigint,
  Subject nvarchar(255),
  Note ntext,
  QuickTypeID bigint,
  DateReq datetime,
  Completed bit DEFAULT 0,
  DateCompleted datetime,
  Created datetime DEFAULT (datetime('now','localtime'))
);

CREATE TABLE tblClientActionsDocuments (
  ClientActionDocumentID integer PRIMARY KEY,
  ClientActionID bigint,
  FileName nvarchar(255)
);

-- Filed mail.
CREATE TABLE tblClientActionsEmails (
  EmailID integer PRIMARY KEY,
  ClientActionID bigint,
  ClientID bigint,
  EmpID bigint,
  ToAddress nvarchar(255), FromAddress nvarchar(255), SenderName nvarchar(255),
  CC ntext, BCC ntext,
  Subject nvarchar(255),
  BodyText ntext, BodyHTML ntext,
  InFolder nvarchar(20),
  EntryID nvarchar(255),
  ConversationIndex nvarchar(255),
  MailDate datetime, SentOn datetime, ReceivedOn datetime,
  Imported datetime DEFAULT (datetime('now','localtime')),
  EmailBlob image
);

CREATE TABLE tblClientActionsEmailAttachments (
  EmailAttachID integer PRIMARY KEY,
  EmailID bigint,
  FileName nvarchar(255)
);

-- Names of the folders kept under each client's document folder.
CREATE TABLE tblEmailFolderNames (
  FolderName nvarchar(100) PRIMARY KEY
);
INSERT INTO tblEmailFolderNames (FolderName) VALUES ('Attachments'), ('Correspondence'), ('Documents');

-- Routing rules (RouteType: BlockDomain, BlockAddress, BlockCC, RouteByAddress, RouteByDomain,
-- RouteBySubject, RoutePhone).
CREATE TABLE tblOutlookEmailRouter (
  RouteID integer PRIMARY KEY,
  EmpID bigint,
  RouteToClientID bigint,
  RouteType nvarchar(50),
  EmailAddress nvarchar(255),
  SearchWords nvarchar(255),
  LastWordBeforePhone nvarchar(100),
  EffectiveDate datetime DEFAULT (datetime('now','localtime'))
);

-- Exchange-to-SMTP address look-ups.
CREATE TABLE tblOutlookSMTPLookup (
  ExchangeAddress nvarchar(255) PRIMARY KEY,
  SMTPAddress nvarchar(255)
);

-- Mail templates (.oft bytes) and their merge-field fonts.
CREATE TABLE tblOutlookEmailTemplates (
  TemplateID integer PRIMARY KEY,
  Category nvarchar(100),
  SavedAs nvarchar(255),
  Template image,
  GUID nvarchar(50),
  Saved datetime DEFAULT (datetime('now','localtime'))
);

CREATE TABLE tblOutlookEmailTemplateMergeFields (
  MFID integer PRIMARY KEY,
  TemplateID bigint,
  MergeField nvarchar(100),
  FontName nvarchar(100),
  FontSize int,
  FontColor nvarchar(50),
  Bold bit DEFAULT 0, Italic bit DEFAULT 0, Strikeout bit DEFAULT 0, Underline bit DEFAULT 0,
  GUID nvarchar(50)
);

-- Action templates ("quick types") offered when an appointment is imported.
CREATE TABLE tblQuickTypes (
  QuickTypeID integer PRIMARY KEY,
  QuickTypeName nvarchar(100),
  QuickTypeCategory nvarchar(100)
);

-- Appointments linked to actions.
CREATE TABLE tblClientActionsOutlookCalendar (
  ClientActionID bigint,
  FolderStoreID nvarchar(255),
  FolderEID nvarchar(255),
  EntryId nvarchar(255),
  FolderName nvarchar(255)
);

CREATE TABLE tblOutookConfigOptions (
  EmpID bigint,
  Category nvarchar(50),
  StoreID nvarchar(255),
  FolderID nvarchar(255),
  Folderpath nvarchar(255),
  OLConfigName nvarchar(100)
);

-- The employee's Outlook folder tree (progress rows and the finished list).
CREATE TABLE tblOutlookListFolders (
  EmpID bigint,
  Path nvarchar(255),
  StoreID nvarchar(255),
  FolderID nvarchar(255),
  DefaultItemType nvarchar(50),
  NonJXClientsCount int,
  JXClientsCount int
);

-- Contacts queued for an employee's Outlook (CRM to Outlook); Mode I/U/D.
CREATE TABLE tblOutlookContactsSync (
  ID integer PRIMARY KEY,
  ClientID bigint, restricted nvarchar(10), FolderStoreID nvarchar(255), EmpID bigint, EntryID nvarchar(255), StoreID nvarchar(255),
  CustomerID nvarchar(50), LastModificationTime datetime, SelectedMailingAddress nvarchar(20),
  Title nvarchar(255), FirstName nvarchar(255), MiddleName nvarchar(255), LastName nvarchar(255),
  Nickname nvarchar(50), Spouse nvarchar(50), CompanyName nvarchar(255), JobTitle nvarchar(255),
  BusinessAddressStreet nvarchar(255), BusinessAddressPostOfficeBox nvarchar(255), BusinessAddressCity nvarchar(255),
  BusinessAddressState nvarchar(255), BusinessAddressPostalCode nvarchar(255), BusinessAddressCountry nvarchar(255),
  HomeAddressStreet nvarchar(255), HomeAddressPostOfficeBox nvarchar(255), HomeAddressCity nvarchar(255),
  HomeAddressState nvarchar(255), HomeAddressPostalCode nvarchar(255), HomeAddressCountry nvarchar(255),
  OtherAddressStreet nvarchar(255), OtherAddressPostOfficeBox nvarchar(255), OtherAddressCity nvarchar(255),
  OtherAddressState nvarchar(255), OtherAddressPostalCode nvarchar(255), OtherAddressCountry nvarchar(255),
  AssistantTelephoneNumber nvarchar(255), BusinessFaxNumber nvarchar(255), BusinessTelephoneNumber nvarchar(255),
  Business2TelephoneNumber nvarchar(255), CallbackTelephoneNumber nvarchar(255), CarTelephoneNumber nvarchar(255),
  MobileTelephoneNumber nvarchar(255), CompanyMainTelephoneNumber nvarchar(255), HomeFaxNumber nvarchar(255),
  HomeTelephoneNumber nvarchar(255), Home2TelephoneNumber nvarchar(255), ISDNNumber nvarchar(255),
  OtherFaxNumber nvarchar(255), OtherTelephoneNumber nvarchar(255), PagerNumber nvarchar(255),
  PrimaryTelephoneNumber nvarchar(255), RadioTelephoneNumber nvarchar(255), TTYTDDTelephoneNumber nvarchar(255),
  TelexNumber nvarchar(255), AssistantName nvarchar(255),
  Email1Address nvarchar(100), Email2Address nvarchar(100), Email3Address nvarchar(100),
  WebPage nvarchar(255), Profession nvarchar(50), Initials nvarchar(6),
  Anniversary datetime, Birthday datetime,
  Mode nvarchar(1), Categories nvarchar(500), SyncCommand nvarchar(20),
  TS bigint, TableTS bigint, JxOwner bigint, Processed int DEFAULT 0
);

-- The merge fields a template may use: the columns of vwEmailMergeData other than ClientID.
CREATE VIEW vwEmailMergeData AS
SELECT ClientID,
  Title AS [Title], FirstName AS [First Name], MiddleName AS [Middle Name], LastName AS [Last Name],
  CompanyName AS [Company], JobTitle AS [Job Title],
  trim(coalesce(FirstName, '') || ' ' || coalesce(LastName, '')) AS [Full Name],
  BusinessAddressStreet AS [Street], BusinessAddressCity AS [City], BusinessAddressState AS [State],
  BusinessAddressPostalCode AS [Postal Code], BusinessAddressCountry AS [Country],
  BusinessTelephoneNumber AS [Phone], Email1Address AS [Email]
FROM tblClients;
