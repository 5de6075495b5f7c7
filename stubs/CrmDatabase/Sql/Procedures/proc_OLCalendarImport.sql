-- proc_OLCalendarImport @ActionID, @ClientID, @EntryID, @FolderID, @FolderName, @EmpID, @Body,
-- @DateReq, @StoreID: links an appointment to an existing action (@ActionID > 0) or to a new action
-- of the client; returns Message, ActionID (0 when nothing was done) and the action's Note.
SELECT ClientActionID AS [@Existing] FROM tblClientActions WHERE ClientActionID = @ActionID AND coalesce(@ActionID, 0) > 0;
INSERT INTO tblClientActions (ClientID, EmpID, Subject, Note, DateReq)
SELECT @ClientID, @EmpID, 'Appointment: ' || coalesce(@FolderName, ''), @Body, @DateReq
WHERE @Existing IS NULL AND coalesce(@ActionID, 0) <= 0 AND EXISTS (SELECT 1 FROM tblClients WHERE ClientID = @ClientID);
SELECT CASE WHEN @Existing IS NOT NULL THEN @Existing
            WHEN coalesce(@ActionID, 0) <= 0 AND EXISTS (SELECT 1 FROM tblClients WHERE ClientID = @ClientID) THEN last_insert_rowid()
            ELSE 0 END AS [@NewActionID];
UPDATE tblClientActions SET DateReq = @DateReq WHERE ClientActionID = @Existing AND @DateReq IS NOT NULL;
DELETE FROM tblClientActionsOutlookCalendar WHERE ClientActionID = @NewActionID AND EntryId = @EntryID;
INSERT INTO tblClientActionsOutlookCalendar (ClientActionID, FolderStoreID, FolderEID, EntryId, FolderName)
SELECT @NewActionID, @StoreID, @FolderID, @EntryID, @FolderName WHERE @NewActionID > 0;
SELECT CASE WHEN @NewActionID = 0 THEN 'The action or client was not found.'
            WHEN @Existing IS NOT NULL THEN 'Appointment added to action ' || @NewActionID || '.'
            ELSE 'New action ' || @NewActionID || ' created for the appointment.' END AS Message,
       @NewActionID AS [ActionID::bigint],
       (SELECT Note FROM tblClientActions WHERE ClientActionID = @NewActionID AND @Existing IS NOT NULL) AS [Note::ntext];
