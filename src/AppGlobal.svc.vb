Public Class AppGlobal
    Implements IAppGlobal

    ''' <summary>
    ''' Gives the connectionStrings name of an org element's (branch's) database: the HO connection when the
    ''' appSetting IsSingleDB is "1", else the name that the HO database stores for the org element ("" when none).
    ''' </summary>
    Public Shared Function GetConnectionString(ByVal orgElementId As Integer) As String
        If System.Configuration.ConfigurationManager.AppSettings("IsSingleDB") = "1" Then
            Return "BankHoConnectionString"
        End If
        Dim options As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        paramList.Add("@p_orgElementId", orgElementId)
        options.StoredProcedureName = "pr_hd_GetConnectionStringName"
        options.StoredProcedureParamList = paramList
        options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
        Dim ds As DataSet = AdDataAccessComponent.Execute(options)
        If ds.Tables(0).Rows.Count = 0 Then
            Return ""
        End If
        Return ds.Tables(0).Rows(0)("ConnectionStringName").ToString()
    End Function

    Function GetSysMessages() As DataSet Implements IAppGlobal.GetSysMessages
        Dim adda As New AdDataAccessOptions
        Dim storedProcedureParamList As New Dictionary(Of String, Object)
        Dim result As New DataSet
        Try
            adda.StoredProcedureParamList = storedProcedureParamList
            adda.StoredProcedureName = "pr_hd_GetSysMessages"
            adda.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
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

    Function GetAccountBasicDetails(accountId As Integer, orgElementId As Integer) As DataSet Implements IAppGlobal.GetAccountBasicDetails
        Dim adda As New AdDataAccessOptions
        Dim storedProcedureParamList As New Dictionary(Of String, Object)
        Dim result As New DataSet
        Try
            storedProcedureParamList.Add("@p_accountId", accountId)
            adda.StoredProcedureParamList = storedProcedureParamList
            adda.StoredProcedureName = "pr_hd_GetAccountBasicDetails"
            adda.ConnectionInfo = New AdConnectionInfo(GetConnectionString(orgElementId))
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

    Function GetMenus(menuid As Integer, AccountTypeCode As Integer) As DataSet Implements IAppGlobal.GetMenus
        Dim adda As New AdDataAccessOptions
        Dim storedProcedureParamList As New Dictionary(Of String, Object)
        Dim result As New DataSet
        Try
            storedProcedureParamList.Add("@p_menuId", menuid)
            storedProcedureParamList.Add("@p_accountTypeCode", AccountTypeCode)
            adda.StoredProcedureParamList = storedProcedureParamList
            adda.StoredProcedureName = "pr_hd_GetMenus"
            adda.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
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

    Function GetMenusByLoginUser(menuid As Integer, loginId As Integer) As DataSet Implements IAppGlobal.GetMenusByLoginUser
        Dim adda As New AdDataAccessOptions
        Dim storedProcedureParamList As New Dictionary(Of String, Object)
        Dim result As New DataSet
        Try
            storedProcedureParamList.Add("@p_menuId", menuid)
            storedProcedureParamList.Add("@p_loginId", loginId)
            adda.StoredProcedureParamList = storedProcedureParamList
            adda.StoredProcedureName = "pr_hd_GetMenusByLoginUser"
            adda.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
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

    Function GetModuleName(loginId As Integer) As String Implements IAppGlobal.GetModuleName
        Dim adda As New AdDataAccessOptions
        Dim storedProcedureParamList As New Dictionary(Of String, Object)
        Dim result As New DataSet
        Try
            storedProcedureParamList.Add("@p_loginId", loginId)
            adda.StoredProcedureParamList = storedProcedureParamList
            adda.StoredProcedureName = "pr_hd_GetModuleName"
            adda.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            result = AdDataAccessComponent.Execute(adda)
            If Not String.IsNullOrEmpty(storedProcedureParamList("@error").ToString()) Then
                Throw New ApplicationException(storedProcedureParamList("@error").ToString())
            End If
            If result.Tables(0).Rows.Count = 0 Then
                Return ""
            End If
            Return result.Tables(0).Rows(0)("ModuleName").ToString()
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        Finally
            adda = Nothing
            storedProcedureParamList = Nothing
        End Try
    End Function

    Function GetClientEmailConfig() As DataSet Implements IAppGlobal.GetClientEmailConfig
        Dim adda As New AdDataAccessOptions
        Dim storedProcedureParamList As New Dictionary(Of String, Object)
        Dim result As New DataSet
        Try
            adda.StoredProcedureParamList = storedProcedureParamList
            adda.StoredProcedureName = "pr_hd_GetClientEmailConfig"
            adda.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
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
