-- proc_OutlookRoutingRulesIDU @EmpID, @RouteID, @RouteToClientID, @RouteType, @EmailAddress,
-- @SearchWords, @LastWordBeforePhone, @Command ("insert", "update", "delete"). RETURN: the RouteID.
INSERT INTO tblOutlookEmailRouter (EmpID, RouteToClientID, RouteType, EmailAddress, SearchWords, LastWordBeforePhone, EffectiveDate)
SELECT @EmpID, @RouteToClientID, @RouteType, @EmailAddress, @SearchWords, @LastWordBeforePhone, datetime('now','localtime')
WHERE lower(@Command) = 'insert';
SELECT CASE WHEN lower(@Command) = 'insert' THEN last_insert_rowid() ELSE @RouteID END AS [@RETURN];
UPDATE tblOutlookEmailRouter
SET RouteToClientID = @RouteToClientID, RouteType = @RouteType, EmailAddress = @EmailAddress,
    SearchWords = @SearchWords, LastWordBeforePhone = @LastWordBeforePhone, EffectiveDate = datetime('now','localtime')
WHERE RouteID = @RouteID AND lower(@Command) = 'update';
DELETE FROM tblOutlookEmailRouter WHERE RouteID = @RouteID AND lower(@Command) = 'delete';
