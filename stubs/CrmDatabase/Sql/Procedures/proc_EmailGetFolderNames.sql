-- proc_EmailGetFolderNames: the folders kept under every client's document folder.
SELECT FolderName FROM tblEmailFolderNames ORDER BY FolderName;
