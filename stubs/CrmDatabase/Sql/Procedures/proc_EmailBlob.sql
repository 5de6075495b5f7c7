-- proc_EmailBlob @EmailID, @Blob: keeps the .msg bytes with the filed mail.
UPDATE tblClientActionsEmails SET EmailBlob = @Blob WHERE EmailID = @EmailID;
