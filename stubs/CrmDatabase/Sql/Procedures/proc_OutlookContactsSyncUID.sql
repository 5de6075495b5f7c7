-- proc_OutlookContactsSyncUID @EmpID: the contacts queued for the employee's Outlook, oldest first
-- (Mode I/U = write the contact, D = delete it; TS orders them). Rows the add-in bulk-copied from
-- Outlook (no Mode) are for the CRM and are not sent back.
SELECT * FROM tblOutlookContactsSync WHERE EmpID = @EmpID AND Mode IN ('I', 'U', 'D') ORDER BY TS, ID;
