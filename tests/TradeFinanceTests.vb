''' <summary>R11–R18: trade finance of Request.svc (guarantees, letters of credit, amendments, inquiry) on the stand-in.</summary>
Public Class TradeFinanceTests

    Private Const Org As Integer = 1
    Private ReadOnly svc As New Request()

    Private Shared Function Ids(table As DataTable, column As String) As List(Of Integer)
        Return table.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r(column))).ToList()
    End Function

    Private Function SaveBG(accountId As Integer, bgNo As String, amount As Decimal, Optional id As Integer = 0) As Integer
        Return svc.SaveBgApplication(accountId, "TF Traders", "1 Quay St", 500000, #2026-01-10#, #2099-01-10#, bgNo, "3", 3, amount,
                                     "Tender", "Port Authority", "USD", "", 5001, id, Org, #2026-01-15#, #2026-12-31#, #2027-01-01#, #2027-01-31#)
    End Function

    Private Function BGId(accountId As Integer, bgNo As String) As Integer
        Return CInt(svc.SearchBGApplication(accountId, Org).Tables(0).Select("BGNo = '" & bgNo & "'")(0)("BGApplicationId"))
    End Function

    Private Function SaveSG(accountId As Integer, billNo As String, shipper As String, voyage As String, company As String, currency As String,
                            shipped As Date, amount As Decimal, Optional id As Integer = 0) As Integer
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

    <Fact>
    Public Sub R11_BG_application_is_saved_submitted_answered_by_the_bank_and_deleted()
        Db.Exec("DELETE h FROM LCHistory h JOIN BGApplication b ON h.ProductCode = 'BG' AND h.ApplicationId = b.BGApplicationId WHERE b.AccountId = 5011")
        Db.Exec("DELETE FROM BGApplication WHERE AccountId = 5011")
        Assert.Contains(CType(svc, IRequest).BindBgType(Org).Tables(0).Rows.Cast(Of DataRow)(), Function(r) CStr(r("BGTypeName")) = "Bid Bond")
        SaveBG(5011, "TFBG11A", 25000D)
        SaveBG(5011, "TFBG11B", 1000D)
        Dim id = BGId(5011, "TFBG11A")
        Assert.Equal(id, SaveBG(5011, "TFBG11A", 30000D, id))
        Dim row = svc.LoadBGApplication(id, Org).Tables(0).Rows(0)
        Assert.Equal(30000D, CDec(row("GuranteeAmount")))
        Assert.Equal(3, CInt(row("BGType")))
        Assert.Equal(2, svc.SearchBGApplication(5011, Org).Tables(0).Rows.Count)

        Assert.Equal(1, svc.SubmitBG(CStr(id), 5001, "", Org))
        Assert.DoesNotContain(id, Ids(svc.Get_BgGridCount(Org).Tables(0), "BGApplicationId"))
        Assert.Equal(0, svc.SubmitBG(CStr(id), 5001, CStr(id), Org))
        Assert.Contains(id, Ids(svc.Get_BgGridCount(Org).Tables(0), "BGApplicationId"))
        Assert.Equal("Submitted", svc.Load_BGDetails(id, Org).Tables(0).Rows(0)("Status"))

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
        Assert.Equal({id}, Ids(svc.SearchBGApplication(5011, Org).Tables(0), "BGApplicationId"))
    End Sub

    <Fact>
    Public Sub R12_SG_application_is_saved_submitted_answered_by_the_bank_and_deleted()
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
        Assert.Equal(0, svc.SubmitSG(CStr(id), 5001, CStr(id), Org))
        Assert.Contains(id, Ids(svc.Get_SgGridCount(Org).Tables(0), "SGApplicationId"))
        Assert.Equal("Submitted", svc.Load_SGDetails(CStr(id), Org).Tables(0).Rows(0)("Status"))

        Assert.Equal(0, svc.SaveSGBankMessage(id, True, "Cleared", 5002, CStr(id), Org))
        Assert.DoesNotContain(id, Ids(svc.Get_SgGridCount(Org).Tables(0), "SGApplicationId"))
        Dim message = svc.GetSgMessage_GridCount(Org).Tables(0).Select("SGApplicationId = " & id)(0)
        Assert.Equal("Cleared", message("Remarks"))
        Assert.True(CBool(message("IsAccepted")))

        svc.DeleteSGApplication(id, Org)
        svc.DeleteSGApplication(SGId(5012, "TFBL12B"), Org)
        Assert.Equal({id}, Ids(svc.SearchSGApplication(5012, Org).Tables(0), "SGApplicationId"))
    End Sub

End Class
