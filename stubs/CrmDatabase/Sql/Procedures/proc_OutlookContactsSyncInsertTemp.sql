-- proc_OutlookContactsSyncInsertTemp @EmpID, @ClientID (0 for a contact new to the CRM), then the
-- contact's fields (Outlook names) and @Classification: makes or updates the client.
-- RETURN: the ClientID.
INSERT INTO tblClients (EmpID, CustomerID) SELECT @EmpID, @CustomerID
WHERE NOT EXISTS (SELECT 1 FROM tblClients WHERE ClientID = @ClientID AND coalesce(@ClientID, 0) > 0);
SELECT CASE WHEN EXISTS (SELECT 1 FROM tblClients WHERE ClientID = @ClientID AND coalesce(@ClientID, 0) > 0)
            THEN @ClientID ELSE last_insert_rowid() END AS [@RETURN];
UPDATE tblClients SET CustomerID = @CustomerID, SelectedMailingAddress = @SelectedMailingAddress,
  Title = @Title, FirstName = @FirstName, MiddleName = @MiddleName, LastName = @LastName, Nickname = @Nickname, Spouse = @Spouse,
  CompanyName = @CompanyName, JobTitle = @JobTitle,
  BusinessAddressStreet = @BusinessAddressStreet, BusinessAddressPostOfficeBox = @BusinessAddressPostOfficeBox,
  BusinessAddressCity = @BusinessAddressCity, BusinessAddressState = @BusinessAddressState,
  BusinessAddressPostalCode = @BusinessAddressPostalCode, BusinessAddressCountry = @BusinessAddressCountry,
  HomeAddressStreet = @HomeAddressStreet, HomeAddressPostOfficeBox = @HomeAddressPostOfficeBox, HomeAddressCity = @HomeAddressCity,
  HomeAddressState = @HomeAddressState, HomeAddressPostalCode = @HomeAddressPostalCode, HomeAddressCountry = @HomeAddressCountry,
  OtherAddressStreet = @OtherAddressStreet, OtherAddressPostOfficeBox = @OtherAddressPostOfficeBox, OtherAddressCity = @OtherAddressCity,
  OtherAddressState = @OtherAddressState, OtherAddressPostalCode = @OtherAddressPostalCode, OtherAddressCountry = @OtherAddressCountry,
  AssistantTelephoneNumber = @AssistantTelephoneNumber, BusinessFaxNumber = @BusinessFaxNumber,
  BusinessTelephoneNumber = @BusinessTelephoneNumber, Business2TelephoneNumber = @Business2TelephoneNumber,
  CallbackTelephoneNumber = @CallbackTelephoneNumber, CarTelephoneNumber = @CarTelephoneNumber,
  MobileTelephoneNumber = @MobileTelephoneNumber, CompanyMainTelephoneNumber = @CompanyMainTelephoneNumber,
  HomeFaxNumber = @HomeFaxNumber, HomeTelephoneNumber = @HomeTelephoneNumber, Home2TelephoneNumber = @Home2TelephoneNumber,
  ISDNNumber = @ISDNNumber, OtherFaxNumber = @OtherFaxNumber, OtherTelephoneNumber = @OtherTelephoneNumber,
  PagerNumber = @PagerNumber, PrimaryTelephoneNumber = @PrimaryTelephoneNumber, RadioTelephoneNumber = @RadioTelephoneNumber,
  TTYTDDTelephoneNumber = @TTYTDDTelephoneNumber, TelexNumber = @TelexNumber, AssistantName = @AssistantName,
  Anniversary = @Anniversary, Birthday = @Birthday,
  Email1Address = @Email1Address, Email2Address = @Email2Address, Email3Address = @Email3Address,
  WebPage = @WebPage, Profession = @Profession, Initials = @Initials, Classification = @Classification
WHERE ClientID = @RETURN;
