''' <summary>The customer requests of Request.svc, on the tests' own rows (ids 3000–3999).</summary>
Public Class RequestTests

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so every test gets a fresh Request and the
    ''' constructor cleanup below runs before each test.
    ''' </summary>
    Private ReadOnly svc As New Request()
    Private Shared ReadOnly Day As New Date(2026, 12, 1)

    ''' <summary>
    ''' The constructor resets the data owned by this class, ids 3000–3999. It deletes the child
    ''' request rows first, because they are found through hd_Request; deleting hd_Request first
    ''' would leave them with nothing to match. It then deletes the stop payments, transactions and
    ''' login links, and reseeds the heads, accounts and cheque book with REPLACE so a rerun does
    ''' not fail on existing keys.
    ''' </summary>
    Public Sub New()
        Const mine = "SELECT RequestId FROM hd_Request WHERE LoginId BETWEEN 3000 AND 3999 OR AccountId BETWEEN 3000 AND 3999"
        For Each t In {"hd_RequestChequeBookIssue", "hd_RequestLoanApp", "hd_RequestAccountStatement", "hd_RequestStopPayment",
                       "hd_RequestStopPaymentRangeOfCheck", "hd_RequestFundTransfer", "hd_RequestSwiftTransfer", "hd_RequestDepositApp"}
            ' Each table name comes from the fixed list above, and the subquery selects the
            ' requests of this id range by login or account.
            Db.Exec("DELETE FROM " & t & " WHERE RequestId IN (" & mine & ")")
        Next
        Db.Exec("DELETE FROM hd_Request WHERE LoginId BETWEEN 3000 AND 3999 OR AccountId BETWEEN 3000 AND 3999")
        Db.Exec("DELETE FROM b_ChequeStopPayment WHERE ChequeBookDetailId BETWEEN 3000 AND 3999")
        Db.Exec("DELETE FROM b_Transaction WHERE AccountId BETWEEN 3000 AND 3999")
        Db.Exec("DELETE FROM hd_LoginAccount WHERE LoginId BETWEEN 3000 AND 3999")
        ' Head 3001 has a NULL currency and head 3002 has currency 2. The deposit test expects
        ' GetCurrencyAccount to report 1 and 2 for accounts on these heads.
        Db.Exec("REPLACE INTO g_AccountHead (AccountHeadId, HeadName, AccountTypeCode, currencyid) VALUES (3001, 'Savings RQ', 78, NULL), (3002, 'Current RQ', 79, 2)")
        ' Accounts 3001 and 3003 have the cheque book facility; 3002 and 3004 do not. Accounts
        ' 3003 and 3004 carry numeric display numbers, which SavingChequeRequest looks up.
        Db.Exec("REPLACE INTO b_Account (AccountId, AccountNumberForDisplay, AccountHeadId, orgelementid, IsActive, IsChequeBookFacility) VALUES " &
                "(3001, 'RQ3001', 3001, 1, 1, 1), (3002, 'RQ3002', 3002, 1, 1, 0), (3003, '3000003003', 3001, 1, 1, 1), (3004, '3000003004', 3001, 1, 1, 0)")
        ' A plain INSERT is enough because the constructor deleted these links above. Login 3001
        ' owns accounts 3001 and 3002, login 3003 owns 3003, and 3004 has no login.
        Db.Exec("INSERT INTO hd_LoginAccount (LoginId, AccountId, OrgElementId) VALUES (3001, 3001, 1), (3001, 3002, 1), (3003, 3003, 1)")
        ' Cheque book 3001 on account 3001 covers leaves 300101 to 300125, which is 25 leaves. The
        ' unused-leaf counts asserted later start from these 25.
        Db.Exec("REPLACE INTO b_ChequeBookDetail VALUES (3001, 3001, 31, 300101, 300125, 25, '2026-11-01')")
    End Sub

    ''' <summary>
    ''' col may be a column name or an index; each value becomes its ToString form.
    ''' </summary>
    Private Shared Function Texts(t As DataTable, col As Object) As List(Of String)
        Return t.Rows.Cast(Of DataRow)().Select(Function(r) r(col).ToString()).ToList()
    End Function

    <Fact>
    Public Sub Cheque_book_request_is_stored_once_while_pending()
        ' The arguments (3001, 1, 3001, 25, "for rent", 2, 3) come back as 2 books per quantity, 3
        ' books and 25 leaves. The test reads them in the column order of the SELECT below.
        Dim id = svc.SaveChequeBookRequest(3001, 1, 3001, 25, "for rent", 2, 3)
        Assert.True(id > 0)
        Dim row = Db.Rows("SELECT r.RequestType, r.RequestStatusId, r.RequestDetails, c.QuantityPerBook, c.NumberOfChequeBook, c.NumberOfLeaves " &
                          "FROM hd_Request r JOIN hd_RequestChequeBookIssue c ON c.RequestId = r.RequestId WHERE r.RequestId = @p0", id).Rows(0)
        Assert.Equal({"2", "201", "for rent", "2", "3", "25"}, row.ItemArray.Select(Function(v) v.ToString()).ToArray())
        ' A second request while the first is still pending returns 0 and stores nothing new.
        Assert.Equal(0, svc.SaveChequeBookRequest(3001, 1, 3001, 25, "again", 2, 3))

        ' The reply is "code | message". The account is found by its display number, and the query
        ' below expects the request under login 3003, the login linked to account 3003 in
        ' hd_LoginAccount.
        Assert.Equal("00 | Cheque Book request saved successfully.", svc.SavingChequeRequest("3000003003", 4))
        Assert.Equal(4, CInt(Db.Scalar("SELECT c.NumberOfChequeBook FROM hd_Request r JOIN hd_RequestChequeBookIssue c ON c.RequestId = r.RequestId " &
                                       "WHERE r.AccountId = 3003 AND r.LoginId = 3003 AND r.RequestType = 2 AND r.RequestStatusId = 201")))
        ' Only the code prefix is checked for these refusals, not the message text.
        Assert.StartsWith("01 |", svc.SavingChequeRequest("", 1))
        Assert.StartsWith("02 |", svc.SavingChequeRequest("RQ3001", 1))

        Dim facility = svc.CheckChequeBookExistorNot(3001, 1).Tables(0)
        ' ChequeBooksIssued is read as a Long. Account 3002 has no facility and returns no rows at
        ' all.
        Assert.Equal(1L, CLng(facility.Rows(0)("ChequeBooksIssued")))
        Assert.Equal(0, svc.CheckChequeBookExistorNot(3002, 1).Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub Cheque_book_by_number_is_refused_for_an_unknown_or_ineligible_account()
        Assert.Equal("99 | Account not found.", svc.SavingChequeRequest("3000003999", 1))
        Assert.Equal("99 | Cheque book facility is not available for this account.", svc.SavingChequeRequest("3000003004", 1))
        ' A refused request leaves nothing in hd_Request for the account.
        Assert.Equal(0L, CLng(Db.Scalar("SELECT COUNT(*) FROM hd_Request WHERE AccountId = 3004")))
    End Sub

    <Fact>
    Public Sub Stop_payment_requests_store_the_cheque_and_its_range()
        Dim id = svc.SaveStopPaymentRequest(3001, 1, 3001, 300105, Day, "Payee RQ", 500D, "lost", 31)
        Assert.True(id > 0)
        ' Saving the same cheque again while the first request is pending returns 0.
        Assert.Equal(0, svc.SaveStopPaymentRequest(3001, 1, 3001, 300105, Day, "Payee RQ", 500D, "lost", 31))
        Dim detail = svc.GetStopPaymentDetails(id, 0, 0).Tables(0).Rows(0)
        Assert.Equal(300105, CInt(detail("ChequeNumber")))
        Assert.Equal("Stop Payment Pending", detail("StatusText"))
        ' Passing 1 and an account id makes column 1 the "display number - head name" label.
        Assert.Equal("RQ3001 - Savings RQ", svc.GetStopPaymentDetails(id, 1, 3001).Tables(0).Rows(0)(1))

        Dim rangeId = svc.SaveStopPaymentRequest_IBL(3001, 1, 3001, 0, Day, "Payee RQ", 0D, "torn", 31, 2, "300110-300112",
                                                     "300110", "300112", "torn leaves", "300110,300111,300112", "3001", 2)
        Assert.True(rangeId > 0)
        ' The second range, 300112 to 300113, shares cheque 300112 with the pending range 300110
        ' to 300112, and the test expects it to be refused with 0.
        Assert.Equal(0, svc.SaveStopPaymentRequest_IBL(3001, 1, 3001, 0, Day, "Payee RQ", 0D, "again", 31, 2, "300112-300113",
                                                       "300112", "300113", "again", "300112,300113", "3001", 2))
        Assert.Equal(2, CInt(svc.GetStopPaymentDetails_IBL(rangeId, 0, 0).Tables(0).Rows(0)("ChequeBookChoice")))
        Assert.Equal("RQ3001 - Savings RQ", svc.GetStopPaymentDetails_IBL(rangeId, 1, 3001).Tables(0).Rows(0)(1))
        Assert.Equal("300110,300111,300112", svc.GetStopPaymentDetails_RangeOfCheck(rangeId).Tables(0).Rows(0)("ChequeNumbersInRange"))
        ' Only the range request is expected here, not the single-cheque request saved earlier.
        Assert.Equal({rangeId.ToString()}, Texts(svc.GetCheckDetailID("3001").Tables(0), "RequestId"))

        ' SubmitStopPaymentDetails writes b_ChequeStopPayment directly and returns 0. Unused
        ' leaves then read 24, which is 25 minus 1 stopped cheque; the pending requests are not
        ' counted.
        Assert.Equal(0, svc.SubmitStopPaymentDetails(3001, 1, 3001, 300105, Day, "Payee RQ", 500D, "lost", 3001))
        Assert.Equal("lost", Db.Scalar("SELECT Remarks FROM b_ChequeStopPayment WHERE ChequeBookDetailId = 3001"))
        Dim book = svc.GetRangeCheckbook_IBL(3001, 1).Tables(0).Rows(0)
        Assert.Equal(300101, CInt(book("FromChequeNo")))
        Assert.Equal(24L, CLng(book("UnusedLeaves")))
    End Sub

    <Fact>
    Public Sub Stop_at_the_branch_is_refused_for_an_unknown_book_a_stopped_or_a_paid_cheque()
        ' Cheque 300102 is marked paid by a 750 debit, with the cheque number stored as text.
        Db.Exec("INSERT INTO b_Transaction (AccountId, OrgElementId, TransactionDate, ValueDate, Particulars, ChequeNo, Debit) " &
                "VALUES (3001, 1, '2026-12-03', '2026-12-03', 'cheque', '300102', 750)")
        ' The exact exception messages are asserted. Book 3999 has no b_ChequeBookDetail row.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() svc.SubmitStopPaymentDetails(3001, 1, 3001, 0, Day, "", 750D, "", 3001))
        Assert.Equal("This cheque is already paid.", ex.Message)
        ex = Assert.ThrowsAny(Of Exception)(Sub() svc.SubmitStopPaymentDetails(3001, 1, 3001, 0, Day, "", 10D, "", 3999))
        Assert.Equal("Cheque book not found.", ex.Message)
        svc.SubmitStopPaymentDetails(3001, 1, 3001, 0, Day, "", 10D, "", 3001)
        ' The first stop at amount 10 succeeded, so repeating it is refused as already stopped.
        ex = Assert.ThrowsAny(Of Exception)(Sub() svc.SubmitStopPaymentDetails(3001, 1, 3001, 0, Day, "", 10D, "", 3001))
        Assert.Equal("Payment of this cheque is already stopped.", ex.Message)
        ' 25 leaves minus 1 paid cheque minus 1 stopped cheque gives 23.
        Assert.Equal(23L, CLng(svc.GetRangeCheckbook_IBL(3001, 1).Tables(0).Rows(0)("UnusedLeaves")))
    End Sub

    <Fact>
    Public Sub Loan_request_is_saved_read_updated_and_deleted()
        Assert.Contains("811", Texts(svc.GetLoanType_IBL().Tables(0), "AccountHeadId"))
        Assert.Contains("961", Texts(svc.GetLoanType().Tables(0), "AccountHeadId"))
        Assert.Contains("1031", Texts(svc.GetloanScheme().Tables(0), "calculationtypeid"))

        ' Third argument is the loan head, then the amount and the months. The update below moves
        ' these to head 812, 60000 and 24 months.
        Dim id = svc.SaveLoanRequest(3001, 1, 811, 50000, 12, Day, 3001)
        Assert.True(id > 0)
        ' Any further loan request from this login and account while one is pending returns 0,
        ' even with a different amount.
        Assert.Equal(0, svc.SaveLoanRequest(3001, 1, 811, 9000, 6, Day, 3001))
        Assert.Equal("Loan Application Pending", svc.GetLoanAppStatus(id, 3001))
        ' A request read under an account it does not belong to gives Nothing.
        Assert.Null(svc.GetLoanAppStatus(id, 3002))

        Assert.Equal(1, svc.UpdateLoanRequest(3001, id, 812, 60000, 24, Day))
        Dim loan = svc.GetLoanDetailsRequest(id).Tables(0).Rows(0)
        Assert.Equal(Db.Scalar("SELECT HeadName FROM g_AccountHead WHERE AccountHeadId = 812"), loan("HeadName"))
        Assert.Equal(60000D, CDec(loan("LoanAmount")))
        Assert.Equal(24, CInt(loan("PeriodInMonths")))
        Dim app = svc.GetLoanAppDetails(id, 3001)
        Assert.False(String.IsNullOrEmpty(app.TableName))
        Assert.Equal(812, CInt(app.Rows(0)("LoanHeadId")))
        ' The details lookup is filtered by account, so account 3002 gets an empty table.
        Assert.Equal(0, svc.GetLoanAppDetails(id, 3002).Rows.Count)

        ' This save returns 0 because the first loan is still pending, so other is 0 and updating
        ' it changes no row.
        Dim other = svc.SaveLoanRequest(3001, 1, 811, 1000, 6, Day, 3001)
        Assert.Equal(0, svc.UpdateLoanRequest(3001, other, 812, 1000, 6, Day))

        ' Deleting returns 1 and removes both the hd_Request row and its hd_RequestLoanApp row.
        Assert.Equal(1, svc.DeleteLoanApplication(id))
        Assert.Equal(0L, CLng(Db.Scalar("SELECT COUNT(*) FROM hd_Request WHERE RequestId = @p0", id)))
        Assert.Equal(0L, CLng(Db.Scalar("SELECT COUNT(*) FROM hd_RequestLoanApp WHERE RequestId = @p0", id)))
    End Sub

    <Fact>
    Public Sub Statement_request_and_the_request_history()
        Dim loanId = svc.SaveLoanRequest(3001, 1, 961, 1000, 6, Day, 3001)
        ' The fourth argument lands in ToDate and the fifth in FromDate, as the read-back below
        ' shows.
        Dim id = svc.SaveAccountSatementRequest(3001, 1, 3001, New Date(2026, 11, 30), New Date(2026, 11, 1))
        Assert.True(id > loanId)
        Assert.Equal(0, svc.SaveAccountSatementRequest(3001, 1, 3001, New Date(2026, 11, 30), New Date(2026, 11, 1)))
        ' Renaming the child table makes the next save fail for a period not yet requested.
        ' Finally restores the name so later tests and the constructor cleanup still find the
        ' table.
        Db.Exec("RENAME TABLE hd_RequestAccountStatement TO hd_RequestAccountStatement_away")
        Try
            Assert.ThrowsAny(Of Exception)(Function() svc.SaveAccountSatementRequest(3001, 1, 3001, New Date(2026, 10, 31), New Date(2026, 10, 1)))
        Finally
            Db.Exec("RENAME TABLE hd_RequestAccountStatement_away TO hd_RequestAccountStatement")
        End Try
        Dim st = svc.GetAccountstatementDetails(id, 0, 0).Tables(0).Rows(0)
        Assert.Equal(New Date(2026, 11, 1), CDate(st("FromDate")))
        Assert.Equal(New Date(2026, 11, 30), CDate(st("ToDate")))
        Assert.Equal("Account Statement Pending", st("RequestDetails"))
        Assert.Equal("RQ3001 - Savings RQ", svc.GetAccountstatementDetails(id, 1, 3001).Tables(0).Rows(0)(1))
        ' Statement requests are stored as type 6 with status 601.
        Assert.Equal("6", Db.Scalar("SELECT RequestType FROM hd_Request WHERE RequestId = @p0 AND RequestStatusId = 601", id).ToString())

        ' The history lists the newest request first, each labelled "[id] - type name".
        Assert.Equal({"[" & id & "] - Account Statement", "[" & loanId & "] - Loan Application"},
                     Texts(svc.GetAllRequestByLoginId(3001).Tables(0), "RequestType").ToArray())
        Dim req = svc.GetRequestDetailsByRequestId(id).Tables(0).Rows(0)
        Assert.Equal("Account Statement", req("RequestTypeText"))
        Assert.Equal("Account Statement Pending", req("StatusText"))
        Assert.Equal(6, CInt(svc.GetAllRequestType(id).Tables(0).Rows(0)("Requesttype")))
        ' A negative id matches no request and raises the exact message.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() svc.GetRequestDetailsByRequestId(-3001))
        Assert.Equal("Request not found.", ex.Message)
    End Sub

    <Fact>
    Public Sub Fund_transfer_requests_within_and_to_another_bank()
        Assert.Contains("STB", Texts(svc.BindBank_FT(1).Tables(0), "BankListId"))
        Assert.Equal({"STB001", "STB002"}, Texts(svc.BindBranches_FT(1, "STB").Tables(0), "BranchId").OrderBy(Function(s) s).ToArray())

        ' The target is given by display number "RQ3002" and is stored as AccountId 3002. The
        ' amount string "1500.50" comes back as 1500.5.
        Dim intra = svc.SaveIntraBankFundTransfer(3001, 3001, 1, "", "", 1, "RQ3002", "1500.50", "rent", "RQ3001", 1, 1)
        Assert.True(intra > 0)
        Assert.Equal(3002, CInt(Db.Scalar("SELECT TransferAccountId FROM hd_RequestFundTransfer WHERE RequestId = @p0", intra)))
        Dim byMode = svc.GetFundTransferRequest(intra, 0, 0, 0).Tables(0).Rows(0)
        Assert.Equal(1500.5D, CDec(byMode("amount")))
        Assert.Equal("Fund Transfer Pending", byMode("StatusText"))
        ' With the two account ids and mode 1, the call returns a row per account label. The
        ' labels are sorted because their order is not asserted.
        Assert.Equal({"RQ3001 - Savings RQ", "RQ3002 - Current RQ"},
                     Texts(svc.GetFundTransferRequest(intra, 3001, 3002, 1).Tables(0), 1).OrderBy(Function(s) s).ToArray())

        Dim inter = svc.SaveInterBankFundTransfer(3001, 3001, 1, "", "", 2, "STB", "STB001", "99887766", "200", "fees", "RQ3001", 1, "State Bank", "Main Street")
        Assert.True(inter > intra)
        Dim ft = svc.getfundtransfer_IBL(inter).Tables(0).Rows(0)
        Assert.Equal("99887766", ft("BeneficiaryAccountNumber"))
        Assert.Equal("State Bank", ft("BankName"))
        Assert.Equal(200D, CDec(ft("Amount")))
        ' Inter-bank transfers are stored as type 7 with status 701.
        Assert.Equal("7", Db.Scalar("SELECT RequestType FROM hd_Request WHERE RequestId = @p0 AND RequestStatusId = 701", inter).ToString())
    End Sub

    <Fact>
    Public Sub Swift_request_is_stored_once_and_read_back()
        Assert.Contains("USD", Texts(svc.BindCurrency().Tables(0), "CurrencyCode"))
        ' The lambda lets the same arguments be saved twice. The fee goes in as the string "12.5"
        ' and is read back as the decimal 12.5.
        Dim save = Function() svc.SaveSwiftRequest(3001, 3001, 1, 0, 0, "2026-12-01", "RQ Remitter 3001", "Street 1", "Ana", "555", "rq3001@example.test",
                                                   1000D, "12.5", 987.5D, 2, "", "BICXXX", "", "Bo", "Far Bank", "DE001", "", "Far Street", "DE", "", "invoice", "True")
        Dim id = save()
        Assert.True(id > 0)
        Assert.Equal(0, save())
        Dim w = svc.Get_WireTransferDetails(id).Tables(0).Rows(0)
        Assert.Equal("US Dollar", w("CurrencyDescription"))
        Assert.Equal(12.5D, CDec(w("Fee")))
        Assert.Equal(987.5D, CDec(w("TransferAmount")))
        Assert.Equal("Swift Request Pending", w("StatusText"))
    End Sub

    <Fact>
    Public Sub Deposit_account_request_with_its_lists()
        Assert.Equal({"75", "78", "79"}, Texts(svc.GetDepositeType().Tables(0), "CodeId").OrderBy(Function(s) s).ToArray())
        ' Currency id 1 is expected to be absent from the currency list.
        Assert.DoesNotContain("1", Texts(svc.GetCurrencyType().Tables(0), "CurrencyID"))
        Dim freq = Texts(svc.GetAccStatementFrequency().Tables(0), "CodeId")
        Assert.Contains("236", freq)
        Assert.DoesNotContain("240", freq)
        Assert.Equal({"3001", "3002"}, Texts(svc.GetCheckingAccounts("3001").Tables(0), "AccountId").ToArray())
        ' The second argument 2 narrows the list to currency 2, leaving only account 3002, whose
        ' head has currency 2.
        Assert.Equal({"3002"}, Texts(svc.GetCheckingAccounts("3001", 2).Tables(0), "AccountId").ToArray())
        Assert.Equal(1, CInt(DirectCast(svc, IRequest).GetCurrencyAccount(3001, 1).Tables(0).Rows(0)("currency")))
        Assert.Equal(2, CInt(DirectCast(svc, IRequest).GetCurrencyAccount(3002, 1).Tables(0).Rows(0)("currency")))

        ' Currency 2 reads back as "US Dollar", and the cheque-book flag 1 reads back as "YES".
        Dim id = svc.SaveDepositeRequest(3001, 1, 75, 2, 236, 1, "FD please", 10000D, 12, 3002, Day, 3001)
        Assert.True(id > 0)
        ' A second deposit request for the same account while the first is pending returns 0.
        Assert.Equal(0, svc.SaveDepositeRequest(3001, 1, 75, 2, 236, 0, "again", 500D, 6, 3002, Day, 3001))
        Dim d = svc.GetDepositeApplicationRequest(id).Tables(0).Rows(0)
        Assert.Equal(Db.Scalar("SELECT Description FROM b_Code WHERE CodeId = 75"), d("DepositeType"))
        Assert.Equal("US Dollar", d("CurrencyUsed"))
        Assert.Equal("YES", d("IsChequeBookRequired"))
        Assert.Equal("FD please", d("Remarks"))
        ' This request is on account 3001, not 3002, and its flag 0 reads back as "NO".
        Dim noBook = svc.SaveDepositeRequest(3001, 1, 78, 1, 236, 0, "", 0D, 0, 3001, Day, 3001)
        Assert.Equal("NO", svc.GetDepositeApplicationRequest(noBook).Tables(0).Rows(0)("IsChequeBookRequired"))
    End Sub

End Class
