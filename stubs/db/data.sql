-- Reference rows that the program needs to run (customer data belongs to the tests).
INSERT IGNORE INTO HD_YEAR (YearId, YearValue) VALUES (1, 2024), (2, 2025), (3, 2026);
INSERT IGNORE INTO b_WorkingDate (WorkingDateId, WorkingDate, DayEndFlag) VALUES (1, '2026-12-14', 1), (2, '2026-12-15', 0);
INSERT IGNORE INTO hd_LoginText (LoginTextId, Heading, Description, SortOrder) VALUES
  (1, 'Security Tips', 'Keep your sign-in details to yourself.', 1),
  (2, 'Services', 'What internet banking offers.', 2);
INSERT IGNORE INTO hd_LoginText_Subtext (SubtextId, LoginTextId, subtext) VALUES
  (1, 1, 'Never share your password.'), (2, 1, 'Sign out when you are done.'),
  (3, 2, 'Check balances and statements.');
INSERT IGNORE INTO g_OrgElement (OrgElementId, BranchName, ConnectionStringName) VALUES (1, 'Head Office', 'BankHoConnectionString');
INSERT IGNORE INTO hd_RequestStatus (RequestStatusId, StatusText) VALUES
  (101, 'Loan Application Pending'), (201, 'Cheque Book Issue Pending'), (301, 'Stop Payment Pending'),
  (401, 'DD Issue Pending'), (501, 'IT Certificate Issue Pending'), (601, 'Account Statement Pending'),
  (701, 'Fund Transfer Pending'), (801, 'LC Amendment Pending'), (901, 'Swift Request Pending');
INSERT IGNORE INTO hd_RequestType (RequestTypeId, RequestType) VALUES
  (1, 'Loan Application'), (2, 'Cheque Book Issue'), (3, 'Stop Payment'), (4, 'IT Certificate Issue'), (5, 'DD Issue'),
  (6, 'Account Statement'), (7, 'Fund Transfer'), (8, 'LC Amendment'), (9, 'Swift Request'), (10, 'Deposit Account');
INSERT IGNORE INTO g_Currency (CurrencyID, CurrencyDescription, isdomestic, CurrencyCode) VALUES
  (1, 'Indian Rupee', 1, 'INR'), (2, 'US Dollar', 0, 'USD'), (3, 'Euro', 0, 'EUR');
