-- proc_OutlookGetSMPT @Address (an Exchange address): the SMTP address stored for it (column 0).
SELECT SMTPAddress FROM tblOutlookSMTPLookup WHERE lower(ExchangeAddress) = lower(@Address);
