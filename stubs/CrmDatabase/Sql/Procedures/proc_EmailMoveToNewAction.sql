-- proc_EmailMoveToNewAction @subject, @EmpID, @ClientID, @EmailMsg, @PrivateInOrOut, @PrivateMailDate,
-- @PrivateUsersEmailHandling, @EmailID, @NewActionID: moves the mail to a new action (made now, or
-- @NewActionID when it was already made for an earlier mail of the same move) and returns ActionID.
INSERT INTO tblClientActions (ClientID, EmpID, Subject, Note, DateReq)
SELECT @ClientID, @EmpID, @subject, @EmailMsg, @PrivateMailDate WHERE coalesce(@NewActionID, 0) <= 0;
SELECT CASE WHEN coalesce(@NewActionID, 0) > 0 THEN @NewActionID ELSE last_insert_rowid() END AS [@ActionID];
UPDATE tblClientActionsEmails SET ClientActionID = @ActionID, ClientID = @ClientID WHERE EmailID = @EmailID;
SELECT @ActionID AS [ActionID::bigint];
