-- proc_OLCalendarGetInfo @EntryID: the action an appointment is linked to.
SELECT l.ClientActionID, a.ClientID, a.Subject, a.Note, a.DateReq, l.FolderStoreID, l.FolderEID, l.EntryId, l.FolderName
FROM tblClientActionsOutlookCalendar l
JOIN tblClientActions a ON a.ClientActionID = l.ClientActionID
WHERE l.EntryId = @EntryID;
