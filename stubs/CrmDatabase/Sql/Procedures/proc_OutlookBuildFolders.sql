-- proc_OutlookBuildFolders @EmpID, @Path, @StoreID, @FolderID, @DefaultItemType, @NonJXClientsCount,
-- @JXClientsCount: records one folder of the employee's Outlook tree (the progress rows, which have
-- no StoreID, make way for it).
DELETE FROM tblOutlookListFolders WHERE EmpID = @EmpID AND StoreID IS NULL;
DELETE FROM tblOutlookListFolders WHERE EmpID = @EmpID AND StoreID = @StoreID AND FolderID = @FolderID;
INSERT INTO tblOutlookListFolders (EmpID, Path, StoreID, FolderID, DefaultItemType, NonJXClientsCount, JXClientsCount)
VALUES (@EmpID, @Path, @StoreID, @FolderID, @DefaultItemType, @NonJXClientsCount, @JXClientsCount);
