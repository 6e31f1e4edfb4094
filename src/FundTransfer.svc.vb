Imports System.ServiceModel
Imports MelleLio

Imports Tssipl.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.IO

''' <summary>
''' Moves an amount between two accounts that may live on different branch databases. It opens one
''' local transaction per database and commits them at the end.
''' </summary>
Public Class FundTransfer : Implements MelleLio.WsHelpDesk.IFundTransfer

    ''' <summary>
    ''' Head office is asked first, via pr_hd_fundTransferGetInfo, for an XML description of the
    ''' transfer that names the from, to and head-office connection strings. The from side is always
    ''' debited. The to side runs only when its connection name differs from the from side, and head
    ''' office runs only when it differs from both. Returns the debit's transaction id; any
    ''' exception rolls back every transaction opened so far and is rethrown.
    ''' </summary>
    Public Function Transfer(ByVal fromAccountNumber As String, ByVal toAccountNumber As String, ByVal amount As Decimal, ByVal remarks As String) As Integer Implements MelleLio.WsHelpDesk.IFundTransfer.Transfer
        ' Transactions are keyed by the three fixed strings below, so each database gets at most
        ' one transaction.
        Dim trans As New Dictionary(Of String, System.Data.Common.DbTransaction)
        Dim FromAccConKey As String = "key_from_ac_branch"
        Dim ToAccConKey As String = "key_to_ac_branch"
        Dim HoConKey As String = "key_ho_branch"
        Dim options As AdDataAccessOptions
        Dim fromAcTranId As Integer
        Dim dbFromAc As DbConnection, dbToAc As DbConnection, dbHO As DbConnection

        Try

            options = New AdDataAccessOptions
            options.StoredProcedureName = "pr_hd_fundTransferGetInfo"
            options.StoredProcedureParamList = New Dictionary(Of String, Object)()
            options.StoredProcedureParamList.Add("@p_fromAccountNumber", fromAccountNumber)
            options.StoredProcedureParamList.Add("@p_toAccountNumber", toAccountNumber)
            options.StoredProcedureParamList.Add("@p_amount", amount)
            options.StoredProcedureParamList.Add("@p_remarks", remarks)
            ' The user id is fixed at 1 for every transfer.
            options.StoredProcedureParamList.Add("@p_userid", 1)
            'Connection Info
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            'call the data access component uisng below statement ds contains both the data as well as output parameters

            Dim xmlOut As String = AdDataAccessComponent.Execute(options).Tables(0).Rows(0)(0).ToString()
            ' The XML text comes from the first cell of the first result row. It is parsed here
            ' only to read the connection names, and the raw text is passed unchanged to each
            ' later procedure.
            Dim dsOut As New DataSet()
            dsOut.ReadXml(New StringReader(xmlOut), XmlReadMode.Auto)

            'get connection string names
            Dim fromAcConStringName As String = dsOut.Tables(0).Rows(0)("from_ac_con_string_name")
            Dim toAcConStringName As String = dsOut.Tables(0).Rows(0)("to_ac_con_string_name")
            Dim hoConStringName As String = dsOut.Tables(0).Rows(0)("ho_ac_con_string_name")

            'open from account connection
            dbFromAc = New Database(fromAcConStringName).CreateConnection()
            dbFromAc.Open()
            ' The transaction is stored before the debit runs, so the catch block can roll it back
            ' if the debit fails.
            trans.Add(FromAccConKey, dbFromAc.BeginTransaction())
            'debit the from account
            fromAcTranId = TransferAtFromAccount(trans(FromAccConKey), fromAcConStringName, xmlOut)

            'open to account connection
            'if from and to accounts are different branch then open separate connection 
            'for to account(assumption: connection pooling is working, hence less expensive operation)

            If fromAcConStringName.ToLower() <> toAcConStringName.ToLower() Then
                ' Connection names are compared case-insensitively. When from and to share a
                ' database, only the debit procedure runs, within that single transaction.
                dbToAc = New Database(toAcConStringName).CreateConnection()
                dbToAc.Open()
                trans.Add(ToAccConKey, dbToAc.BeginTransaction())
                TransferAtToAccount(trans(ToAccConKey), toAcConStringName, xmlOut)

                ' The head-office step is skipped when head office shares a database with either
                ' account. For example, names BR1, BR2 and BR1 run only the from and to steps.
                If fromAcConStringName.ToLower() <> hoConStringName.ToLower() AndAlso toAcConStringName.ToLower() <> hoConStringName.ToLower() Then

                    dbHO = New Database(hoConStringName).CreateConnection()
                    dbHO.Open()
                    trans.Add(HoConKey, dbHO.BeginTransaction())
                    TransferAtHO(trans(HoConKey), hoConStringName, xmlOut)
                End If

            End If

            'commit
            For Each tran As DbTransaction In trans.Values
                ' Transactions are committed one at a time in dictionary order, skipping any whose
                ' Connection is Nothing.
                If tran.Connection IsNot Nothing Then
                    tran.Commit()
                End If
            Next

            Return fromAcTranId

        Catch ex As Exception
            ' Only transactions already added to the dictionary are rolled back; steps not yet
            ' reached opened nothing.
            For Each tran As DbTransaction In trans.Values
                If tran.Connection IsNot Nothing Then
                    tran.Rollback()
                End If
            Next
            Throw ex
        Finally
            options = Nothing
            ' Disposes only the connections that were created; the variables stay Nothing for
            ' steps that were skipped.
            If dbFromAc IsNot Nothing Then dbFromAc.Dispose()
            If dbToAc IsNot Nothing Then dbToAc.Dispose()
            If dbHO IsNot Nothing Then dbHO.Dispose()
            dbFromAc = Nothing
            dbToAc = Nothing
            dbHO = Nothing
        End Try
    End Function

    Private Function TransferAtFromAccount(ByVal tran As System.Data.Common.DbTransaction, ByVal connectionStringName As String, ByVal xmlOut As String) As Integer
        Dim tranId As Integer
        Dim opts As AdDataAccessOptions

        Try
            opts = New AdDataAccessOptions
            opts.Transaction = tran
            opts.ConnectionInfo = New AdConnectionInfo(connectionStringName)
            opts.StoredProcedureName = "pr_hd_fundTransferFrom"
            opts.StoredProcedureParamList = New Dictionary(Of String, Object)()
            opts.StoredProcedureParamList.Add("@p_xml", xmlOut)
            opts.StoredProcedureParamList.Add("@p_out_tranId", Nothing)
            AdDataAccessComponent.Execute(opts)
            ' Integer.Parse throws on a missing or non-numeric id, which makes Transfer roll back.
            tranId = Integer.Parse(opts.StoredProcedureParamList("@p_out_tranId"))
        Catch ex As Exception
            Throw ex
        Finally
            opts = Nothing
        End Try

        Return tranId
    End Function

    ''' <summary>
    ''' Runs pr_hd_fundTransferTo inside the given transaction; Transfer does not use its return
    ''' value.
    ''' </summary>
    Private Function TransferAtToAccount(ByVal tran As System.Data.Common.DbTransaction, ByVal connectionStringName As String, ByVal xmlOut As String) As Integer
        Dim opts As AdDataAccessOptions


        Try
            opts = New AdDataAccessOptions
            opts.Transaction = tran
            opts.ConnectionInfo = New AdConnectionInfo(connectionStringName)
            opts.StoredProcedureName = "pr_hd_fundTransferTo"
            opts.StoredProcedureParamList = New Dictionary(Of String, Object)()
            opts.StoredProcedureParamList.Add("@p_xml", xmlOut)
            AdDataAccessComponent.Execute(opts)

        Catch ex As Exception
            Throw ex
        Finally
            opts = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Works like TransferAtToAccount but runs pr_hd_fundTransferHO on the head-office connection.
    ''' </summary>
    Private Function TransferAtHO(ByVal tran As System.Data.Common.DbTransaction, ByVal connectionStringName As String, ByVal xmlOut As String) As Integer
        Dim opts As AdDataAccessOptions

        Try
            opts = New AdDataAccessOptions
            opts.Transaction = tran
            opts.ConnectionInfo = New AdConnectionInfo(connectionStringName)
            opts.StoredProcedureName = "pr_hd_fundTransferHO"
            opts.StoredProcedureParamList = New Dictionary(Of String, Object)()
            opts.StoredProcedureParamList.Add("@p_xml", xmlOut)
            AdDataAccessComponent.Execute(opts)

        Catch ex As Exception
            Throw ex
        Finally
            opts = Nothing
        End Try

    End Function
End Class
