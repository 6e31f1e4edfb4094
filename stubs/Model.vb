' Stand-in for the maker's model library (Pelravia.Bank.Model), which can't be had here: the entities that the
' services insert, update and delete, each with the properties the code sets; the class name is the table name.
Namespace Pelravia.Bank.Model

    Public Class hd_Request
        Public Property RequestId As Integer?
        Public Property AccountId As Integer?
        Public Property LoginId As Integer?
        Public Property OrgElementId As Integer?
        Public Property RequestStatusId As Integer?
        Public Property RequestDateTime As Date?
        Public Property RequestDetails As String
        Public Property RequestType As Integer?
    End Class

    Public Class hd_RequestChequeBookIssue
        Public Property RequestId As Integer?
        Public Property AccountId As Integer?
        Public Property NumberOfLeaves As Integer?
        Public Property CreatedBy As Integer?
        Public Property CreatedOn As Date?
    End Class

    Public Class hd_RequestLoanApp
        Public Property RequestLoanAppId As Integer?
        Public Property RequestId As Integer?
        Public Property LoanHeadId As Integer?
        Public Property LoanAmount As Decimal?
        Public Property PeriodInMonths As Integer?
        Public Property ExpiryDate As Date?
    End Class

    Public Class hd_RequestAccountStatement
        Public Property RequestId As Integer?
        Public Property FromDate As Date?
        Public Property ToDate As Date?
    End Class

End Namespace
