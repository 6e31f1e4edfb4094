Imports System.ServiceModel
Imports System.Security.Cryptography
Imports Tssipl.Security.Cryptography
Imports System.Data
Imports System.Text
Public Class FDAccountOpening : Implements IFDAccountOpening

    ''' <summary>
    ''' Holds the value each method returns. On a failed check it is a code such as "02". On success
    ''' it is the account number written by ValidateFDAccount or ValidateRDAccount. It is never
    ''' cleared between calls.
    ''' </summary>
    Dim ErrorMsg As String = String.Empty
    ''' <summary>
    ''' Listoptions and Listds are used only by GetList, which recreates them on entry and sets them
    ''' to Nothing in its Finally block.
    ''' </summary>
    Dim Listoptions As New AdDataAccessOptions
    Dim Listds As New DataSet
    ''' <summary>
    ''' Keeps the last JSON text built by GetList after the call has returned.
    ''' </summary>
    Private json As String = String.Empty

    ''' <summary>
    ''' Codes follow the order of the checks. "99" means the scheme id failed the lookup in
    ''' validate. "01" to "05" cover scheme, client, amount, period and transfer account in turn. If
    ''' every check passes, the FD save runs and its output account number is returned. Exceptions
    ''' from the lookup or the save are rethrown to the caller.
    ''' </summary>
    Public Function GetMessage(ByVal DepositeSchemeId As Integer, ByVal ClientId As Integer, ByVal DepositeAmt As Decimal, ByVal DepositePeriod As Integer, ByVal TrfAccNo As String) As String Implements IFDAccountOpening.GetMessage


        Try
            ' The scheme id is looked up under the item name "DepositSchemeIdFD" before any of the
            ' simple field checks run.
            If Not validate("DepositSchemeIdFD", DepositeSchemeId.ToString) Then
                ErrorMsg = "99"
                Return ErrorMsg
            End If

            If DepositeSchemeId.ToString = String.Empty Then
                ErrorMsg = "01"
                Return ErrorMsg
            End If
            ' Comparing the string form with 0 converts it back to a number, so a client id of 0
            ' is rejected here with "02".
            If ClientId.ToString = String.Empty OrElse ClientId.ToString = 0 Then
                ErrorMsg = "02"
                Return ErrorMsg
            End If

            ' An amount such as 0.00 also converts to zero and gets "03"; only a zero value is
            ' caught by this comparison.
            If DepositeAmt.ToString = String.Empty OrElse DepositeAmt.ToString = 0 Then
                ErrorMsg = "03"
                Return ErrorMsg
            End If
            If DepositePeriod.ToString = String.Empty OrElse DepositePeriod.ToString = 0 Then
                ErrorMsg = "04"
                Return ErrorMsg
            End If
            ' A null, empty or "0" transfer account number gets code "05".
            If String.IsNullOrEmpty(TrfAccNo) OrElse TrfAccNo = "0" Then
                ErrorMsg = "05"
                Return ErrorMsg
            End If
            ' On success the helper writes the new account number into ErrorMsg, which is what the
            ' next line returns.
            ValidateFDAccount(DepositeSchemeId, ClientId, DepositeAmt, DepositePeriod, TrfAccNo)
            Return ErrorMsg
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns False only when GetList returns "99", which happens when the procedure gives no
    ''' tables or any step throws. Any other text counts as valid, including the empty string
    ''' produced for a result table with no rows.
    ''' </summary>
    Public Function validate(ByVal Item As String, ByVal ItemValue As String) As Boolean
        Try
            ' GetList catches its own exceptions and turns them into "99", so this call reports
            ' failure through the return value rather than by throwing.
            Dim returnItemValue As String = GetList(Item, ItemValue)
            If returnItemValue = "99" Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Saves a fixed deposit through Pr_d_SaveFDAccountCons and leaves the output account number in
    ''' ErrorMsg instead of returning it.
    ''' </summary>
    Private Sub ValidateFDAccount(ByVal DepositeSchemeId As Integer, ByVal ClientId As Integer, ByVal DepositeAmt As Decimal, ByVal DepositePeriod As Integer, ByVal TrfAccNo As String)
        Dim Options As New AdDataAccessOptions
        Dim dsOut As New DataSet

        Try

            'fill the options object with information required to make a call 

            'Connection Info
            Options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            'Stored procedure name
            Options.StoredProcedureName = "Pr_d_SaveFDAccountCons"

            'build 
            Options.StoredProcedureParamList = New Dictionary(Of String, Object)()
            Options.StoredProcedureParamList.Add("@p_schemeid", DepositeSchemeId)
            Options.StoredProcedureParamList.Add("@p_clientid", ClientId)
            Options.StoredProcedureParamList.Add("@p_depositperiod", DepositePeriod)
            Options.StoredProcedureParamList.Add("@p_trfaccountnumber", TrfAccNo)
            Options.StoredProcedureParamList.Add("@p_amount", DepositeAmt)
            ' The output parameter is added with no value, and its result is read back from this
            ' same dictionary after Execute.
            Options.StoredProcedureParamList.Add("@p_out_accountnumber", Nothing)

            'call the data access component 
            'Using below statement dsOut contains both the data as well as output parameters

            dsOut = AdDataAccessComponent.Execute(Options)
            ' If the output is still Nothing, CType yields Nothing and GetMessage returns Nothing
            ' rather than a code.
            ErrorMsg = CType(Options.StoredProcedureParamList("@p_out_accountnumber"), String)
        Catch ex As Exception
            Throw ex
        Finally
            Options = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same checks as GetMessage but without the scheme lookup, and adds "06" for a zero
    ''' installment frequency. That check comes after the transfer account, so a call missing both
    ''' gets "05". On success it returns the RD account number set by ValidateRDAccount.
    ''' </summary>
    Public Function GetRdDetails(ByVal DepositSchemeId As Integer, ByVal ClientId As Integer, ByVal InstallmentAmt As Decimal, ByVal DepositPeriod As Integer, ByVal InstallmentFrequency As Integer, ByVal TrfAccNo As String) As String Implements IFDAccountOpening.GetRdDetails
        Try

            If DepositSchemeId.ToString = String.Empty Then
                ErrorMsg = "01"
                Return ErrorMsg
            End If
            If ClientId.ToString = String.Empty OrElse ClientId.ToString = 0 Then
                ErrorMsg = "02"
                Return ErrorMsg
            End If

            If InstallmentAmt.ToString = String.Empty OrElse InstallmentAmt.ToString = 0 Then
                ErrorMsg = "03"
                Return ErrorMsg
            End If
            If DepositPeriod.ToString = String.Empty OrElse DepositPeriod.ToString = 0 Then
                ErrorMsg = "04"
                Return ErrorMsg
            End If

            If String.IsNullOrEmpty(TrfAccNo) OrElse TrfAccNo = "0" Then
                ErrorMsg = "05"
                Return ErrorMsg
            End If
            If InstallmentFrequency.ToString = String.Empty OrElse InstallmentFrequency.ToString = 0 Then
                ErrorMsg = "06"
                Return ErrorMsg
            End If
            ValidateRDAccount(DepositSchemeId, ClientId, InstallmentAmt, DepositPeriod, InstallmentFrequency, TrfAccNo)


            Return ErrorMsg
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub ValidateRDAccount(ByVal DepositSchemeId As Integer, ByVal ClientId As Integer, ByVal InstallmentAmt As Decimal, ByVal DepositPeriod As Integer, ByVal InstallmentFrequency As Integer, ByVal TrfAccNo As String)
        Dim Options As New AdDataAccessOptions
        Dim dsOut As New DataSet

        Try

            'Connection Info
            Options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            'Stored procedure name
            Options.StoredProcedureName = "Pr_d_SaveRDAccountCons"

            'build 
            Options.StoredProcedureParamList = New Dictionary(Of String, Object)()
            Options.StoredProcedureParamList.Add("@p_schemeid", DepositSchemeId)
            Options.StoredProcedureParamList.Add("@p_clientid", ClientId)
            Options.StoredProcedureParamList.Add("@p_depositperiod", DepositPeriod)
            Options.StoredProcedureParamList.Add("@p_trfaccountnumber", TrfAccNo)
            Options.StoredProcedureParamList.Add("@p_amount", InstallmentAmt)
            Options.StoredProcedureParamList.Add("@p_Instfrequency", InstallmentFrequency)
            Options.StoredProcedureParamList.Add("@p_out_accountnumber", Nothing)
            'call the data access component 
            'Using below statement dsOut contains both the data as well as output parameters
            dsOut = AdDataAccessComponent.Execute(Options)

            ' The output account number becomes the value that GetRdDetails returns.
            ErrorMsg = CType(Options.StoredProcedureParamList("@p_out_accountnumber"), String)
        Catch ex As Exception
            Throw ex
        Finally
            Options = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs pr_D_getDepositSchemeDetails with the item name and value and returns the first result
    ''' table as a JSON array string. It returns "99" when there are no tables or an exception
    ''' occurs, and never rethrows. For example, one row whose only column SchemeId holds 12 gives
    ''' [{"SchemeId":"12"}].
    ''' </summary>
    Public Function GetList(ByVal Item As String, ByVal ItemValue As String) As String Implements IFDAccountOpening.GetList
        Try
            Listoptions = New AdDataAccessOptions
            Listoptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            Listoptions.StoredProcedureName = "pr_D_getDepositSchemeDetails"
            Listoptions.StoredProcedureParamList = New Dictionary(Of String, Object)()
            Listoptions.StoredProcedureParamList.Add("@p_Item", Item)
            Listoptions.StoredProcedureParamList.Add("@p_item_value", ItemValue)

            Listoptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            ' Listds is replaced by the new result, so results from earlier calls are not kept.
            Listds = AdDataAccessComponent.Execute(Listoptions)
            If Listds.Tables.Count = 0 Then
                ErrorMsg = "99"
                Return ErrorMsg
            Else
                ' Only the first table is converted; any further tables are ignored.
                json = DataTableToJSONWithStringBuilder(Listds.Tables(0))
                Return json
            End If
        Catch ex As Exception
            ErrorMsg = "99"
            Return ErrorMsg
        Finally
            ' Finally runs after the return value has been computed, so clearing the fields does
            ' not change the returned string.
            Listds = Nothing
            Listoptions = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the GlobalClientId of the row whose AccountNumberForDisplay matches, converted to
    ''' String on return. Every failure reaches the caller as an ApplicationException carrying only
    ''' the original message, including the case where no row matches.
    ''' </summary>
    Public Function GetClientId(ByVal AccountNo As String) As String Implements IFDAccountOpening.GetClientId
        Dim options As New AdDataAccessOptions
        Try
            ' Single quotes are doubled so the value stays inside the SQL literal: 12'3 becomes
            ' '12''3'. A Nothing account number is treated as empty.
            options.Query = String.Format("SELECT ba.OrgElementId, ba.AccountId,ba.GlobalClientId FROM g_globalAccount ba WHERE ba.AccountNumberForDisplay = '{0}'", If(AccountNo, String.Empty).Replace("'", "''"))
            options.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            Dim ds As DataSet = AdDataAccessComponent.Select(options)

            ' If several rows share the display number, only the first one is used.
            If ds.Tables(0).Rows.Count = 0 Then
                Throw New ApplicationException("No such account found.")
            Else
                Return ds.Tables(0).Rows(0).Item("GlobalClientId")
            End If
        Catch ex As Exception
            ' Wrapping keeps the message but drops the original exception type and stack trace.
            Throw New ApplicationException(ex.Message)
        Finally
            options = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes one JSON object per row, keyed by column name, with every value as a string. A table
    ''' with no rows returns an empty string rather than "[]". For example, columns Id and Name with
    ''' rows (1, A) and (2, B) give [{"Id":"1","Name":"A"},{"Id":"2","Name":"B"}].
    ''' </summary>
    Public Function DataTableToJSONWithStringBuilder(ByVal table As DataTable) As String
        Dim JSONString As New StringBuilder()
        If table.Rows.Count > 0 Then
            JSONString.Append("[")
            For i = 0 To table.Rows.Count - 1
                JSONString.Append("{")
                For j As Integer = 0 To table.Columns.Count - 1
                    ' Every column except the last is followed by a comma, so each object stays
                    ' valid JSON.
                    If j < table.Columns.Count - 1 Then
                        ' DBNull values become "" through ToString before escaping.
                        JSONString.Append("""" + table.Columns(j).ColumnName + """:""" + JsonText(table.Rows(i)(j).ToString()) + """,")
                    ElseIf j = table.Columns.Count - 1 Then
                        JSONString.Append("""" + table.Columns(j).ColumnName + """:""" + JsonText(table.Rows(i)(j).ToString()) + """")
                    End If
                Next
                ' Rows are separated by commas, with none after the last row.
                If i = table.Rows.Count - 1 Then
                    JSONString.Append("}")
                Else
                    JSONString.Append("},")
                End If
            Next
            JSONString.Append("]")
        End If
        Return JSONString.ToString()
    End Function

    ''' <summary>
    ''' Backslashes are escaped first so that the backslashes added by later replacements are not
    ''' doubled. For example, a"b becomes a\"b, and CR LF becomes \r\n. Other control characters
    ''' pass through unchanged.
    ''' </summary>
    Private Shared Function JsonText(ByVal value As String) As String
        Return value.Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t")
    End Function

#Region "LoanRequestApplication"

    ''' <summary>
    ''' Results take the form "NN | text". "01" to "08" report the first failed check, and "00 | "
    ''' followed by the output account number means success. Any error gives "99 | " with the
    ''' exception message, which is returned rather than thrown. CustomerId, CustomerAccount, the
    ''' amount and the period values are passed on unchecked.
    ''' </summary>
    Public Function LoanRequestApplication(ByVal ExistingCustomerFlag As Integer, ByVal CustomerId As Integer, ByVal LoanType As String, ByVal CustomerName As String, ByVal CustomerDOB As String, ByVal CustomerMobile As String, ByVal CustomerAddress As String, ByVal CustomerRelation As String, ByVal CustomerAccount As String, ByVal LoanAmount As Decimal, ByVal LoanPeriod As Integer, ByVal PeriodFrequency As Integer) As String Implements IFDAccountOpening.LoanRequestApplication

        Try
            If String.IsNullOrEmpty(ExistingCustomerFlag) Then
                ErrorMsg = "01 | Existing Customer Flag cannot be blank"
                Return ErrorMsg
            End If

            If String.IsNullOrEmpty(LoanType) Then
                ErrorMsg = "02 | Loan Type cannot be blank"
                Return ErrorMsg
            End If

            If String.IsNullOrEmpty(CustomerName) Then
                ErrorMsg = "03 | Customer Name cannot be blank"
                Return ErrorMsg
            End If

            If String.IsNullOrEmpty(CustomerDOB) Then
                ErrorMsg = "04 | Date of Birth cannot be blank"
                Return ErrorMsg
            Else
                Dim checkDate As DateTime
                ' TryParse uses the current culture, so what counts as a proper date depends on
                ' the server's settings.
                If Not (DateTime.TryParse(CustomerDOB, checkDate)) Then
                    ErrorMsg = "05 | Date of Birth is not in proper format"
                    Return ErrorMsg
                End If
            End If

            If String.IsNullOrEmpty(CustomerMobile) Then
                ErrorMsg = "06 | Customer Mobile No. cannot be blank"
                Return ErrorMsg
            End If

            If String.IsNullOrEmpty(CustomerAddress) Then
                ErrorMsg = "07 | Customer Address cannot be blank"
                Return ErrorMsg
            End If

            If String.IsNullOrEmpty(CustomerRelation) Then
                ErrorMsg = "08 | Customer Relation cannot be blank"
                Return ErrorMsg
            End If

            ' CustomerDOB is passed as a string to a Date parameter and converted on the way in,
            ' after its format was checked above.
            ErrorMsg = ValidateLoanAccount(ExistingCustomerFlag, CustomerId, LoanType, CustomerName, CustomerDOB, CustomerMobile, CustomerAddress, CustomerRelation, CustomerAccount, LoanAmount, LoanPeriod, PeriodFrequency)
            ' When the procedure outputs no account number, the result is just "00 | ".
            ErrorMsg = "00 | " & ErrorMsg
            Return ErrorMsg

        Catch ex As Exception
            Return "99 | " + ex.Message
        End Try

    End Function

    Private Function ValidateLoanAccount(ByVal ExistingCustomerFlag As Integer, ByVal CustomerId As Integer, ByVal LoanType As String, ByVal CustomerName As String, ByVal CustomerDOB As Date, ByVal CustomerMobile As String, ByVal CustomerAddress As String, ByVal CustomerRelation As String, ByVal CustomerAccount As String, ByVal LoanAmount As Decimal, ByVal LoanPeriod As Integer, ByVal PeriodFrequency As Integer) As String

        Dim opts As AdDataAccessOptions = Nothing
        Dim paramList As Dictionary(Of String, Object) = Nothing

        Try

            'build dictionary
            paramList = New Dictionary(Of String, Object)()
            paramList.Add("@p_existingCustomerFlag", ExistingCustomerFlag)
            paramList.Add("@p_customerId", CustomerId)

            paramList.Add("@p_loanType", LoanType)
            paramList.Add("@p_customerName", CustomerName)
            paramList.Add("@p_customerDOB", CustomerDOB)
            paramList.Add("@p_customerMobile", CustomerMobile)
            paramList.Add("@p_customerAddress", CustomerAddress)
            paramList.Add("@p_customerRelation", CustomerRelation)
            paramList.Add("@p_customerAccount", CustomerAccount)

            paramList.Add("@p_loanAmount", LoanAmount)
            paramList.Add("@p_loanPeriod", LoanPeriod)
            paramList.Add("@p_periodFrequency", PeriodFrequency)

            paramList.Add("@error", Nothing)
            paramList.Add("@p_out_accountnumber", Nothing)

            'build options
            opts = New AdDataAccessOptions()

            opts.StoredProcedureParamList = paramList
            opts.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            opts.StoredProcedureName = "pr_b_SaveLNAccRequest"

            'call component
            AdDataAccessComponent.Execute(opts)
            ' Convert.ToString turns Nothing into an empty string, so this yields "" rather than
            ' Nothing when no account number is output.
            ErrorMsg = Convert.ToString(paramList("@p_out_accountnumber"))

        Catch ex As Exception
            Throw ex
        Finally
            opts = Nothing
            paramList = Nothing
        End Try

        Return ErrorMsg
    End Function

#End Region

#Region "SavingCurrentRequestApplication"

    ''' <summary>
    ''' Uses the same "NN | text" scheme as LoanRequestApplication, with codes "01" to "06".
    ''' CustomerEmail, CustomerAdhaar and CustomerPan are not checked and go to the procedure as
    ''' given.
    ''' </summary>
    Public Function SavingCurrentRequestApplication(ByVal AccountType As Integer, ByVal CustomerName As String, ByVal CustomerDob As String, ByVal CustomerMobile As String, ByVal CustomerEmail As String, ByVal CustomerAddress As String, ByVal CustomerAdhaar As String, ByVal CustomerPan As String) As String Implements IFDAccountOpening.SavingCurrentRequestApplication
        Try

            ' For an Integer, comparing with Nothing means comparing with 0, so only an account
            ' type of 0 is rejected.
            If (AccountType = Nothing) Then
                ErrorMsg = "01 | Account Type is not valid"
                Return ErrorMsg
            End If

            If String.IsNullOrEmpty(CustomerName) Then
                ErrorMsg = "02 | Customer Name cannot be blank"
                Return ErrorMsg
            End If

            If String.IsNullOrEmpty(CustomerDob) Then
                ErrorMsg = "03 | Customer Date of Birth cannot be blank"
                Return ErrorMsg
            Else
                Dim checkDate As DateTime
                ' This is the same culture-dependent check as in the loan request, but here the
                ' date is passed on as the original string.
                If Not (DateTime.TryParse(CustomerDob, checkDate)) Then
                    ErrorMsg = "04 | Date of Birth is not in proper format"
                    Return ErrorMsg
                End If
            End If

            If String.IsNullOrEmpty(CustomerMobile) Then
                ErrorMsg = "05 | Customer Mobile cannot be blank"
                Return ErrorMsg
            End If

            If String.IsNullOrEmpty(CustomerAddress) Then
                ErrorMsg = "06 | Customer Address cannot be blank"
                Return ErrorMsg
            End If

            ErrorMsg = ValidateSavingCurrentAccount(AccountType, CustomerName, CustomerDob, CustomerMobile, CustomerEmail, CustomerAddress, CustomerAdhaar, CustomerPan)
            ErrorMsg = "00 | " & ErrorMsg
            Return ErrorMsg

        Catch ex As Exception
            Return "99 | " + ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Saves the request through pr_b_SaveDepAccRequest and returns the output account number as
    ''' text, or an empty string when none is set.
    ''' </summary>
    Private Function ValidateSavingCurrentAccount(ByVal AccountType As Integer, ByVal CustomerName As String, ByVal CustomerDob As String, ByVal CustomerMobile As String, ByVal CustomerEmail As String, ByVal CustomerAddress As String, ByVal CustomerAdhaar As String, ByVal CustomerPan As String) As String

        Dim opts As AdDataAccessOptions = Nothing
        Dim paramList As Dictionary(Of String, Object) = Nothing

        Try

            'build dictionary
            paramList = New Dictionary(Of String, Object)()
            paramList.Add("@p_accountType", AccountType)
            paramList.Add("@p_customerName", CustomerName)
            paramList.Add("@p_customerDOB", CustomerDob)
            paramList.Add("@p_customerMobile", CustomerMobile)
            paramList.Add("@p_customerEmail", CustomerEmail)
            paramList.Add("@p_customerAddress", CustomerAddress)
            paramList.Add("@p_customerAdhaar", CustomerAdhaar)
            paramList.Add("@p_customerPan", CustomerPan)
            paramList.Add("@p_out_accountnumber", Nothing)

            'build options
            opts = New AdDataAccessOptions()

            opts.StoredProcedureParamList = paramList
            opts.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            opts.StoredProcedureName = "pr_b_SaveDepAccRequest"

            'call component
            AdDataAccessComponent.Execute(opts)
            ErrorMsg = Convert.ToString(paramList("@p_out_accountnumber"))

        Catch ex As Exception
            Throw ex
        Finally
            opts = Nothing
            paramList = Nothing
        End Try

        Return ErrorMsg
    End Function

#End Region

End Class
