' WCF service contract for account and customer reads: account details by ids or full number, a
' ledger between two dates, customer details, address and a year list, each returned as a DataSet.
Imports System.ServiceModel

<ServiceContract()>
Public Interface IClient

    <OperationContract()>
    Function GetAccountDetails(orgElementId As Integer, accountId As Integer) As DataSet

    <OperationContract()>
    Function GetAccountDetailsForFullAccountNumber(accountno As String) As DataSet

    ''' <summary>
    ''' fromdate and todate are Strings, so the contract itself checks no date type on the wire.
    ''' </summary>
    <OperationContract()>
    Function GetLedger(orgElementId As Integer, accountId As Integer, fromdate As String, todate As String) As DataSet

    <OperationContract()>
    Function GetCustomerDetails(accountId As Integer, branchConnectionStringName As String) As DataSet

    <OperationContract()>
    Function GetClientAddress(orgelementId As Integer, accountId As Integer) As DataSet

    <OperationContract()>
    Function getYear() As DataSet

End Interface
