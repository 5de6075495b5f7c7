-- proc_EmailSearchForClient @LastName (a LIKE pattern, "Smi%"), @EmpID: the clients whose last name fits.
SELECT ClientID AS [ID], LastName AS [Last Name], FirstName AS [First Name],
       trim(coalesce(LastName, '') || ', ' || coalesce(FirstName, ''), ', ') AS [Record Name]
FROM tblClients
WHERE coalesce(Deleted, 0) = 0 AND LastName LIKE @LastName
ORDER BY LastName, FirstName;
