-- proc_EmailRemoveFromAction @EmailID: removes the mail and its attachment rows; returns the
-- attachment files (FileName) for the caller to delete.
SELECT FileName FROM tblClientActionsEmailAttachments WHERE EmailID = @EmailID;
DELETE FROM tblClientActionsEmailAttachments WHERE EmailID = @EmailID;
DELETE FROM tblClientActionsEmails WHERE EmailID = @EmailID;
