-- proc_OutlookSyncToOL @ClientID, @EmpID, @Mode (I/U/D), @SyncCommand: queues the client for the
-- employee's Outlook with the next TS.
SELECT coalesce(max(TS), 0) + 1 AS [@TS] FROM tblOutlookContactsSync;
DELETE FROM tblOutlookContactsSync WHERE EmpID = @EmpID AND ClientID = @ClientID;
INSERT INTO tblOutlookContactsSync (ClientID, restricted, EmpID, CustomerID, LastModificationTime, SelectedMailingAddress,
  Title, FirstName, MiddleName, LastName, Nickname, Spouse, CompanyName, JobTitle,
  BusinessAddressStreet, BusinessAddressPostOfficeBox, BusinessAddressCity, BusinessAddressState, BusinessAddressPostalCode, BusinessAddressCountry,
  HomeAddressStreet, HomeAddressPostOfficeBox, HomeAddressCity, HomeAddressState, HomeAddressPostalCode, HomeAddressCountry,
  OtherAddressStreet, OtherAddressPostOfficeBox, OtherAddressCity, OtherAddressState, OtherAddressPostalCode, OtherAddressCountry,
  AssistantTelephoneNumber, BusinessFaxNumber, BusinessTelephoneNumber, Business2TelephoneNumber, CallbackTelephoneNumber,
  CarTelephoneNumber, MobileTelephoneNumber, CompanyMainTelephoneNumber, HomeFaxNumber, HomeTelephoneNumber, Home2TelephoneNumber,
  ISDNNumber, OtherFaxNumber, OtherTelephoneNumber, PagerNumber, PrimaryTelephoneNumber, RadioTelephoneNumber,
  TTYTDDTelephoneNumber, TelexNumber, AssistantName, Email1Address, Email2Address, Email3Address,
  WebPage, Profession, Initials, Anniversary, Birthday, Mode, Categories, SyncCommand, TS, TableTS, JxOwner, Processed)
SELECT ClientID, '0', @EmpID, CustomerID, datetime('now','localtime'), SelectedMailingAddress,
  Title, FirstName, MiddleName, LastName, Nickname, Spouse, CompanyName, JobTitle,
  BusinessAddressStreet, BusinessAddressPostOfficeBox, BusinessAddressCity, BusinessAddressState, BusinessAddressPostalCode, BusinessAddressCountry,
  HomeAddressStreet, HomeAddressPostOfficeBox, HomeAddressCity, HomeAddressState, HomeAddressPostalCode, HomeAddressCountry,
  OtherAddressStreet, OtherAddressPostOfficeBox, OtherAddressCity, OtherAddressState, OtherAddressPostalCode, OtherAddressCountry,
  AssistantTelephoneNumber, BusinessFaxNumber, BusinessTelephoneNumber, Business2TelephoneNumber, CallbackTelephoneNumber,
  CarTelephoneNumber, MobileTelephoneNumber, CompanyMainTelephoneNumber, HomeFaxNumber, HomeTelephoneNumber, Home2TelephoneNumber,
  ISDNNumber, OtherFaxNumber, OtherTelephoneNumber, PagerNumber, PrimaryTelephoneNumber, RadioTelephoneNumber,
  TTYTDDTelephoneNumber, TelexNumber, AssistantName, Email1Address, Email2Address, Email3Address,
  WebPage, Profession, Initials, Anniversary, Birthday, coalesce(@Mode, 'I'), Classification, @SyncCommand, @TS, @TS, EmpID, 0
FROM tblClients WHERE ClientID = @ClientID;
