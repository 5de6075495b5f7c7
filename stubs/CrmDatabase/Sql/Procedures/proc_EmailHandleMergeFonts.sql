-- proc_EmailHandleMergeFonts @MFID (0 for a new row), @TemplateID, @MergeField, @FontName, @FontSize,
-- @FontColor, @Bold, @Italic, @Strikeout, @Underline, @GUID: stores a merge field's font for the template.
-- A row is updated only when it has that MFID for that template; otherwise (a new row, or a row of the
-- template a Save As was made from) a new row is stored for the template. RETURN: its MFID.
UPDATE tblOutlookEmailTemplateMergeFields SET MergeField = @MergeField, FontName = @FontName,
  FontSize = @FontSize, FontColor = @FontColor, Bold = @Bold, Italic = @Italic, Strikeout = @Strikeout,
  Underline = @Underline, GUID = @GUID
WHERE MFID = @MFID AND @MFID > 0 AND TemplateID = @TemplateID;
INSERT INTO tblOutlookEmailTemplateMergeFields (TemplateID, MergeField, FontName, FontSize, FontColor, Bold, Italic, Strikeout, Underline, GUID)
SELECT @TemplateID, @MergeField, @FontName, @FontSize, @FontColor, @Bold, @Italic, @Strikeout, @Underline, @GUID
WHERE NOT EXISTS (SELECT 1 FROM tblOutlookEmailTemplateMergeFields WHERE MFID = @MFID AND @MFID > 0 AND TemplateID = @TemplateID);
SELECT CASE WHEN EXISTS (SELECT 1 FROM tblOutlookEmailTemplateMergeFields WHERE MFID = @MFID AND @MFID > 0 AND TemplateID = @TemplateID AND GUID IS @GUID)
            THEN @MFID ELSE last_insert_rowid() END AS [@RETURN];
