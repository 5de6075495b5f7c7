-- proc_OutlookRoutingRulesGrid @EmpID: the employee's rules, with display columns.
SELECT r.RouteID, r.EmpID, r.RouteToClientID, r.RouteType, r.EmailAddress, r.SearchWords, r.LastWordBeforePhone,
       trim(coalesce(c.LastName, '') || ', ' || coalesce(c.FirstName, ''), ', ') AS ClientName,
       CASE r.RouteType WHEN 'BlockDomain' THEN 'Block By Domain' WHEN 'BlockAddress' THEN 'Block By Email Address'
            WHEN 'BlockCC' THEN 'Block Emails You Are Copied On' WHEN 'RouteByAddress' THEN 'Route By Email Address'
            WHEN 'RouteByDomain' THEN 'Route By Domain' WHEN 'RouteBySubject' THEN 'Route By Subject'
            WHEN 'RoutePhone' THEN 'Route By Phone' ELSE r.RouteType END AS [Rule],
       coalesce(r.EmailAddress, r.SearchWords, r.LastWordBeforePhone) AS [Applies To],
       trim(coalesce(c.LastName, '') || ', ' || coalesce(c.FirstName, ''), ', ') AS [Route To],
       r.EffectiveDate AS Effective
FROM tblOutlookEmailRouter r
LEFT JOIN tblClients c ON c.ClientID = r.RouteToClientID
WHERE r.EmpID = @EmpID
ORDER BY r.RouteType, r.RouteID;
