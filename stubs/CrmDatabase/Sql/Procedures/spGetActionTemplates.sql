-- spGetActionTemplates: the action templates, then their categories (templates without one are listed apart).
SELECT QuickTypeCategory, QuickTypeID, QuickTypeName FROM tblQuickTypes ORDER BY QuickTypeCategory, QuickTypeName;
SELECT DISTINCT QuickTypeCategory FROM tblQuickTypes WHERE QuickTypeCategory IS NOT NULL ORDER BY QuickTypeCategory;
