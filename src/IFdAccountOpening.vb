' WCF service contract for online requests: deposit details for a scheme, client and amount, list
' lookups, a client id by account number, and loan or savings/current applications. Every
' operation returns a String, so any structured result has to be carried as text.
Imports System.ServiceModel

<ServiceContract()>
Public Interface IFDAccountOpening

    <OperationContract()>
    Function GetMessage(DepositeSchemeId As Integer, ClientId As Integer, DepositeAmt As Decimal, DepositePeriod As Integer, TrfAccNo As String) As String
    ''' <summary>
    ''' Like GetMessage but with InstallmentAmt and InstallmentFrequency in place of a single
    ''' deposit amount.
    ''' </summary>
    <OperationContract()>
    Function GetRdDetails(DepositeSchemeId As Integer, ClientId As Integer, InstallmentAmt As Decimal, DepositPeriod As Integer, InstallmentFrequency As Integer, TrfAccNo As String) As String

    <OperationContract()>
    Function GetList(Item As String, ItemValue As String) As String
    <OperationContract()>
    Function GetClientId(AccountNo As String) As String

    ''' <summary>
    ''' CustomerDOB travels as a String while LoanAmount is Decimal; ExistingCustomerFlag is an
    ''' Integer, not a Boolean.
    ''' </summary>
    <OperationContract()>
    Function LoanRequestApplication(ExistingCustomerFlag As Integer, CustomerId As Integer, LoanType As String, CustomerName As String,
                                    CustomerDOB As String, CustomerMobile As String, CustomerAddress As String, CustomerRelation As String,
                                    CustomerAccount As String, LoanAmount As Decimal, LoanPeriod As Integer, PeriodFrequency As Integer) As String

    ''' <summary>
    ''' CustomerDob is a String and AccountType an Integer; there are no Decimal or Date parameters.
    ''' </summary>
    <OperationContract()>
    Function SavingCurrentRequestApplication(AccountType As Integer, CustomerName As String, CustomerDob As String,
                                             CustomerMobile As String, CustomerEmail As String, CustomerAddress As String, CustomerAdhaar As String, CustomerPan As String) As String

End Interface
