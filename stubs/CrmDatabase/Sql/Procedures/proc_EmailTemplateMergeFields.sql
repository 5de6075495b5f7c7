-- proc_EmailTemplateMergeFields @TemplateID: the template's merge-field fonts, then its Category and SavedAs.
SELECT MFID, TemplateID, MergeField, FontName, FontSize, FontColor, Bold, Italic, Strikeout, Underline
FROM tblOutlookEmailTemplateMergeFields WHERE TemplateID = @TemplateID ORDER BY MFID;
SELECT Category, SavedAs FROM tblOutlookEmailTemplates WHERE TemplateID = @TemplateID;
