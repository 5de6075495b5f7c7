-- proc_OutlookRoutingRulesCheckInuse @EmpID, @RouteID, @EmailAddress ("name@domain,@domain"): the
-- other rule (column 0: its kind and address) that already uses the address or its domain.
SELECT r.RouteType || ': ' || r.EmailAddress AS RuleText, r.RouteID
FROM tblOutlookEmailRouter r
WHERE r.EmpID = @EmpID AND r.RouteID <> coalesce(@RouteID, 0) AND coalesce(r.EmailAddress, '') <> ''
  AND (lower(r.EmailAddress) = lower(CASE WHEN instr(@EmailAddress, ',') > 0 THEN substr(@EmailAddress, 1, instr(@EmailAddress, ',') - 1) ELSE @EmailAddress END)
    OR (instr(@EmailAddress, ',') > 0 AND lower(r.EmailAddress) IN (lower(substr(@EmailAddress, instr(@EmailAddress, ',') + 1)),
                                                                   lower(substr(@EmailAddress, instr(@EmailAddress, ',') + 2)))))
ORDER BY r.RouteID;
