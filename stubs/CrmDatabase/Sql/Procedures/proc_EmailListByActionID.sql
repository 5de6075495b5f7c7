-- proc_EmailListByActionID @ActionID: the mail filed on an action, for the Manage Emails grid.
SELECT 0 AS [Select::bit], e.ClientActionID, e.EmailID, e.EmpID, e.ClientID, e.InFolder, e.Imported,
       e.EntryID, e.ToAddress, e.FromAddress, e.Subject, e.BodyHTML, e.BodyText
FROM tblClientActionsEmails e
WHERE e.ClientActionID = @ActionID
ORDER BY e.Imported, e.EmailID;
