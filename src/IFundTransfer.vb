' WCF contract: Transfer takes two account numbers, a Decimal amount and remarks, returning an
' Integer.
Imports System.ServiceModel

<ServiceContract()>
Public Interface IFundTransfer

    <OperationContract()>
    Function Transfer(fromAccountNumber As String, toAccountNumber As String, amount As Decimal, remarks As String) As Integer

End Interface
