-- proc_OutlookRoutingRulesLookPhone @Phone (digits): the client with that phone number.
SELECT ClientID FROM tblClients
WHERE coalesce(Deleted, 0) = 0 AND coalesce(@Phone, '') <> '' AND @Phone IN (
  replace(replace(replace(replace(replace(BusinessTelephoneNumber, '(', ''), ')', ''), '-', ''), ' ', ''), '.', ''),
  replace(replace(replace(replace(replace(HomeTelephoneNumber, '(', ''), ')', ''), '-', ''), ' ', ''), '.', ''),
  replace(replace(replace(replace(replace(MobileTelephoneNumber, '(', ''), ')', ''), '-', ''), ' ', ''), '.', ''));
