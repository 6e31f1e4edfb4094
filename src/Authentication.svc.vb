Imports Tssipl.Practices.EnterpriseLibrary.Data
Imports System.Text
Imports System.Net.Mail
Imports System.Data.Common
Imports System.Data.SqlTypes

Public Class Authentication
    Implements IAuthentication

    ''' <summary>
    ''' Read once per instance from the IsSingleDB app setting. Authenticate and
    ''' GetHdAccountsAndMenus compare it with "0" to choose between per-branch connection strings
    ''' and the single BankHoConnectionString, so any value other than "0" counts as single-database
    ''' mode. A missing setting comes back as Nothing, and calling ToString on it throws while the
    ''' instance is being built.
    ''' </summary>
    Public IsSingleDb As String = System.Configuration.ConfigurationManager.AppSettings("IsSingleDB").ToString()
    ''' <summary>
    ''' ValidateLoginAndPwdUpdateBoth writes these values into its ByRef erroRelation argument so
    ''' the caller can tell which of the two password changes produced errorStr.
    ''' </summary>
    Private Enum ePasswordRelation
        SignInPassword = 1
        TransactionPassword = 2
    End Enum
    ''' <summary>
    ''' Instance fields rather than locals: forgotPassword fills both with freshly generated
    ''' passwords and then reads them back while building the email and SMS text, so two overlapping
    ''' calls on the same instance would share them.
    ''' </summary>
    Dim SignInPwd As String = String.Empty
    Dim TransactionPwd As String = String.Empty

    ''' <summary>
    ''' Authenticates the user and validate whether the provided credentials are valid or not.
    ''' </summary>
    ''' <param name="userName">Specifies the user name</param>
    ''' <param name="password">Specifies the password</param>
    ''' <param name="sessionId">Specifies the session id</param>
    ''' <param name="loginInfo">Specifies the login info</param>
    ''' <returns>Returns well formed dataset on successful authentication. In case of failure, throws an exception.</returns>
    ''' <exception cref="System.ApplicationException">Throws an exception in case of any error occured while authenticating.</exception>
    Function AuthenticateTranPwd(ByVal userName As String, ByVal password As String, ByVal sessionId As String, ByVal loginInfo As String, ByVal CheckTran As Integer) As DataSet Implements IAuthentication.AuthenticateTranPwd
        ' The table gets the same columns as in Authenticate, but no row is added here. The caller
        ' receives the procedure's own result tables with this empty AuthDataTable appended last.
        Dim dtUser As New DataTable("AuthDataTable")
        dtUser.Columns.AddRange(New DataColumn() {New DataColumn("userId"), New DataColumn("ClientId"), New DataColumn("OrgElementId"), New DataColumn("IsNeverChangedPwd"), New DataColumn("BranchConnectionStringName"), New DataColumn("userLastLogInTime"), New DataColumn("isNaverChangeLoginName")})

        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim dsAuthUser As New DataSet

        Try
            'encrypt password
            Dim pwd As Byte()
            ' Encrypt returns bytes, and Chr turns each byte value (0 to 255) into one character,
            ' so an n-byte cipher becomes an n-character string. For example, bytes {65, 66}
            ' become "AB". The procedure is given this string in place of the plain password.
            pwd = Tssipl.SecurityHelper.Cryptography.Encrypt(password)
            password = String.Empty
            For Each tempPass As Integer In pwd
                password += Chr(tempPass)
            Next


            paramList.Add("@p_loginName", userName)
            paramList.Add("@p_password", password) 'pass encrypted password
            paramList.Add("@p_loginType", False)
            paramList.Add("@p_sessionId", sessionId)
            paramList.Add("@p_loginInfo", loginInfo)
            paramList.Add("@p_MacAddress", Nothing)
            ' Passing CheckTran through as @p_ChkTranPwd is the only parameter that differs from
            ' Authenticate's call to the same procedure.
            paramList.Add("@p_ChkTranPwd", CheckTran)
            ' Output parameters are registered with a Nothing value. After Execute the code reads
            ' results back from this same dictionary, so it relies on Execute writing output
            ' values, including @error, into paramList.
            paramList.Add("@p_out_userLastLogInTime", Nothing)

            options.StoredProcedureParamList = paramList
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            options.StoredProcedureName = "pr_hd_AuthenticateUser"

            dsAuthUser = AdDataAccessComponent.Execute(options)

            ' The procedure reports a rejected login through @error rather than by raising a
            ' database error. Any non-empty text becomes an ApplicationException carrying that
            ' text, so a bad password surfaces to the caller as an exception.
            If Not String.IsNullOrEmpty(paramList("@error").ToString()) Then
                Throw New ApplicationException(paramList("@error").ToString())
            End If
            dsAuthUser.Tables.Add(dtUser)
            Return dsAuthUser

        Catch ex As Exception
            Throw ex
        Finally
            ' The returned DataSet is a separate variable, so clearing these locals has no effect
            ' on what the caller gets.
            options = Nothing
            paramList = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Authenticates the user and validate whether the provided credentials are valid or not.
    ''' </summary>
    ''' <param name="userName">Specifies the user name</param>
    ''' <param name="password">Specifies the password</param>
    ''' <param name="sessionId">Specifies the session id</param>
    ''' <param name="loginInfo">Specifies the login info</param>
    ''' <returns>Returns well formed dataset on successful authentication. In case of failure, throws an exception.</returns>
    ''' <exception cref="System.ApplicationException">Throws an exception in case of any error occured while authenticating.</exception>
    Function Authenticate(ByVal userName As String, ByVal password As String, ByVal sessionId As String, ByVal loginInfo As String) As DataSet Implements IAuthentication.Authenticate

        ' The table is built with the column names callers read. After a successful login the
        ' method fills exactly one row from the procedure's output parameters.
        Dim dtUser As New DataTable("AuthDataTable")
        dtUser.Columns.AddRange(New DataColumn() {New DataColumn("userId"), New DataColumn("ClientId"), New DataColumn("OrgElementId"), New DataColumn("IsNeverChangedPwd"), New DataColumn("BranchConnectionStringName"), New DataColumn("userLastLogInTime"), New DataColumn("isNaverChangeLoginName")})

        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim dsAuthUser As New DataSet

        Try
            'encrypt password
            Dim pwd As Byte()
            pwd = Tssipl.SecurityHelper.Cryptography.Encrypt(password)
            password = String.Empty
            For Each tempPass As Integer In pwd
                password += Chr(tempPass)
            Next


            paramList.Add("@p_loginName", userName)
            paramList.Add("@p_password", password) 'pass encrypted password
            paramList.Add("@p_loginType", False)
            paramList.Add("@p_sessionId", sessionId)
            paramList.Add("@p_loginInfo", loginInfo)
            paramList.Add("@p_MacAddress", Nothing)
            paramList.Add("@p_out_userLastLogInTime", Nothing)

            options.StoredProcedureParamList = paramList
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            options.StoredProcedureName = "pr_hd_AuthenticateUser"

            dsAuthUser = AdDataAccessComponent.Execute(options)

            ' This check must come before the row is built: on a failed login the @p_out_ values
            ' are not relied on, and the exception is raised first.
            If Not String.IsNullOrEmpty(paramList("@error").ToString()) Then
                Throw New ApplicationException(paramList("@error").ToString())
            End If
            Dim drTemp As DataRow
            drTemp = dtUser.NewRow
            drTemp("userId") = paramList("@p_out_userId")
            ' The column was declared as "ClientId" but is addressed here as "clientId". ADO.NET
            ' column lookup falls back to a case-insensitive match, so this resolves to the same
            ' column (likewise "orgElementId").
            drTemp("clientId") = paramList("@p_out_clientId")
            drTemp("orgElementId") = paramList("@p_out_orgElementId")
            drTemp("IsNeverChangedPwd") = paramList("@p_out_isNeverChangedPwd") 'Added for change password
            ' In multi-database mode ("0"), the branch connection string name is looked up from
            ' the user's org element through AppGlobal.GetConnectionString. Otherwise every user
            ' shares the head-office connection string name.
            If IsSingleDb = "0" Then
                drTemp("BranchConnectionStringName") = AppGlobal.GetConnectionString(drTemp("orgElementId"))
            Else
                drTemp("BranchConnectionStringName") = "BankHoConnectionString"
            End If

            drTemp("userLastLogInTime") = paramList("@p_out_userLastLogInTime")

            drTemp("isNaverChangeLoginName") = paramList("@p_out_isNaverChangeLoginName")
            dtUser.Rows.Add(drTemp)
            ' The filled table is added after the procedure's own tables, so callers find it by
            ' the name AuthDataTable rather than by position.
            dsAuthUser.Tables.Add(dtUser)
            Return dsAuthUser

        Catch ex As Exception
            Throw ex
        Finally
            options = Nothing
            paramList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Register loginid's account
    ''' </summary>
    ''' <param name="LoginId">list of loginid</param>
    ''' <returns>Return dataset</returns>
    Function GetHdAccountsAndMenus(ByVal LoginId As Integer) As DataSet Implements IAuthentication.GetHdAccountsAndMenus
        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim ds As New DataSet
        Dim dsData As New DataSet
        Dim dsFinal As New DataSet
        Dim connectionInfo As AdConnectionInfo
        Try
            paramList.Add("@p_loginId", LoginId)
            options.StoredProcedureParamList = paramList
            options.StoredProcedureName = "pr_hd_getAccountsByLoginId" 'stored procedure
            connectionInfo = New AdConnectionInfo("BankHoConnectionString")
            options.ConnectionInfo = connectionInfo
            ' The first result set carries account rows (OrgElementId, accountId, IsHostAccount)
            ' in table 0 and the distinct org elements in table 1. The loop below visits each org
            ' element and collects the accounts that belong to it.
            ds = AdDataAccessComponent.Execute(options)


            Dim dtConnectionStrings As New DataTable("host")
            dtConnectionStrings.Columns.Add("HostAccountId")
            dtConnectionStrings.Columns.Add("HostAccountTypeCode")
            dtConnectionStrings.Columns.Add("HostConnectionString")

            ' Only one row is created for the whole method. If several host accounts are found
            ' across org elements, each one overwrites HostAccountId and HostConnectionString, so
            ' the last one visited is what is returned.
            Dim drConnectionStrings As DataRow = dtConnectionStrings.NewRow()

            Dim dtAccountData As New DataTable

            For Each row As DataRow In ds.Tables(1).Rows
                Dim OrgElementId As Integer = row("OrgElementId")
                Dim strAccountIdList As String = ""
                For Each drow As DataRow In ds.Tables(0).Rows
                    ' Both branches build the same comma-separated account list. They differ only
                    ' in the host connection string: it is resolved per org element in
                    ' multi-database mode and is the head-office name otherwise.
                    If IsSingleDb = "0" Then
                        If OrgElementId = drow("OrgElementId") Then
                            strAccountIdList = strAccountIdList & drow("accountId").ToString() & ","
                            If drow("IsHostAccount") = True Then
                                drConnectionStrings("HostAccountId") = drow("accountId").ToString()
                                drConnectionStrings("HostConnectionString") = AppGlobal.GetConnectionString(drow("OrgElementId").ToString())
                            End If
                        End If
                    ElseIf OrgElementId = drow("OrgElementId") Then
                        strAccountIdList = strAccountIdList & drow("accountId").ToString() & ","
                        If drow("IsHostAccount") = True Then
                            drConnectionStrings("HostAccountId") = drow("accountId").ToString()
                            drConnectionStrings("HostConnectionString") = "BankHoConnectionString"
                        End If
                    End If
                Next

                ' This drops the trailing comma, e.g. "10,12," becomes "10,12". If no account
                ' matched the org element, the list is empty, Substring is called with length -1
                ' and throws, and the Catch turns that into an ApplicationException.
                strAccountIdList = strAccountIdList.Substring(0, strAccountIdList.Length - 1)

                ' A fresh dictionary is created for each org element, so output values from the
                ' previous call cannot leak into this one.
                paramList = New Dictionary(Of String, Object)
                paramList.Add("@p_accountIdList", strAccountIdList)
                options.StoredProcedureParamList = paramList
                options.StoredProcedureName = "pr_hd_getAccountsMenu" ' first menu procedure

                Dim strConnectionString As String = ""
                strConnectionString = AppGlobal.GetConnectionString(OrgElementId)
                ' An org element without a resolvable connection string is skipped. Its accounts
                ' then contribute nothing to the Account table, even though they were included in
                ' the list built above.
                If strConnectionString = "" Then
                    Continue For
                End If
                connectionInfo = New AdConnectionInfo(strConnectionString)
                options.ConnectionInfo = connectionInfo

                dsData = AdDataAccessComponent.Execute(options)

                ' The schema is copied from the first menu result that arrives, and every later
                ' org element's rows are appended to it. All branch databases are therefore
                ' expected to return the same columns.
                If dtAccountData.Columns.Count = 0 Then
                    dtAccountData = dsData.Tables(0).Clone
                End If
                For Each drow As DataRow In dsData.Tables(0).Rows
                    ' Once the host account's own row appears in a branch result, its
                    ' AccountTypeCode is copied into the connection-strings row. The DBNull guard
                    ' skips this until a host account has been recorded.
                    If drConnectionStrings("HostAccountId") IsNot DBNull.Value AndAlso drConnectionStrings("HostAccountId") = drow("AccountId") AndAlso OrgElementId = drow("OrgElementId") Then
                        drConnectionStrings("HostAccountTypeCode") = drow("AccountTypeCode")
                    End If
                    ' Rows are copied through ItemArray because a DataRow belongs to one table and
                    ' cannot be added to another table directly.
                    dtAccountData.Rows.Add(drow.ItemArray)
                Next
            Next


            ' The single connection-strings row is added after the loop. Columns never assigned
            ' stay DBNull, e.g. when no account has IsHostAccount set.
            dtConnectionStrings.Rows.Add(drConnectionStrings)
            ' Each table is added as a Copy because a DataTable can belong to only one DataSet.
            ' The result order is host, Account, Menu, MenuDefault.
            dsFinal.Tables.Add(dtConnectionStrings.Copy)

            dtAccountData.TableName = "Account"
            dsFinal.Tables.Add(dtAccountData.Copy)

            Dim accountTypeList As String = ""
            For Each drow As DataRow In dtAccountData.Rows
                ' Duplicate codes are not removed, so two accounts with the same type code send
                ' that code twice. An empty list means no branch returned any account rows.
                accountTypeList = accountTypeList & drow("accountTypeCode").ToString() & ","
            Next
            If accountTypeList.Length = 0 Then
                Throw New ApplicationException("Your Account is not active please contact to branch.")
            End If

            ' remove last comma (,)
            accountTypeList = accountTypeList.Substring(0, accountTypeList.Length - 1)

            paramList = New Dictionary(Of String, Object)
            paramList.Add("@p_logInId", LoginId)
            paramList.Add("@p_accountTypeList", accountTypeList)
            options.StoredProcedureParamList = paramList
            options.StoredProcedureName = "pr_hd_getMenuByAccountType" '  All Super Menu procedure 
            connectionInfo = New AdConnectionInfo("BankHoConnectionString")
            options.ConnectionInfo = connectionInfo

            ' The menu procedure must return at least two tables. The first holds the menus for
            ' the collected account types, and the second is renamed MenuDefault for choosing the
            ' default menu.
            ds = AdDataAccessComponent.Execute(options)

            ds.Tables(0).TableName = "Menu" ' Change first table name
            ds.Tables(1).TableName = "MenuDefault" 'Change Second table name which is used deciding default menu

            dsFinal.Tables.Add(ds.Tables(0).Copy) 'Merging dataTable
            dsFinal.Tables.Add(ds.Tables(1).Copy) 'Merging dataTable

            Return dsFinal
        Catch ex As Exception
            ds = Nothing
            ' Only the message is kept; the original exception type is replaced by
            ' ApplicationException.
            Throw New ApplicationException(ex.Message)
        Finally
            options = Nothing
            paramList = Nothing
            connectionInfo = Nothing
        End Try

    End Function


    Function GetLoginPloicy() As DataSet Implements IAuthentication.GetLoginPloicy
        Dim sbQuery As New StringBuilder
        Try
            ' This picks the newest policy whose ApplicableDate is not in the future. If every
            ' policy is future-dated, the result table is empty.
            sbQuery.AppendFormat("SELECT TOP(1)* FROM hd_LoginPolicy where ApplicableDate <= GETDATE() ORDER BY ApplicableDate DESC")
            Return AdDataAccessComponent.Select(sbQuery.ToString, "BankHoConnectionString")
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
            sbQuery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The steps run in order: load the stored passwords, check the input against them, check the
    ''' new password against the policy procedure, then store it. The first step that fails sets
    ''' errorStr and returns False, so nothing is written when any check fails.
    ''' </summary>
    Function ValidateAndUpdatePassword(ByVal isTransaction As Boolean, ByVal LoginId As String, ByVal oldPassword As String, ByVal newPassword As String, ByVal confirmedPassword As String, ByRef errorStr As String, ByVal IS_TRANPASSWORD_REQUIRED As String) As Boolean Implements IAuthentication.ValidateAndUpdatePassword
        Dim dtLogin As New DataTable
        Dim newLoginDetailId As Integer
        Try
            ' LoginId arrives as a String and is converted implicitly to GetLoginDetails' Integer
            ' parameter. Non-numeric text throws, and the Catch reports it as an
            ' ApplicationException.
            dtLogin = GetLoginDetails(LoginId)

            ' Every False return from ValidateClientInput sets a non-empty errorStr, so a failed
            ' validation returns False here. When validation passes, the id for the update is
            ' taken from the loaded row.
            If Not ValidateClientInput(dtLogin, isTransaction, oldPassword, newPassword, confirmedPassword, errorStr, IS_TRANPASSWORD_REQUIRED) Then
                If Not String.IsNullOrEmpty(errorStr) Then
                    Return False
                End If
            Else
                newLoginDetailId = dtLogin.Rows(0)("LoginId")
            End If

            'Validate Password of OPS Branch
            Dim errorString As String = String.Empty
            ' The policy procedure receives the new password in plain form, whereas UpdatePassword
            ' encrypts it before storing.
            ValidatePasswordByPolicies(newPassword, errorString)
            If Not String.IsNullOrEmpty(errorString) Then
                errorStr = errorString
                Return False
            End If

            ' Errors from the update procedure come back through errorString rather than as
            ' exceptions, so they are copied to errorStr and the method returns False.
            UpdatePassword(newPassword, newLoginDetailId, isTransaction, errorString)
            If Not String.IsNullOrEmpty(errorString) Then
                errorStr = errorString
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
            dtLogin = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Both password changes run on one connection inside one DbTransaction. The sign-in password
    ''' goes first, then the transaction password if IS_TRANPASSWORD_REQUIRED is set. A validation
    ''' failure in either step rolls back both, and only when both succeed is the work committed.
    ''' </summary>
    Function ValidateLoginAndPwdUpdateBoth(ByVal LoginId As String, ByVal oldSignPwd As String, ByVal newSignPwd As String, ByVal confirmedSignPwd As String, ByVal oldTrPwd As String, ByVal newTrPwd As String, ByVal confirmedTrPwd As String, ByRef errorStr As String, ByRef erroRelation As Integer, ByVal IS_TRANPASSWORD_REQUIRED As String) As Boolean Implements IAuthentication.ValidateLoginAndPwdUpdateBoth
        Dim returnedValue As Boolean = False
        Dim tran As DbTransaction = Nothing

        Using connection As DbConnection = (New Database("BankHoConnectionString")).CreateConnection
            Try
                connection.Open()
                tran = connection.BeginTransaction()
                ' The private overload is called with tran, so the login lookup, policy check and
                ' update all join this transaction.
                returnedValue = ValidateAndUpdatePassword(False, LoginId, oldSignPwd, newSignPwd, confirmedSignPwd, tran, errorStr, IS_TRANPASSWORD_REQUIRED)
                If returnedValue = False AndAlso Not String.IsNullOrEmpty(errorStr) Then
                    erroRelation = ePasswordRelation.SignInPassword
                    tran.Rollback()
                    ' Exit Function returns the Boolean default False. By now the sign-in step has
                    ' failed and erroRelation says which password caused it.
                    Exit Function
                End If

                ' The flag is a string converted with CType. "True"/"False" and numeric strings
                ' such as "1" or "0" are accepted; any other text throws.
                If CType(IS_TRANPASSWORD_REQUIRED, Boolean) Then
                    returnedValue = ValidateAndUpdatePassword(True, LoginId, oldTrPwd, newTrPwd, confirmedTrPwd, tran, errorStr, IS_TRANPASSWORD_REQUIRED)
                End If
                ' When the transaction password is not required, returnedValue still holds the
                ' successful sign-in result, so this check passes and the commit follows.
                If returnedValue = False AndAlso Not String.IsNullOrEmpty(errorStr) Then
                    erroRelation = ePasswordRelation.TransactionPassword
                    tran.Rollback()
                    Exit Function
                End If

                ' The commit happens only after both steps succeed, so the caller never sees one
                ' password changed and the other not.
                tran.Commit()
                Return returnedValue
            Catch ex As Exception
                Throw ex
            Finally
                tran = Nothing
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Get log information of a particular user.
    ''' </summary>
    ''' <param name="loginId">loginId of a session for which log needs to be fetched.</param>
    ''' <param name="errorString">out parameter for storing error sent by stored procedure if any.</param>
    ''' <returns>DataSet object containing logs.</returns>
    ''' <remarks></remarks>
    Function GetAccessLogs(ByVal loginId As Integer, ByRef errorString As String) As DataSet Implements IAuthentication.GetAccessLogs
        Dim options As New AdDataAccessOptions
        Dim dsLogs As New DataSet
        Dim paramList As New Dictionary(Of String, Object)
        Try
            ' errorString is reset first, so a caller reusing the variable does not see a stale
            ' message. A procedure error is reported here while the logs DataSet is still
            ' returned.
            errorString = Nothing
            paramList.Clear()
            paramList.Add("@p_LoginId", loginId)
            options.StoredProcedureParamList = paramList
            options.StoredProcedureName = "pr_hd_GetAccessLogs"
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            dsLogs = AdDataAccessComponent.Execute(options)
            If Not String.IsNullOrEmpty(paramList("@error").ToString()) Then
                errorString = paramList("@error").ToString()
            End If
            Return dsLogs
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
            options = Nothing
            paramList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Updates user's loginname in database with input login name provided
    ''' </summary>
    ''' <param name="loginId">loginId of the user</param>
    ''' <param name="oldLoginName">old login name for confirmation</param>
    ''' <param name="newLoginName">new login name to be registered in database</param>
    ''' <param name="confirmLoginName">confirmed login name during transaction</param>
    ''' <returns>true if login name is updated successfully else false.</returns>
    ''' <remarks></remarks>
    Public Function UpdateLoginName(ByVal loginId As Integer, ByVal oldLoginName As String, ByVal newLoginName As String, ByVal confirmLoginName As String) As Boolean Implements IAuthentication.UpdateLoginName
        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Try
            paramList.Clear()
            paramList.Add("@p_LoginId", loginId)
            paramList.Add("@p_OldLoginName", oldLoginName)
            paramList.Add("@p_NewLoginName", newLoginName)
            paramList.Add("@p_ConfirmLoginName", confirmLoginName)

            options.StoredProcedureParamList = paramList
            options.StoredProcedureName = "pr_hd_UpdateLoginName"
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")

            AdDataAccessComponent.Execute(options)
            ' A procedure error becomes an exception inside the Try. The Catch below wraps it
            ' again with the same message, so callers get either True or an ApplicationException.
            If Not String.IsNullOrEmpty(paramList("@error").ToString()) Then
                Throw New ApplicationException(paramList("@error").ToString)
            End If
            Return True
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
            options = Nothing
            paramList = Nothing
        End Try
    End Function


    ''' <summary>
    ''' This function is used for Sending the New Password from Forget Password Option
    ''' </summary>
    ''' <param name="LoginID"></param>
    ''' <param name="EmailID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function forgotPassword(ByVal LoginID As String, ByVal EmailID As String, ByVal CustomerId As String, ByVal MobileNo As String, ByVal LOGINDETAILS_MEDIA As Integer) As String Implements IAuthentication.forgotPassword
        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim oustr As String
        Dim ds1 As DataSet
        Dim dsTemp As New DataSet()
        Dim SmtpPortNumber As Integer
        ' The email configuration is read before any database work. If it is missing or empty, the
        ' method returns a message without generating or saving passwords.
        dsTemp = getEmailConfig()

        If dsTemp Is Nothing OrElse dsTemp.Tables.Count <= 0 OrElse dsTemp.Tables(0).Rows.Count <= 0 Then
            oustr = "Please Check Email Configuration "
            Return oustr
        Else

            ' Password generation, saving the request, queuing the SMS and recording the attempt
            ' all share this one transaction, so a failure at any step rolls all of them back
            ' together.
            Using Connection As DbConnection = (New Database("BankHoConnectionString")).CreateConnection
                Dim SMTPUser As String
                Connection.Open()
                Dim Tran As DbTransaction
                Tran = Connection.BeginTransaction()
                Try
                    ' Both passwords are generated inside the same transaction that saves them,
                    ' and they are kept in the instance fields to be written into the message text
                    ' below.
                    SignInPwd = GenerateRandomPassword(Tran)
                    TransactionPwd = GenerateRandomPassword(Tran)
                    paramList.Clear()
                    ' LoginID is converted with CInt for both customer id and creator. Non-numeric
                    ' text throws, and the Catch rolls back and returns the exception message as
                    ' the result.
                    paramList.Add("@p_customerId", CInt(LoginID))
                    paramList.Add("@p_Email", EmailID)
                    ' Here the encrypted byte arrays are passed as they are. Authenticate and
                    ' UpdatePassword instead turn the bytes into a character string first.
                    paramList.Add("@p_RandomPasswordSent", Tssipl.SecurityHelper.Cryptography.Encrypt(SignInPwd))
                    paramList.Add("@p_RandomTranPasswordSent", Tssipl.SecurityHelper.Cryptography.Encrypt(TransactionPwd))
                    paramList.Add("@p_CreatedBy", CInt(LoginID))

                    options.StoredProcedureParamList = paramList
                    options.StoredProcedureName = "pr_hd_save_ForgetPassword"
                    options.Transaction = Tran
                    options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")

                    ds1 = AdDataAccessComponent.Execute(options)

                    ' Any row returned by the save procedure is treated as a request already
                    ' served. In that branch no message is sent and no commit is issued by this
                    ' method.
                    If ds1.Tables.Count > 0 AndAlso ds1.Tables(0).Rows.Count > 0 Then
                        oustr = "Your password already sent."
                    Else

                        Dim mailTo As String = Nothing
                        Dim sb As New StringBuilder
                        Dim dsi As New DataSet
                        mailTo = EmailID.ToString()
                        Dim remark As String = "Login the Internet Banking using above passwords .The validity of passwords only today itself."
                        SMTPUser = dsTemp.Tables(0).Rows(0)("EmailId").ToString()
                        Dim subject As String = "Internet banking Forgot Password Request Details"
                        ' An empty IBLink gives an empty link line in the message; the text is not
                        ' otherwise checked.
                        Dim url As String = IIf(Not dsTemp.Tables(0).Rows(0)("IBLink").ToString().Equals(String.Empty), dsTemp.Tables(0).Rows(0)("IBLink").ToString(), String.Empty)

                        Dim mailBody As New System.Text.StringBuilder

                        mailBody.Length = 0
                        mailBody.Append("<br>Internet banking Forgot password Request details are as follows.<br>")
                        mailBody.Append("<br>Customer Id : " + CustomerId + "<br>")
                        mailBody.Append("<br>Sign In Password : " + SignInPwd + "<br>")
                        ''Transaction Pwd'
                        dsi = IsTranpasswordRequired(Tran)
                        If dsi.Tables.Count > 0 AndAlso dsi.Tables(0).Rows.Count > 0 Then
                            If dsi.Tables(0).Rows(0)("value").ToString = "0" Then

                            ElseIf dsi.Tables(0).Rows(0)("value").ToString = "1" Then
                                mailBody.Append("<br>Transaction In Password : " + TransactionPwd + "<br>")
                            End If
                        End If

                        mailBody.Append("<br>Remark : " + remark + "<br>")
                        mailBody.Append("<br>Internet Banking Link : " + url + "<br>")

                        ' LOGINDETAILS_MEDIA picks the channel: 2 sends email, 1 queues an SMS,
                        ' and 3 does both. Any other value sends nothing, but the attempt is still
                        ' recorded and the transaction committed.
                        If (LOGINDETAILS_MEDIA = 2) Or (LOGINDETAILS_MEDIA = 3) Then

                            Dim mm As New MailMessage(SMTPUser, mailTo, subject, mailBody.ToString())
                            mm.Priority = MailPriority.High
                            mm.IsBodyHtml = True
                            Dim sc As New SmtpClient(dsTemp.Tables(0).Rows(0)("SmtpClient").ToString())
                            sc.DeliveryMethod = SmtpDeliveryMethod.Network
                            SMTPUser = dsTemp.Tables(0).Rows(0)("EmailId").ToString()
                            Dim SmtpHost As String = dsTemp.Tables(0).Rows(0)("SmtpClient").ToString()
                            ' The string is converted implicitly to Boolean, so the column must
                            ' hold "True"/"False" or a numeric string.
                            Dim EnableSsl As Boolean = dsTemp.Tables(0).Rows(0)("IsEnableSsl").ToString()
                            Dim pwd1 As Byte()
                            ' The stored SMTP password is binary. Every zero byte reduces
                            ' originalLength, and only that many leading bytes are decoded. For
                            ' example, 8 bytes ending in 3 zero bytes decode the first 5, so zero
                            ' bytes are expected only as trailing padding.
                            pwd1 = DirectCast(dsTemp.Tables(0).Rows(0)("Password"), Byte())
                            Dim originalLength As Integer = pwd1.Length
                            For i As Integer = 0 To pwd1.Length - 1
                                If pwd1(i) = 0 Then
                                    originalLength -= 1
                                End If
                            Next
                            Dim pwd2 As String = String.Empty
                            pwd2 = Tssipl.SecurityHelper.Cryptography.Decrypt(System.Text.Encoding.UTF8.GetString(pwd1, 0, originalLength), True)
                            ' With a NULL PortNumber, SmtpPortNumber keeps its Integer default of
                            ' 0. SmtpClient rejects a port of 0 when it is assigned, which leads
                            ' to a rollback and the exception message being returned.
                            If Not IsDBNull(dsTemp.Tables(0).Rows(0)("PortNumber")) Then
                                SmtpPortNumber = CInt(dsTemp.Tables(0).Rows(0)("PortNumber").ToString())
                            End If
                            sc.Credentials = New System.Net.NetworkCredential(SMTPUser, pwd2)
                            sc.Port = SmtpPortNumber
                            sc.Host = SmtpHost
                            sc.EnableSsl = EnableSsl
                            ' The email is sent before the SMS insert, the attempt record and the
                            ' commit. If one of those later steps fails, the transaction rolls
                            ' back, but the email has already gone out.
                            sc.Send(mm)
                            mm.Dispose()
                            sc.Dispose()
                        End If
                        'Send SMS
                        If (LOGINDETAILS_MEDIA = 1) Or (LOGINDETAILS_MEDIA = 3) Then
                            Dim signText As New StringBuilder()
                            ' The email body is cleared, and the SMS text is built separately with
                            ' line breaks instead of HTML tags.
                            mailBody.Length = 0
                            signText.AppendLine("Internet banking Forgot password Request details are as follows." + Environment.NewLine)
                            signText.AppendLine(" Customer Id : " + CustomerId + Environment.NewLine)
                            signText.AppendLine(" Sign In Password : " + SignInPwd + Environment.NewLine)
                            ''Transaction Pwd'
                            dsi = IsTranpasswordRequired(Tran)
                            If dsi.Tables.Count > 0 AndAlso dsi.Tables(0).Rows.Count > 0 Then
                                If dsi.Tables(0).Rows(0)("value").ToString = "0" Then

                                ElseIf dsi.Tables(0).Rows(0)("value").ToString = "1" Then
                                    signText.AppendLine("Transaction In Password : " + TransactionPwd + Environment.NewLine)

                                End If
                            End If

                            signText.Append("Remark : " + remark + Environment.NewLine)
                            signText.AppendLine("Internet Banking Link : " + url)
                            ' The SMS is not sent here. A row is inserted into sms_buffer within
                            ' the transaction with zero attempts, and single quotes in the number
                            ' and text are doubled so the SQL literals stay intact.
                            sb.Append("INSERT  INTO sms_buffer(phoneNo,message,noOfAttempts,RefId,createdon)")
                            sb.AppendFormat(" VALUES ('{0}','{1}',0,NULL,'{2}')", MobileNo.ToString().Replace("'", "''"), signText.ToString.Replace("'", "''"), Format(DateTime.Now(), "yyyy-MM-dd HH:mm:ss"))
                            AdDataAccessComponent.Select(Tran, sb.ToString(), "BankHoConnectionString")
                        End If

                        ' The attempt is recorded against CustomerId, which is passed as the
                        ' procedure's LoginName parameter, with a count of 1.
                        GetForgotPwdAttempt(CustomerId, 1, Tran)
                        oustr = "Your password has been sent."
                        If (Tran IsNot Nothing) Then
                            Tran.Commit()
                        End If
                    End If
                Catch ex As Exception
                    ds1 = Nothing
                    ' Failures are not rethrown. The transaction is rolled back and the exception
                    ' message becomes the method's return value, so callers must tell success
                    ' apart by the returned text.
                    If (Tran IsNot Nothing) Then Tran.Rollback()
                    oustr = ex.Message
                Finally
                    Tran = Nothing
                    Connection.Close()
                End Try

                Return oustr
            End Using
        End If

    End Function

    ''' <summary>
    ''' Used to change password generated with forgot password link.
    ''' </summary>
    ''' <param name="LoginID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ChangeStatusofpwd(ByVal LoginID As Integer) As Boolean Implements IAuthentication.ChangeStatusofpwd
        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim status As Boolean = False
        Try
            paramList.Clear()
            paramList.Add("@p_loginId", LoginID)
            options.StoredProcedureParamList = paramList
            options.StoredProcedureName = "pr_hd_NewPasswordGeneratedStatus"
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            ' Any failure, including a procedure error raised as an exception, is swallowed and
            ' reported only as False.
            AdDataAccessComponent.Execute(options)
            status = True
        Catch ex As Exception
            status = False
        End Try
        Return status
    End Function

    Function getEmailConfig() As DataSet Implements IAuthentication.getEmailConfig
        Dim sb As New System.Text.StringBuilder()
        Dim ds As New DataSet
        Try
            sb.Append("SELECT TOP 1 * FROM hd_emailconfig")
            ' Only the first configuration row is read. A failure returns Nothing, which
            ' forgotPassword checks for.
            ds = AdDataAccessComponent.Select(sb.ToString(), "BankHoConnectionString")

        Catch ex As Exception
            ds = Nothing
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Check whether provided email-id is available or not
    ''' </summary>
    ''' <param name="clientId">client ID for fetching email-id.</param>
    ''' <param name="EmailID">email-id to be check</param>
    ''' <param name="MobileNo">Mobile-No to be check</param>
    ''' <returns>true if available to said client else false.</returns>
    ''' <remarks></remarks>
    Function IsClientEmailAvailable(ByVal clientId As String, ByVal EmailID As String, ByVal MobileNo As String, ByVal LOGINDETAILS_MEDIA As Integer) As Boolean Implements IAuthentication.IsClientEmailAvailable

        Dim sb As New System.Text.StringBuilder()
        Dim ds As New DataSet
        Dim status As Boolean = False
        Try
            sb.Append("SELECT addr.Email,addr.Mobile  FROM dbo.g_GlobalClient c ")
            sb.Append("INNER JOIN  dbo.b_Address addr ON c.AddressId=addr.AddressId ")
            ' clientId is converted with CLng before being placed in the query, so only a numeric
            ' value reaches the SQL. Other text throws, and the Catch wraps it.
            sb.AppendFormat("WHERE c.clientid={0}", CLng(clientId))
            ds = AdDataAccessComponent.Select(sb.ToString(), "BankHoConnectionString")

            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                ' Only media 2 (email) and media 1 (mobile) are checked. Media 3 or any other
                ' value returns False even when the address matches. The comparisons are exact and
                ' case-sensitive.
                If LOGINDETAILS_MEDIA = 2 Then
                    If Not IsDBNull(ds.Tables(0).Rows(0)("Email")) AndAlso Not String.IsNullOrEmpty(ds.Tables(0).Rows(0)("Email")) Then
                        If EmailID.Equals(ds.Tables(0).Rows(0)("Email").ToString()) Then
                            status = True
                        End If
                    End If
                End If
                If LOGINDETAILS_MEDIA = 1 Then
                    If Not IsDBNull(ds.Tables(0).Rows(0)("Mobile")) AndAlso Not String.IsNullOrEmpty(ds.Tables(0).Rows(0)("Mobile")) Then
                        If MobileNo.Equals(ds.Tables(0).Rows(0)("Mobile").ToString()) Then
                            status = True
                        End If
                    End If
                End If
            End If
            Return status
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Check Login Details  .
    ''' </summary>
    ''' <returns>Bank Variable Name IB_LOGINDETAILS_MEDIA.</returns>
    ''' <remarks></remarks>
    Function LoginDetailsMedia() As String Implements IAuthentication.LoginDetailsMedia
        Try
            Dim sb As New StringBuilder()
            sb.Append("SELECT value  FROM dbo.g_BankVariables WHERE NAME ='IB_LOGINDETAILS_MEDIA'")
            Dim options As New AdDataAccessOptions()
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            options.Query = sb.ToString()
            Dim ds As DataSet = AdDataAccessComponent.Select(options.Query, options.ConnectionInfo)
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                Return ds.Tables(0).Rows(0)("value").ToString()
            Else
                ' When the bank variable is missing, the default is 3, which forgotPassword treats
                ' as both email and SMS. The Integer is converted to the string "3" by the return
                ' type.
                Return 3
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GenerateRandomPassword() As String Implements IAuthentication.GenerateRandomPassword
        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim connectionInfo As AdConnectionInfo
        Try
            paramList.Clear()
            ' The procedure fills @p_out_Password. Its value is read back from the dictionary
            ' after Execute, and @error is checked first.
            paramList.Add("@p_out_Password", Nothing)
            options.StoredProcedureParamList = paramList
            options.StoredProcedureName = "pr_hd_GenerateRandomPwd"
            connectionInfo = New AdConnectionInfo("BankHoConnectionString")
            options.ConnectionInfo = connectionInfo
            options.StoredProcedureParamList = paramList
            AdDataAccessComponent.Execute(options)
            If Not String.IsNullOrEmpty(paramList("@error").ToString()) Then
                Throw New ApplicationException(paramList("@error").ToString())
            End If
            Return paramList("@p_out_Password")
        Catch ex As Exception
            Throw ex
        Finally
            options = Nothing
            paramList = Nothing
            connectionInfo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Get  E-mai;lID 
    ''' </summary>
    ''' <returns>DataSet containing the client's e-mail address.</returns>
    ''' <remarks></remarks>
    Function getEmailID(ByVal clientId As String) As DataSet Implements IAuthentication.getEmailID
        Dim sb As New System.Text.StringBuilder()
        Dim ds As New DataSet
        Try
            sb.Append("SELECT addr.Email  FROM dbo.g_GlobalClient c ")
            sb.Append("INNER JOIN  dbo.b_Address addr ON c.AddressId=addr.AddressId ")
            ' Same numeric conversion as IsClientEmailAvailable. Any failure returns Nothing
            ' rather than throwing.
            sb.AppendFormat("WHERE c.clientid={0}", CLng(clientId))
            ds = AdDataAccessComponent.Select(sb.ToString(), "BankHoConnectionString")


        Catch ex As Exception
            ds = Nothing
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Returns False with a message in errorStr at the first failed check, and True only when every
    ''' check passes. The stored-password checks run before the empty and confirmation checks, so a
    ''' wrong old password is reported first.
    ''' </summary>
    Private Function ValidateClientInput(ByVal dtUser As DataTable, ByVal isTransaction As Boolean, ByVal oldPassword As String, ByVal newPassword As String, ByVal confirmedPassword As String, ByRef errorStr As String, ByVal IS_TRANPASSWORD_REQUIRED As String) As Boolean
        If dtUser.Rows.Count > 0 Then
            Dim userOldPwd As Byte()
            Dim userNewPwd As Byte()
            ' userNewPwd holds the other stored password, not a new one. When changing the
            ' transaction password it is the sign-in password, and the reverse. This lets the
            ' check below reject reusing the other password.
            If isTransaction = True Then 'changing transaction password
                userOldPwd = DirectCast(dtUser.Rows(0)("TranPassword"), Byte())
                userNewPwd = DirectCast(dtUser.Rows(0)("Password"), Byte())
            Else ' changing signIn password
                userOldPwd = DirectCast(dtUser.Rows(0)("Password"), Byte())
                userNewPwd = DirectCast(dtUser.Rows(0)("TranPassword"), Byte())
            End If

            'validate password here....
            If Not (SqlBinary.Equals(Tssipl.SecurityHelper.Cryptography.Encrypt(oldPassword), userOldPwd)) = True Then
                errorStr = "Invalid old password."
                Return False
            ElseIf CType(IS_TRANPASSWORD_REQUIRED, Boolean) = True Then
                If SqlBinary.Equals(Tssipl.SecurityHelper.Cryptography.Encrypt(newPassword), userNewPwd) = True Then
                    errorStr = "BothPasswordShouldNotBeSame"
                    Return False
                End If
            End If
        Else
            ' No login row for the id is reported as an expired session.
            errorStr = "Your Session is expired Re-Login Please."
            Return False
        End If

        ' In VB a String compared with Nothing treats Nothing as empty, so both Nothing and ""
        ' trigger these messages.
        If newPassword = Nothing Then
            errorStr = "Enter new password."
            Return False
        ElseIf confirmedPassword = Nothing Then
            errorStr = "Re-enter password for confirmation."
            Return False
        Else
            ' String.Compare is case-sensitive, so a new password that differs from the old one
            ' only in letter case is accepted here.
            If String.Compare(oldPassword, newPassword) = 0 Then
                errorStr = "Old Password and New Password Should not be same."
                Return False
            Else
                If String.Compare(confirmedPassword, newPassword) <> 0 Then
                    errorStr = "Password confirmation does not match."
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' The same steps as the public overload, except that dbTransaction is passed to the lookup,
    ''' policy check and update, so ValidateLoginAndPwdUpdateBoth can run two changes in one
    ''' transaction.
    ''' </summary>
    Private Function ValidateAndUpdatePassword(ByVal isTransaction As Boolean, ByVal LoginId As String, ByVal oldPassword As String, ByVal newPassword As String, ByVal confirmedPassword As String, ByVal dbTransaction As DbTransaction, ByRef errorStr As String, ByVal IS_TRANPASSWORD_REQUIRED As String) As Boolean
        Dim dtLogin As New DataTable
        Dim newLoginDetailId As Integer
        Try
            dtLogin = GetLoginDetails(LoginId, dbTransaction)

            If Not ValidateClientInput(dtLogin, isTransaction, oldPassword, newPassword, confirmedPassword, errorStr, IS_TRANPASSWORD_REQUIRED) Then
                If Not String.IsNullOrEmpty(errorStr) Then
                    Return False
                End If
            Else
                newLoginDetailId = dtLogin.Rows(0)("LoginId")
            End If

            'Validate Password of OPS Branch
            Dim errorString As String = String.Empty
            ValidatePasswordByPolicies(newPassword, errorString, dbTransaction)
            If Not String.IsNullOrEmpty(errorString) Then
                errorStr = errorString
                Return False
            End If

            UpdatePassword(newPassword, newLoginDetailId, isTransaction, errorString, dbTransaction)
            If Not String.IsNullOrEmpty(errorString) Then
                errorStr = errorString
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
            dtLogin = Nothing
        End Try
    End Function

    Private Function GetLoginDetails(ByVal LoginId As Integer, Optional ByVal dbTransaction As DbTransaction = Nothing) As DataTable
        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim loginDetails As New DataTable
        Try
            paramList.Clear()
            paramList.Add("@P_loginId", LoginId)
            options.StoredProcedureParamList = paramList
            options.Transaction = dbTransaction
            options.StoredProcedureName = "pr_hd_getloginDetailsforChangePwd"
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            ' Only the first result table is used. Callers read the Password, TranPassword and
            ' LoginId columns from it.
            loginDetails = AdDataAccessComponent.Execute(options).Tables(0)
            Return loginDetails
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
        End Try
    End Function

    Private Function GetDataSetByQuery(ByVal query As String, Optional ByVal dbTransaction As DbTransaction = Nothing, Optional ByVal connectionString As String = Nothing) As DataSet
        Dim options As New AdDataAccessOptions
        Dim dsData As New DataSet
        Dim connectionInfo As AdConnectionInfo
        Try
            ' VB's <> treats Nothing as an empty string, so both Nothing and "" fall back to
            ' BankHoConnectionString.
            If connectionString <> Nothing Then
                connectionInfo = New AdConnectionInfo(connectionString)
            Else
                connectionInfo = New AdConnectionInfo("BankHoConnectionString")
            End If
            options.ConnectionInfo = connectionInfo
            options.Query = query
            If dbTransaction IsNot Nothing Then
                options.Transaction = dbTransaction
            End If
            Return AdDataAccessComponent.Select(options)
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
            options = Nothing
            connectionInfo = Nothing
        End Try
    End Function

    Private Sub UpdatePassword(ByVal pwd As String, ByVal userId As Integer, ByVal isTransaction As Boolean, ByRef errorStr As String, Optional ByVal dbTransaction As DbTransaction = Nothing)
        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim connectionInfo As AdConnectionInfo
        Dim newPwd As String = pwd
        Try
            Dim pwd1 As Byte()
            ' This uses the same byte-to-character conversion as Authenticate, so the update
            ' procedure receives the encrypted password in the same string form that
            ' authentication sends.
            pwd1 = Tssipl.SecurityHelper.Cryptography.Encrypt(newPwd)
            newPwd = String.Empty
            For Each tempPass As Integer In pwd1
                newPwd += Chr(tempPass)
            Next

            paramList.Add("@p_password", newPwd) 'already encrypted password
            paramList.Add("@p_userId", userId)
            ' isTransaction tells the procedure which of the two stored passwords to replace, and
            ' userId carries the LoginId taken from the login row.
            paramList.Add("@p_isTransaction", isTransaction)
            If dbTransaction IsNot Nothing Then
                options.Transaction = dbTransaction
            End If
            options.StoredProcedureParamList = paramList
            options.StoredProcedureName = "pr_hd_UpdatePassword"
            connectionInfo = New AdConnectionInfo("BankHoConnectionString")
            options.ConnectionInfo = connectionInfo
            AdDataAccessComponent.Execute(options)
            If Not String.IsNullOrEmpty(paramList("@error").ToString()) Then
                errorStr = paramList("@error").ToString()
            End If
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
            options = Nothing
            paramList = Nothing
            connectionInfo = Nothing
        End Try
    End Sub

    Private Sub ValidatePasswordByPolicies(ByVal Password As String, ByRef errorString As String, Optional ByVal dbTransaction As DbTransaction = Nothing)
        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim connectionInfo As AdConnectionInfo
        Try
            paramList.Clear()
            ' The policy procedure receives the plain password. Rule violations come back through
            ' @error into errorString instead of being thrown, and only unexpected failures raise
            ' an exception.
            paramList.Add("@p_password", Password)
            options.StoredProcedureParamList = paramList
            options.StoredProcedureName = "pr_hd_ValidatedPassword"
            If dbTransaction IsNot Nothing Then
                options.Transaction = dbTransaction
            End If
            connectionInfo = New AdConnectionInfo("BankHoConnectionString")
            options.ConnectionInfo = connectionInfo
            AdDataAccessComponent.Execute(options)
            If Not String.IsNullOrEmpty(paramList("@error").ToString()) Then
                errorString = paramList("@error").ToString()
            End If
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
            options = Nothing
            paramList = Nothing
            connectionInfo = Nothing
        End Try
    End Sub

    Public Function getThemeDetails() As DataSet Implements IAuthentication.getThemeDetails
        Dim sb As New System.Text.StringBuilder()
        Dim ds As New DataSet
        Try
            ' Returns every active theme, or Nothing if the query fails.
            sb.Append("SELECT  * FROM hd_theme  WHERE IsActive =1")
            ds = AdDataAccessComponent.Select(sb.ToString(), "BankHoConnectionString")

        Catch ex As Exception
            ds = Nothing
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' This function is used check the forgot Pwd Attempt  
    ''' </summary>
    ''' <param name="LoginName"></param>
    ''' <param name="iCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetForgotPwdAttempt(ByVal LoginName As String, ByVal iCount As Integer) As DataSet Implements IAuthentication.GetForgotPwdAttempt
        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim ds As DataSet
        Try
            paramList.Clear()
            ' Both values are passed straight to the attempt procedure. This overload runs outside
            ' any transaction; forgotPassword uses the transactional overload instead.
            paramList.Add("@P_LoginName", LoginName)
            paramList.Add("@P_Count", iCount)
            options.StoredProcedureParamList = paramList
            options.StoredProcedureName = "pr_hd_MaxforgotPwdAttempt"
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            ds = AdDataAccessComponent.Execute(options)
            Return ds
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
        End Try
    End Function
    Public Function GetLoginID(ByVal LoginName As String) As DataSet Implements IAuthentication.GetLoginID
        Dim sb As New System.Text.StringBuilder()
        Dim ds As New DataSet
        Try
            ' Single quotes in the name are doubled so the literal stays intact, and a Nothing
            ' name is sent as an empty string. A failure returns Nothing.
            sb.AppendFormat("SELECT LoginId,CustomerId FROM  hd_login WHERE LoginName ='{0}'", If(LoginName, String.Empty).Replace("'", "''"))
            ds = AdDataAccessComponent.Select(sb.ToString(), "BankHoConnectionString")

        Catch ex As Exception
            ds = Nothing
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Create Corporate Login Users
    ''' </summary>
    ''' <param name="LoginName">Corporate users LoginName</param>
    ''' <param name="password">Corporate users password</param>
    ''' <param name="UserId">Corporate parent Login UserID</param>
    ''' <param name="TranPass">Corporate users Tranpassword</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function SaveCorporateLoginUsers(ByVal LoginName As String, ByVal password As String, ByVal UserId As String, ByVal TranPass As String) As Integer Implements IAuthentication.SaveCorporateLoginUsers

        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim connectionInfo As New AdConnectionInfo
        Try
            paramList.Add("@p_LoginName", LoginName)
            ' The passwords are passed as received, with no encryption step here. The function has
            ' no Return statement, so a successful call yields the Integer default 0.
            paramList.Add("@p_Pwd", password)
            paramList.Add("@p_loginId", UserId)
            paramList.Add("@p_TranPwd", TranPass)
            options.StoredProcedureParamList = paramList
            options.StoredProcedureName = "pr_hd_CreateCorporateLoginUsers"
            connectionInfo = New AdConnectionInfo("BankHoConnectionString")
            options.ConnectionInfo = connectionInfo
            AdDataAccessComponent.Execute(options)
            ' The Object value is converted implicitly to String for the check. A procedure error
            ' is thrown and then rethrown unchanged by the Catch.
            If Not String.IsNullOrEmpty(paramList("@error")) Then
                Throw New ApplicationException(paramList("@error"))
            End If
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function
    Function IsTranpasswordRequired() As DataSet Implements IAuthentication.IsTranpasswordRequired
        Try
            Dim sb As New StringBuilder()
            ' Returns the raw bank-variable row. forgotPassword treats "1" as required, and the
            ' password-change methods convert a value to Boolean with CType.
            sb.Append("SELECT value FROM dbo.g_BankVariables WHERE NAME='IS_IB_TRANPASSWORD_REQUIRED'")
            Dim options As New AdDataAccessOptions()
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            options.Query = sb.ToString()
            Return AdDataAccessComponent.Select(options.Query, options.ConnectionInfo)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The overload used inside forgotPassword's transaction. It sets options.Transaction, but the
    ''' Select call receives only the query and connection info.
    ''' </summary>
    Function IsTranpasswordRequired(ByVal transaction As DbTransaction) As DataSet
        Try
            Dim sb As New StringBuilder()
            sb.Append("SELECT value FROM dbo.g_BankVariables WHERE NAME='IS_IB_TRANPASSWORD_REQUIRED'")
            Dim options As New AdDataAccessOptions()
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            options.Query = sb.ToString()
            options.Transaction = transaction
            Return AdDataAccessComponent.Select(options.Query, options.ConnectionInfo)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetForgotPwdAttempt(ByVal LoginName As String, ByVal iCount As Integer, ByVal transaction As DbTransaction) As DataSet
        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim ds As DataSet
        Try
            paramList.Clear()
            paramList.Add("@P_LoginName", LoginName)
            paramList.Add("@P_Count", iCount)
            options.StoredProcedureParamList = paramList
            options.StoredProcedureName = "pr_hd_MaxforgotPwdAttempt"
            ' The attempt record is written in the caller's transaction, so it is committed or
            ' rolled back together with the rest of forgotPassword's work.
            options.Transaction = transaction
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            ds = AdDataAccessComponent.Execute(options)
            Return ds
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
        End Try
    End Function

    Public Function GenerateRandomPassword(ByVal transaction As DbTransaction) As String
        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim connectionInfo As AdConnectionInfo
        Try
            paramList.Clear()
            paramList.Add("@p_out_Password", Nothing)
            options.StoredProcedureParamList = paramList
            options.StoredProcedureName = "pr_hd_GenerateRandomPwd"
            connectionInfo = New AdConnectionInfo("BankHoConnectionString")
            options.ConnectionInfo = connectionInfo
            options.StoredProcedureParamList = paramList
            ' forgotPassword calls this twice in a row, once for the sign-in password and once for
            ' the transaction password, both within its transaction.
            options.Transaction = transaction
            AdDataAccessComponent.Execute(options)
            If Not String.IsNullOrEmpty(paramList("@error").ToString()) Then
                Throw New ApplicationException(paramList("@error").ToString())
            End If
            Return paramList("@p_out_Password")
        Catch ex As Exception
            Throw ex
        Finally
            options = Nothing
            paramList = Nothing
            connectionInfo = Nothing
        End Try
    End Function


    Function SendEmail(ByVal UserAddress As String, ByVal UserPassword As String, ByVal emailTo As String, ByVal subject As String, ByVal body As String, ByVal smtpserver As String, ByVal smtpport As Integer, ByVal sslenable As Boolean) As String Implements IAuthentication.SendEmail
        ' The host passed to the constructor is assigned again below. Port and SSL come from the
        ' arguments, with no database lookup.
        Dim sc As New SmtpClient(smtpserver)
        sc.DeliveryMethod = SmtpDeliveryMethod.Network
        Dim SmtpHost As String = smtpserver
        sc.Credentials = New System.Net.NetworkCredential(UserAddress, UserPassword)
        sc.Port = smtpport
        sc.Host = SmtpHost
        sc.EnableSsl = sslenable

        Dim mm As New MailMessage(UserAddress, emailTo, subject, body)
        mm.Priority = MailPriority.High
        mm.IsBodyHtml = True

        Try
            sc.Send(mm)
            Return "Email Send SuccessFully"
        Catch ex As Exception
            Return "Email Send Failure."
        Finally
            mm.Dispose()
            sc.Dispose()
        End Try

    End Function
End Class
