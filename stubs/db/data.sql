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
