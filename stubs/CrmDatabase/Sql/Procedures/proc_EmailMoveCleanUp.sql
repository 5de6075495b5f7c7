-- proc_EmailMoveCleanUp @ClientActionID, @LastEmailID: after mail left an action, drops the
-- attachment rows and calendar links that no longer belong to any mail or action.
DELETE FROM tblClientActionsEmailAttachments WHERE EmailID NOT IN (SELECT EmailID FROM tblClientActionsEmails);
DELETE FROM tblClientActionsOutlookCalendar WHERE ClientActionID = @ClientActionID
  AND NOT EXISTS (SELECT 1 FROM tblClientActions WHERE ClientActionID = @ClientActionID);
