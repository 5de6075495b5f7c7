-- proc_Email: files one mail. Parameters: @ToAddress, @FromAddress, @SenderName, @CC, @Bcc, @Subject,
-- @BodyText, @BodyHTML, @InFolder, @EntryID, @ConversationIndex, @ClientActionID (the token found, or
-- 0), @EmpID, @PrivateMailDate, @SentOn, @ReceivedOn, @PrivateEmailAddToMatch, @PrivateInOrOut,
-- @PrivateUsersEmailHandling, @PrivateDeleteFromTracker (-1 on the first try), @ClientIDManual.
-- The action is the token's action; when that was deleted (ActionDeleted) or there is no token, a new
-- action of the client: @ClientIDManual, or the client whose address matches @PrivateEmailAddToMatch.
-- Returns one row: folder path (under the client document folder), attachment prefix, EmailID,
-- ClientActionID, ClientID, PrivateDeleteFromTracker, ActionDeleted. No client and no action: an empty
-- path, and PrivateDeleteFromTracker 0 on the first try (the user decides), 1 after.
SELECT ClientActionID AS [@TokenAction], ClientID AS [@ClientID] FROM tblClientActions
WHERE ClientActionID = @ClientActionID AND coalesce(@ClientActionID, 0) > 0;
SELECT CASE WHEN coalesce(@ClientActionID, 0) > 0 AND @TokenAction IS NULL THEN @ClientActionID ELSE 0 END AS [@ActionDeleted];
SELECT ClientID AS [@ClientID] FROM tblClients
WHERE @TokenAction IS NULL AND ClientID = @ClientIDManual AND coalesce(@ClientIDManual, 0) > 0;
SELECT ClientID AS [@ClientID] FROM tblClients
WHERE @TokenAction IS NULL AND @ClientID IS NULL AND coalesce(Deleted, 0) = 0 AND coalesce(@PrivateEmailAddToMatch, '') <> ''
  AND lower(@PrivateEmailAddToMatch) IN (lower(Email1Address), lower(Email2Address), lower(Email3Address))
ORDER BY ClientID DESC;
-- the same mail filed before on its token's action is not filed twice; without a token (a mail moved
-- to a new action) it gets a new action
SELECT EmailID AS [@EmailID] FROM tblClientActionsEmails
WHERE EntryID = @EntryID AND coalesce(@EntryID, '') <> '' AND EmpID = @EmpID AND InFolder = @InFolder
  AND ClientActionID = @TokenAction;
INSERT INTO tblClientActions (ClientID, EmpID, Subject, DateReq)
SELECT @ClientID, @EmpID, @Subject, @PrivateMailDate WHERE @TokenAction IS NULL AND @ClientID IS NOT NULL;
SELECT coalesce(@TokenAction, CASE WHEN @ClientID IS NOT NULL THEN last_insert_rowid() END) AS [@ActionID];
INSERT INTO tblClientActionsEmails (ClientActionID, ClientID, EmpID, ToAddress, FromAddress, SenderName, CC, BCC, Subject,
  BodyText, BodyHTML, InFolder, EntryID, ConversationIndex, MailDate, SentOn, ReceivedOn)
SELECT @ActionID, @ClientID, @EmpID, @ToAddress, @FromAddress, @SenderName, @CC, @Bcc, @Subject,
  @BodyText, @BodyHTML, @InFolder, @EntryID, @ConversationIndex, @PrivateMailDate, @SentOn, @ReceivedOn
WHERE @ActionID IS NOT NULL AND @EmailID IS NULL;
SELECT coalesce(@EmailID, CASE WHEN @ActionID IS NOT NULL THEN last_insert_rowid() END) AS [@EmailID];
SELECT CASE WHEN @ActionID IS NULL THEN '' ELSE coalesce(c.ClientFolder, 'Clients\' || @ClientID) || '\Attachments' END AS FolderPath,
       coalesce(CAST(@EmailID AS TEXT), '') AS FilePrefix,
       coalesce(@EmailID, 0) AS [EmailID::bigint],
       coalesce(@ActionID, 0) AS [ClientActionID::bigint],
       coalesce(@ClientID, 0) AS [ClientID::bigint],
       CASE WHEN @ActionID IS NULL AND coalesce(@PrivateDeleteFromTracker, -1) = -1 THEN 0 ELSE 1 END AS [PrivateDeleteFromTracker::int],
       @ActionDeleted AS [ActionDeleted::bigint]
FROM (SELECT 1) x LEFT JOIN tblClients c ON c.ClientID = @ClientID;
