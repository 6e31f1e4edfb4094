Imports System.ServiceModel
Imports System.Text
Imports Pelravia.Security.Cryptography
Imports MelleLio
Public Class Client
    Implements IClient

    ''' <summary>
    ''' Get Customer Details
    ''' </summary>
    Function GetCustomerDetails(accountId As Integer, branchConnectionStringName As String) As System.Data.DataSet Implements IClient.GetCustomerDetails
        Dim adda As New AdDataAccessOptions
        Dim storedProcedureParamList As New Dictionary(Of String, Object)
        Dim result As New DataSet("AccountDetails")
        Dim cni As AdConnectionInfo
        Try

            storedProcedureParamList.Add("@p_accountId", accountId)

            adda.StoredProcedureParamList = storedProcedureParamList
            adda.StoredProcedureName = "pr_hd_getCustomerDetails"
            ' The caller passes the connection name directly, so no org element lookup through
            ' AppGlobal happens here.
            cni = New AdConnectionInfo(branchConnectionStringName)
            adda.ConnectionInfo = cni
            result = AdDataAccessComponent.Execute(adda)
            ' Reading "@error" requires Execute to have written that key into the dictionary it
            ' received; an absent key makes the indexer throw KeyNotFoundException, which the
            ' catch below also wraps.
            If Not String.IsNullOrEmpty(storedProcedureParamList("@error").ToString()) Then
                Throw New ApplicationException(storedProcedureParamList("@error").ToString())
            End If
            Return result
        Catch ex As Exception
            ' Every failure, including the @error one just above, is rethrown as a new
            ' ApplicationException that carries only the original message text.
            Throw New ApplicationException(ex.Message)
        Finally
            adda = Nothing
            storedProcedureParamList = Nothing
            cni = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get AccountDetails
    ''' </summary>
    Function GetAccountDetails(orgElementId As Integer, accountId As Integer) As System.Data.DataSet Implements IClient.GetAccountDetails
        Dim adda As New AdDataAccessOptions
        Dim storedProcedureParamList As New Dictionary(Of String, Object)
        Dim result As New DataSet
        Dim cn As String
        Dim cni As AdConnectionInfo

        Try
            storedProcedureParamList.Add("@p_accountId", accountId)
            adda.StoredProcedureParamList = storedProcedureParamList
            adda.StoredProcedureName = "pr_hd_getAccountDetails"
            ' The org element id only picks the database; the procedure itself receives just
            ' @p_accountId.
            cn = AppGlobal.GetConnectionString(orgElementId)
            cni = New AdConnectionInfo(cn)
            adda.ConnectionInfo = cni
            result = AdDataAccessComponent.Execute(adda)
            If Not String.IsNullOrEmpty(storedProcedureParamList("@error").ToString()) Then
                Throw New ApplicationException(storedProcedureParamList("@error").ToString())
            End If
            Return result
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
            adda = Nothing
            storedProcedureParamList = Nothing
            cni = Nothing
        End Try
    End Function

    Function GetAccountDetailsForFullAccountNumber(accountno As String) As System.Data.DataSet Implements IClient.GetAccountDetailsForFullAccountNumber
        Dim adda As New AdDataAccessOptions

        Try
            ' A null account number becomes empty, and each single quote is doubled before the
            ' value is placed inside the quoted literal, so 12'34 is sent as '12''34'.
            adda.Query = String.Format("SELECT ba.OrgElementId, ba.AccountId FROM g_globalAccount ba WHERE ba.AccountNumberForDisplay = '{0}'", If(accountno, "").Replace("'", "''"))
            ' The g_globalAccount lookup always runs on the BankHoConnectionString connection,
            ' whichever org element the account belongs to.
            adda.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")

            Dim ds As DataSet = AdDataAccessComponent.Select(adda)

            ' No matching row gives an explicit error; when several rows match, only the first one
            ' is used below.
            If ds.Tables(0).Rows.Count = 0 Then
                Throw New ApplicationException("No such account found.")
            End If

            ' Both columns are converted to Integer for GetAccountDetails, which queries the
            ' account's own database; its ApplicationException is wrapped again here with the same
            ' message.
            Return GetAccountDetails(CType(ds.Tables(0).Rows(0)("OrgElementId"), Integer), CType(ds.Tables(0).Rows(0)("AccountId"), Integer))
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
            adda = Nothing
        End Try

    End Function
    Function getYear() As System.Data.DataSet Implements IClient.getYear
        Dim options As New AdDataAccessOptions
        Try
            Dim stmtBuilder As StringBuilder = New StringBuilder
            stmtBuilder.Append(" SELECT * FROM HD_YEAR ")
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            options.Query = stmtBuilder.ToString
            ' Returns every row and column of HD_YEAR with no filter or parameters.
            Dim ds As DataSet = AdDataAccessComponent.Select(options.Query, options.ConnectionInfo)
            Return ds
        Catch ex As Exception
            Throw ex
        Finally
            options = Nothing
        End Try
    End Function

    Function GetLedger(orgElementId As Integer, accountId As Integer, fromdate As String, todate As String) As System.Data.DataSet Implements IClient.GetLedger
        ' This lookup runs outside the Try, so a failure here reaches the caller without the
        ' ApplicationException wrapping.
        Dim conString As String = AppGlobal.GetConnectionString(orgElementId)
        ' These four values are fixed for every call: standard account 1, row count 10, ledger
        ' type 1 and unpassed flag 0.
        Dim isStandardAccount As Integer = 1
        Dim maxrowCount As Integer = 10
        Dim ledgerType As Integer = 1
        Dim flagshowUnPass As Integer = 0

        Dim adda As New AdDataAccessOptions
        Dim storedProcedureParamList As New Dictionary(Of String, Object)
        Try
            storedProcedureParamList.Clear()
            storedProcedureParamList.Add("@p_accountId", accountId)
            ' The date strings are passed through unparsed, so callers must use a format that
            ' pr_hd_x_r_ledger accepts.
            storedProcedureParamList.Add("@p_fromDate", fromdate)
            storedProcedureParamList.Add("@p_toDate", todate)
            storedProcedureParamList.Add("@p_isStandardAccount", isStandardAccount)
            storedProcedureParamList.Add("@p_orgElementId", orgElementId)
            storedProcedureParamList.Add("@p_rowCount", maxrowCount)
            storedProcedureParamList.Add("@p_ledgerType", ledgerType)
            storedProcedureParamList.Add("@p_flagshowUnPass", flagshowUnPass)
            adda.StoredProcedureParamList = storedProcedureParamList
            adda.StoredProcedureName = "pr_hd_x_r_ledger"
            ' Only this method sets CommandTimeout; the other methods leave it as the options
            ' object provides it.
            adda.CommandTimeout = 100000
            adda.ConnectionInfo = New AdConnectionInfo(conString)
            Dim result As DataSet
            result = AdDataAccessComponent.Execute(adda)
            If Not String.IsNullOrEmpty(storedProcedureParamList("@error").ToString()) Then
                Throw New ApplicationException(storedProcedureParamList("@error").ToString())
            End If

            Return result
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
            adda = Nothing
            storedProcedureParamList = Nothing
        End Try

    End Function


    Function GetClientAddress(orgelementId As Integer, accountId As Integer) As System.Data.DataSet Implements IClient.GetClientAddress
        Dim adda As New AdDataAccessOptions
        Dim storedProcedureParamList As New Dictionary(Of String, Object)
        Dim cn As String
        ' As in GetLedger, this lookup sits before the Try, so a failure here is not wrapped.
        cn = AppGlobal.GetConnectionString(orgelementId)
        Try
            storedProcedureParamList.Clear()
            ' The @p_clientId parameter receives the accountId argument unchanged.
            storedProcedureParamList.Add("@p_clientId", accountId)
            adda.StoredProcedureParamList = storedProcedureParamList
            adda.StoredProcedureName = "pr_hd_GetClientAddress"
            adda.ConnectionInfo = New AdConnectionInfo(cn)
            Dim result As DataSet
            result = AdDataAccessComponent.Execute(adda)
            If Not String.IsNullOrEmpty(storedProcedureParamList("@error").ToString()) Then
                Throw New ApplicationException(storedProcedureParamList("@error").ToString())
            End If
            Return result
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
            adda = Nothing
            storedProcedureParamList = Nothing
        End Try
    End Function

End Class
