''' <summary>AppGlobal.svc. Own rows use ids 6000–6999.</summary>
Public Class AppGlobalTests

    ''' <summary>Client 6000 with account 6000 (head 6000, account type 6001) of login 6000 (module 2); login 6001 has no module.</summary>
    Private Shared Sub Customer()
        ' REPLACE INTO overwrites rows with the same keys, so Customer can run at the start of
        ' several tests without duplicate-key failures.
        Db.Exec("REPLACE INTO g_GlobalClient (ClientId, AddressId, ClientName) VALUES (6000, 6000, 'Asha Appglobal')")
        Db.Exec("REPLACE INTO g_AccountHead (AccountHeadId, HeadName, AccountTypeCode, currencyid) VALUES (6000, 'Savings 6000', 6001, 1)")
        Db.Exec("REPLACE INTO b_Account (AccountId, AccountNumberForDisplay, AccountHeadId, orgelementid, GlobalClientId, Balance) VALUES (6000, 'AG-6000', 6000, 1, 6000, 1234.50)")
        ' Login 6001 gets a NULL ModuleId so GetModuleName has a login without a module, and it
        ' gets no hd_LoginAccount row, so its menu list comes back empty.
        Db.Exec("REPLACE INTO hd_Login (LoginId, LoginName, ClientId, OrgElementId, ModuleId) VALUES (6000, 'appglobal6000', 6000, 1, 2), (6001, 'appglobal6001', 6000, 1, NULL)")
        Db.Exec("REPLACE INTO hd_LoginAccount (LoginId, AccountId, OrgElementId) VALUES (6000, 6000, 1)")
    End Sub

    <Fact>
    Public Sub GetSysMessages_lists_the_message_codes_and_texts()
        ' MSG002 is not inserted here; the test relies on it already being in the database.
        Dim rows = New AppGlobal().GetSysMessages().Tables(0).Rows.Cast(Of DataRow)()
        Assert.Contains(rows, Function(r) CStr(r("MessageCode")) = "MSG002" AndAlso CStr(r("MessageText")).Contains("session has expired"))
    End Sub

    <Fact>
    Public Sub GetAccountBasicDetails_gives_number_head_customer_and_balance()
        Customer()
        ' Org element 1 makes the service look up the branch connection through
        ' GetConnectionString before it reads the account.
        Dim rows = New AppGlobal().GetAccountBasicDetails(6000, 1).Tables(0).Rows
        Assert.Equal(1, rows.Count)
        Assert.Equal("AG-6000", rows(0)("AccountNumberForDisplay"))
        Assert.Equal("Savings 6000", rows(0)("HeadName"))
        Assert.Equal("Asha Appglobal", rows(0)("ClientName"))
        Assert.Equal(1234.5D, CDec(rows(0)("Balance")))
    End Sub

    ''' <summary>Menu 6000 has children 6001 (type 6001) and 6002 (type 6002); 6003 (type 6001) is a grandchild.</summary>
    <Fact>
    Public Sub GetMenus_and_GetMenusByLoginUser_give_the_children_the_account_type_may_use()
        Customer()
        Db.Exec("REPLACE INTO hd_Menu (MenuId, ParentMenuId, MenuName, PageUrl, SortOrder) VALUES (6000, NULL, 'Top', '', 1), (6001, 6000, 'Mine', 'a.aspx', 1), (6002, 6000, 'Other', 'b.aspx', 2), (6003, 6001, 'Deep', 'c.aspx', 1)")
        Db.Exec("REPLACE INTO hd_MenuAccountType (MenuId, AccountTypeCode) VALUES (6001, 6001), (6002, 6002), (6003, 6001)")
        ' Ids are taken in row order, so Assert.Equal also checks the order in which the procedure
        ' returns them.
        Dim ids = Function(ds As DataSet) ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("MenuId"))).ToArray()
        ' Menu 6003 also matches type 6001 but sits under 6001, so only direct children of menu
        ' 6000 are expected.
        Assert.Equal({6001}, ids(New AppGlobal().GetMenus(6000, 6001)))
        Assert.Equal({6002}, ids(New AppGlobal().GetMenus(6000, 6002)))
        ' Login 6000's account 6000 has head 6000 of type 6001, which is why it sees the same
        ' single menu as type 6001 above.
        Assert.Equal({6001}, ids(New AppGlobal().GetMenusByLoginUser(6000, 6000)))
        Assert.Empty(ids(New AppGlobal().GetMenusByLoginUser(6000, 6001)))
    End Sub

    <Fact>
    Public Sub GetModuleName_gives_the_logins_module_or_nothing()
        Customer()
        Assert.Equal("Internet Banking", New AppGlobal().GetModuleName(6000))
        Assert.Equal("", New AppGlobal().GetModuleName(6001))
    End Sub

    <Fact>
    Public Sub GetClientEmailConfig_gives_the_one_configuration_row()
        Db.Exec("REPLACE INTO hd_emailconfig (EmailConfigId, EmailId, SmtpClient, PortNumber) VALUES (6000, 'ib6000@bank.test', '127.0.0.1', 2525)")
        Try
            Dim rows = New AppGlobal().GetClientEmailConfig().Tables(0).Rows
            Assert.Equal(1, rows.Count)
            ' Other configuration rows may have lower ids, so the expected row is the lowest id in
            ' the table, not necessarily the 6000 row added above.
            Assert.Equal(CInt(Db.Scalar("SELECT MIN(EmailConfigId) FROM hd_emailconfig")), CInt(rows(0)("EmailConfigId")))
        Finally
            ' Row 6000 is removed even when an assertion fails, so other tests that read the
            ' e-mail configuration find the table as before.
            Db.Exec("DELETE FROM hd_emailconfig WHERE EmailConfigId = 6000")
        End Try
    End Sub

End Class
