-- proc_EmailMoveToExistingAction @OrgActionID, @EmailID, @NewActionID: files the mail under another action.
UPDATE tblClientActionsEmails
SET ClientActionID = @NewActionID,
    ClientID = coalesce((SELECT ClientID FROM tblClientActions WHERE ClientActionID = @NewActionID), ClientID)
WHERE EmailID = @EmailID AND (ClientActionID = @OrgActionID OR @OrgActionID IS NULL)
  AND EXISTS (SELECT 1 FROM tblClientActions WHERE ClientActionID = @NewActionID);
