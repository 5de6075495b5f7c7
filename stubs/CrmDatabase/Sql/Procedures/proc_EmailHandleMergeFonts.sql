-- proc_EmailHandleMergeFonts @MFID (0 for a new row), @TemplateID, @MergeField, @FontName, @FontSize,
-- @FontColor, @Bold, @Italic, @Strikeout, @Underline, @GUID: stores a merge field's font. RETURN: its MFID.
UPDATE tblOutlookEmailTemplateMergeFields SET TemplateID = @TemplateID, MergeField = @MergeField, FontName = @FontName,
  FontSize = @FontSize, FontColor = @FontColor, Bold = @Bold, Italic = @Italic, Strikeout = @Strikeout,
  Underline = @Underline, GUID = @GUID
WHERE MFID = @MFID AND @MFID > 0;
INSERT INTO tblOutlookEmailTemplateMergeFields (TemplateID, MergeField, FontName, FontSize, FontColor, Bold, Italic, Strikeout, Underline, GUID)
SELECT @TemplateID, @MergeField, @FontName, @FontSize, @FontColor, @Bold, @Italic, @Strikeout, @Underline, @GUID
WHERE NOT EXISTS (SELECT 1 FROM tblOutlookEmailTemplateMergeFields WHERE MFID = @MFID AND @MFID > 0);
SELECT CASE WHEN EXISTS (SELECT 1 FROM tblOutlookEmailTemplateMergeFields WHERE MFID = @MFID AND @MFID > 0 AND GUID IS @GUID)
            THEN @MFID ELSE last_insert_rowid() END AS [@RETURN];
