' WCF service contract for shared reads: system messages, account basics, menus, a module name and
' client email settings, mostly as DataSets.
Imports System.ServiceModel

<ServiceContract()>
Public Interface IAppGlobal

    <OperationContract()>
    Function GetSysMessages() As DataSet

    <OperationContract()>
    Function GetAccountBasicDetails(accountId As Integer, orgElementId As Integer) As DataSet


    ''' <summary>
    ''' Shares menuid with GetMenusByLoginUser; only the second key differs, account type code here,
    ''' login id there.
    ''' </summary>
    <OperationContract()>
    Function GetMenus(menuid As Integer, AccountTypeCode As Integer) As DataSet

    <OperationContract()>
    Function GetMenusByLoginUser(menuid As Integer, loginId As Integer) As DataSet

    <OperationContract()>
    Function GetModuleName(loginId As Integer) As String

    <OperationContract()>
    Function GetClientEmailConfig() As DataSet

End Interface
