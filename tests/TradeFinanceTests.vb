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

End Class
