''' <summary>Accounts, ledger, transfers and account opening on the database stand-in.</summary>
Public Class ClientTests

    ''' <summary>Client 2001 with accounts CL2001 (5000), CL2002 (1000) and 2003 (20000), and their postings.</summary>
    Public Sub New()
        ' xUnit builds a new instance for every test, so this runs before each one: it deletes the
        ' postings, deposit accounts and requests that earlier runs left for client 2001, then
        ' REPLACE rewrites the address, client, head and accounts with IsActive 1 and balances
        ' 5000, 1000 and 20000. Tests that debit or deactivate accounts therefore never affect
        ' each other. Each seeded balance equals its postings: 4000 - 500 + 1500 = 5000 for 2001,
        ' and one deposit each for 2002 and 2003.
        Db.Exec("DELETE FROM b_Transaction WHERE AccountId IN (2001, 2002, 2003);
            DELETE FROM d_DepositAccount WHERE ClientId = 2001;
            DELETE FROM b_LoanAccountRequest WHERE CustomerId = 2001;
            DELETE FROM b_DepositAccountRequest WHERE CustomerMobile = '9800002001';
            REPLACE INTO b_Address (AddressId, Email, Mobile, Address1, Address2, City, State, PinCode, Country)
              VALUES (2001, 'asha2001@example.com', '9800002001', '12 Harbour Road', 'Near Dock', 'Pune', 'MH', '411001', 'India');
            REPLACE INTO g_GlobalClient (ClientId, AddressId, ClientName, DateOfBirth, PAN) VALUES (2001, 2001, 'Asha Client', '1985-04-12', 'ABCDE2001F');
            REPLACE INTO g_AccountHead (AccountHeadId, HeadName, AccountTypeCode, currencyid) VALUES (2001, 'Savings Account', 1, 1);
            REPLACE INTO b_Account (AccountId, AccountNumberForDisplay, AccountHeadId, orgelementid, GlobalClientId, OpenDate, Balance, IsActive)
              VALUES (2001, 'CL2001', 2001, 1, 2001, '2025-01-10', 5000, 1), (2002, 'CL2002', 2001, 1, 2001, '2025-01-10', 1000, 1),
                     (2003, '2003', 2001, 1, 2001, '2025-01-10', 20000, 1);
            REPLACE INTO g_globalAccount (OrgElementId, AccountId, GlobalClientId, AccountNumberForDisplay, Balance)
              VALUES (1, 2001, 2001, 'CL2001', 5000), (1, 2002, 2001, 'CL2002', 1000), (1, 2003, 2001, '2003', 20000);
            INSERT INTO b_Transaction (AccountId, OrgElementId, TransactionDate, ValueDate, Particulars, Debit, Credit, IsPassed)
              VALUES (2001, 1, '2025-01-10', '2025-01-10', 'Cash deposit', 0, 4000, 1), (2001, 1, '2025-02-15', '2025-02-15', 'ATM withdrawal', 500, 0, 1),
                     (2001, 1, '2025-03-20', '2025-03-20', 'Salary', 0, 1500, 1), (2002, 1, '2025-01-10', '2025-01-10', 'Cash deposit', 0, 1000, 1),
                     (2003, 1, '2025-01-10', '2025-01-10', 'Cash deposit', 0, 20000, 1);")
    End Sub

    ''' <summary>
    ''' Reads the balance through GetAccountDetails in branch 1, the same path the application uses,
    ''' rather than querying the table directly.
    ''' </summary>
    Private Shared Function Balance(accountId As Integer) As Decimal
        Return CDec(New Client().GetAccountDetails(1, accountId).Tables(0).Rows(0)("Balance"))
    End Function

    <Fact>
    Public Sub GetAccountDetails_returns_the_account_by_id_and_by_display_number()
        ' Looked up by the numeric id in branch 1; the head name and customer name come from the
        ' joined head and client rows.
        Dim row = New Client().GetAccountDetails(1, 2001).Tables(0).Rows(0)
        Assert.Equal("CL2001", row("AccountNumberForDisplay"))
        Assert.Equal("Savings Account", row("HeadName"))
        Assert.Equal("Asha Client", row("CustomerName"))
        Assert.Equal(5000D, CDec(row("Balance")))
        ' A display number resolves to its numeric id. An unknown display number must throw with
        ' exactly this message, not return an empty table.
        Assert.Equal(2002, CInt(New Client().GetAccountDetailsForFullAccountNumber("CL2002").Tables(0).Rows(0)("AccountId")))
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Call New Client().GetAccountDetailsForFullAccountNumber("CL2999"))
        Assert.Equal("No such account found.", ex.Message)
    End Sub

    <Fact>
    Public Sub GetLedger_runs_the_balance_over_the_postings_between_the_dates()
        ' The dates are day/month/year, so the range is February 2025. The 4000 deposit of 10
        ' January falls before it and becomes the opening balance, only the 500 withdrawal of 15
        ' February falls inside (4000 - 500 = 3500), and the 1500 salary of 20 March is left out.
        Dim rows = New Client().GetLedger(1, 2001, "01/02/2025", "28/02/2025").Tables(0).Rows
        Assert.Equal(3, rows.Count)
        Assert.Equal("Opening Balance", rows(0)("Particulars"))
        Assert.Equal(4000D, CDec(rows(0)("Balance")))
        Assert.Equal("ATM withdrawal", rows(1)("Particulars"))
        Assert.Equal(3500D, CDec(rows(1)("Balance")))
        Assert.Equal("Closing Balance", rows(2)("Particulars"))
        Assert.Equal(3500D, CDec(rows(2)("Balance")))
        ' Text that cannot be read as a date must fail with this exact message.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Call New Client().GetLedger(1, 2001, "someday", ""))
        Assert.Equal("Invalid date.", ex.Message)
    End Sub

    <Fact>
    Public Sub GetCustomerDetails_and_GetClientAddress_return_the_holder_and_the_address()
        ' The second argument names the connection string to use; the id comes back as a Long.
        Dim customer = New Client().GetCustomerDetails(2001, "BankHoConnectionString").Tables(0).Rows(0)
        Assert.Equal(2001L, CLng(customer("ClientId")))
        Assert.Equal("Asha Client", customer("CustomerName"))
        Assert.Equal("ABCDE2001F", customer("PAN"))
        ' Asked through account 2002, yet it yields the client's address, because both accounts
        ' belong to client 2001, whose AddressId is 2001.
        Dim address = New Client().GetClientAddress(1, 2002).Tables(0).Rows(0)
        Assert.Equal("12 Harbour Road", address("Address1"))
        Assert.Equal("Pune", address("City"))
        Assert.Equal("asha2001@example.com", address("Email"))
    End Sub

    ''' <summary>
    ''' THREADS_CONNECTED counts every connection open on the MySQL server, not only this test's, so
    ''' the check relies on nothing else connecting meanwhile.
    ''' </summary>
    Private Shared Function ServerConnections() As Integer
        Return CInt(Db.Scalar("SELECT VARIABLE_VALUE FROM information_schema.GLOBAL_STATUS WHERE VARIABLE_NAME = 'THREADS_CONNECTED'"))
    End Function

    <Fact>
    Public Sub Transfer_moves_the_amount_and_posts_both_legs()
        ' Clearing the pools first keeps idle pooled connections from earlier tests out of the
        ' baseline count.
        MySqlConnector.MySqlConnection.ClearAllPools()
        Dim connections = ServerConnections()
        Dim tranId = New FundTransfer().Transfer("CL2001", "CL2002", 250.5D, "Rent <May> & fees")
        ' the transfer closes its connection, so clearing the pools leaves the server as many connections as before
        MySqlConnector.MySqlConnection.ClearAllPools()
        ' Polls up to 50 times at 100 ms, about five seconds, because the server can register
        ' closed connections a little after the pools are cleared.
        For i = 1 To 50
            If ServerConnections() <= connections Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(connections, ServerConnections())
        ' 5000 - 250.50 = 4749.50 and 1000 + 250.50 = 1250.50.
        Assert.Equal(4749.5D, Balance(2001))
        Assert.Equal(1250.5D, Balance(2002))
        ' The returned transaction id must identify the debit leg, which is posted on the source
        ' account 2001.
        Assert.Equal(2001, CInt(Db.Scalar("SELECT AccountId FROM b_Transaction WHERE TransactionId = @p0 AND Debit = 250.5", tranId)))
        ' Empty dates fetch the whole ledger. The particulars, with their <, > and &, must come
        ' back unchanged on both legs, and the last row's running balance must match the stored
        ' balance.
        For Each account In {2001, 2002}
            Dim rows = New Client().GetLedger(1, account, "", "").Tables(0).Rows.Cast(Of DataRow)()
            Assert.Contains(rows, Function(r) r("Particulars").ToString() = "Rent <May> & fees")
            Assert.Equal(Balance(account), CDec(rows.Last()("Balance")))
        Next
    End Sub

    <Fact>
    Public Sub Transfer_refuses_an_amount_above_the_balance_or_an_unknown_or_inactive_account()
        ' CL2002 holds 1000, so 1000.01 is one cent too much. Contains is used because the message
        ' may carry more text.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Call New FundTransfer().Transfer("CL2002", "CL2001", 1000.01D, "too much"))
        Assert.Contains("Insufficient balance.", ex.Message)
        ex = Assert.ThrowsAny(Of Exception)(Sub() Call New FundTransfer().Transfer("CL2001", "CL2999", 10D, "nobody"))
        Assert.Contains("To account not found.", ex.Message)
        ' With 2002 inactive, both directions are refused; the constructor restores IsActive for
        ' the next test.
        Db.Exec("UPDATE b_Account SET IsActive = 0 WHERE AccountId = 2002")
        ex = Assert.ThrowsAny(Of Exception)(Sub() Call New FundTransfer().Transfer("CL2002", "CL2001", 10D, "closed"))
        Assert.Contains("From account is inactive.", ex.Message)
        ex = Assert.ThrowsAny(Of Exception)(Sub() Call New FundTransfer().Transfer("CL2001", "CL2002", 10D, "closed"))
        Assert.Contains("To account is inactive.", ex.Message)
        ' None of the refused transfers may have moved money.
        Assert.Equal(5000D, Balance(2001))
        Assert.Equal(1000D, Balance(2002))
    End Sub

    <Fact>
    Public Sub GetMessage_opens_a_fixed_deposit_paid_from_the_transfer_account()
        ' Scheme 51 for client 2001, paid from account 2003: the new number starts with FD and
        ' 20000 - 5000 = 15000 is left.
        Dim number = New FDAccountOpening().GetMessage(51, 2001, 5000D, 12, "2003")
        Assert.StartsWith("FD", number)
        Assert.Equal(15000D, Balance(2003))
        Assert.Equal(5000D, CDec(Db.Scalar("SELECT Amount FROM d_DepositAccount WHERE AccountNumber = @p0 AND ClientId = 2001", number)))
        ' 15000.01 exceeds the remaining 15000 by one cent; refusals come back as message text,
        ' not exceptions.
        Assert.Equal("Insufficient balance in transfer account", New FDAccountOpening().GetMessage(51, 2001, 15000.01D, 12, "2003"))
        Assert.Equal("Transfer account does not belong to the client", New FDAccountOpening().GetMessage(51, 2001, 5000D, 12, "2999"))
        Assert.Equal("Amount or period outside the scheme limits", New FDAccountOpening().GetMessage(51, 2001, 5000D, 240, "2003"))
        ' The three refusals above left the transfer account untouched.
        Assert.Equal(15000D, Balance(2003))
        ' Input errors come back as two-digit codes: 99 for an unknown scheme, 02 for client 0, 03
        ' for a zero amount and 05 for no transfer account.
        Assert.Equal("99", New FDAccountOpening().GetMessage(2999, 2001, 5000D, 12, "2003"))
        Assert.Equal("02", New FDAccountOpening().GetMessage(51, 0, 5000D, 12, "2003"))
        Assert.Equal("03", New FDAccountOpening().GetMessage(51, 2001, 0D, 12, "2003"))
        Assert.Equal("05", New FDAccountOpening().GetMessage(51, 2001, 5000D, 12, Nothing))
        ' A display number is accepted as the transfer account too: 5000 - 1000 = 4000.
        Assert.StartsWith("FD", New FDAccountOpening().GetMessage(51, 2001, 1000D, 12, "CL2001"))
        Assert.Equal(4000D, Balance(2001))
        ' scheme 4003 counts its period in days
        number = New FDAccountOpening().GetMessage(4003, 2001, 5000D, 90, "2003")
        ' A gap of 90 days between open and maturity shows that the period counts days for this
        ' scheme and not months.
        Assert.Equal(90, CInt(Db.Scalar("SELECT DATEDIFF(MaturityDate, OpenDate) FROM d_DepositAccount WHERE AccountNumber = @p0", number)))
    End Sub

    <Fact>
    Public Sub GetRdDetails_opens_a_recurring_deposit_and_debits_the_first_instalment()
        ' Opening debits the first instalment at once: 20000 - 500 = 19500.
        Dim number = New FDAccountOpening().GetRdDetails(52, 2001, 500D, 24, 1, "2003")
        Assert.StartsWith("RD", number)
        Assert.Equal(19500D, Balance(2003))
        ' Scheme 51 is a fixed-deposit scheme, so recurring-deposit opening rejects it.
        Assert.Equal("Invalid deposit scheme", New FDAccountOpening().GetRdDetails(51, 2001, 500D, 24, 1, "2003"))
        ' A fifth argument of 0 gives code 06.
        Assert.Equal("06", New FDAccountOpening().GetRdDetails(52, 2001, 500D, 24, 0, "2003"))
        Assert.Equal("05", New FDAccountOpening().GetRdDetails(52, 2001, 500D, 24, 1, Nothing))
        ' A display number works here as well: 5000 - 500 = 4500.
        Assert.StartsWith("RD", New FDAccountOpening().GetRdDetails(52, 2001, 500D, 24, 1, "CL2001"))
        Assert.Equal(4500D, Balance(2001))
    End Sub

    <Fact>
    Public Sub GetList_gives_the_schemes_as_json()
        ' The answer is a JSON array whose values are all strings, with the rate written to four
        ' decimals, "7.2500".
        Dim json = New FDAccountOpening().GetList("DepositSchemeIdFD", "51")
        Assert.StartsWith("[{""DepositSchemeId"":""51"",", json)
        Assert.Contains("""InterestRate"":""7.2500""", json)
        ' An empty id lists the fixed-deposit schemes, and recurring scheme 52 is not among them.
        Assert.DoesNotContain("""DepositSchemeId"":""52""", New FDAccountOpening().GetList("DepositSchemeIdFD", ""))
        ' Code 99 covers both a recurring scheme asked for as a fixed deposit and an unknown item
        ' name.
        Assert.Equal("99", New FDAccountOpening().GetList("DepositSchemeIdFD", "52"))
        Assert.Equal("99", New FDAccountOpening().GetList("NoSuchItem", "51"))
    End Sub

    <Fact>
    Public Sub GetClientId_answers_the_client_of_an_account_number()
        ' The client id comes back as a string, found through the display number.
        Assert.Equal("2001", New FDAccountOpening().GetClientId("CL2002"))
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Call New FDAccountOpening().GetClientId("CL2999"))
        Assert.Equal("No such account found.", ex.Message)
    End Sub

    <Fact>
    Public Sub LoanRequestApplication_saves_the_request_or_names_the_bad_field()
        ' Success reads "00 | " followed by the request number; that prefix is five characters,
        ' hence Substring(5) below.
        Dim answer = New FDAccountOpening().LoanRequestApplication(1, 2001, "Home", "Asha Client", "1985-04-12", "9800002001",
                                                                   "12 Harbour Road", "Self", "CL2001", 250000D, 60, 1)
        Assert.StartsWith("00 | ", answer)
        Assert.Equal(250000D, CDec(Db.Scalar("SELECT LoanAmount FROM b_LoanAccountRequest WHERE RequestNo = @p0 AND CustomerId = 2001",
                                             answer.Substring(5))))
        ' A blank date of birth is code 04, while a malformed one, here month 31, is 05.
        Assert.Equal("04 | Date of Birth cannot be blank", New FDAccountOpening().LoanRequestApplication(1, 2001, "Home", "Asha Client", "",
            "9800002001", "12 Harbour Road", "Self", "CL2001", 250000D, 60, 1))
        Assert.Equal("05 | Date of Birth is not in proper format", New FDAccountOpening().LoanRequestApplication(1, 2001, "Home", "Asha Client",
            "31-31-1985", "9800002001", "12 Harbour Road", "Self", "CL2001", 250000D, 60, 1))
    End Sub

    <Fact>
    Public Sub SavingCurrentRequestApplication_saves_the_request_or_names_the_bad_field()
        ' Success uses the same "00 | " prefix as loan requests.
        Dim answer = New FDAccountOpening().SavingCurrentRequestApplication(1, "Asha Client", "1985-04-12", "9800002001",
                                                                            "asha2001@example.com", "12 Harbour Road", "123412341234", "ABCDE2001F")
        Assert.StartsWith("00 | ", answer)
        Assert.Equal("Asha Client", Db.Scalar("SELECT CustomerName FROM b_DepositAccountRequest WHERE RequestNo = @p0", answer.Substring(5)))
        ' Account type 0 gives code 01. Note that a bad date of birth is 04 here but 05 for loan
        ' requests.
        Assert.Equal("01 | Account Type is not valid", New FDAccountOpening().SavingCurrentRequestApplication(0, "Asha Client", "1985-04-12",
            "9800002001", "", "12 Harbour Road", "", ""))
        Assert.Equal("04 | Date of Birth is not in proper format", New FDAccountOpening().SavingCurrentRequestApplication(1, "Asha Client",
            "not a date", "9800002001", "", "12 Harbour Road", "", ""))
    End Sub

End Class
