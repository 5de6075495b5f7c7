-- proc_EmailHandleMoveToNewAction @OrigEmailID, @NewEmailID: the attachments follow the mail's new record.
UPDATE tblClientActionsEmailAttachments SET EmailID = @NewEmailID WHERE EmailID = @OrigEmailID;
