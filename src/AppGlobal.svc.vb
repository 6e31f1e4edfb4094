Public Class AppGlobal
    Implements IAppGlobal

    ''' <summary>
    ''' Gives the connectionStrings name of an org element's (branch's) database: the HO connection when the
    ''' appSetting IsSingleDB is "1", else the name that the HO database stores for the org element ("" when none).
    ''' </summary>
    Public Shared Function GetConnectionString(ByVal orgElementId As Integer) As String
        ' An unset IsSingleDB gives Nothing, and Nothing = "1" is False in VB, so a missing
        ' setting falls through to the lookup instead of returning the HO name.
        If System.Configuration.ConfigurationManager.AppSettings("IsSingleDB") = "1" Then
            Return "BankHoConnectionString"
        End If
        Dim paramList As New Dictionary(Of String, Object)
        paramList.Add("@p_orgElementId", orgElementId)
        ' The name map is always read from the HO database, whichever branch is asked for.
        Dim ds As DataSet = ExecuteProcedure("pr_hd_GetConnectionStringName", paramList, "BankHoConnectionString")
        ' An org element with no row gives "", which GetAccountBasicDetails then passes on as the
        ' connection name.
        If ds.Tables(0).Rows.Count = 0 Then
            Return ""
        End If
        ' Only the first row counts, and a DBNull value also comes out as "" through ToString.
        Return ds.Tables(0).Rows(0)("ConnectionStringName").ToString()
    End Function

    Function GetSysMessages() As DataSet Implements IAppGlobal.GetSysMessages
        Return ExecuteProcedure("pr_hd_GetSysMessages", New Dictionary(Of String, Object), "BankHoConnectionString")
    End Function

    Function GetAccountBasicDetails(accountId As Integer, orgElementId As Integer) As DataSet Implements IAppGlobal.GetAccountBasicDetails
        Dim paramList As New Dictionary(Of String, Object)
        paramList.Add("@p_accountId", accountId)
        ' Account rows come from the branch database that GetConnectionString picks, so each call
        ' makes an extra HO lookup unless IsSingleDB is "1".
        Return ExecuteProcedure("pr_hd_GetAccountBasicDetails", paramList, GetConnectionString(orgElementId))
    End Function

    Function GetMenus(menuid As Integer, AccountTypeCode As Integer) As DataSet Implements IAppGlobal.GetMenus
        Dim paramList As New Dictionary(Of String, Object)
        paramList.Add("@p_menuId", menuid)
        paramList.Add("@p_accountTypeCode", AccountTypeCode)
        Return ExecuteProcedure("pr_hd_GetMenus", paramList, "BankHoConnectionString")
    End Function

    Function GetMenusByLoginUser(menuid As Integer, loginId As Integer) As DataSet Implements IAppGlobal.GetMenusByLoginUser
        Dim paramList As New Dictionary(Of String, Object)
        paramList.Add("@p_menuId", menuid)
        paramList.Add("@p_loginId", loginId)
        Return ExecuteProcedure("pr_hd_GetMenusByLoginUser", paramList, "BankHoConnectionString")
    End Function

    Function GetModuleName(loginId As Integer) As String Implements IAppGlobal.GetModuleName
        Dim paramList As New Dictionary(Of String, Object)
        paramList.Add("@p_loginId", loginId)
        Dim result As DataSet = ExecuteProcedure("pr_hd_GetModuleName", paramList, "BankHoConnectionString")
        If result.Tables(0).Rows.Count = 0 Then
            Return ""
        End If
        Return result.Tables(0).Rows(0)("ModuleName").ToString()
    End Function

    Function GetClientEmailConfig() As DataSet Implements IAppGlobal.GetClientEmailConfig
        Return ExecuteProcedure("pr_hd_GetClientEmailConfig", New Dictionary(Of String, Object), "BankHoConnectionString")
    End Function

    ''' <summary>Runs a procedure on the named connection; a message in @error becomes an ApplicationException.</summary>
    Private Shared Function ExecuteProcedure(procedureName As String, paramList As Dictionary(Of String, Object), connectionName As String) As DataSet
        Dim adda As New AdDataAccessOptions
        Try
            adda.StoredProcedureParamList = paramList
            adda.StoredProcedureName = procedureName
            adda.ConnectionInfo = New AdConnectionInfo(connectionName)
            Dim result As DataSet = AdDataAccessComponent.Execute(adda)
            ' This reads the same dictionary that was handed to Execute, so an "@error" entry must
            ' be present after the call; if it is absent, the indexer throws KeyNotFoundException,
            ' which the Catch below also turns into an ApplicationException.
            If Not String.IsNullOrEmpty(paramList("@error").ToString()) Then
                Throw New ApplicationException(paramList("@error").ToString())
            End If
            Return result
        Catch ex As Exception
            ' Every failure, including the ApplicationException thrown above, is rethrown as a new
            ' ApplicationException that keeps only the message.
            Throw New ApplicationException(ex.Message)
        Finally
            adda = Nothing
        End Try
    End Function

End Class
