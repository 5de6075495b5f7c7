-- proc_OLCalendarActionExists @ActionID: a row when the action exists.
SELECT ClientActionID FROM tblClientActions WHERE ClientActionID = @ActionID;
