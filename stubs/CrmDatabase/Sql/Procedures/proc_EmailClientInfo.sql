-- proc_EmailClientInfo @ClientID: the client's record.
SELECT ClientID, LastName AS [Last Name], FirstName AS [First Name], CompanyName, Email1Address, BusinessTelephoneNumber
FROM tblClients WHERE ClientID = @ClientID;
