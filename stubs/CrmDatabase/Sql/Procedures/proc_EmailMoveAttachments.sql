-- proc_EmailMoveAttachments @EmailAttachID: the attachment's file path (column 0).
SELECT FileName FROM tblClientActionsEmailAttachments WHERE EmailAttachID = @EmailAttachID AND FileName IS NOT NULL;
