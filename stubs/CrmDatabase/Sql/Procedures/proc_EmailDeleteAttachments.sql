-- proc_EmailDeleteAttachments @EmailAttachID
DELETE FROM tblClientActionsEmailAttachments WHERE EmailAttachID = @EmailAttachID;
