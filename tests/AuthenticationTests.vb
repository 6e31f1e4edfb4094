Imports System.Text.RegularExpressions

''' <summary>Authentication.svc against the database stand-in and the mail sink on 127.0.0.1:2525.</summary>
Public Class AuthenticationTests

    ' A login of the tests' own (LoginId = CustomerId = ClientId = id, branch 1), with its passwords stored as Encrypt's bytes.
    Private Shared Sub NewLogin(id As Integer, name As String, pwd As String, tranPwd As String)
        ' Links of sub-users (logins whose ParentLoginId is this id) go first, because once the
        ' next statement deletes those logins the subquery can no longer find them.
        Db.Exec("DELETE FROM hd_LoginAccount WHERE LoginId IN (SELECT LoginId FROM hd_Login WHERE ParentLoginId = @p0)", id)
        ' Matching on LoginName as well clears a login of another id that holds the name, so the
        ' insert below cannot collide with it.
        Db.Exec("DELETE FROM hd_Login WHERE LoginId = @p0 OR LoginName = @p1 OR ParentLoginId = @p0", id, name)
        Db.Exec("DELETE FROM hd_LoginAccount WHERE LoginId = @p0", id)
        ' Clearing the access log lets the tests count sign-ins from zero.
        Db.Exec("DELETE FROM hd_AccessLog WHERE LoginId = @p0", id)
        Db.Exec("INSERT INTO hd_Login (LoginId, CustomerId, LoginName, Password, TranPassword, ClientId, OrgElementId) VALUES (@p0, @p0, @p1, @p2, @p3, @p0, 1)",
                id, name, Tssipl.SecurityHelper.Cryptography.Encrypt(pwd), Tssipl.SecurityHelper.Cryptography.Encrypt(tranPwd))
    End Sub

    ' A client with an address holding the e-mail and mobile number.
    Private Shared Sub NewClient(id As Integer, email As String, mobile As String)
        Db.Exec("REPLACE INTO b_Address (AddressId, Email, Mobile) VALUES (@p0, @p1, @p2)", id, email, mobile)
        Db.Exec("REPLACE INTO g_GlobalClient (ClientId, AddressId, ClientName) VALUES (@p0, @p0, 'au client')", id)
        ' Earlier forgot-password rows and attempts are removed so a test's first request is
        ' treated as new and its attempt count starts at one; the attempt table is matched on the
        ' id written as text.
        Db.Exec("DELETE FROM hd_ForgetPassword WHERE CustomerId = @p0", id)
        Db.Exec("DELETE FROM hd_ForgotPwdAttempt WHERE LoginName = @p0", id.ToString())
    End Sub

    Private Shared Function SignIn(name As String, pwd As String) As DataRow
        ' Returns the first row of AuthDataTable; a refused sign-in throws instead, which the
        ' tests catch with Assert.ThrowsAny.
        Return New Authentication().Authenticate(name, pwd, "au-session", "au-test").Tables("AuthDataTable").Rows(0)
    End Function

    ' The part of the sink's log from the given text on (the sink writes to <repo root>/.run/mail.log).
    Private Shared Function MailFrom(marker As String) As String
        ' Walks up from the test binaries' folder to the first folder that holds test.sh, which is
        ' taken as the repository root.
        Dim dir = New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not IO.File.Exists(IO.Path.Combine(dir.FullName, "test.sh"))
            dir = dir.Parent
        End While
        ' Polls up to 50 times, 100 ms apart, because the sink may write the message after the
        ' send call returns; after that it gives "", so a password regex finds nothing and the
        ' following sign-in fails.
        For i = 1 To 50
            ' FileShare.ReadWrite lets the log be read while the sink still has it open for
            ' writing.
            Using reader As New IO.StreamReader(New IO.FileStream(IO.Path.Combine(dir.FullName, ".run", "mail.log"), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
                Dim text = reader.ReadToEnd()
                Dim at = text.IndexOf(marker)
                ' The marker counts only once its message is complete, meaning an END MESSAGE
                ' follows it; the text returned stops just before that line.
                If at >= 0 AndAlso text.IndexOf("END MESSAGE", at) > 0 Then Return text.Substring(at, text.IndexOf("END MESSAGE", at) - at)
            End Using
            Threading.Thread.Sleep(100)
        Next
        Return ""
    End Function

    <Fact>
    Public Sub Authenticate_signs_in_logs_the_access_and_refuses_a_wrong_password()
        NewLogin(1001, "au1001", "Secret11", "Tran1111")
        Dim row = SignIn("au1001", "Secret11")
        Assert.Equal("1001", row("userId").ToString())
        Assert.Equal("1001", row("ClientId").ToString())
        Assert.Equal("1", row("OrgElementId").ToString())
        Assert.Equal("BankHoConnectionString", row("BranchConnectionStringName"))
        Assert.NotEqual("", row("IsNeverChangedPwd").ToString())
        ' The first successful sign-in has no earlier access to report, so the last-login time is
        ' DBNull.
        Assert.Equal(DBNull.Value, row("userLastLogInTime"))
        Assert.Equal(1L, Db.Scalar("SELECT COUNT(*) FROM hd_AccessLog WHERE LoginId = 1001"))
        ' The second sign-in adds a second access-log row and now reports the first one as its
        ' last login.
        Assert.NotEqual(DBNull.Value, SignIn("au1001", "Secret11")("userLastLogInTime"))

        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() SignIn("au1001", "Wrong111"))
        Assert.Equal("Invalid login name or password.", ex.Message)
        ' The count stays at 2: the two successful sign-ins were logged, but the refused one was
        ' not.
        Assert.Equal(2L, Db.Scalar("SELECT COUNT(*) FROM hd_AccessLog WHERE LoginId = 1001"))

        ' CheckTran 1 checks the transaction password instead
        Call New Authentication().AuthenticateTranPwd("au1001", "Tran1111", "s", "i", 1)
        ' The sign-in password is refused for a transaction check, with the same message as a
        ' wrong sign-in password.
        ex = Assert.ThrowsAny(Of Exception)(Sub() Call New Authentication().AuthenticateTranPwd("au1001", "Secret11", "s", "i", 1))
        Assert.Equal("Invalid login name or password.", ex.Message)
    End Sub

    <Fact>
    Public Sub GetHdAccountsAndMenus_gives_the_active_accounts_their_menus_and_refuses_a_login_without_one()
        Db.Exec("REPLACE INTO g_AccountHead (AccountHeadId, HeadName, AccountTypeCode, currencyid) VALUES (1001, 'au Savings', 1, 1), (1002, 'au Loan', 81, 1)")
        ' Accounts 1001 and 1002 are active on org element 1, 1003 is inactive, and 1004 is active
        ' on org element 2; all four belong to client 1002.
        Db.Exec("REPLACE INTO b_Account (AccountId, AccountNumberForDisplay, AccountHeadId, orgelementid, GlobalClientId, Balance, IsActive) VALUES " &
                "(1001, 'AU-1001', 1001, 1, 1002, 500, 1), (1002, 'AU-1002', 1002, 1, 1002, 0, 1), (1003, 'AU-1003', 1001, 1, 1002, 0, 0), (1004, 'AU-1004', 1001, 2, 1002, 70, 1)")
        NewLogin(1002, "au1002", "Secret11", "Tran1111")
        ' Account 1001 is the host account; the other three links test which accounts get listed.
        Db.Exec("INSERT INTO hd_LoginAccount (LoginId, AccountId, OrgElementId, IsHostAccount) VALUES (1002, 1001, 1, 1), (1002, 1002, 1, 0), (1002, 1003, 1, 0), (1002, 1004, 2, 0)")

        Dim ds = New Authentication().GetHdAccountsAndMenus(1002)
        Assert.Equal("1001", ds.Tables("host").Rows(0)("HostAccountId"))
        Assert.Equal("1", ds.Tables("host").Rows(0)("HostAccountTypeCode"))
        ' each account once, under its own org element (single-DB mode)
        Assert.Equal({1001, 1002, 1004}, ds.Tables("Account").Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("AccountId"))))
        ' The inactive account 1003 is left out while 1004 on org element 2 stays, and the first
        ' row is 1001 with the balance of 500 set above.
        Assert.Equal(500D, CDec(ds.Tables("Account").Rows(0)("Balance")))
        Dim menus = ds.Tables("Menu").Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("MenuName"))).ToList()
        Assert.Contains("Account Summary", menus)
        Assert.Contains("Loan Details", menus)
        ' The linked heads give account types 1 and 81 only, so no menu for type 2 may appear.
        Assert.DoesNotContain(ds.Tables("Menu").Rows.Cast(Of DataRow)(), Function(r) CInt(r("AccountTypeCode")) = 2)
        Assert.Equal(2, ds.Tables("MenuDefault").Rows.Count)

        NewLogin(1003, "au1003", "Secret11", "Tran1111")
        ' Login 1003's only account is the inactive 1003, which is what makes
        ' GetHdAccountsAndMenus refuse it.
        Db.Exec("INSERT INTO hd_LoginAccount (LoginId, AccountId, OrgElementId, IsHostAccount) VALUES (1003, 1003, 1, 1)")
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Call New Authentication().GetHdAccountsAndMenus(1003))
        Assert.Equal("Your Account is not active please contact to branch.", ex.Message)
    End Sub

    <Fact>
    Public Sub GetLoginPloicy_gives_the_newest_policy_in_force()
        ' A policy dated 2099 is not in force yet, so the policy returned must be a different one;
        ' the Finally removes it so it cannot affect later runs.
        Db.Exec("REPLACE INTO hd_LoginPolicy (LoginPolicyId, ApplicableDate, MinPasswordLength, MaxPasswordLength, MinAlphabets, MinNumerics, MinSpecialChars) VALUES (1001, '2099-01-01', 12, 20, 1, 1, 1)")
        Try
            Dim rows = New Authentication().GetLoginPloicy().Tables(0).Rows
            Assert.Equal(1, rows.Count)
            Assert.NotEqual(1001, CInt(rows(0)("LoginPolicyId")))
            Assert.True(CDate(rows(0)("ApplicableDate")) <= Now)
        Finally
            Db.Exec("DELETE FROM hd_LoginPolicy WHERE LoginPolicyId = 1001")
        End Try
    End Sub

    <Fact>
    Public Sub ValidateAndUpdatePassword_changes_either_password_and_ValidateLoginAndPwdUpdateBoth_changes_both()
        NewLogin(1004, "au1004", "Old1pass", "Tran1pass")
        Dim err As String = Nothing
        Dim auth As New Authentication()
        ' False changes the sign-in password and True (below) changes the transaction password;
        ' err receives the refusal text.
        Assert.True(auth.ValidateAndUpdatePassword(False, "1004", "Old1pass", "New2pass", "New2pass", err, "1"))
        Assert.Equal("1004", SignIn("au1004", "New2pass")("userId").ToString())
        Assert.True(auth.ValidateAndUpdatePassword(True, "1004", "Tran1pass", "Tran2pass", "Tran2pass", err, "1"))
        auth.AuthenticateTranPwd("au1004", "Tran2pass", "s", "i", 1)

        Dim relation As Integer
        ' Changes both passwords in one call; relation reports which of the two was refused, as
        ' the next test shows.
        Assert.True(auth.ValidateLoginAndPwdUpdateBoth("1004", "New2pass", "New3pass", "New3pass", "Tran2pass", "Tran3pass", "Tran3pass", err, relation, "1"))
        SignIn("au1004", "New3pass")
        auth.AuthenticateTranPwd("au1004", "Tran3pass", "s", "i", 1)
        ' After a change, the never-changed flag is 0.
        Assert.Equal(0, CInt(Db.Scalar("SELECT IsNeverChangedPwd FROM hd_Login WHERE LoginId = 1004")))
    End Sub

    <Fact>
    Public Sub Password_changes_are_refused_for_a_wrong_old_password_a_mismatch_and_the_policy()
        NewLogin(1004, "au1004", "Old1pass", "Tran1pass")
        Dim auth As New Authentication()
        ' Each case gives the old, new and confirmation passwords and the expected message, and
        ' each one fails a different check: wrong old password, mismatch, fewer than 8 characters
        ' ("Ne2"), and no digit ("Newpassw" is 8 letters).
        Dim cases = {({"Bad1pass", "New2pass", "New2pass"}, "Invalid old password."),
                     ({"Old1pass", "New2pass", "New2pasz"}, "Password confirmation does not match."),
                     ({"Old1pass", "Ne2", "Ne2"}, "Password must have at least 8 characters."),
                     ({"Old1pass", "Newpassw", "Newpassw"}, "Password must have at least 1 digits.")}
        For Each c In cases
            Dim err As String = Nothing
            Assert.False(auth.ValidateAndUpdatePassword(False, "1004", c.Item1(0), c.Item1(1), c.Item1(2), err, "1"))
            Assert.Equal(c.Item2, err)
        Next
        ' Signing in with the old password shows that none of the refused calls changed it.
        SignIn("au1004", "Old1pass")

        ' ValidateLoginAndPwdUpdateBoth says which password was refused
        Dim err2 As String = Nothing
        Dim relation As Integer
        ' A wrong old sign-in password gives relation 1, and a wrong old transaction password
        ' gives 2.
        Assert.False(auth.ValidateLoginAndPwdUpdateBoth("1004", "Bad1pass", "New2pass", "New2pass", "Tran1pass", "Tran2pass", "Tran2pass", err2, relation, "1"))
        Assert.Equal(1, relation)
        Assert.False(auth.ValidateLoginAndPwdUpdateBoth("1004", "Old1pass", "New2pass", "New2pass", "Bad1pass", "Tran2pass", "Tran2pass", err2, relation, "1"))
        Assert.Equal(2, relation)
        Assert.Equal("Invalid old password.", err2)
        ' Neither refused call changed the sign-in password.
        SignIn("au1004", "Old1pass")
    End Sub

    <Fact>
    Public Sub GetAccessLogs_lists_the_sign_ins_of_a_login()
        NewLogin(1001, "au1001", "Secret11", "Tran1111")
        Call New Authentication().Authenticate("au1001", "Secret11", "au-log-session", "au-browser")
        ' err starts as "x" so that Assert.Null shows GetAccessLogs sets it to Nothing on success.
        Dim err As String = "x"
        Dim rows = New Authentication().GetAccessLogs(1001, err).Tables(0).Rows
        Assert.Null(err)
        ' NewLogin emptied the log, so only the sign-in above is listed, with its session id and
        ' browser text.
        Assert.Equal(1, rows.Count)
        Assert.Equal("au-log-session", rows(0)("SessionId"))
        Assert.Equal("au-browser", rows(0)("LoginInfo"))
    End Sub

    <Fact>
    Public Sub UpdateLoginName_renames_and_refuses_a_taken_name_or_a_mismatched_confirmation()
        ' A login still holding the new name from an earlier run would make the rename fail as
        ' taken.
        Db.Exec("DELETE FROM hd_Login WHERE LoginName = 'au1005new'")
        NewLogin(1005, "au1005", "Secret11", "Tran1111")
        NewLogin(1006, "au1006", "Secret11", "Tran1111")
        Dim auth As New Authentication()
        ' The refusals are checked in this order: a name another login holds, a confirmation that
        ' differs, and a wrong old name even when the new name is free and confirmed.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() auth.UpdateLoginName(1005, "au1005", "au1006", "au1006"))
        Assert.Equal("Login name already exists.", ex.Message)
        ex = Assert.ThrowsAny(Of Exception)(Sub() auth.UpdateLoginName(1005, "au1005", "au1005new", "au1005neu"))
        Assert.Equal("Login name confirmation does not match.", ex.Message)
        ex = Assert.ThrowsAny(Of Exception)(Sub() auth.UpdateLoginName(1005, "au9999", "au1005new", "au1005new"))
        Assert.Equal("Old login name is not correct.", ex.Message)

        Assert.True(auth.UpdateLoginName(1005, "au1005", "au1005new", "au1005new"))
        SignIn("au1005new", "Secret11")
        ' A successful rename clears the never-changed-name flag.
        Assert.Equal(0, CInt(Db.Scalar("SELECT IsNeverChangedLoginName FROM hd_Login WHERE LoginId = 1005")))
    End Sub

    <Fact>
    Public Sub ForgotPassword_by_mail_sends_new_passwords_that_sign_in_once_a_day()
        ' A fresh address for each run lets MailFrom find this run's message rather than an older
        ' one in the log.
        Dim email = "au1007." & Guid.NewGuid().ToString("N") & "@example.com"
        NewLogin(1007, "au1007", "Secret11", "Tran1111")
        NewClient(1007, email, "9000001007")
        Dim auth As New Authentication()
        ' Media "2" is the e-mail setting this test expects; the SMS test below sets "1" and then
        ' puts "2" back.
        Assert.Equal("2", auth.LoginDetailsMedia())
        Assert.Equal("1", auth.IsTranpasswordRequired().Tables(0).Rows(0)("value"))
        ' Mail goes to the local sink that MailFrom reads.
        Assert.Equal("127.0.0.1", auth.getEmailConfig().Tables(0).Rows(0)("SmtpClient"))
        Dim ids = auth.GetLoginID("au1007").Tables(0).Rows(0)
        Assert.Equal({1007, 1007}, {CInt(ids("LoginId")), CInt(ids("CustomerId"))})
        Assert.Equal(email, auth.getEmailID("1007").Tables(0).Rows(0)("Email"))
        ' Only the address stored for client 1007 is accepted.
        Assert.True(auth.IsClientEmailAvailable("1007", email, "", 2))
        Assert.False(auth.IsClientEmailAvailable("1007", "other@example.com", "", 2))

        Assert.Equal("Your password has been sent.", auth.forgotPassword("1007", email, "1007", "9000001007", 2))
        Dim mail = MailFrom(email)
        ' The lazy \S+? stops at the <br> that ends each line of the HTML mail.
        Dim signInPwd = Regex.Match(mail, "Sign In Password : (\S+?)<br>").Groups(1).Value
        Dim tranPwd = Regex.Match(mail, "Transaction In Password : (\S+?)<br>").Groups(1).Value
        Assert.Equal("1007", SignIn("au1007", signInPwd)("userId").ToString())
        auth.AuthenticateTranPwd("au1007", tranPwd, "s", "i", 1)
        ' One request has been counted for this login name.
        Assert.Equal(1, CInt(auth.GetForgotPwdAttempt("1007", 0).Tables(0).Rows(0)("AttemptCount")))

        ' A second request on the same day is refused, and the mailed password keeps working.
        Assert.Equal("Your password already sent.", auth.forgotPassword("1007", email, "1007", "9000001007", 2))
        SignIn("au1007", signInPwd)
        Assert.True(CBool(Db.Scalar("SELECT IsPwdGenerated FROM hd_Login WHERE LoginId = 1007")))
        Assert.True(auth.ChangeStatusofpwd(1007))
        ' IsPwdGenerated plus the number of still-unused forgot-password rows must be 0, so
        ' ChangeStatusofpwd has to clear the flag and mark every such row used.
        Assert.Equal(0, CInt(Db.Scalar("SELECT l.IsPwdGenerated + SUM(f.IsUsed = 0) FROM hd_Login l JOIN hd_ForgetPassword f ON f.CustomerId = l.LoginId WHERE l.LoginId = 1007")))

        Dim generated = auth.GenerateRandomPassword()
        ' A generated password holds at least one letter and one digit and is 8 to 20 characters
        ' long.
        Assert.Matches("^(?=.*[A-Za-z])(?=.*[0-9]).{8,20}$", generated)
    End Sub

    <Fact>
    Public Sub ForgotPassword_by_sms_queues_the_new_passwords()
        NewLogin(1008, "au1008", "Secret11", "Tran1111")
        ' This client has a mobile number but no e-mail address.
        NewClient(1008, Nothing, "9000001008")
        ' Old SMS rows for the number are cleared so that Scalar reads the message from this run.
        Db.Exec("DELETE FROM sms_buffer WHERE phoneNo = '9000001008'")
        ' Switches delivery to SMS; the Finally restores "2" because the other tests expect mail.
        Db.Exec("UPDATE g_BankVariables SET value = '1' WHERE NAME = 'IB_LOGINDETAILS_MEDIA'")
        Try
            Dim auth As New Authentication()
            Assert.Equal("1", auth.LoginDetailsMedia())
            Assert.True(auth.IsClientEmailAvailable("1008", "", "9000001008", 1))
            Assert.Equal("Your password has been sent.", auth.forgotPassword("1008", "", "1008", "9000001008", 1))
            Dim message = CStr(Db.Scalar("SELECT message FROM sms_buffer WHERE phoneNo = '9000001008'"))
            ' The SMS text has no <br>, so the password runs up to the next whitespace.
            SignIn("au1008", Regex.Match(message, "Sign In Password : (\S+)").Groups(1).Value)
        Finally
            Db.Exec("UPDATE g_BankVariables SET value = '2' WHERE NAME = 'IB_LOGINDETAILS_MEDIA'")
        End Try
    End Sub

    <Fact>
    Public Sub GetThemeDetails_gives_the_active_theme()
        Dim rows = New Authentication().getThemeDetails().Tables(0).Rows.Cast(Of DataRow)()
        Assert.Contains(rows, Function(r) CStr(r("ThemeName")) = "Blue")
        ' Every returned theme is active, and Blue is among them.
        Assert.All(rows, Sub(r) Assert.True(CBool(r("IsActive"))))
    End Sub

    <Fact>
    Public Sub SaveCorporateLoginUsers_creates_a_sub_user_who_signs_in_and_refuses_a_taken_name()
        NewLogin(1009, "au1009", "Secret11", "Tran1111")
        ' The parent needs an account link, which the sub-user is expected to get as well.
        Db.Exec("INSERT INTO hd_LoginAccount (LoginId, AccountId, OrgElementId, IsHostAccount) VALUES (1009, 1001, 1, 1)")
        Dim auth As New Authentication()
        auth.SaveCorporateLoginUsers("au1009sub", "Sub1pass1", "1009", "SubTran11")
        Try
            Dim row = SignIn("au1009sub", "Sub1pass1")
            ' The sub-user signs in under the parent's client.
            Assert.Equal("1009", row("ClientId").ToString())
            auth.AuthenticateTranPwd("au1009sub", "SubTran11", "s", "i", 1)
            ' The sub-user has exactly one account link, matching the parent's single link.
            Assert.Equal(1L, Db.Scalar("SELECT COUNT(*) FROM hd_LoginAccount WHERE LoginId = @p0", CInt(row("userId"))))
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() auth.SaveCorporateLoginUsers("au1009sub", "Sub1pass1", "1009", "SubTran11"))
            Assert.Equal("Login name already exists.", ex.Message)
        Finally
            ' Running NewLogin again deletes the sub-user, found through ParentLoginId, together
            ' with its links, so the next run can create it again.
            NewLogin(1009, "au1009", "Secret11", "Tran1111")
        End Try
    End Sub

    <Fact>
    Public Sub SendEmail_reaches_the_sink_and_reports_an_unreachable_server()
        Dim subject = "au-" & Guid.NewGuid().ToString("N")
        Dim auth As New Authentication()
        ' Both outcomes come back as return strings: the sink on port 2525 takes the mail, and
        ' port 9 is treated as unreachable, so the second call reports failure instead of
        ' throwing.
        Assert.Equal("Email Send SuccessFully", auth.SendEmail("ibanking@bank.example", "SinkPass1", "au1010@example.com", subject, "<b>au body</b>", "127.0.0.1", 2525, False))
        Assert.Contains("au body", MailFrom(subject))
        Assert.Equal("Email Send Failure.", auth.SendEmail("ibanking@bank.example", "SinkPass1", "au1010@example.com", subject, "x", "127.0.0.1", 9, False))
    End Sub

End Class
