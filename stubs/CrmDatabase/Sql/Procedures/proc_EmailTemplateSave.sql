-- proc_EmailTemplateSave @TemplateID (-1 or 0 for a new one), @OrigTemplateID, @Category, @SavedAs,
-- @Template (.oft bytes), @GUID: stores the template. RETURN: its TemplateID.
UPDATE tblOutlookEmailTemplates SET Category = @Category, SavedAs = @SavedAs, Template = @Template, GUID = @GUID,
  Saved = datetime('now','localtime')
WHERE TemplateID = @TemplateID AND @TemplateID > 0;
INSERT INTO tblOutlookEmailTemplates (Category, SavedAs, Template, GUID)
SELECT @Category, @SavedAs, @Template, @GUID
WHERE NOT EXISTS (SELECT 1 FROM tblOutlookEmailTemplates WHERE TemplateID = @TemplateID AND @TemplateID > 0);
SELECT CASE WHEN EXISTS (SELECT 1 FROM tblOutlookEmailTemplates WHERE TemplateID = @TemplateID AND @TemplateID > 0 AND GUID IS @GUID)
            THEN @TemplateID ELSE last_insert_rowid() END AS [@RETURN];
