-- proc_spEmailMergeData @ClientID, @ColumnList ("[First Name], [City]"): those merge fields of the client.
SELECT 'SELECT ' || @ColumnList || ' FROM vwEmailMergeData WHERE ClientID = @ClientID' AS [@EXEC];
