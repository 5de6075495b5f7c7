-- proc_EmailHandleMoveToNewAction @OrigEmailID, @NewEmailID: the mail's old record is moved to its new
-- one: the attachments follow it and the old record leaves the old action.
UPDATE tblClientActionsEmailAttachments SET EmailID = @NewEmailID WHERE EmailID = @OrigEmailID;
DELETE FROM tblClientActionsEmails WHERE EmailID = @OrigEmailID AND @OrigEmailID <> @NewEmailID;
