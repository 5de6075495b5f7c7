-- proc_EmailTemplateSaveLoadForm @Category ("" for all): the categories (TemplateCategory), then the
-- templates of the category (SavedAs, TemplateID).
SELECT DISTINCT Category AS TemplateCategory FROM tblOutlookEmailTemplates WHERE coalesce(Category, '') <> '' ORDER BY Category;
SELECT SavedAs, TemplateID, Category FROM tblOutlookEmailTemplates
WHERE coalesce(@Category, '') = '' OR Category = @Category ORDER BY SavedAs;
