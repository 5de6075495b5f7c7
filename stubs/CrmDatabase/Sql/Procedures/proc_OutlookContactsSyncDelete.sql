-- proc_OutlookContactsSyncDelete @TS, @EmpID: the employee's queued contacts up to @TS are done.
DELETE FROM tblOutlookContactsSync WHERE EmpID = @EmpID AND coalesce(TS, 0) <= @TS;
