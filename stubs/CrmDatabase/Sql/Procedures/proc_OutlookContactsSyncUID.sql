-- proc_OutlookContactsSyncUID @EmpID: the contacts queued for the employee's Outlook, oldest first
-- (Mode I/U = write the contact, D = delete it; TS orders them).
SELECT * FROM tblOutlookContactsSync WHERE EmpID = @EmpID ORDER BY TS, ID;
