-- proc_OutlookSyncToOLPrep @EmpID: the clients to export to the employee's Outlook (the ones they own).
SELECT ClientID FROM tblClients WHERE EmpID = @EmpID AND coalesce(Deleted, 0) = 0 ORDER BY ClientID;
