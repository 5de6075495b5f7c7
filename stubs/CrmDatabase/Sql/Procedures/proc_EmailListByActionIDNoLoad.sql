-- proc_EmailListByActionIDNoLoad @ActionID: why an action shows no mail. ClientsRest holds "-" when
-- the client is deleted; InGroup, HasAction and HasEmails are "YES"/"NO".
SELECT CASE WHEN c.ClientID IS NULL OR coalesce(c.Deleted, 0) = 1 THEN '-' ELSE coalesce(c.LastName, '') || ', ' || coalesce(c.FirstName, '') END AS ClientsRest,
       CASE WHEN coalesce(c.InGroup, 1) = 1 THEN 'YES' ELSE 'NO' END AS InGroup,
       CASE WHEN a.ClientActionID IS NULL THEN 'NO' ELSE 'YES' END AS HasAction,
       CASE WHEN EXISTS (SELECT 1 FROM tblClientActionsEmails e WHERE e.ClientActionID = @ActionID) THEN 'YES' ELSE 'NO' END AS HasEmails
FROM (SELECT @ActionID AS ID) x
LEFT JOIN tblClientActions a ON a.ClientActionID = x.ID
LEFT JOIN tblClients c ON c.ClientID = a.ClientID;
