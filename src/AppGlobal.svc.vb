Public Class AppGlobal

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

End Class
