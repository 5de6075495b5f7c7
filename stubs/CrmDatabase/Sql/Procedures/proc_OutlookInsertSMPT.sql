-- proc_OutlookInsertSMPT @SMPTAdd, @ExAdd: stores an Exchange-to-SMTP look-up.
DELETE FROM tblOutlookSMTPLookup WHERE lower(ExchangeAddress) = lower(@ExAdd);
INSERT INTO tblOutlookSMTPLookup (ExchangeAddress, SMTPAddress) VALUES (@ExAdd, @SMPTAdd);
