-- proc_EmailPrepSent @Subject, @EmpID, @PrivateEmailToMatch: for a mail about to be sent to a client
-- (matched on the recipient's address), makes the action and returns its ID (column 0).
SELECT ClientID AS [@ClientID] FROM tblClients
WHERE coalesce(Deleted, 0) = 0 AND @PrivateEmailToMatch <> ''
  AND lower(@PrivateEmailToMatch) IN (lower(Email1Address), lower(Email2Address), lower(Email3Address))
ORDER BY ClientID DESC;
INSERT INTO tblClientActions (ClientID, EmpID, Subject, DateReq)
SELECT @ClientID, @EmpID, @Subject, datetime('now','localtime') WHERE @ClientID IS NOT NULL;
SELECT last_insert_rowid() AS [ClientActionID::bigint] WHERE @ClientID IS NOT NULL;
