' WCF service contract for login and credential handling: authentication, a transaction-password
' check, password and login-name changes, the forgotten-password flow, email settings and theme
' data. Each method carries OperationContract, so its name, parameter names and types form the
' wire contract, and renaming any of them changes what existing clients must send. Results come
' back as DataSets, Booleans, Strings or an Integer, and three operations also hand values back
' through ByRef parameters.
Imports System.ServiceModel

<ServiceContract()>
Public Interface IAuthentication

    <OperationContract()>
    Function Authenticate(userName As String, password As String, sessionId As String, loginInfo As String) As DataSet

    <OperationContract()>
    Function GetHdAccountsAndMenus(LoginId As Integer) As DataSet

    <OperationContract()>
    Function GetLoginPloicy() As DataSet

    ''' <summary>
    ''' errorStr is ByRef, so whatever the service assigns travels back in the reply beside the
    ''' Boolean result; LoginId is a String here though GetHdAccountsAndMenus takes an Integer.
    ''' </summary>
    <OperationContract()>
    Function ValidateAndUpdatePassword(isTransaction As Boolean, LoginId As String, oldPassword As String, newPassword As String, confirmedPassword As String, ByRef errorStr As String, ByVal IS_TRANPASSWORD_REQUIRED As String) As Boolean
    ''' <summary>
    ''' Checks two password sets in one call; errorStr and erroRelation are both ByRef and return in
    ''' the reply, giving two outputs besides the Boolean.
    ''' </summary>
    <OperationContract()>
    Function ValidateLoginAndPwdUpdateBoth(LoginId As String, oldSignPwd As String, newSignPwd As String, confirmedSignPwd As String, oldTrPwd As String, newTrPwd As String, confirmedTrPwd As String, ByRef errorStr As String, ByRef erroRelation As Integer, ByVal IS_TRANPASSWORD_REQUIRED As String) As Boolean

    ''' <summary>
    ''' errorString returns to the caller through the reply message, as errorStr does above.
    ''' </summary>
    <OperationContract()>
    Function GetAccessLogs(loginId As Integer, ByRef errorString As String) As DataSet

    <OperationContract()>
    Function UpdateLoginName(loginId As Integer, oldLoginName As String, newLoginName As String, confirmLoginName As String) As Boolean

    ''' <summary>
    ''' Same first four parameters as Authenticate, plus an Integer CheckTran.
    ''' </summary>
    <OperationContract()>
    Function AuthenticateTranPwd(userName As String, password As String, sessionId As String, loginInfo As String, CheckTran As Integer) As DataSet

    <OperationContract()>
    Function IsClientEmailAvailable(clientId As String, EmailID As String, MobileNo As String, LOGINDETAILS_MEDIA As Integer) As Boolean

    <OperationContract()>
    Function getEmailConfig() As DataSet

    <OperationContract()>
    Function forgotPassword(LoginID As String, EmailID As String, CustomerID As String, MobileNo As String, LOGINDETAILS_MEDIA As Integer) As String

    <OperationContract()>
    Function ChangeStatusofpwd(LoginID As Integer) As Boolean

    <OperationContract()>
    Function GenerateRandomPassword() As String

    <OperationContract()>
    Function getThemeDetails() As DataSet

    <OperationContract()>
    Function GetForgotPwdAttempt(LoginName As String, iCount As Integer) As DataSet

    <OperationContract()>
    Function GetLoginID(LoginName As String) As DataSet

    <OperationContract()>
    Function getEmailID(clientId As String) As DataSet

    <OperationContract()>
    Function SaveCorporateLoginUsers(LoginName As String, password As String, UserId As String, TranPass As String) As Integer

    <OperationContract()>
    Function IsTranpasswordRequired() As DataSet

    ''' <summary>
    ''' SMTP server, port, SSL flag and sender credentials all arrive as parameters on each call;
    ''' the result is a String.
    ''' </summary>
    <OperationContract()>
    Function SendEmail(UserAddress As String, UserPassword As String,
                        emailTo As String, subject As String,
                        body As String, smtpserver As String,
                        smtpport As Integer, sslenable As Boolean) As String

    <OperationContract()>
    Function LoginDetailsMedia() As String
End Interface
