-- proc_EmailSaveAttachments @EmailID, @FileName: registers a saved attachment. RETURN: its EmailAttachID.
INSERT INTO tblClientActionsEmailAttachments (EmailID, FileName) VALUES (@EmailID, @FileName);
SELECT last_insert_rowid() AS [@RETURN];
