-- proc_OutlookContactsSyncDeleteBySyncCommand @EmpID, @SyncCommand: drops the queued rows of that command.
DELETE FROM tblOutlookContactsSync WHERE EmpID = @EmpID AND SyncCommand = @SyncCommand;
