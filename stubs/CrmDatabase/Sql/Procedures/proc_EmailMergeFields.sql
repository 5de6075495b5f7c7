-- proc_EmailMergeFields: the merge fields a template may use (column 0), the columns of vwEmailMergeData.
SELECT name AS MergeField FROM pragma_table_info('vwEmailMergeData') WHERE name <> 'ClientID' ORDER BY name;
