-- proc_EmailMoveConfirm @ClientActionID: the action a mail is about to be moved to, as shown to the user.
SELECT a.ClientActionID,
       coalesce(c.LastName, '') || ', ' || coalesce(c.FirstName, '') AS Client,
       trim(coalesce(e.FirstName, '') || ' ' || coalesce(e.LastName, '')) AS [Entered By],
       a.Created AS [Date Entered],
       q.QuickTypeName AS [Type],
       trim(coalesce(e.FirstName, '') || ' ' || coalesce(e.LastName, '')) AS [Assigned To],
       q.QuickTypeCategory AS [Process Name],
       1 AS [Action Required::bit],
       a.Subject AS [Action Description],
       0 AS [Agenda Item::bit],
       NULL AS [Completed By::nvarchar],
       a.Completed,
       a.DateCompleted AS [Date Completed],
       a.DateReq AS [Date Due],
       0 AS [Exclude From History::bit],
       NULL AS [Follow Up Note::nvarchar],
       a.Note,
       trim(coalesce(e.FirstName, '') || ' ' || coalesce(e.LastName, '')) AS [Primary Advisor],
       'Normal' AS Priority
FROM tblClientActions a
LEFT JOIN tblClients c ON c.ClientID = a.ClientID
LEFT JOIN tblEmployees e ON e.EmpID = a.EmpID
LEFT JOIN tblQuickTypes q ON q.QuickTypeID = a.QuickTypeID
WHERE a.ClientActionID = @ClientActionID;
