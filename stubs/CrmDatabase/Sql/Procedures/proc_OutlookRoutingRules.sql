-- proc_OutlookRoutingRules @EmpID, @EmailAddress ("name@domain;@domain"), @CC: the rules of the
-- first kind that applies, in this order: BlockAddress, BlockDomain, BlockCC, RouteByAddress,
-- RouteByDomain, RouteBySubject (all of them: the caller tests the subject), RoutePhone.
SELECT CASE WHEN instr(@EmailAddress, ';') > 0 THEN substr(@EmailAddress, 1, instr(@EmailAddress, ';') - 1) ELSE @EmailAddress END AS [@Address],
       CASE WHEN instr(@EmailAddress, ';') > 0 THEN substr(@EmailAddress, instr(@EmailAddress, ';') + 1) ELSE '' END AS [@Domain];
WITH m AS (
  SELECT r.*, CASE r.RouteType WHEN 'BlockAddress' THEN 1 WHEN 'BlockDomain' THEN 2 WHEN 'BlockCC' THEN 3
              WHEN 'RouteByAddress' THEN 4 WHEN 'RouteByDomain' THEN 5 WHEN 'RouteBySubject' THEN 6 ELSE 7 END AS Rank
  FROM tblOutlookEmailRouter r
  WHERE r.EmpID = @EmpID AND (
       (r.RouteType IN ('BlockAddress', 'RouteByAddress') AND lower(r.EmailAddress) = lower(@Address))
    OR (r.RouteType IN ('BlockDomain', 'RouteByDomain') AND @Domain <> ''
        AND lower(r.EmailAddress) IN (lower(@Domain), lower(substr(@Domain, 2))))
    OR (r.RouteType = 'BlockCC' AND coalesce(@CC, '') <> '' AND coalesce(r.EmailAddress, '') <> ''
        AND instr(lower(@CC), lower(r.EmailAddress)) > 0)
    OR (r.RouteType = 'RouteBySubject' AND coalesce(r.SearchWords, '') <> '')
    OR (r.RouteType = 'RoutePhone' AND coalesce(r.LastWordBeforePhone, '') <> ''))
)
SELECT RouteID, EmpID, RouteToClientID, RouteType, EmailAddress, SearchWords, LastWordBeforePhone, EffectiveDate
FROM m WHERE Rank = (SELECT min(Rank) FROM m)
ORDER BY RouteID;
