''' <summary>Trade finance of Request.svc (guarantees, letters of credit, amendments, inquiry) on the stand-in.</summary>
Public Class TradeFinanceTests

    ''' <summary>
    ''' The org element id passed to every service call and seeded row in this class.
    ''' </summary>
    Private Const Org As Integer = 1
    Private ReadOnly svc As New Request()

    ''' <summary>
    ''' Converts the column to integers in row order, so Equal can compare the order as well as the
    ''' values.
    ''' </summary>
    Private Shared Function Ids(table As DataTable, column As String) As List(Of Integer)
        Return table.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r(column))).ToList()
    End Function

    ''' <summary>
    ''' Every field is fixed except the account, guarantee number, amount and id. With id 0 a new
    ''' application is inserted; with an existing id it is updated, and the test expects that id
    ''' back.
    ''' </summary>
    Private Function SaveBG(accountId As Integer, bgNo As String, amount As Decimal, Optional id As Integer = 0) As Integer
        Return svc.SaveBgApplication(accountId, "TF Traders", "1 Quay St", 500000, #2026-01-10#, #2099-01-10#, bgNo, "3", 3, amount,
                                     "Tender", "Port Authority", "USD", "", 5001, id, Org, #2026-01-15#, #2026-12-31#, #2027-01-01#, #2027-01-31#)
    End Function

    ''' <summary>
    ''' Looks up the id by guarantee number with a DataTable filter. Indexing (0) throws when no row
    ''' matches, so the application must be saved first.
    ''' </summary>
    Private Function BGId(accountId As Integer, bgNo As String) As Integer
        Return CInt(svc.SearchBGApplication(accountId, Org).Tables(0).Select("BGNo = '" & bgNo & "'")(0)("BGApplicationId"))
    End Function

    ''' <summary>
    ''' Tests here are not reset by a constructor, so each test clears its own account first.
    ''' History and amendments are deleted before their applications because the joins find them
    ''' through BGApplication.
    ''' </summary>
    Private Shared Sub ClearBG(accountId As Integer)
        Db.Exec("DELETE h FROM LCHistory h JOIN BGApplication b ON h.ProductCode = 'BG' AND h.ApplicationId = b.BGApplicationId WHERE b.AccountId = @p0", accountId)
        Db.Exec("DELETE a FROM BGAmendment a JOIN BGApplication b ON a.BGApplicationId = b.BGApplicationId WHERE b.AccountId = @p0", accountId)
        Db.Exec("DELETE FROM BGApplication WHERE AccountId = @p0", accountId)
    End Sub

    Private Function SaveSG(accountId As Integer, billNo As String, shipper As String, voyage As String, company As String, currency As String,
                            shipped As Date, amount As Decimal, Optional id As Integer = 0) As Integer
        ' Only the account, bill number, shipper, voyage, company, currency, shipping date, amount
        ' and id vary. The SG test expects IsLetterOfCredit true and ShippingDocumentNo "TFLC-DOC"
        ' from these fixed values.
        Return svc.SaveSGApplication(accountId, id, "False", "True", "False", "TF Imports", "2 Dock Rd", "TF-ACC-1", "TFREF", "555-0100",
                                     shipper, "TF Imports", "2 Dock Rd", billNo, "MV Tern", voyage, shipped, company, "Steel coils", 40, amount,
                                     currency, "Rotterdam", "Mumbai", "", "TFLC-DOC", "", 5001, Org)
    End Function

    Private Function SGId(accountId As Integer, billNo As String) As Integer
        Return CInt(svc.SearchSGApplication(accountId, Org).Tables(0).Select("BillOfLadingNo = '" & billNo & "'")(0)("SGApplicationId"))
    End Function

    Private Shared Sub ClearSG(accountId As Integer)
        Db.Exec("DELETE h FROM LCHistory h JOIN SGApplication s ON h.ProductCode = 'SG' AND h.ApplicationId = s.SGApplicationId WHERE s.AccountId = @p0", accountId)
        Db.Exec("DELETE a FROM SGAmendment a JOIN SGApplication s ON a.SGApplicationId = s.SGApplicationId WHERE s.AccountId = @p0", accountId)
        Db.Exec("DELETE FROM SGApplication WHERE AccountId = @p0", accountId)
    End Sub

    ''' <summary>
    ''' The child rows carry the LC id directly, so one id range clears every table without a join.
    ''' Children go first.
    ''' </summary>
    Private Shared Sub ClearLC(fromId As Integer, toId As Integer)
        Db.Exec("DELETE FROM LCHistory WHERE ProductCode = 'LC' AND ApplicationId BETWEEN @p0 AND @p1", fromId, toId)
        Db.Exec("DELETE FROM LCAmendment WHERE LCApplicationId BETWEEN @p0 AND @p1", fromId, toId)
        Db.Exec("DELETE FROM LCAccountInfo WHERE LCApplicationId BETWEEN @p0 AND @p1", fromId, toId)
        Db.Exec("DELETE FROM LCApplication WHERE LCApplicationId BETWEEN @p0 AND @p1", fromId, toId)
    End Sub

    ''' <summary>
    ''' Inserts an LC and its account link directly with a chosen id, so each test's ClearLC range
    ''' covers it. The number is "TF" followed by the id.
    ''' </summary>
    Private Shared Sub AddLC(id As Integer, accountId As Integer, amount As Decimal, currency As String, expiry As Date, status As String,
                             Optional beneficiary As String = "Orient Mills", Optional referenceNo As String = "TFREF",
                             Optional isImport As Boolean = True, Optional lastShipment As Date = #2026-06-30#)
        Db.Exec("INSERT INTO LCApplication (LCApplicationId, LCApplicationNo, amount, lcexpirydate, CurrencyCode, Status, BeneficiaryName, " &
                "ReferenceNo, IsImport, LastShipmentDate, ShipmentFrom, ShipmentTo, PlaceOfLoading, PlaceOfDischarge, GoodsDescription) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, 'Shanghai', 'Chennai', 'Shanghai', 'Chennai', 'Cotton yarn')",
                id, "TF" & id, amount, expiry, currency, status, beneficiary, referenceNo, isImport, lastShipment)
        Db.Exec("INSERT INTO LCAccountInfo (LCApplicationId, accountid) VALUES (@p0, @p1)", id, accountId)
    End Sub

    ''' <summary>
    ''' Dates go in as dd/MM/yyyy strings and amounts as strings with thousand separators. With an
    ''' empty new amount, the old "10,000.00" plus the increase "2,500.00" is expected to give a new
    ''' amount of 12500.
    ''' </summary>
    Private Function SaveLCAmendment(amendmentId As Integer, lcId As Integer, newAmount As String, Optional part As String = "0", Optional trans As String = "1") As Integer
        Return svc.SaveLCAmendment(amendmentId, lcId, 0, "31/12/2027", "31/12/2027", "01/03/2026", "10,000.00", "2,500.00", "", newAmount, "",
                                   "Shanghai", "Chennai", #2026-09-30#, "", "Ningbo", "", "Raise", "TF-P1", "TF-F1", "Cotton yarn", part, trans, 5001, Org)
    End Function

    <Fact>
    Public Sub BG_application_is_saved_submitted_answered_by_the_bank_and_deleted()
        ' Each test works on its own account id (5011 to 5019), so the tests do not disturb each
        ' other's rows.
        ClearBG(5011)
        Assert.Contains(CType(svc, IRequest).BindBgType(Org).Tables(0).Rows.Cast(Of DataRow)(), Function(r) CStr(r("BGTypeName")) = "Bid Bond")
        SaveBG(5011, "TFBG11A", 25000D)
        SaveBG(5011, "TFBG11B", 1000D)
        Dim id = BGId(5011, "TFBG11A")
        Assert.Equal(id, SaveBG(5011, "TFBG11A", 30000D, id))
        Dim row = svc.LoadBGApplication(id, Org).Tables(0).Rows(0)
        Assert.Equal(30000D, CDec(row("GuranteeAmount")))
        Assert.Equal(3, CInt(row("BGType")))
        ' Both applications, TFBG11A and TFBG11B, are listed under the account.
        Assert.Equal(2, svc.SearchBGApplication(5011, Org).Tables(0).Rows.Count)

        ' The test expects 1 when the third argument is empty and 0 when it carries the id. Only
        ' the call with the id puts the application in the bank's grid.
        Assert.Equal(1, svc.SubmitBG(CStr(id), 5001, "", Org))
        Assert.DoesNotContain(id, Ids(svc.Get_BgGridCount(Org).Tables(0), "BGApplicationId"))
        Assert.Equal(0, svc.SubmitBG(CStr(id), 5001, CStr(id), Org))
        Assert.Contains(id, Ids(svc.Get_BgGridCount(Org).Tables(0), "BGApplicationId"))
        Assert.Equal("Submitted", svc.Load_BGDetails(id, Org).Tables(0).Rows(0)("Status"))

        ' A rejection removes the application from the pending grid, puts it in the message grid
        ' with its remarks, and adds "Rejected" after "Submitted" in the history.
        Assert.Equal(0, svc.SaveBGBankMessage(id, False, "Margin short", 5002, CStr(id), Org))
        Assert.DoesNotContain(id, Ids(svc.Get_BgGridCount(Org).Tables(0), "BGApplicationId"))
        Dim message = svc.GetMessage_BgGridCount(Org).Tables(0).Select("BGApplicationId = " & id)(0)
        Assert.Equal("Margin short", message("Remarks"))
        Assert.False(CBool(message("IsAccepted")))
        Assert.Equal({"Submitted", "Rejected"}, svc.Load_BgHistoryDeatils(CStr(id), Org).Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Action"))))

        ' Only an application not yet submitted can be deleted.
        Dim other = BGId(5011, "TFBG11B")
        svc.DeleteBGApplication(id, Org)
        svc.DeleteBGApplication(other, Org)
        ' Only the submitted application survives the two deletes.
        Assert.Equal({id}, Ids(svc.SearchBGApplication(5011, Org).Tables(0), "BGApplicationId"))
    End Sub

    <Fact>
    Public Sub SG_application_is_saved_submitted_answered_by_the_bank_and_deleted()
        ClearSG(5012)
        SaveSG(5012, "TFBL12A", "Hansa Lines", "V12", "Hansa Shipping", "USD", #2026-03-01#, 40000D)
        SaveSG(5012, "TFBL12B", "Hansa Lines", "V12", "Hansa Shipping", "USD", #2026-03-01#, 100D)
        Dim id = SGId(5012, "TFBL12A")
        Assert.Equal(id, SaveSG(5012, "TFBL12A", "Hansa Lines", "V12", "Hansa Shipping", "USD", #2026-03-01#, 42000D, id))
        Dim row = svc.LoadSGApplication(id, Org).Tables(0).Rows(0)
        Assert.Equal(42000D, CDec(row("GoodsAmount")))
        Assert.True(CBool(row("IsLetterOfCredit")))
        Assert.Equal("TFLC-DOC", row("ShippingDocumentNo"))
        Assert.Equal(2, svc.SearchSGApplication(5012, Org).Tables(0).Rows.Count)

        Assert.Equal(1, svc.SubmitSG(CStr(id), 5001, "", Org))
        ' As with guarantees, only the call carrying the id puts the application in the grid.
        Assert.Equal(0, svc.SubmitSG(CStr(id), 5001, CStr(id), Org))
        Assert.Contains(id, Ids(svc.Get_SgGridCount(Org).Tables(0), "SGApplicationId"))
        Assert.Equal("Submitted", svc.Load_SGDetails(CStr(id), Org).Tables(0).Rows(0)("Status"))

        ' An accepted message also removes the application from the pending grid.
        Assert.Equal(0, svc.SaveSGBankMessage(id, True, "Cleared", 5002, CStr(id), Org))
        Assert.DoesNotContain(id, Ids(svc.Get_SgGridCount(Org).Tables(0), "SGApplicationId"))
        Dim message = svc.GetSgMessage_GridCount(Org).Tables(0).Select("SGApplicationId = " & id)(0)
        Assert.Equal("Cleared", message("Remarks"))
        Assert.True(CBool(message("IsAccepted")))

        svc.DeleteSGApplication(id, Org)
        svc.DeleteSGApplication(SGId(5012, "TFBL12B"), Org)
        Assert.Equal({id}, Ids(svc.SearchSGApplication(5012, Org).Tables(0), "SGApplicationId"))
    End Sub

    <Fact>
    Public Sub LC_is_submitted_answered_and_summed_into_the_outstanding_amount()
        ClearLC(5130, 5139)
        ClearBG(5013)
        AddLC(5131, 5013, 10000D, "USD", #2099-12-31#, "Saved")
        ' LC 5131 is still "Saved", so it counts only after the bank accepts it below. LC 5133 has
        ' expired and LC 5134 is in EUR.
        AddLC(5132, 5013, 5000D, "USD", #2099-12-31#, "Accepted")
        AddLC(5133, 5013, 9000D, "USD", #2020-12-31#, "Accepted")
        AddLC(5134, 5013, 2000D, "EUR", #2099-12-31#, "Accepted")
        ' For LC 5132 the passed amendment of 7000 replaces its 5000, and the unpassed 9900 is
        ' ignored.
        Db.Exec("INSERT INTO LCAmendment (LCApplicationId, NewLCAmount, IsPassed) VALUES (5132, 7000, 1), (5132, 9900, 0)")
        Db.Exec("INSERT INTO BGApplication (AccountId, BGNo, GuranteeAmount, Currency, ExpiryDate, Status) VALUES (5013, 'TFBG13', 800, 'USD', '2099-01-01', 'Accepted')")

        Assert.Equal("TF5131", svc.Load_LcDetails("5131", Org).Tables(0).Rows(0)("LCApplicationNo"))
        Assert.Equal(1, svc.SubmitLc("5131", 5001, "", Org))
        Assert.Equal(0, svc.SubmitLc("5131", 5001, "5131", Org))
        Assert.Contains(5131, Ids(svc.Get_LcGridCount(Org).Tables(0), "LCApplicationId"))
        Assert.Equal("Submitted", svc.Load_OngoingTasks(Org).Tables(0).Select("ProductCode = 'LC' AND ApplicationId = 5131")(0)("Status"))

        Assert.Equal(0, svc.saveLCBankMessage(5131, True, "Confirmed", 5002, "5131", Org))
        Assert.DoesNotContain(5131, Ids(svc.Get_LcGridCount(Org).Tables(0), "LCApplicationId"))
        ' Once answered, the LC is gone from the ongoing tasks.
        Assert.Empty(svc.Load_OngoingTasks(Org).Tables(0).Select("ProductCode = 'LC' AND ApplicationId = 5131"))

        ' Accepted and unexpired only, each LC at its latest passed amendment: 10000 + 7000 USD, 2000 EUR; the BG apart.
        Dim outstanding = svc.Load_OutstandingAmount(5013, Org).Tables(0).Rows.Cast(Of DataRow)().
            Select(Function(r) r("ProductCode") & " " & r("CurrencyCode") & " " & CDec(r("OutstandingAmount")).ToString("0.00"))
        ' The rows come back ordered by product and then currency.
        Assert.Equal({"BG USD 800.00", "LC EUR 2000.00", "LC USD 17000.00"}, outstanding)
    End Sub

    <Fact>
    Public Sub LC_amendment_is_stored_listed_loaded_updated_and_deleted()
        ClearLC(5140, 5149)
        AddLC(5141, 5014, 10000D, "USD", #2099-12-31#, "Accepted")
        Db.Exec("INSERT INTO LCAmendment (LCApplicationId, NewLCAmount, IsPassed) VALUES (5141, 9000, 1)")
        ' New amendments return 0. The listing below expects only this saved amendment, not the
        ' passed one inserted directly.
        Assert.Equal(0, SaveLCAmendment(0, 5141, ""))
        Dim listed = svc.GetLCAmendment(5014, Org).Tables(0)
        Assert.Equal(1, listed.Rows.Count)
        Assert.Equal(12500D, CDec(listed.Rows(0)("NewLCAmount")))
        Dim id = CInt(listed.Rows(0)("LCAmendmentId"))

        ' An explicit "11,000.00" replaces the computed amount, and the expiry string "31/12/2027"
        ' is read back as that day.
        SaveLCAmendment(id, 5141, "11,000.00")
        Dim row = svc.Load_LCAmendment(id, Org).Tables(0).Rows(0)
        Assert.Equal(11000D, CDec(row("NewLCAmount")))
        Assert.Equal(#2027-12-31#, CDate(row("NewLCExpiryDate")))
        Assert.Equal("Ningbo", row("NewPlaceOfLoading"))
        ' The default part flag "0" reads back false and the transshipment flag "1" reads back
        ' true; the next save flips both.
        Assert.False(CBool(row("IsPartShipments")))
        Assert.True(CBool(row("IsTransshipment")))
        SaveLCAmendment(id, 5141, "11,000.00", "True", "False")
        row = svc.Load_LCAmendment(id, Org).Tables(0).Rows(0)
        Assert.True(CBool(row("IsPartShipments")))
        Assert.False(CBool(row("IsTransshipment")))
        Assert.Equal(1, svc.GetLCAmendment(5014, Org).Tables(0).Rows.Count)
        ' Load_ByGrid returns the LC's own amount of 10000, unchanged by the amendments.
        Dim lc = svc.Load_ByGrid(5141, Org).Tables(0).Rows(0)
        Assert.Equal("TF5141", lc("LCApplicationNo"))
        Assert.Equal(10000D, CDec(lc("Amount")))

        ' LC 5149 was never added, so the save throws.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() SaveLCAmendment(0, 5149, ""))
        Assert.Contains("No such letter of credit", ex.Message)

        svc.DeleteLcAmendment("5141", CStr(id), Org)
        Assert.Empty(svc.Load_LCAmendment(id, Org).Tables(0).Rows)
        Assert.Empty(svc.GetLCAmendment(5014, Org).Tables(0).Rows)
    End Sub

    <Fact>
    Public Sub LC_amendment_request_is_stored_once_per_LC_and_date()
        ClearLC(5150, 5159)
        ' Request children are deleted before hd_Request because the join finds them through it.
        Db.Exec("DELETE a FROM hd_RequestLCAmendment a JOIN hd_Request r ON r.RequestId = a.RequestId WHERE r.AccountId = 5015")
        Db.Exec("DELETE FROM hd_Request WHERE AccountId = 5015")
        AddLC(5151, 5015, 8000D, "USD", #2099-06-30#, "Accepted")
        AddLC(5152, 5015, 3000D, "USD", #2099-06-30#, "Accepted")
        Assert.Equal({"TF5151", "TF5152"}, svc.loadLCNumber(5015, Org).Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("LCApplicationNo"))).OrderBy(Function(n) n))
        Dim lc = svc.load_lcapplicationid("TF5151", Org).Tables(0).Rows(0)
        Assert.Equal(8000D, CDec(lc("amount")))
        Assert.Equal(#2099-06-30#, CDate(lc("lcexpirydate")))
        Assert.Equal(5151, CInt(lc("lcapplicationid")))

        Dim id = svc.Save_LCAmendment(5015, 5015, 5151, "TF5151", "2026-04-01", Org, 0, "Extend expiry", 0)
        Assert.True(id > 0)
        ' Only one request is allowed per LC and date: the same date returns 0, and the next day
        ' gets a new, larger id. LC amendment requests are stored as type 8.
        Assert.Equal(0, svc.Save_LCAmendment(5015, 5015, 5151, "TF5151", "2026-04-01", Org, 0, "Again", 0))
        Assert.True(svc.Save_LCAmendment(5015, 5015, 5151, "TF5151", "2026-04-02", Org, 0, "Next day", 0) > id)
        Assert.Equal(8, CInt(Db.Scalar("SELECT RequestType FROM hd_Request WHERE RequestId = @p0", id)))
        Dim row = svc.GetLCAmendmentRequestDetails(id).Tables(0).Rows(0)
        Assert.Equal("LC Amendment Pending", row("statustext"))
        Assert.Equal("TF5151", row("lcapplicationno"))
        Assert.Equal(5015, CInt(row("AccountId")))
    End Sub

    <Fact>
    Public Sub SG_amendment_is_saved_listed_loaded_and_deleted()
        ClearSG(5016)
        SaveSG(5016, "TFBL16", "Hansa Lines", "V16", "Hansa Shipping", "USD", #2026-03-01#, 40000D)
        Dim sg = SGId(5016, "TFBL16")
        Assert.Equal("TFBL16", svc.Load_BySGGrid(CStr(sg), Org).Tables(0).Rows(0)("BillOfLadingNo"))
        ' A new SG amendment returns 0, so its id is read from the search. An update returns that
        ' same id.
        Assert.Equal(0, svc.SaveSGAmendment(0, CStr(sg), 40000D, 45, 45000D, "Steel coils, 45 t", 5001, Org))
        Dim id = CInt(svc.SearchSGAmendment(5016, Org).Tables(0).Rows(0)("SGAmendmentId"))
        Assert.Equal(id, svc.SaveSGAmendment(id, CStr(sg), 40000D, 50, 50000D, "Steel coils, 50 t", 5001, Org))
        Dim listed = svc.SearchSGAmendment(5016, Org).Tables(0)
        Assert.Equal(1, listed.Rows.Count)
        Dim row = svc.Load_SGAmendmentDetails(CStr(id), Org).Tables(0).Rows(0)
        Assert.Equal(50000D, CDec(row("NewSGAmount")))
        Assert.Equal(50, CInt(row("NewSGQty")))
        Assert.Equal("TFBL16", row("BillOfLadingNo"))

        ' The delete is tied to the SG application, so a wrong SG id leaves the amendment in
        ' place.
        svc.DeleteSGAmendment(CStr(id), CStr(sg + 1), Org)
        Assert.Equal(1, svc.SearchSGAmendment(5016, Org).Tables(0).Rows.Count)
        svc.DeleteSGAmendment(CStr(id), CStr(sg), Org)
        Assert.Empty(svc.SearchSGAmendment(5016, Org).Tables(0).Rows)
    End Sub

    <Fact>
    Public Sub BG_amendment_is_saved_listed_loaded_and_deleted_and_needs_an_amount_change()
        ClearBG(5017)
        SaveBG(5017, "TFBG17", 25000D)
        Dim bg = BGId(5017, "TFBG17")
        Assert.Equal("TFBG17", svc.Load_BGByGrid(bg, Org).Tables(0).Rows(0)("BGNo"))
        ' With neither an increase nor a decrease, the save returns 1 and stores no amendment.
        Assert.Equal(1, svc.Save_BGAmendment(0, CStr(bg), "TF Traders Ltd", "", "", 25000D, "", "", "", 100D, #2099-06-30#, 5001, Org))
        Assert.Empty(svc.Search_BGAmendment(5017, Org).Tables(0).Rows)

        ' The new amount is the original plus the increase when the form sends none.
        Assert.Equal(0, svc.Save_BGAmendment(0, CStr(bg), "TF Traders Ltd", "", "", 25000D, "5000", "", "", 100D, #2099-06-30#, 5001, Org))
        Dim id = CInt(svc.Search_BGAmendment(5017, Org).Tables(0).Rows(0)("BGAmendmentId"))
        Assert.Equal(30000D, CDec(svc.Load_BGAmendmentDetails(id, Org).Tables(0).Rows(0)("NewBGAmount")))
        ' The decrease "2000" gives 25000 − 2000 = 23000, and the update returns the amendment id.
        Assert.Equal(id, svc.Save_BGAmendment(id, CStr(bg), "TF Traders Ltd", "", "", 25000D, "", "2000", "", 150D, #2099-06-30#, 5001, Org))
        Dim row = svc.Load_BGAmendmentDetails(id, Org).Tables(0).Rows(0)
        Assert.Equal(23000D, CDec(row("NewBGAmount")))
        Assert.Equal("TF Traders Ltd", row("NewApplicantName"))
        Assert.Equal("TFBG17", row("BGNo"))
        Assert.Equal(1, svc.Search_BGAmendment(5017, Org).Tables(0).Rows.Count)

        svc.DeleteBGAmendment(id, bg, Org)
        Assert.Empty(svc.Search_BGAmendment(5017, Org).Tables(0).Rows)
    End Sub

    ''' <summary>
    ''' Account 5018 gets two LCs, two SGs and two guarantees that differ in every filtered field,
    ''' so each filter in the next test picks exactly one of a pair. LC 5183 matches LC 5182 but
    ''' belongs to account 5019 and must never be listed.
    ''' </summary>
    Private Sub SetUpInquiry()
        ClearLC(5180, 5189)
        ClearSG(5018)
        ClearBG(5018)
        AddLC(5181, 5018, 1000D, "USD", #2099-12-31#, "Saved", "Orient Mills", "TFR-A", True, #2026-05-10#)
        AddLC(5182, 5018, 2000D, "EUR", #2099-12-31#, "Saved", "Delta Cotton", "TFR-B", False, #2026-08-20#)
        AddLC(5183, 5019, 3000D, "EUR", #2099-12-31#, "Saved", "Delta Cotton", "TFR-B", False, #2026-08-20#)
        SaveSG(5018, "TFBL18A", "Hansa Lines", "V18A", "Hansa Shipping", "USD", #2026-03-01#, 100D)
        SaveSG(5018, "TFBL18B", "Nordic Carriers", "V18B", "Nordic Freight", "EUR", #2026-07-15#, 200D)
        SaveBG(5018, "TFBG18A", 300D)
        Db.Exec("INSERT INTO BGApplication (AccountId, ApplicantName, BGNo, Purpose, Beneficiary, Currency, GuranteeAmount, SanctionDate, ExpiryDate, Status) " &
                "VALUES (5018, 'Bay Builders', 'TFBG18B', 'Advance', 'City Council', 'EUR', 400, '2026-06-01', '2027-06-01', 'Saved')")
    End Sub

    <Fact>
    Public Sub Inquiries_list_the_accounts_applications_with_their_details_and_history()
        SetUpInquiry()
        Dim sg = SGId(5018, "TFBL18A")
        Dim bg = BGId(5018, "TFBG18A")
        ' Nothing for the import flag and empty strings mean no filter, so both LCs of account
        ' 5018 are listed in id order.
        Assert.Equal({5181, 5182}, Ids(svc.Load_LCInquiry(5018, Nothing, "", "", "", "", "", "", Org).Tables(0), "LCApplicationId"))
        Assert.Equal(2, svc.Load_SGInquiry(5018, "", "", "", "", "", "", "", "", Org).Tables(0).Rows.Count)
        Assert.Equal(2, svc.Load_BGInquiry(5018, "", "", "", "", "", "", "", "", "", "", Org).Tables(0).Rows.Count)

        Assert.Equal("TF5181", svc.Load_LcInquiryDeatils("5181", Org).Tables(0).Rows(0)("LCApplicationNo"))
        Assert.Equal("TFBL18A", svc.Load_SgInquiryDeatils(CStr(sg), Org).Tables(0).Rows(0)("BillOfLadingNo"))
        Assert.Equal("TFBG18A", svc.Load_BgInquiryDeatils(CStr(bg), Org).Tables(0).Rows(0)("BGNo"))

        ' Submitting with the id creates the history rows read below. LC 5182 was never submitted,
        ' so its history is empty.
        svc.SubmitLc("5181", 5001, "5181", Org)
        svc.SubmitSG(CStr(sg), 5001, CStr(sg), Org)
        svc.SubmitBG(CStr(bg), 5001, CStr(bg), Org)
        Assert.Equal("Submitted", svc.Load_LcHistoryDeatils("5181", Org).Tables(0).Rows(0)("Action"))
        Assert.Equal("Submitted", svc.Load_SgHistoryDeatils(CStr(sg), Org).Tables(0).Rows(0)("Action"))
        Assert.Equal(5001, CInt(svc.Load_BgHistoryDeatils(CStr(bg), Org).Tables(0).Rows(0)("UserId")))
        Assert.Empty(svc.Load_LcHistoryDeatils("5182", Org).Tables(0).Rows)
    End Sub

    <Fact>
    Public Sub Inquiries_filter_by_each_field_and_by_the_date_bounds()
        SetUpInquiry()
        Dim lc = Function(isImport As String, id As String, ref As String, beneficiary As String, currency As String, fromDate As String, toDate As String) _
            Ids(svc.Load_LCInquiry(5018, isImport, id, ref, beneficiary, currency, fromDate, toDate, Org).Tables(0), "LCApplicationId")
        Assert.Equal({5182}, lc(Nothing, "5182", "", "", "", "", ""))
        Assert.Equal({5181}, lc(Nothing, "", "TFR-A", "", "", "", ""))
        ' Partial values are expected to match here, as with "Delta", "Hansa" and "Hansa Ship"
        ' below.
        Assert.Equal({5182}, lc(Nothing, "", "", "Delta", "", "", ""))
        Assert.Equal({5182}, lc(Nothing, "", "", "", "EUR", "", ""))
        ' From and to bounds both equal to LC 5181's last shipment day still match it, so the
        ' bounds are inclusive.
        Assert.Equal({5181}, lc(Nothing, "", "", "", "", "2026-05-10", "2026-05-10"))
        ' "False" selects the non-import LC.
        Assert.Equal({5182}, lc("False", "", "", "", "", "", ""))

        Dim a = SGId(5018, "TFBL18A"), b = SGId(5018, "TFBL18B")
        Dim sg = Function(id As String, applicant As String, shipper As String, voyage As String, company As String, currency As String, fromDate As String, toDate As String) _
            Ids(svc.Load_SGInquiry(5018, id, applicant, shipper, voyage, company, currency, fromDate, toDate, Org).Tables(0), "SGApplicationId")
        Assert.Equal({b}, sg(CStr(b), "", "", "", "", "", "", ""))
        Assert.Empty(sg("", "Nobody", "", "", "", "", "", ""))
        Assert.Equal({a}, sg("", "", "Hansa", "", "", "", "", ""))
        Assert.Equal({b}, sg("", "", "", "V18B", "", "", "", ""))
        Assert.Equal({a}, sg("", "", "", "", "Hansa Ship", "", "", ""))
        Assert.Equal({b}, sg("", "", "", "", "", "EUR", "", ""))
        ' The upper bound equals B's shipping day and B is still included.
        Assert.Equal({b}, sg("", "", "", "", "", "", "2026-07-01", "2026-07-15"))

        Dim c = BGId(5018, "TFBG18A"), d = BGId(5018, "TFBG18B")
        Dim bg = Function(id As String, applicant As String, beneficiary As String, purpose As String, no As String, currency As String, fromSanction As String, toSanction As String, fromExpiry As String, toExpiry As String) _
            Ids(svc.Load_BGInquiry(5018, id, applicant, beneficiary, purpose, no, currency, fromSanction, toSanction, fromExpiry, toExpiry, Org).Tables(0), "BGApplicationId")
        Assert.Equal({d}, bg(CStr(d), "", "", "", "", "", "", "", "", ""))
        Assert.Equal({d}, bg("", "Bay", "", "", "", "", "", "", "", ""))
        Assert.Equal({c}, bg("", "", "Port", "", "", "", "", "", "", ""))
        Assert.Equal({d}, bg("", "", "", "Advance", "", "", "", "", "", ""))
        Assert.Equal({c}, bg("", "", "", "", "TFBG18A", "", "", "", "", ""))
        Assert.Equal({d}, bg("", "", "", "", "", "EUR", "", "", "", ""))
        ' Each range covers only one guarantee's sanction or expiry date.
        Assert.Equal({c}, bg("", "", "", "", "", "", "2026-01-01", "2026-01-31", "", ""))
        Assert.Equal({d}, bg("", "", "", "", "", "", "", "", "2027-01-01", "2027-12-31"))
    End Sub

End Class
