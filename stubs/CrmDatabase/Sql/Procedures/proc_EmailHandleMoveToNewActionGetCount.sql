-- proc_EmailHandleMoveToNewActionGetCount @OrigActionID: one row per mail filed on the action.
SELECT EmailID FROM tblClientActionsEmails WHERE ClientActionID = @OrigActionID;
