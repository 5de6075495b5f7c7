-- spGetActionTemplates: the action templates, then their categories.
SELECT QuickTypeCategory, QuickTypeID, QuickTypeName FROM tblQuickTypes ORDER BY QuickTypeCategory, QuickTypeName;
SELECT DISTINCT QuickTypeCategory FROM tblQuickTypes ORDER BY QuickTypeCategory;
