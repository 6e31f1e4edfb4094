Imports System.ServiceModel
Imports System.Data.Common
Imports Pelravia.Practices.EnterpriseLibrary.Data
Imports Pelravia.Bank.Model
Imports System.Data.SqlClient

''' <summary>
''' Implements the IRequest operations as a data-access class. Each method fills a parameter
''' dictionary or builds SQL text, points an AdDataAccessOptions at a connection, and hands it to
''' AdDataAccessComponent. It then returns the DataSet or a status integer. The LC, SG and BG
''' methods take orgelementid and get their connection from AppGlobal.GetConnectionString. The loan,
''' cheque, stop-payment, transfer, statement and deposit methods pass the name
''' "BankHoConnectionString" instead. Writes that touch more than one row open a DbTransaction and
''' pass it through the options, so related inserts commit or roll back together.
''' </summary>
Public Class Request
    Implements IRequest


    ''' <summary>
    ''' Instance field written by both SavingChequeRequest and ValidateSavingChequeRequest. The
    ''' validator stores its success text here and returns it, and the caller adds a status code in
    ''' front. The value lives on the instance, so it persists between calls on the same object.
    ''' Every returning path of both methods reassigns it first, so an earlier call's text is never
    ''' returned.
    ''' </summary>
    Dim ErrorMsg As String = String.Empty

#Region "BG Application"


    Public Function SaveBgApplication(ByVal AccountId As Integer, ByVal ApplicantName As String, ByVal ApplicantAddress As String, ByVal LimitSanctioned As Integer, ByVal SanctionDate As Date, ByVal ExpiryDate As Date, ByVal BGNo As String, ByVal BgType As String, ByVal BgtypeSelectIndex As Integer, ByVal GuranteeAmount As Decimal, ByVal Purpose As String, ByVal BeneficiaryName As String, ByVal uxCurrencySelectedValue As String, ByVal Currency As String, ByVal UserId As Integer, ByVal Id As Integer, ByVal orgelementid As Integer, ByVal GuaranteeFromDate As Date, ByVal GuaranteeToDate As Date, ByVal ClaimFromDate As Date, ByVal ClaimToDate As Date) As Integer Implements IRequest.SaveBgApplication
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim functionReturnValue As Integer
        Dim ConnectionString As String = ""
        Try

            ' String.IsNullOrEmpty only filters the String arguments. The Integer, Decimal and
            ' Date arguments tested the same way are first converted to text such as "0" or a
            ' formatted date, which is never empty. Those parameters are therefore always added,
            ' including a zero amount or a default Date. Passing non-strings here compiles only
            ' with Option Strict Off.
            If Not String.IsNullOrEmpty(ApplicantName) Then paramList.Add("@ApplicantName", ApplicantName)
            If Not String.IsNullOrEmpty(AccountId) Then paramList.Add("@AccountId", AccountId)
            If Not String.IsNullOrEmpty(ApplicantAddress) Then paramList.Add("@ApplicantAddress", ApplicantAddress)
            ' LimitSanctioned arrives as an Integer and is widened to Decimal, so a limit of
            ' 250000 is sent as 250000D and a fractional limit cannot reach this method.
            If Not String.IsNullOrEmpty(LimitSanctioned) Then paramList.Add("@LimitSanctioned", Convert.ToDecimal(LimitSanctioned))

            If Not String.IsNullOrEmpty(SanctionDate) Then paramList.Add("@SanctionDate", SanctionDate)
            If Not String.IsNullOrEmpty(ExpiryDate) Then paramList.Add("@ExpiryDate", ExpiryDate)

            If Not String.IsNullOrEmpty(BGNo) Then paramList.Add("@BGNo", BGNo)
            ' The BG type depends on the selected index, not on whether BgType has text. An index
            ' of 0 or less sends Nothing for @BGType. A positive index parses BgType with
            ' Convert.ToInt32, which throws FormatException for text that is not a whole number.
            ' Example: index 2 with BgType "5" sends 5.
            If (BgtypeSelectIndex > 0) Then
                paramList.Add("@BGType", Convert.ToInt32(BgType))
            Else
                paramList.Add("@BGType", Nothing)
            End If
            ' GuranteeAmount is a Decimal, so it is always sent, even 0D. The key's spelling is
            ' exactly what the procedure receives, so correcting it here alone would change the
            ' parameter name sent.
            If Not String.IsNullOrEmpty(GuranteeAmount) Then paramList.Add("@GuranteeAmount", GuranteeAmount)
            If Not String.IsNullOrEmpty(Purpose) Then paramList.Add("@Purpose", Purpose)
            ' BeneficiaryName travels under the key @Beneficiary, not @BeneficiaryName.
            If Not String.IsNullOrEmpty(BeneficiaryName) Then paramList.Add("@Beneficiary", BeneficiaryName)

            ' Only the exact text "0" suppresses the currency. VB string comparison treats Nothing
            ' as an empty string, and "" is not equal to "0", so Nothing or "" is still added.
            If (uxCurrencySelectedValue <> "0") Then
                paramList.Add("@Currency", uxCurrencySelectedValue)
            End If

#Region "New fields added"

            ' These four guarantee and claim dates are Date values, so, as above, they are always
            ' added, even when the caller leaves them at their default value.
            If Not String.IsNullOrEmpty(GuaranteeFromDate) Then paramList.Add("@GuaranteeFromDate", GuaranteeFromDate)
            If Not String.IsNullOrEmpty(GuaranteeToDate) Then paramList.Add("@GuaranteeToDate", GuaranteeToDate)
            If Not String.IsNullOrEmpty(ClaimFromDate) Then paramList.Add("@ClaimFromDate", ClaimFromDate)
            If Not String.IsNullOrEmpty(ClaimToDate) Then paramList.Add("@ClaimToDate", ClaimToDate)


#End Region

            ' The same UserId fills both the authoriser and the enterer slots. @error is seeded
            ' with an empty string so that the key is present in the list handed to the procedure.
            paramList.Add("@AuthorizedBy", UserId)
            paramList.Add("@error", String.Empty)
            paramList.Add("@EnteredBy", UserId)
            ' With Id 0 the @BGApplicationId key is absent from the dictionary altogether, not
            ' sent as zero.
            If Id <> 0 Then
                paramList.Add("@BGApplicationId", Id)
            End If

            adOptions.StoredProcedureName = "pr_hd_saveBGApplication"
            adOptions.StoredProcedureParamList = paramList

            Dim _ConnectionString As String = ""

            ' The connection string is looked up per organisation element, so the target
            ' connection of the save depends on orgelementid.
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            AdDataAccessComponent.Execute(adOptions)


            functionReturnValue = Id
        Catch ex As Exception
            Throw ex
        End Try
        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Lists BG applications for one account through Pr_SB_HD_GetBGApplication, returning the
    ''' component's DataSet unchanged; orgelementid only selects the connection.
    ''' </summary>
    Public Function SearchBGApplication(ByVal AccountId As Integer, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.SearchBGApplication
        Try
            Dim adOptions As New AdDataAccessOptions
            Dim paramList As New Dictionary(Of String, Object)
            Dim ConnectionString As String = ""

            ConnectionString = AppGlobal.GetConnectionString(orgelementid)
            paramList.Add("@p_AccountId", AccountId)
            adOptions.StoredProcedureParamList = paramList

            adOptions.ConnectionInfo = New AdConnectionInfo(ConnectionString)
            adOptions.StoredProcedureName = "Pr_SB_HD_GetBGApplication"
            Return AdDataAccessComponent.Execute(adOptions)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads one BG application by id via Pr_HD_GetBgApplicationByID. Load_BGByGrid calls the same
    ''' procedure with the same parameter name, so a change to that procedure's result shape affects
    ''' both methods.
    ''' </summary>
    Public Function LoadBGApplication(ByVal id As Integer, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.LoadBGApplication
        Dim paramList As New Dictionary(Of String, Object)
        Dim AdOption As New AdDataAccessOptions
        Dim dsReq As DataSet

        Try

            paramList.Add("@p_BGApplicationId", id)
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
            AdOption.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            AdOption.StoredProcedureParamList = paramList
            AdOption.StoredProcedureName = "Pr_HD_GetBgApplicationByID"

            dsReq = AdDataAccessComponent.Execute(AdOption)
            Return dsReq
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes one BG application via Pr_HD_BGApplication_Delete. The return value is 0 whenever no
    ''' exception occurs, whatever the procedure removed, so failure is visible only as an
    ''' exception.
    ''' </summary>
    Public Function DeleteBGApplication(ByVal id As Integer, ByVal orgelementid As Integer) As Integer Implements IRequest.DeleteBGApplication
        Dim paramList As New Dictionary(Of String, Object)
        Dim AdOption As New AdDataAccessOptions
        Dim Value As Integer = 0
        Try
            paramList.Add("@p_BGApplicationId", id)
            Dim _ConnectionString As String = ""

            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            AdOption.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            AdOption.StoredProcedureParamList = paramList
            AdOption.StoredProcedureName = "Pr_HD_BGApplication_Delete"

            AdDataAccessComponent.Execute(AdOption)

        Catch ex As Exception
            Throw ex
        End Try
        Return Value
    End Function
#End Region

#Region "SG Application"

    Public Function SaveSGApplication(ByVal AccountId As Integer, ByVal Id As Integer, ByVal uxRBIsCollectionBillNo As String, ByVal uxRBIsLetterOfCredit As String, ByVal uxRBIsOtherRefNo As String, ByVal uxApplicantName As String, ByVal uxApplicantAddress As String, ByVal uxApplicantAccNo As String, ByVal uxCustomerRefNo As String, ByVal uxApplicantContactNo As String, ByVal uxShipperName As String, ByVal uxConsigneeName As String, ByVal uxConsigneeAddress As String, ByVal uxBillOfLadingNo As String, ByVal uxVesselName As String, ByVal uxVoyageFlightNo As String, ByVal uxShipmentDate As Date, ByVal uxShippingCompanyName As String, ByVal uxGoodsDescription As String, ByVal uxGoodsQty As Integer, ByVal uxGoodsAmount As Decimal, ByVal uxGoodsCurrencySelectedValue As String, ByVal uxPlaceOfLoading As String, ByVal uxPlaceOfDischarge As String, ByVal uxTXTIsCollectionBillNo As String, ByVal uxTXTIsLetterOfCredit As String, ByVal uxTXTIsOtherRefNo As String, ByVal UserId As Integer, ByVal orgelementid As Integer) As Integer Implements IRequest.SaveSGApplication
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)

        Try
            paramList.Add("@p_SGStatus", "1")

            ' As in the BG save, the non-string arguments tested with String.IsNullOrEmpty here
            ' (AccountId, uxShipmentDate, uxGoodsQty, uxGoodsAmount) convert to non-empty text, so
            ' they are always sent.
            If Not String.IsNullOrEmpty(uxApplicantName) Then paramList.Add("@ApplicantName", uxApplicantName)
            If Not String.IsNullOrEmpty(AccountId) Then paramList.Add("@AccountId", AccountId)
            If Not String.IsNullOrEmpty(uxApplicantAddress) Then paramList.Add("@ApplicantAddress", uxApplicantAddress)
            If Not String.IsNullOrEmpty(uxApplicantAccNo) Then paramList.Add("@ApplicantAccountNo", uxApplicantAccNo)
            If Not String.IsNullOrEmpty(uxCustomerRefNo) Then paramList.Add("@CustomerRefNo", uxCustomerRefNo)
            If Not String.IsNullOrEmpty(uxApplicantContactNo) Then paramList.Add("@ApplicantContactNo", uxApplicantContactNo)

            If Not String.IsNullOrEmpty(uxShipperName) Then paramList.Add("@ShipperName", uxShipperName)
            If Not String.IsNullOrEmpty(uxConsigneeName) Then paramList.Add("@ConsigneeName", uxConsigneeName)
            If Not String.IsNullOrEmpty(uxConsigneeAddress) Then paramList.Add("@ConsigneeAddress", uxConsigneeAddress)
            If Not String.IsNullOrEmpty(uxBillOfLadingNo) Then paramList.Add("@BillOfLadingNo", uxBillOfLadingNo)
            If Not String.IsNullOrEmpty(uxVesselName) Then paramList.Add("@VesselName", uxVesselName)
            If Not String.IsNullOrEmpty(uxVoyageFlightNo) Then paramList.Add("@VoyageFlightNo", uxVoyageFlightNo)
            If Not String.IsNullOrEmpty(uxShipmentDate) Then paramList.Add("@ShipmentDate", uxShipmentDate)
            If Not String.IsNullOrEmpty(uxShippingCompanyName) Then paramList.Add("@ShippingCompanyName", uxShippingCompanyName)

            If Not String.IsNullOrEmpty(uxGoodsDescription) Then paramList.Add("@GoodsDescription", uxGoodsDescription)
            If Not String.IsNullOrEmpty(uxGoodsQty) Then paramList.Add("@GoodsQty", uxGoodsQty)
            If Not String.IsNullOrEmpty(uxGoodsAmount) Then paramList.Add("@GoodsAmount", uxGoodsAmount)
            ' The same rule as the BG currency applies: only the exact text "0" suppresses
            ' @GoodsCurrency, and Nothing or an empty string is still sent.
            If (uxGoodsCurrencySelectedValue <> "0") Then
                paramList.Add("@GoodsCurrency", uxGoodsCurrencySelectedValue)
            End If
            If Not String.IsNullOrEmpty(uxPlaceOfLoading) Then paramList.Add("@PlaceOfLoading", uxPlaceOfLoading)
            If Not String.IsNullOrEmpty(uxPlaceOfDischarge) Then paramList.Add("@PlaceOfDischarge", uxPlaceOfDischarge)

            ' Each uxRBIs argument is a String that VB converts to Boolean for the If, so it must
            ' hold text such as "True", "False" or a number; other text raises
            ' InvalidCastException. A false flag sends no @Is parameter at all. The three flags
            ' share the one @ShippingDocumentNo key. If two flags are true with non-empty texts,
            ' the second Dictionary.Add throws ArgumentException for the duplicate key, so callers
            ' set at most one.
            If (uxRBIsCollectionBillNo) Then
                paramList.Add("@IsCollectionBillNo", True)
                If Not String.IsNullOrEmpty(uxTXTIsCollectionBillNo) Then paramList.Add("@ShippingDocumentNo", uxTXTIsCollectionBillNo)
            End If
            If (uxRBIsLetterOfCredit) Then
                paramList.Add("@IsLetterOfCredit", True)
                If Not String.IsNullOrEmpty(uxTXTIsLetterOfCredit) Then paramList.Add("@ShippingDocumentNo", uxTXTIsLetterOfCredit)
            End If
            If (uxRBIsOtherRefNo) Then
                paramList.Add("@IsOtherRefNo", True)
                If Not String.IsNullOrEmpty(uxTXTIsOtherRefNo) Then paramList.Add("@ShippingDocumentNo", uxTXTIsOtherRefNo)
            End If

            paramList.Add("@AuthorizedBy", UserId)
            paramList.Add("@error", String.Empty)
            paramList.Add("@EnteredBy", UserId)

            If Id <> 0 Then
                paramList.Add("@SGApplicationId", Id)
            End If
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureParamList = paramList
            adOptions.StoredProcedureName = "pr_hd_saveSGApplication"
            AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
        ' A new application (Id 0) returns 0 here, because the caller's Id is returned as it came
        ' in.
        Return Id
    End Function

    ''' <summary>
    ''' Lists SG applications for an account via Pr_SB_HD_GetSGApplication, with orgelementid
    ''' choosing the connection.
    ''' </summary>
    Public Function SearchSGApplication(ByVal AccountId As Integer, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.SearchSGApplication
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Try
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            paramList.Add("@p_AccountId", AccountId)
            adOptions.StoredProcedureParamList = paramList
            adOptions.StoredProcedureName = "Pr_SB_HD_GetSGApplication"
            Return AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads one SG application's details. Sgdataset starts as an empty DataSet and is replaced by
    ''' the component's result. Load_BySGGrid runs the same Pr_HD_GetSGApplicationDetails procedure
    ''' with the same parameter name.
    ''' </summary>
    Public Function LoadSGApplication(ByVal sgid As Integer, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.LoadSGApplication
        Dim AdOptions As New AdDataAccessOptions
        Dim Sgdataset As New DataSet
        Dim ParamList As New Dictionary(Of String, Object)
        Try
            ParamList.Add("@p_SGApplicationId", sgid)
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
            AdOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            AdOptions.StoredProcedureName = "Pr_HD_GetSGApplicationDetails"
            AdOptions.StoredProcedureParamList = ParamList
            Sgdataset = AdDataAccessComponent.Execute(AdOptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return Sgdataset
    End Function

    ''' <summary>
    ''' Deletes an SG application via Pr_HD_SGApplication_Delete. Like the BG delete, it returns 0
    ''' whenever no exception is raised.
    ''' </summary>
    Public Function DeleteSGApplication(ByVal sgid As Integer, ByVal orgelementid As Integer) As Integer Implements IRequest.DeleteSGApplication
        Dim paramList As New Dictionary(Of String, Object)
        Dim AdOption As New AdDataAccessOptions
        Dim Value As Integer = 0
        Try
            paramList.Add("@p_SGApplicationId", sgid)
            Dim _ConnectionString As String = ""

            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            AdOption.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            AdOption.StoredProcedureParamList = paramList
            AdOption.StoredProcedureName = "Pr_HD_SGApplication_Delete"

            AdDataAccessComponent.Execute(AdOption)

        Catch ex As Exception
            Throw ex
        End Try
        Return Value
    End Function

#End Region

#Region "LC, SG and BG Details and Submission"

    ''' <summary>
    ''' Loads LC details through pr_hd_Load_LcDetails, passing the caller's LCId text as given.
    ''' </summary>
    Public Function Load_LcDetails(ByVal LCId As String, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_LcDetails
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)

        Try
            paramList.Add("@LCId", LCId)
            adOptions.StoredProcedureParamList = paramList
            adOptions.StoredProcedureName = "pr_hd_Load_LcDetails"
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            Return AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function SubmitSG(ByVal sgid As String, ByVal UserId As Integer, ByVal uxSGSystemId As String, ByVal orgelementid As Integer) As Integer Implements IRequest.SubmitSG
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim i As Integer = 0

        Try
            If (uxSGSystemId <> String.Empty) Then
                ' The SG id goes into @LCApplicationId because the shared submission procedure
                ' uses that one name for every product. @LCHistoryDate is stamped with the
                ' server's local clock through Now.
                paramList.Add("@LCApplicationId", sgid)
                paramList.Add("@LCHistoryDate", Now)
                paramList.Add("@productCode", "SG")
                paramList.Add("@UserId", UserId)

                adOptions.StoredProcedureParamList = paramList
                adOptions.StoredProcedureName = "pr_hd_saveLCSubmission"
                Dim _ConnectionString As String = ""
                _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

                adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
                AdDataAccessComponent.Execute(adOptions)
                Return i
            Else
                Return i + 1
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function SubmitLc(ByVal lcid As String, ByVal UserId As Integer, ByVal uxSystemId As String, ByVal orgelementid As Integer) As Integer Implements IRequest.SubmitLc
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim msgstatus As Integer

        Try
            If (uxSystemId <> String.Empty) Then
                paramList.Add("@LCApplicationId", lcid)
                paramList.Add("@LCHistoryDate", Now)
                paramList.Add("@productCode", "LC")
                paramList.Add("@UserId", UserId)

                adOptions.StoredProcedureParamList = paramList
                adOptions.StoredProcedureName = "pr_hd_saveLCSubmission"
                Dim _ConnectionString As String = ""
                _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

                adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
                AdDataAccessComponent.Execute(adOptions)
                msgstatus = 0
            Else
                msgstatus = 1
            End If

            Return msgstatus

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads SG details for the given id text through pr_hd_Load_SGDetails.
    ''' </summary>
    Public Function Load_SGDetails(ByVal SGId As String, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_SGDetails
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)

        Try
            paramList.Add("@SGId", SGId)
            adOptions.StoredProcedureParamList = paramList
            adOptions.StoredProcedureName = "pr_hd_Load_SGDetails"
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            Return AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Returns the LC grid counts from pr_hd_Get_LcGridCount. There is no Try block, so exceptions
    ''' reach the caller directly. The procedure gets an empty parameter dictionary.
    ''' </summary>
    Public Function Get_LcGridCount(ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Get_LcGridCount

        Dim adOptions As New AdDataAccessOptions
        adOptions.StoredProcedureName = "pr_hd_Get_LcGridCount"
        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

        adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
        adOptions.StoredProcedureParamList = New Dictionary(Of String, Object)
        Return AdDataAccessComponent.Execute(adOptions)
    End Function

    ''' <summary>
    ''' SG version of Get_LcGridCount, reading pr_hd_Get_SgGridCount with no parameters.
    ''' </summary>
    Public Function Get_SgGridCount(ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Get_SgGridCount
        Dim adOptions As New AdDataAccessOptions
        adOptions.StoredProcedureName = "pr_hd_Get_SgGridCount"
        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

        adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
        adOptions.StoredProcedureParamList = New Dictionary(Of String, Object)
        Return AdDataAccessComponent.Execute(adOptions)
    End Function

    ''' <summary>
    ''' BG version of Get_LcGridCount, reading pr_hd_GetBgGridCount with no parameters.
    ''' </summary>
    Public Function Get_BgGridCount(ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Get_BgGridCount
        Dim adOptions As New AdDataAccessOptions
        adOptions.StoredProcedureName = "pr_hd_GetBgGridCount"
        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

        adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
        adOptions.StoredProcedureParamList = New Dictionary(Of String, Object)
        Return AdDataAccessComponent.Execute(adOptions)
    End Function

    ''' <summary>
    ''' Loads BG details via pr_hd_Load_BGDetails. It takes an Integer id, whereas the LC and SG
    ''' detail loaders take the id as text.
    ''' </summary>
    Public Function Load_BGDetails(ByVal BGId As Integer, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_BGDetails
        Dim adOptions As New AdDataAccessOptions
        Dim ParamList As New Dictionary(Of String, Object)
        ParamList.Add("@BGId", BGId)
        adOptions.StoredProcedureParamList = ParamList
        adOptions.StoredProcedureName = "pr_hd_Load_BGDetails"
        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
        adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
        Return AdDataAccessComponent.Execute(adOptions)
    End Function

    Public Function SubmitBG(ByVal bgid As String, ByVal UserId As Integer, ByVal uxSystemId As String, ByVal orgelementid As Integer) As Integer Implements IRequest.SubmitBG
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim msgstatus As Integer


        Try
            If (uxSystemId <> String.Empty) Then
                paramList.Add("@LCApplicationId", bgid)
                paramList.Add("@LCHistoryDate", Now)
                paramList.Add("@productCode", "BG")
                paramList.Add("@UserId", UserId)
                adOptions.StoredProcedureParamList = paramList
                adOptions.StoredProcedureName = "pr_hd_saveLCSubmission"
                Dim _ConnectionString As String = ""
                _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

                adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
                AdDataAccessComponent.Execute(adOptions)
                msgstatus = 0
            Else
                msgstatus = 1
            End If

            Return msgstatus

        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "LC, SG and BG Bank Messages"

    ''' <summary>
    ''' Records the bank's acceptance flag and remarks for an LC through pr_hd_saveLCBankMessage
    ''' inside an explicit transaction. The database is reached only when uxSystemId is non-empty;
    ''' otherwise the method returns 1 at once. On a committed write it returns 0. A failure rolls
    ''' back and rethrows.
    ''' </summary>
    Public Function saveLCBankMessage(ByVal id As Integer, ByVal uxIsAccepted As Boolean, ByVal uxRemarks As String, ByVal UserId As Integer, ByVal uxSystemId As String, ByVal orgelementid As Integer) As Integer Implements IRequest.saveLCBankMessage

        Dim paramList As New Dictionary(Of String, Object)
        Dim adOptions As New AdDataAccessOptions

        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
        ' A Database built from the org-specific connection string creates the connection that
        ' owns the transaction. The transaction is then handed to the component through
        ' adOptions.Transaction, so this method can commit or roll back the write.
        Dim db As New Database(_ConnectionString)
        adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)

        Dim intReturnValue As Integer
        intReturnValue = 0
        If (uxSystemId <> String.Empty) Then

            Using dbConnection As DbConnection = db.CreateConnection()
                dbConnection.Open()
                ' The transaction begins before any parameter is added, so every later step sits
                ' inside the Try that can roll it back.
                Dim transaction As DbTransaction = dbConnection.BeginTransaction()
                Try

                    ' @productCode separates LC, SG and BG decisions in the shared
                    ' pr_hd_saveLCBankMessage procedure. The id is always sent as @LCApplicationId
                    ' whatever the product.
                    paramList.Add("@productCode", "LC")

                    paramList.Add("@LCApplicationId", id)
                    paramList.Add("@IsAccepted", uxIsAccepted)
                    paramList.Add("@Remarks", uxRemarks)
                    paramList.Add("@LCHistoryDate", Now)
                    paramList.Add("@UserId", UserId)
                    adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
                    adOptions.StoredProcedureName = "pr_hd_saveLCBankMessage"
                    adOptions.StoredProcedureParamList = paramList
                    adOptions.Transaction = transaction
                    AdDataAccessComponent.Execute(adOptions)
                    ' Commit runs only after Execute returns normally. An exception from Execute
                    ' skips it and reaches the rollback below.
                    transaction.Commit()

                Catch ex As Exception
                    ' A DbTransaction's Connection becomes Nothing once it has been committed or
                    ' rolled back. This test therefore keeps Rollback from being called on a
                    ' transaction that has already completed.
                    If transaction.Connection IsNot Nothing Then
                        transaction.Rollback()
                    End If
                    Throw ex
                Finally
                    ' Clearing these references does not end the Using block; the connection is
                    ' closed on the next line and disposed again by the Using. Closing a
                    ' DbConnection that is already closed has no effect.
                    transaction = Nothing
                    db = Nothing
                    dbConnection.Close()
                End Try

            End Using
        Else
            intReturnValue = 1
        End If
        Return intReturnValue


    End Function

    Public Function SaveSGBankMessage(ByVal id As Integer, ByVal uxSGIsAccepted As Boolean, ByVal uxSGRemarks As String, ByVal UserId As Integer, ByVal uxSGSystemId As String, ByVal orgelementid As Integer) As Integer Implements IRequest.SaveSGBankMessage
        Dim paramList As New Dictionary(Of String, Object)
        Dim adOptions As New AdDataAccessOptions

        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
        Dim db As New Database(_ConnectionString)

        Dim intReturnValue As Integer
        intReturnValue = 0
        If (uxSGSystemId <> String.Empty) Then

            Using dbConnection As DbConnection = db.CreateConnection()
                dbConnection.Open()
                Dim transaction As DbTransaction = dbConnection.BeginTransaction()
                Try

                    paramList.Add("@productCode", "SG")
                    paramList.Add("@LCApplicationId", id)
                    paramList.Add("@IsAccepted", uxSGIsAccepted)
                    paramList.Add("@Remarks", uxSGRemarks)
                    paramList.Add("@LCHistoryDate", Now)
                    paramList.Add("@UserId", UserId)


                    adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
                    adOptions.StoredProcedureName = "pr_hd_saveLCBankMessage"

                    adOptions.StoredProcedureParamList = paramList
                    adOptions.Transaction = transaction
                    AdDataAccessComponent.Execute(adOptions)
                    transaction.Commit()

                Catch ex As Exception
                    If transaction.Connection IsNot Nothing Then
                        transaction.Rollback()
                    End If
                    Throw ex
                Finally
                    transaction = Nothing
                    db = Nothing
                    dbConnection.Close()
                End Try

            End Using
        Else

            intReturnValue = 1
        End If
        Return intReturnValue
    End Function

    ''' <summary>
    ''' Returns the SG message grid counts from pr_hd_GetSgMessage_GridCount, sending no parameters.
    ''' </summary>
    Public Function GetSgMessage_GridCount(ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.GetSgMessage_GridCount
        Dim adOptions As New AdDataAccessOptions
        adOptions.StoredProcedureName = "pr_hd_GetSgMessage_GridCount"
        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

        adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
        adOptions.StoredProcedureParamList = New Dictionary(Of String, Object)
        Return AdDataAccessComponent.Execute(adOptions)
    End Function

    ''' <summary>
    ''' BG version of GetSgMessage_GridCount, reading pr_hd_GetBgMessage_GridCount.
    ''' </summary>
    Public Function GetMessage_BgGridCount(ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.GetMessage_BgGridCount

        Dim adOptions As New AdDataAccessOptions
        adOptions.StoredProcedureName = "pr_hd_GetBgMessage_GridCount"
        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

        adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
        adOptions.StoredProcedureParamList = New Dictionary(Of String, Object)
        Return AdDataAccessComponent.Execute(adOptions)
    End Function

    Public Function SaveBGBankMessage(ByVal id As Integer, ByVal uxBGIsAccepted As Boolean, ByVal uxBGRemarks As String, ByVal UserId As Integer, ByVal uxBgSystemId As String, ByVal orgelementid As Integer) As Integer Implements IRequest.SaveBGBankMessage


        Dim paramList As New Dictionary(Of String, Object)
        Dim adOptions As New AdDataAccessOptions

        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
        Dim db As New Database(_ConnectionString)

        Dim intReturnValue As Integer
        intReturnValue = 0
        If (uxBgSystemId <> String.Empty) Then

            Using dbConnection As DbConnection = db.CreateConnection()
                dbConnection.Open()
                Dim transaction As DbTransaction = dbConnection.BeginTransaction()
                Try

                    paramList.Add("@productCode", "BG")
                    paramList.Add("@LCApplicationId", id)
                    paramList.Add("@IsAccepted", uxBGIsAccepted)
                    paramList.Add("@Remarks", uxBGRemarks)
                    paramList.Add("@LCHistoryDate", Now)
                    paramList.Add("@UserId", UserId)


                    adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
                    adOptions.StoredProcedureName = "pr_hd_saveLCBankMessage"

                    adOptions.StoredProcedureParamList = paramList
                    adOptions.Transaction = transaction
                    AdDataAccessComponent.Execute(adOptions)
                    transaction.Commit()

                Catch ex As Exception
                    If transaction.Connection IsNot Nothing Then
                        transaction.Rollback()
                    End If
                    Throw ex
                Finally
                    transaction = Nothing
                    db = Nothing
                    dbConnection.Close()
                End Try

            End Using
        Else

            intReturnValue = 1
        End If
        Return intReturnValue
    End Function

#End Region

#Region "LC Amendment"
    Public Function SaveLCAmendment(ByVal LCAmendmentId As Integer, ByVal id As Integer, ByVal Lid As Integer, ByVal uxLCExpiryDateNew As String, ByVal uxNewExpiryDate As String, ByVal uxAmendmentDate As String, ByVal uxOriginalLCAmount As String, ByVal uxIncrementLCAmount As String, ByVal uxDecreaseLCAmount As String, ByVal uxNewLCAmount As String, ByVal uxNewAdditionalAmount As String, ByVal uxShipmentFrom As String, ByVal uxShipmentTo As String, ByVal uxLastShipmentDate As Date, ByVal uxNewShipmentPeriod As String, ByVal uxNewPlaceofLoading As String, ByVal uxNewPlaceofDischarge As String, ByVal uxDescription As String, ByVal uxPrincipleAccountNo As String, ByVal uxFeeAccountNo As String, ByVal uxGoodsDescription As String, ByVal uxPartShipment As String, ByVal uxTransShipment As String, ByVal UserId As Integer, ByVal orgelementid As Integer) As Integer Implements IRequest.SaveLCAmendment


        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)

        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
        ' The Database is created before the Using so that its connection can be opened and a
        ' transaction begun on it. The same org-specific string is also placed on the options.
        Dim db As Database = New Database(_ConnectionString)



        Dim intReturnValue As Integer = 0

        ' The Using disposes the connection even when the Catch rethrows, after the Finally has
        ' already closed it.
        Using dbConnection As DbConnection = db.CreateConnection()
            ' Open the connection

            dbConnection.Open()

            ' Begin the transaction
            Dim transaction As DbTransaction = dbConnection.BeginTransaction()
            Try
                ' Execute the method       
                paramList.Add("@LCAmendmentId", LCAmendmentId)
                If Not String.IsNullOrEmpty(id) Then paramList.Add("@LCApplicationId", id) Else paramList.Add("@LCApplicationId", Lid)
                ' Dates and amounts arrive as text and are passed through without parsing, so
                ' their format is left to the data layer and the procedure. An empty text leaves
                ' its parameter out.
                If Not String.IsNullOrEmpty(uxNewExpiryDate) Then paramList.Add("@NewLCExpiryDate", uxNewExpiryDate)
                If Not String.IsNullOrEmpty(uxAmendmentDate) Then paramList.Add("@LCAmendmentDate", uxAmendmentDate)
                If Not String.IsNullOrEmpty(uxOriginalLCAmount) Then paramList.Add("@OriginalLCAmount", uxOriginalLCAmount)
                If Not String.IsNullOrEmpty(uxIncrementLCAmount) Then paramList.Add("@IncreaseLCAmount", uxIncrementLCAmount)
                If Not String.IsNullOrEmpty(uxDecreaseLCAmount) Then paramList.Add("@DecreaseLCAmount", uxDecreaseLCAmount)

                If Not String.IsNullOrEmpty(uxNewLCAmount) Then paramList.Add("@NewLCAmount", uxNewLCAmount)
                If Not String.IsNullOrEmpty(uxNewAdditionalAmount) Then paramList.Add("@NewAdditionalAmount", uxNewAdditionalAmount)
                If Not String.IsNullOrEmpty(uxShipmentFrom) Then paramList.Add("@ShipmentFrom", uxShipmentFrom)
                If Not String.IsNullOrEmpty(uxShipmentTo) Then paramList.Add("@ShipmentTo", uxShipmentTo)
                ' uxLastShipmentDate is the only Date among these arguments, so it converts to
                ' non-empty text and is always sent.
                If Not String.IsNullOrEmpty(uxLastShipmentDate) Then paramList.Add("@LastShipmentDate", uxLastShipmentDate)
                If Not String.IsNullOrEmpty(uxNewShipmentPeriod) Then paramList.Add("@NewShipmentPeriod", uxNewShipmentPeriod)
                If Not String.IsNullOrEmpty(uxNewPlaceofLoading) Then paramList.Add("@NewPlaceOfLoading", uxNewPlaceofLoading)
                If Not String.IsNullOrEmpty(uxNewPlaceofDischarge) Then paramList.Add("@NewPlaceOfDischarge", uxNewPlaceofDischarge)
                If Not String.IsNullOrEmpty(uxDescription) Then paramList.Add("@Description", uxDescription)
                If Not String.IsNullOrEmpty(uxPrincipleAccountNo) Then paramList.Add("@PrincipleAccountNo", uxPrincipleAccountNo)
                If Not String.IsNullOrEmpty(uxFeeAccountNo) Then paramList.Add("@FeeAccountNo", uxFeeAccountNo)
                If Not String.IsNullOrEmpty(uxGoodsDescription) Then paramList.Add("@GoodsDescription", uxGoodsDescription)

                ' CBool accepts text such as "True" or "False", or a numeric string, where 0 is
                ' False and any other number True. Any other text throws InvalidCastException
                ' inside the Try, so the transaction is rolled back.
                If Not String.IsNullOrEmpty(uxPartShipment) Then paramList.Add("@IsPartShipments", CBool(uxPartShipment))
                If Not String.IsNullOrEmpty(uxTransShipment) Then paramList.Add("@IsTransshipment", CBool(uxTransShipment))

                paramList.Add("@AuthorizedBy", UserId)
                paramList.Add("@EnteredBy", UserId)
                paramList.Add("@error", String.Empty)

                adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
                adOptions.StoredProcedureName = "pr_hd_saveLCAmendment"

                adOptions.StoredProcedureParamList = paramList
                adOptions.Transaction = transaction


                AdDataAccessComponent.Execute(adOptions)
                ' If the procedure leaves error text in @error, it becomes an exception so the
                ' Catch rolls back instead of committing. The empty string seeded above lets the
                ' commit go ahead.
                If Not String.IsNullOrEmpty(paramList("@error")) Then
                    Throw New ApplicationException(CType(paramList("@error"), String))
                End If
                transaction.Commit()
            Catch ex As Exception
                ' As in the bank-message methods, checking Connection stops Rollback from running
                ' on a transaction that has already ended.
                If transaction.Connection IsNot Nothing Then
                    transaction.Rollback()
                End If
                Throw ex
            Finally
                transaction = Nothing
                dbConnection.Close()
            End Try
        End Using
        Return intReturnValue
    End Function

    ''' <summary>
    ''' Deletes an LC amendment via pr_hd_DeleteLcAmendment, sending both the system id and the id
    ''' as text. It returns 0 when no exception occurs.
    ''' </summary>
    Public Function DeleteLcAmendment(ByVal SystemID As String, ByVal id As String, ByVal orgelementid As Integer) As Integer Implements IRequest.DeleteLcAmendment
        Dim adOptions As New AdDataAccessOptions
        Dim query As New Text.StringBuilder

        Dim returnValue As Integer = 0

        Dim paramList As New Dictionary(Of String, Object)
        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
        Try
            paramList.Add("@Systemid", SystemID)
            paramList.Add("@id", id)
            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "pr_hd_DeleteLcAmendment"
            adOptions.StoredProcedureParamList = paramList
            AdDataAccessComponent.Execute(adOptions)

        Catch ex As Exception
            Throw ex
        End Try
        Return returnValue
    End Function

    Public Function GetLCAmendment(ByVal AccountId As Integer, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.GetLCAmendment
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Try
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
            paramList.Add("@p_Account_Id", AccountId)
            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "Pr_SB_HD_GetLCAmendment"
            paramList.Add("@p_passFlag", 0)
            adOptions.StoredProcedureParamList = paramList
            Return AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads one LC amendment by its id via pr_hd_LoadLCAmendment.
    ''' </summary>
    Public Function Load_LCAmendment(ByVal lcAmendmentId As Integer, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_LCAmendment
        Try
            Dim adOptions As New AdDataAccessOptions
            Dim param As New Dictionary(Of String, Object)
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "pr_hd_LoadLCAmendment"
            param.Add("@lcAmendmentId", lcAmendmentId)
            adOptions.StoredProcedureParamList = param
            Return AdDataAccessComponent.Execute(adOptions)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads LC amendment data for a grid row id via pr_hd_LoadByGridLCAmendment.
    ''' </summary>
    Public Function Load_ByGrid(ByVal id As Integer, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_ByGrid
        Try
            Dim adOptions As New AdDataAccessOptions
            Dim param As New Dictionary(Of String, Object)
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "pr_hd_LoadByGridLCAmendment"
            param.Add("@id", id)
            adOptions.StoredProcedureParamList = param
            Return AdDataAccessComponent.Execute(adOptions)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "SG Amendment"


    ''' <summary>
    ''' Saves an SG amendment via pr_hd_saveSGAmendment. sgid is text parsed with Convert.ToInt32,
    ''' so a non-numeric value throws FormatException before anything is written. The Decimal and
    ''' Integer amount and quantity arguments always reach the list, because they convert to
    ''' non-empty text. UserId fills the authoriser, enterer and creator slots, and the Id argument
    ''' is returned unchanged.
    ''' </summary>
    Public Function SaveSGAmendment(ByVal Id As Integer, ByVal sgid As String, ByVal GoodsAmount As Decimal, ByVal NewGoodsQty As Integer, ByVal NewGoodsAmount As Decimal, ByVal NewGoodsDescription As String, ByVal UserId As Integer, ByVal orgelementid As Integer) As Integer Implements IRequest.SaveSGAmendment
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Try

            If Not String.IsNullOrEmpty(sgid) Then paramList.Add("@SGApplicationId", Convert.ToInt32(sgid))
            If Not String.IsNullOrEmpty(GoodsAmount) Then paramList.Add("@OriginalSGAmount", GoodsAmount)
            If Not String.IsNullOrEmpty(NewGoodsQty) Then paramList.Add("@NewSGQty", NewGoodsQty)
            If Not String.IsNullOrEmpty(NewGoodsAmount) Then paramList.Add("@NewSGAmount", NewGoodsAmount)
            If Not String.IsNullOrEmpty(NewGoodsDescription) Then paramList.Add("@NewGoodsDescription", NewGoodsDescription)
            paramList.Add("@AuthorizedBy", UserId)
            paramList.Add("@error", String.Empty)
            paramList.Add("@EnteredBy", UserId)
            paramList.Add("@CreatedBy", UserId)
            ' An Id of 0 leaves @SGAmendmentId out of the list; any other value is sent.
            If Id <> 0 Then
                paramList.Add("@SGAmendmentId", Id)
            End If
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "pr_hd_saveSGAmendment"

            adOptions.StoredProcedureParamList = paramList
            AdDataAccessComponent.Execute(adOptions)

            Return Id
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists SG amendments for an account through Pr_SB_HD_GetSGAmendment.
    ''' </summary>
    Public Function SearchSGAmendment(ByVal AccountId As Integer, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.SearchSGAmendment
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Try
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            paramList.Add("@p_Account_Id", AccountId)
            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "Pr_SB_HD_GetSGAmendment"
            adOptions.StoredProcedureParamList = paramList
            Return AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads one SG amendment by the id text via Pr_HD_GetSGAmendmentDetails.
    ''' </summary>
    Public Function Load_SGAmendmentDetails(ByVal selectid As String, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_SGAmendmentDetails

        Dim adOptions As New AdDataAccessOptions
        Dim paramlist As New Dictionary(Of String, Object)
        Dim dsReq As System.Data.DataSet
        Try

            paramlist.Add("@p_SGAmendmentId", selectid)
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "Pr_HD_GetSGAmendmentDetails"
            adOptions.StoredProcedureParamList = paramlist
            dsReq = AdDataAccessComponent.Execute(adOptions)

        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq

    End Function

    ''' <summary>
    ''' Deletes an SG amendment, passing both the amendment id and its application id as text to
    ''' Pr_HD_SGAmendment_Delete.
    ''' </summary>
    Public Function DeleteSGAmendment(ByVal SGAmendmentId As String, ByVal SGApplicationId As String, ByVal orgelementid As Integer) As Integer Implements IRequest.DeleteSGAmendment

        Dim adOptions As New AdDataAccessOptions
        Dim paramlist As New Dictionary(Of String, Object)

        Try

            paramlist.Add("@p_SGAmendmentId", SGAmendmentId)
            paramlist.Add("@p_SGApplicationId", SGApplicationId)
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "Pr_HD_SGAmendment_Delete"
            adOptions.StoredProcedureParamList = paramlist
            AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Loads an SG application's details for the amendment grid through
    ''' Pr_HD_GetSGApplicationDetails, the procedure LoadSGApplication uses. The id is passed as
    ''' text here instead of Integer.
    ''' </summary>
    Public Function Load_BySGGrid(ByVal sgid As String, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_BySGGrid
        Dim paramList As New Dictionary(Of String, Object)
        Dim dsReq As DataSet
        Dim adOptions As New AdDataAccessOptions
        Try
            paramList.Add("@p_SGApplicationId", sgid)

            Dim _ConnectionString As String = ""

            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "Pr_HD_GetSGApplicationDetails"
            adOptions.StoredProcedureParamList = paramList

            dsReq = AdDataAccessComponent.Execute(adOptions)

        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function


#End Region

#Region "BG Amendment"

    ''' <summary>
    ''' Saves a BG amendment via pr_hd_saveBGAmendment. When neither an increase nor a decrease
    ''' amount is given, it returns 1 without touching the database. Otherwise it sends the fields
    ''' present and returns the Id argument unchanged. Amount texts are parsed with
    ''' Convert.ToDecimal, so non-numeric text throws FormatException before the save.
    ''' </summary>
    Public Function Save_BGAmendment(ByVal Id As Integer, ByVal bgid As String, ByVal uxNewApplicantName As String, ByVal uxNewApplicantAddress As String, ByVal uxNewBeneficiaryName As String, ByVal uxGuranteeAmount As Decimal, ByVal uxIncrementBGAmount As String, ByVal uxDecreaseBGAmount As String, ByVal uxNewBGAmounthdn As String, ByVal uxAmendmentCharges As Decimal, ByVal uxNewExpiryDate As Date, ByVal UserId As Integer, ByVal orgelementid As Integer) As Integer Implements IRequest.Save_BGAmendment
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)

        Try

            ' Both texts must be empty for the early return. Example: increment "" and decrease ""
            ' returns 1, while increment "1000" and decrease "" goes on to save.
            If String.IsNullOrEmpty(uxIncrementBGAmount) And String.IsNullOrEmpty(uxDecreaseBGAmount) Then
                Id = 1
                Return Id
            End If

            ' bgid is sent as text, whereas SaveSGAmendment parses its application id to Int32
            ' first.
            If Not String.IsNullOrEmpty(bgid) Then paramList.Add("@BGApplicationId", bgid)
            If Not String.IsNullOrEmpty(uxNewApplicantName) Then paramList.Add("@NewApplicantName", uxNewApplicantName)
            If Not String.IsNullOrEmpty(uxNewApplicantAddress) Then paramList.Add("@NewApplicantAddress", uxNewApplicantAddress)
            If Not String.IsNullOrEmpty(uxNewBeneficiaryName) Then paramList.Add("@NewBeneficiary", uxNewBeneficiaryName)

            ' uxGuranteeAmount, uxAmendmentCharges and uxNewExpiryDate are Decimal and Date
            ' values. Their IsNullOrEmpty tests therefore always pass, and they are always sent.
            If Not String.IsNullOrEmpty(uxGuranteeAmount) Then paramList.Add("@OriginalBGAmount", uxGuranteeAmount)
            If Not String.IsNullOrEmpty(uxIncrementBGAmount) Then paramList.Add("@IncreaseBGAmount", Convert.ToDecimal(uxIncrementBGAmount))
            If Not String.IsNullOrEmpty(uxDecreaseBGAmount) Then paramList.Add("@DecreaseBGAmount", Convert.ToDecimal(uxDecreaseBGAmount))
            If Not String.IsNullOrEmpty(uxNewBGAmounthdn) Then paramList.Add("@NewBGAmount", Convert.ToDecimal(uxNewBGAmounthdn))
            ' The charges are converted from Decimal to Double, so the procedure receives a
            ' floating-point value; for example 150.25D becomes 150.25.
            If Not String.IsNullOrEmpty(uxAmendmentCharges) Then paramList.Add("@AmendmentCharges", Convert.ToDouble(uxAmendmentCharges))
            If Not String.IsNullOrEmpty(uxNewExpiryDate) Then paramList.Add("@NewBGExpiryDate", uxNewExpiryDate)

            paramList.Add("@AuthorizedBy", UserId)
            paramList.Add("@error", String.Empty)
            paramList.Add("@EnteredBy", UserId)
            ' An Id of 0 omits @BGAmendmentId; any other Id is sent.
            If Id <> 0 Then
                paramList.Add("@BGAmendmentId", Id)
            End If
            adOptions.StoredProcedureName = "pr_hd_saveBGAmendment"
            adOptions.StoredProcedureParamList = paramList
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            AdDataAccessComponent.Execute(adOptions)

            Return Id

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists BG amendments for an account via Pr_SB_HD_GetBGAmendment.
    ''' </summary>
    Public Function Search_BGAmendment(ByVal AccountId As Integer, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Search_BGAmendment

        Dim adOptions As New AdDataAccessOptions
        Dim dsReq As New DataSet
        Dim paramList As New Dictionary(Of String, Object)
        Try
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
            paramList.Add("@p_Account_Id", AccountId)
            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "Pr_SB_HD_GetBGAmendment"
            adOptions.StoredProcedureParamList = paramList
            dsReq = AdDataAccessComponent.Execute(adOptions)

        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function

    ''' <summary>
    ''' Loads one BG amendment by id via Pr_HD_GetBgAmendmentByID.
    ''' </summary>
    Public Function Load_BGAmendmentDetails(ByVal id As Integer, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_BGAmendmentDetails

        Dim adOptions As New AdDataAccessOptions
        Dim adDataset As New DataSet
        Dim paramList As New Dictionary(Of String, Object)
        Try
            paramList.Add("@p_BGAmendmentID", id)
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "Pr_HD_GetBgAmendmentByID"
            adOptions.StoredProcedureParamList = paramList
            adDataset = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return adDataset
    End Function

    ''' <summary>
    ''' Loads a BG application for the amendment grid. It uses Pr_HD_GetBgApplicationByID with the
    ''' same parameter as LoadBGApplication.
    ''' </summary>
    Public Function Load_BGByGrid(ByVal bgid As Integer, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_BGByGrid
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)

        Dim dsReq As System.Data.DataSet

        Try
            paramList.Add("@p_BGApplicationId", bgid)
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "Pr_HD_GetBgApplicationByID"
            adOptions.StoredProcedureParamList = paramList
            dsReq = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function

    ''' <summary>
    ''' Deletes a BG amendment, sending both the amendment id and the application id to
    ''' Pr_HD_BGAmendment_Delete.
    ''' </summary>
    Public Function DeleteBGAmendment(ByVal BGAmendmentId As Integer, ByVal BGApplicationId As Integer, ByVal orgelementid As Integer) As Integer Implements IRequest.DeleteBGAmendment

        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)

        Try
            paramList.Add("@p_BGAmendmentId", BGAmendmentId)
            paramList.Add("@p_BGApplicationId", BGApplicationId)
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "Pr_HD_BGAmendment_Delete"
            adOptions.StoredProcedureParamList = paramList
            AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Inquiry"
    ''' <summary>
    ''' Runs the LC inquiry through pr_hd_GetLCInquiry. AccountId is always sent, and the reference,
    ''' beneficiary and currency filters are always sent even when empty or Nothing. The system id,
    ''' shipment-date range and import flag are sent only when supplied. There is no Try block, so
    ''' conversion and data errors reach the caller directly.
    ''' </summary>
    Public Function Load_LCInquiry(ByVal AccountId As Integer, ByVal IsImport As String, ByVal uxSystemID As String, ByVal uxReferenceNo As String, ByVal uxBeneficiary As String, ByVal uxCurrencyCode As String, ByVal uxFromLastShipmentDate As String, ByVal uxToLastShipmentDate As String, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_LCInquiry
        Dim adOptions As New AdDataAccessOptions
        Dim paramlist As New Dictionary(Of String, Object)
        Dim dsReq As New DataSet

        paramlist.Add("@p_AccountId", AccountId)


        ' CType to Integer parses the system-id text, so a non-numeric value throws
        ' InvalidCastException before the query runs.
        If Not String.IsNullOrEmpty(uxSystemID) Then paramlist.Add("@p_lcApplicationId", CType(uxSystemID, Integer))
        paramlist.Add("@p_ReferenceNo", uxReferenceNo)
        paramlist.Add("@p_BeneficiaryName", uxBeneficiary)
        paramlist.Add("@p_CurrencyCode", uxCurrencyCode)

        ' The to-date is looked at only inside the from-date branch, so a to-date given without a
        ' from-date is ignored. Both texts are parsed with Convert.ToDateTime under the current
        ' culture.
        If Not String.IsNullOrEmpty(uxFromLastShipmentDate) Then
            paramlist.Add("@p_FromShipmentDate", Convert.ToDateTime(uxFromLastShipmentDate))
            If Not String.IsNullOrEmpty(uxToLastShipmentDate) Then paramlist.Add("@p_ToShipmentDate", Convert.ToDateTime(uxToLastShipmentDate))
        End If
        ' IsImport is sent only when it is not Nothing. CType to Boolean then needs text such as
        ' "True", "False" or a number. An empty string is not Nothing, so it also reaches this
        ' conversion.
        If Not IsImport Is Nothing Then
            paramlist.Add("@p_IsImport", CType(IsImport, Boolean))
        End If

        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
        adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
        adOptions.StoredProcedureName = "pr_hd_GetLCInquiry"
        adOptions.StoredProcedureParamList = paramlist
        dsReq = AdDataAccessComponent.Execute(adOptions)
        Return dsReq
    End Function
    ''' <summary>
    ''' SG inquiry, following the LC inquiry's rules. It always sends the account id and the text
    ''' filters, sends the system id only when given, and sends the shipment dates only when a
    ''' from-date is present.
    ''' </summary>
    Public Function Load_SGInquiry(ByVal AccountId As Integer, ByVal uxSGSystemId As String, ByVal uxSgApplicantName As String, ByVal uxSgShipperName As String, ByVal uxSgVoyageFlightNo As String, ByVal uxSgShipperCompName As String, ByVal uxSgCurrencyCode As String, ByVal uxFromSgShipmentDate As String, ByVal uxToSgShipmentDate As String, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_SGInquiry
        Dim adOptions As New AdDataAccessOptions
        Dim paramlist As New Dictionary(Of String, Object)
        Dim dsReq As New DataSet

        paramlist.Add("@p_AccountId", AccountId)
        ' A non-numeric SG system id makes CType throw InvalidCastException before any parameter
        ' reaches the database.
        If Not String.IsNullOrEmpty(uxSGSystemId) Then paramlist.Add("@p_sgApplicationId", CType(uxSGSystemId, Integer))
        paramlist.Add("@p_ApplicantName", uxSgApplicantName)
        paramlist.Add("@p_ShipperName", uxSgShipperName)
        paramlist.Add("@p_VoyageFlightNo", uxSgVoyageFlightNo)
        paramlist.Add("@p_ShipperCompanyName", uxSgShipperCompName)
        paramlist.Add("@p_CurrencyCode", uxSgCurrencyCode)

        If Not String.IsNullOrEmpty(uxFromSgShipmentDate) Then
            paramlist.Add("@p_FromShipmentDate", Convert.ToDateTime(uxFromSgShipmentDate))
            If Not String.IsNullOrEmpty(uxToSgShipmentDate) Then paramlist.Add("@p_ToShipmentDate", Convert.ToDateTime(uxToSgShipmentDate))
        End If
        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
        adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
        adOptions.StoredProcedureName = "pr_hd_GetSGInquiry"
        adOptions.StoredProcedureParamList = paramlist
        dsReq = AdDataAccessComponent.Execute(adOptions)
        Return dsReq
    End Function
    ''' <summary>
    ''' BG inquiry with two independent date ranges, one for sanction and one for expiry. In each
    ''' range the to-date is sent only when its from-date is present, and both ends are parsed with
    ''' Convert.ToDateTime.
    ''' </summary>
    Public Function Load_BGInquiry(ByVal AccountId As Integer, ByVal uxBgSystemId As String, ByVal uxBgApplicantName As String, ByVal uxBgBeneficiary As String, ByVal uxBgPurpose As String, ByVal uxBgNo As String, ByVal uxBgCurrencyCode As String, ByVal uxBgFromSanctionDate As String, ByVal uxBgToSanctionDate As String, ByVal uxBgFromExpiryDate As String, ByVal uxBgToExpiryDate As String, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_BGInquiry
        Dim adOptions As New AdDataAccessOptions
        Dim paramlist As New Dictionary(Of String, Object)
        Dim dsReq As New DataSet

        paramlist.Add("@p_AccountId", AccountId)
        ' The BG system id text is parsed with CType as in the LC and SG inquiries, and is sent
        ' only when non-empty.
        If Not String.IsNullOrEmpty(uxBgSystemId) Then paramlist.Add("@p_bgApplicationId", CType(uxBgSystemId, Integer))
        paramlist.Add("@p_ApplicantName", uxBgApplicantName)
        paramlist.Add("@p_Beneficiary", uxBgBeneficiary)
        paramlist.Add("@p_Purpose", uxBgPurpose)
        paramlist.Add("@p_BGNo", uxBgNo)
        paramlist.Add("@p_CurrencyCode", uxBgCurrencyCode)

        If Not String.IsNullOrEmpty(uxBgFromSanctionDate) Then
            paramlist.Add("@p_FromSanctionDate", Convert.ToDateTime(uxBgFromSanctionDate))
            If Not String.IsNullOrEmpty(uxBgToSanctionDate) Then paramlist.Add("@p_ToSanctionDate", Convert.ToDateTime(uxBgToSanctionDate))
        End If
        If Not String.IsNullOrEmpty(uxBgFromExpiryDate) Then
            paramlist.Add("@p_FromExpiryDate", Convert.ToDateTime(uxBgFromExpiryDate))
            If Not String.IsNullOrEmpty(uxBgToExpiryDate) Then paramlist.Add("@p_ToExpiryDate", Convert.ToDateTime(uxBgToExpiryDate))
        End If
        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
        adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
        adOptions.StoredProcedureName = "pr_hd_GetBGInquiry"
        adOptions.StoredProcedureParamList = paramlist
        dsReq = AdDataAccessComponent.Execute(adOptions)
        Return dsReq
    End Function
#End Region

#Region "Ongoing Tasks and OutStanding Amount"

    ''' <summary>
    ''' Returns the rows of pr_hd_lc_GetLcList. No account or login filter is sent; only the
    ''' connection changes with orgelementid.
    ''' </summary>
    Public Function Load_OngoingTasks(ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_OngoingTasks
        Dim param As New Dictionary(Of String, Object)
        Dim dsReq As DataSet
        Dim adOptions As New AdDataAccessOptions
        Try
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adOptions.StoredProcedureName = "pr_hd_lc_GetLcList"
            adOptions.StoredProcedureParamList = New Dictionary(Of String, Object)
            dsReq = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function

    ''' <summary>
    ''' Returns outstanding amounts for one account through pr_hd_lc_GetOutstandingAmount on the
    ''' org-specific connection.
    ''' </summary>
    Public Function Load_OutstandingAmount(ByVal AccountId As Integer, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_OutstandingAmount
        Dim paramlist As New Dictionary(Of String, Object)
        Dim dsReq As System.Data.DataSet
        Dim adOptions As New AdDataAccessOptions
        Try
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)

            paramlist.Add("@AccountId", AccountId)

            adOptions.StoredProcedureName = "pr_hd_lc_GetOutstandingAmount"
            adOptions.StoredProcedureParamList = paramlist
            dsReq = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq

    End Function

#End Region


#Region "LC, SG and BG History and Inquiry Details, LC Amendment Request"

    ''' <summary>
    ''' Loads an LC's history rows for the given id text via pr_hd_lc_GetLCHistoryDetails.
    ''' </summary>
    Public Function Load_LcHistoryDeatils(ByVal LCID As String, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_LcHistoryDeatils
        Dim dsReq As New DataSet
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Try
            paramList.Add("@lcApplicationId", LCID)
            adOptions.StoredProcedureParamList = paramList
            adOptions.StoredProcedureName = "pr_hd_lc_GetLCHistoryDetails"
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            dsReq = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function

    ''' <summary>
    ''' SG history, following the same pattern, via pr_hd_GetSGHistoryDetails.
    ''' </summary>
    Public Function Load_SgHistoryDeatils(ByVal SGId As String, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_SgHistoryDeatils
        Dim dsReq As New DataSet
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Try
            paramList.Add("@SGApplicationId", SGId)

            adOptions.StoredProcedureParamList = paramList
            adOptions.StoredProcedureName = "pr_hd_GetSGHistoryDetails"
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            dsReq = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function

    ''' <summary>
    ''' BG history via pr_hd_GetBGHistoryDetails.
    ''' </summary>
    Public Function Load_BgHistoryDeatils(ByVal BGId As String, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_BgHistoryDeatils
        Dim dsReq As New DataSet
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Try
            paramList.Add("@BGApplicationId", BGId)

            adOptions.StoredProcedureParamList = paramList
            adOptions.StoredProcedureName = "pr_hd_GetBGHistoryDetails"
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            dsReq = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function

    ''' <summary>
    ''' Loads full LC details via pr_hd_lc_GetLCDetails for the given id text.
    ''' </summary>
    Public Function Load_LcInquiryDeatils(ByVal LCId As String, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_LcInquiryDeatils
        Dim dsReq As New DataSet
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Try
            paramList.Add("@lcApplicationId", LCId)
            adOptions.StoredProcedureParamList = paramList
            adOptions.StoredProcedureName = "pr_hd_lc_GetLCDetails"
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            dsReq = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function

    ''' <summary>
    ''' Loads BG details via pr_hd_GetBGDetails for the given id text.
    ''' </summary>
    Public Function Load_BgInquiryDeatils(ByVal BGId As String, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_BgInquiryDeatils
        Dim dsReq As New DataSet
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Try
            paramList.Add("@BGApplicationId", BGId)

            adOptions.StoredProcedureParamList = paramList
            adOptions.StoredProcedureName = "pr_hd_GetBGDetails"
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            dsReq = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function

    ''' <summary>
    ''' Loads SG details via pr_hd_GetSGDetails for the given id text.
    ''' </summary>
    Public Function Load_SgInquiryDeatils(ByVal SGId As String, ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.Load_SgInquiryDeatils
        Dim dsReq As New DataSet
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Try
            paramList.Add("@SGApplicationId", SGId)
            adOptions.StoredProcedureParamList = paramList
            adOptions.StoredProcedureName = "pr_hd_GetSGDetails"
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            dsReq = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function

    ''' <summary>
    ''' Files an LC amendment as a pending request, unlike SaveLCAmendment, which saves amendment
    ''' data on the org connection. Pr_c_CheckLCAmendmentRequest first looks for a request with the
    ''' same login, account, LC and amendment date, and any row makes the method return 0. Otherwise
    ''' pr_hd_SaveLCAmendmentRequest inserts the request and the RequestId in its first result row
    ''' is returned. Both calls use the "BankHoConnectionString" name; orgelementID is only stored
    ''' as a value.
    ''' </summary>
    Public Function Save_LCAmendment(ByVal UserID As Integer, ByVal AccountId As Integer, ByVal lcapplicationid As Integer, _
                                    ByVal LCNumberType As String, _
                                    ByVal uxAmendmentDate As String, ByVal orgelementID As Integer, ByVal RequestStatus As Integer, ByVal remark As String, ByVal RequestType As Integer) As Integer Implements IRequest.Save_LCAmendment
        Dim dsReq As New DataSet
        Dim dsReq1 As New DataSet
        Dim adOptions As New AdDataAccessOptions
        Dim adOptionsCheck As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim _ConnectionString As String = ""

        Dim IntReturnVal As Integer = 0
        ' The duplicate check and the insert share these identifiers. The check receives
        ' LCNumberType as @p_LCApplicationNo.
        paramList.Add("@p_loginId", UserID)
        paramList.Add("@p_AccountId", AccountId)
        paramList.Add("@p_LCApplicationID", lcapplicationid)
        paramList.Add("@p_LCApplicationNo", LCNumberType)
        ' CType(String, Date) parses under the current culture and throws InvalidCastException for
        ' text that is not a date. It runs before the check call, so bad input fails without any
        ' database call.
        paramList.Add("@p_AmendmentDate", CType(uxAmendmentDate, Date))
        adOptionsCheck.StoredProcedureName = "Pr_c_CheckLCAmendmentRequest"
        adOptionsCheck.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
        adOptionsCheck.StoredProcedureParamList = paramList
        dsReq = AdDataAccessComponent.Execute(adOptionsCheck)
        ' A single row from the check is enough to report a duplicate; its contents are not read.
        If dsReq.Tables(0).Rows.Count > 0 Then
            IntReturnVal = 0
        Else
            ' A new dictionary is needed here, because the check's list already holds
            ' @p_AccountId; adding that key to it again would throw ArgumentException.
            paramList = New Dictionary(Of String, Object)
            paramList.Add("@p_AccountId", AccountId)

            paramList.Add("@p_LoginId", UserID)

            paramList.Add("@p_OrgElementId", orgelementID)
            ' Status and type come from the private enums: LCAmendment_Pending is 801 and
            ' LCAmendment is 8.
            paramList.Add("@p_RequestStatusId", Request.eRequestStatus.LCAmendment_Pending)
            paramList.Add("@p_RequestDateTime", Now())

            paramList.Add("@p_RequestDetails", remark)
            paramList.Add("@p_RequestType", Request.eRequestType.LCAmendment)
            paramList.Add("@p_LCApplicationID", lcapplicationid)
            paramList.Add("@p_LCApplicationNo", LCNumberType)
            paramList.Add("@p_AmendmentDate", CType(uxAmendmentDate, Date))

            paramList.Add("@p_CreatedBy", UserID)
            paramList.Add("@p_CreatedOn", Now())

            adOptions.StoredProcedureName = "pr_hd_SaveLCAmendmentRequest"
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.StoredProcedureParamList = paramList
            dsReq1 = AdDataAccessComponent.Execute(adOptions)

            ' If the insert returns no row, the method also returns 0, the same value used for a
            ' duplicate.
            If dsReq1.Tables(0).Rows.Count > 0 Then
                IntReturnVal = CType(dsReq1.Tables(0).Rows(0)("RequestId").ToString, Integer)
            End If
        End If

        Return IntReturnVal
    End Function

    ''' <summary>
    ''' Lists the LC application numbers linked to an account by joining LCApplication to
    ''' LCAccountInfo. The Integer account id is formatted straight into the SQL, so 1042 gives
    ''' "WHERE lci.accountid=1042".
    ''' </summary>
    Public Function loadLCNumber(ByVal accountid As Integer, ByVal orgelementID As Integer) As System.Data.DataSet Implements IRequest.loadLCNumber
        Dim dsReq As New DataSet
        Dim adOptions As New AdDataAccessOptions
        Dim Ssqlquery As New Text.StringBuilder
        Dim ConnectionString As String = ""

        Try
            Ssqlquery.Append(String.Format("SELECT lca.LCApplicationNo FROM LCApplication lca"))
            Ssqlquery.Append(" INNER join LCAccountInfo lci ON lci.LCApplicationId=lca.LCApplicationId")
            Ssqlquery.AppendFormat(" WHERE lci.accountid={0}", accountid)


            ConnectionString = AppGlobal.GetConnectionString(orgelementID)
            adOptions.ConnectionInfo = New AdConnectionInfo(ConnectionString)
            adOptions.Query = Ssqlquery.ToString
            dsReq = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
        Catch ex As Exception
            Throw ex
        End Try

        Return dsReq
    End Function

    ''' <summary>
    ''' Looks up the amount, expiry date and id of the LC whose number equals uxLCNumberType.
    ''' If(..., String.Empty) turns Nothing into "" so that Replace is not called on Nothing.
    ''' Doubling each single quote keeps a value such as AB'12 inside the SQL literal as 'AB''12'.
    ''' </summary>
    Public Function load_lcapplicationid(ByVal uxLCNumberType As String, ByVal orgelementID As Integer) As System.Data.DataSet Implements IRequest.load_lcapplicationid
        Dim dsReq As New DataSet
        Dim adOptions As New AdDataAccessOptions
        Dim Ssqlquery As New Text.StringBuilder
        Dim ConnectionString As String = ""

        Ssqlquery.AppendFormat(String.Format("SELECT amount , lcexpirydate,lcapplicationid FROM lcapplication WHERE lcapplicationno= '{0}'", If(uxLCNumberType, String.Empty).Replace("'", "''")))
        ConnectionString = AppGlobal.GetConnectionString(orgelementID)
        adOptions.ConnectionInfo = New AdConnectionInfo(ConnectionString)
        adOptions.Query = Ssqlquery.ToString
        dsReq = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
        Return dsReq
    End Function


#End Region

#Region "Cheque Book"

    ''' <summary>
    ''' Creates a cheque-book issue request. A raw-SQL check first looks for a pending request
    ''' (status 201) by the same login and account with the same number of leaves, and returns 0 if
    ''' one exists. Otherwise one transaction inserts hd_Request, then hd_RequestChequeBookIssue
    ''' keyed by the new id, then updates that row's quantity and book count. It commits only when
    ''' all three succeed and returns the new RequestId.
    ''' </summary>
    Public Function SaveChequeBookRequest(ByVal loginId As Integer, ByVal orgElementId As Integer, ByVal accountId As Integer, ByVal noOfLeaves As Integer, ByVal remarks As String, ByVal QuantityPerBook As Integer, ByVal NumberOfChequeBook As Integer) As Integer Implements IRequest.SaveChequeBookRequest
        Dim query As New Text.StringBuilder()
        query.Append("SELECT * FROM dbo.hd_Request hr INNER JOIN dbo.hd_RequestChequeBookIssue hc")
        ' The ids are Integers formatted into the SQL, so loginId 5 and accountId 900 give
        ' "hr.LoginId = 5 AND hr.AccountId = 900".
        query.AppendFormat(" ON hr.RequestId = hc.RequestId WHERE hr.LoginId = {0} AND hr.AccountId = {1}", loginId, accountId)
        ' CInt is required here. Without it AppendFormat would format the boxed enum by name
        ' (ChequeBookIssuePending) rather than as 201, and the query would compare the status
        ' column with that text.
        query.AppendFormat(" AND hr.RequestStatusId = {0} AND hc.NumberOfLeaves = {1}", CInt(Request.eRequestStatus.ChequeBookIssuePending), noOfLeaves)
        Dim returnValue As Integer = 0
        Dim adOptions As New AdDataAccessOptions
        ' IsRequestNotExist returns False when its query finds rows. This early return therefore
        ' fires exactly when a matching pending request already exists, and returns 0.
        If IsRequestNotExist(query.ToString()) = False Then
            Return returnValue
        End If
        Dim req As New hd_Request
        Dim reqChkBook As New hd_RequestChequeBookIssue


        ' The transaction begun on this connection is passed on each call's options, so both
        ' inserts and the update run inside it.
        Using dbConnection As DbConnection = New Database("BankHoConnectionString").CreateConnection()
            dbConnection.Open()
            Dim transaction As DbTransaction = dbConnection.BeginTransaction()
            Try


                ' The entity's fields are Nullable, so each argument is wrapped. RequestDetails
                ' carries the caller's remarks, and the status and type are 201 and 2 from the
                ' private enums.
                req.AccountId = New Nullable(Of Integer)(accountId)
                req.LoginId = New Nullable(Of Integer)(loginId)
                req.OrgElementId = New Nullable(Of Integer)(orgElementId)
                req.RequestStatusId = New Nullable(Of Integer)(Request.eRequestStatus.ChequeBookIssuePending)
                req.RequestDateTime = New Nullable(Of Date)(Now())
                req.RequestDetails = remarks
                req.RequestType = New Nullable(Of Integer)(Request.eRequestType.ChequeBookIssue)
                Dim newRequestId As Integer
                adOptions.Entity = req
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.Transaction = transaction
                AdDataAccessComponent.Insert(adOptions)
                ' NewPkValue holds the key generated by the insert just run. It is read here,
                ' before the same adOptions object is reused for the child insert.
                newRequestId = adOptions.NewPkValue

                ' The child row points at the parent through this RequestId, so the parent insert
                ' has to come first.
                reqChkBook.RequestId = New Nullable(Of Integer)(newRequestId)
                reqChkBook.AccountId = New Nullable(Of Integer)(accountId)
                reqChkBook.NumberOfLeaves = New Nullable(Of Integer)(noOfLeaves)


                reqChkBook.CreatedBy = New Nullable(Of Integer)(loginId)
                reqChkBook.CreatedOn = New Nullable(Of Date)(DateTime.Now)

                ' The child insert reuses the same options object, connection info and
                ' transaction; only the entity changes.
                adOptions.Entity = reqChkBook
                adOptions.Transaction = transaction

                AdDataAccessComponent.Insert(adOptions)

                ' returnValue is set before the update and the commit. If either later step
                ' throws, the exception is rethrown, so this value does not reach the caller.
                returnValue = newRequestId

                Dim sbQuery As New Text.StringBuilder
                ' QuantityPerBook and NumberOfChequeBook are written by this separate UPDATE. It
                ' runs through the same transaction and is keyed by the new RequestId.
                sbQuery.AppendFormat("UPDATE hd_RequestChequeBookIssue SET QuantityPerBook={0},NumberOfChequeBook={1}", QuantityPerBook, NumberOfChequeBook)
                sbQuery.AppendFormat("where RequestId={0}", newRequestId)
                AdDataAccessComponent.Select(transaction, sbQuery.ToString(), "BankHoConnectionString")

                transaction.Commit()
            Catch ex As Exception
                If transaction IsNot Nothing Then
                    transaction.Rollback()
                End If
                Throw ex
            Finally
                ' Clearing references here does not affect the connection, which the surrounding
                ' Using still disposes.
                transaction = Nothing
                adOptions = Nothing
                req = Nothing
                reqChkBook = Nothing
            End Try
        End Using

        Return returnValue
    End Function

#End Region

#Region "Stop Payment"

    Public Function SubmitStopPaymentDetails(ByVal loginId As Integer, ByVal orgElementId As Integer, ByVal AccountId As Integer, ByVal chequeNo As Integer, ByVal chqueDate As DateTime, ByVal issuedTo As String, ByVal amount As Decimal, ByVal remarks As String, ByVal ChequeBookNumber As Integer) As Integer Implements IRequest.SubmitStopPaymentDetails

        Try
            Dim connString As String = AppGlobal.GetConnectionString(orgElementId)
            Dim db As New Database(connString)
            Dim paramList As New Dictionary(Of String, Object)
            Dim adoptions As New AdDataAccessOptions

            Using dbConnection As DbConnection = db.CreateConnection()
                dbConnection.Open()
                Dim transaction As DbTransaction = dbConnection.BeginTransaction()
                Try
                    paramList.Add("@p_ChequeStopPaymentId", 0)
                    paramList.Add("@p_ChequeBookDetailId", ChequeBookNumber)
                    paramList.Add("@p_ChequeDate", chqueDate)
                    paramList.Add("@p_ChequeAmount", amount)
                    paramList.Add("@p_ChargeAmount", 0)
                    paramList.Add("@p_ServiceTaxAmount", 0)
                    paramList.Add("@p_Remarks", remarks)
                    paramList.Add("@p_UserId", loginId)
                    paramList.Add("@p_OrgElementId", orgElementId)
                    paramList.Add("@p_Out_TransactionNumber", 0)
                    paramList.Add("@p_isExclusive", False)
                    adoptions.StoredProcedureName = "hd_SaveChequeStopPaymentDetails"
                    adoptions.StoredProcedureParamList = paramList
                    adoptions.Transaction = transaction
                    AdDataAccessComponent.Execute(adoptions)

                    If Not String.IsNullOrEmpty(paramList("@error")) Then
                        Throw New ApplicationException(CType(paramList("@error"), String))
                    End If
                    transaction.Commit()
                Catch ex As Exception
                    If transaction IsNot Nothing Then
                        transaction.Rollback()
                    End If
                    Throw ex
                Finally
                    transaction = Nothing
                    adoptions = Nothing
                    paramList = Nothing
                End Try
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Files a stop-payment request. Pr_c_CheckStopPaymentRequest first looks for a request
    ''' matching login, account, cheque number, book number, date and amount, and any row returns 0.
    ''' Otherwise pr_hd_SaveStopPaymentRequest inserts the request with status 301 and type 3
    ''' (StopPayment). The RequestId from its first row is returned, or 0 if no row comes back.
    ''' </summary>
    Public Function SaveStopPaymentRequest(ByVal loginId As Integer, ByVal orgElementId As Integer, ByVal AccountId As Integer, ByVal chequeNo As Integer, ByVal chqueDate As DateTime, ByVal issuedTo As String, ByVal amount As Decimal, ByVal remarks As String, ByVal ChequeBookNumber As Integer) As Integer Implements IRequest.SaveStopPaymentRequest
        Dim adOptionsCheck As New AdDataAccessOptions
        Dim adOptions As New AdDataAccessOptions
        Dim paramListCheck As New Dictionary(Of String, Object)
        Dim paramList As New Dictionary(Of String, Object)
        Dim intReqId As Integer = 0
        Dim ds As DataSet
        Try
            ' The check and the insert both use the "BankHoConnectionString" name; orgElementId is
            ' only stored as a value on the request.
            adOptionsCheck.StoredProcedureName = "Pr_c_CheckStopPaymentRequest"
            adOptionsCheck.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            paramListCheck.Add("@p_loginId", loginId)
            paramListCheck.Add("@p_AccountId", AccountId)
            paramListCheck.Add("@p_chequeNo", chequeNo)
            paramListCheck.Add("@p_ChequeBookNumber", ChequeBookNumber)
            paramListCheck.Add("@p_chqueDate", chqueDate)
            paramListCheck.Add("@p_amount", amount)
            adOptionsCheck.StoredProcedureParamList = paramListCheck
            ds = AdDataAccessComponent.Execute(adOptionsCheck)
            If ds.Tables(0).Rows.Count > 0 Then
                intReqId = 0
            Else
                adOptions.StoredProcedureName = "pr_hd_SaveStopPaymentRequest"
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                paramList.Add("@p_AccountId", AccountId)

                paramList.Add("@p_LoginId", loginId)

                paramList.Add("@p_OrgElementId", orgElementId)
                paramList.Add("@p_RequestStatusId", Request.eRequestStatus.StopPaymentPending)
                paramList.Add("@p_RequestDateTime", Now())

                paramList.Add("@p_RequestDetails", remarks)
                paramList.Add("@p_RequestType", Request.eRequestType.StopPayment)

                ' The cheque details are stored on the request as given: chequeNo and
                ' ChequeBookNumber as Integers, the date as a DateTime, and the amount as a
                ' Decimal.
                paramList.Add("@p_ChequeNumber", chequeNo)
                paramList.Add("@p_ChequeBookNumber", ChequeBookNumber)
                paramList.Add("@p_ChequeDate", chqueDate)
                paramList.Add("@p_ChequeIssuedTo", issuedTo)
                paramList.Add("@p_ChequeAmount", amount)

                paramList.Add("@p_CreatedBy", loginId)
                paramList.Add("@p_CreatedOn", DateTime.Now)
                adOptions.StoredProcedureParamList = paramList
                ds = AdDataAccessComponent.Execute(adOptions)

                If ds.Tables(0).Rows.Count > 0 Then
                    intReqId = CType(ds.Tables(0).Rows(0)("RequestId").ToString, Integer)
                End If

            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return intReqId
    End Function


#End Region

#Region "Saving Loan Request"
    ''' <summary>
    ''' Creates a loan application request. CheckCustomer first looks for a pending loan request
    ''' (status 101) by the same login for the same loan head. Otherwise hd_Request and
    ''' hd_RequestLoanApp are inserted in one transaction, the second keyed by the first's generated
    ''' id, and the new RequestId is returned after commit.
    ''' </summary>
    Public Function SaveLoanRequest(ByVal LoginId As Integer, ByVal orgElementId As Integer, ByVal LoanHeadId As Integer, ByVal LoanAmount As Integer, ByVal PeriodInMonths As Integer, ByVal ExpiryDate As DateTime, ByVal AccountID As Integer) As Integer Implements IRequest.SaveLoanRequest

        Dim result As DataSet
        Dim returnValue As Integer

        result = CheckCustomer(LoginId, LoanHeadId, Nothing)    'Check if any saved request is there with Loan pending against same customer for same facility
        ' When a pending request exists, returnValue still holds its default 0, and that is what
        ' the caller receives.
        If result.Tables(0).Rows.Count > 0 Then
            Return returnValue
        End If
        Dim db As New Database("BankHoConnectionString")
        Dim adOptions As New AdDataAccessOptions
        Dim req As New hd_Request
        Dim reqLoanApp As New hd_RequestLoanApp

        Dim newReqId As Integer
        Using dbConnection As DbConnection = db.CreateConnection()
            dbConnection.Open()
            Dim transaction As DbTransaction = dbConnection.BeginTransaction()
            Try

                req.AccountId = New Nullable(Of Integer)(AccountID)
                req.LoginId = New Nullable(Of Integer)(LoginId)
                req.OrgElementId = New Nullable(Of Integer)(orgElementId)
                req.RequestStatusId = New Nullable(Of Integer)(Request.eRequestStatus.Loan_Application_Pending)
                req.RequestDateTime = New Nullable(Of Date)(Now())
                req.RequestType = New Nullable(Of Integer)(Request.eRequestType.Loan_Application)
                adOptions.Entity = req
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.CommandTimeout = 10000
                adOptions.Transaction = transaction
                AdDataAccessComponent.Insert(adOptions)
                ' The parent's generated key is captured here, before adOptions.Entity is switched
                ' to the loan-app row.
                newReqId = adOptions.NewPkValue

                reqLoanApp.RequestId = New Nullable(Of Integer)(newReqId)
                reqLoanApp.LoanHeadId = New Nullable(Of Integer)(LoanHeadId)
                ' LoanAmount arrives as an Integer and is stored in a Nullable(Of Decimal), so
                ' only whole amounts can reach this column from this method.
                reqLoanApp.LoanAmount = New Nullable(Of Decimal)(LoanAmount)
                reqLoanApp.PeriodInMonths = New Nullable(Of Integer)(PeriodInMonths)
                reqLoanApp.ExpiryDate = New Nullable(Of Date)(ExpiryDate)

                adOptions.Entity = reqLoanApp
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.CommandTimeout = 10000
                adOptions.Transaction = transaction
                AdDataAccessComponent.Insert(adOptions)
                Dim newReqLoanApp As Integer = adOptions.NewPkValue


                transaction.Commit()
                ' returnValue is assigned only after Commit. A failure at any earlier step leaves
                ' it at 0 while the exception is rethrown after Rollback.
                returnValue = newReqId
            Catch ex As Exception
                transaction.Rollback()
                Throw ex
            Finally
                transaction = Nothing
                adOptions = Nothing
                req = Nothing
                reqLoanApp = Nothing
            End Try
        End Using
        Return returnValue
    End Function
    ''' <summary>
    ''' Returns loan heads (id and name) from g_AccountHead for one account type code. GetLoanType
    ''' runs the same query with a different code value.
    ''' </summary>
    Public Function GetLoanType_IBL() As DataSet Implements IRequest.GetLoanType_IBL   ' FOR LOAN UNSECURED TYPE
        Dim ds As DataSet
        Dim adOptions As New AdDataAccessOptions
        Try
            Dim sb As New Text.StringBuilder
            sb.Append(" SELECT AccountHeadId,HeadName from g_AccountHead WHERE AccountTypeCode=81")
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.Query = sb.ToString
            ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
        End Try
        Return ds
    End Function
    Public Function GetLoanType() As DataSet Implements IRequest.GetLoanType    ' FOR LOAN SECURED TYPE
        Dim ds As DataSet
        Dim adOptions As New AdDataAccessOptions
        Try
            Dim sb As New Text.StringBuilder
            sb.Append(" SELECT AccountHeadId,HeadName from g_AccountHead WHERE AccountTypeCode=1354")
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.Query = sb.ToString
            ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Updates the loan head, amount, period and expiry of an existing loan application.
    ''' CheckCustomer runs with this RequestId excluded, so the request being edited does not count
    ''' as its own duplicate. Any other pending request for the same login and head makes the method
    ''' return 0. The RequestLoanAppId is then looked up and the row updated without a transaction,
    ''' and the result is whatever AdDataAccessComponent.Update returns.
    ''' </summary>
    Public Function UpdateLoanRequest(ByVal LoginId As Integer, ByVal RequestId As Integer, ByVal LoanHeadId As Integer, ByVal LoanAmount As Integer, ByVal PeriodInMonths As Integer, ByVal ExpiryDate As DateTime) As Integer Implements IRequest.UpdateLoanRequest    ' update ifand only if ststus is pending
        Dim returnValue As Integer
        Dim result As DataSet
        result = CheckCustomer(LoginId, LoanHeadId, RequestId)  'Check if any saved request is there with Loan pending against same customer for same facility
        If result.Tables(0).Rows.Count > 0 Then
            Return returnValue
        End If
        Dim sbquery As New Text.StringBuilder
        ' RequestId is an Integer turned into text, so 58 produces "where hdr.RequestId=58".
        sbquery.Append("Select hdl.RequestLoanAppId from hd_RequestLoanApp hdl INNER JOIN hd_Request hdr ON hdl.RequestId=hdr.RequestId where hdr.RequestId=" & Convert.ToString(RequestId) & "")
        Dim chkAdoption As New AdDataAccessOptions
        chkAdoption.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")     'fetch the ReuestLoanAppId for Updation
        chkAdoption.Query = sbquery.ToString
        Dim result1 As DataSet = AdDataAccessComponent.Select(chkAdoption.Query, chkAdoption.ConnectionInfo)
        Dim LoanAppId As Integer
        ' When no loan-app row matches, LoanAppId keeps its default 0, and the update below is
        ' built with key 0.
        If (result1.Tables(0).Rows.Count > 0) Then
            LoanAppId = Convert.ToInt32(result1.Tables(0).Rows(0).Item(0).ToString())   'Get the Primary key for updation
        End If
        Dim adOptions As New AdDataAccessOptions
        Dim reqLoanApp As New hd_RequestLoanApp
        Try
            reqLoanApp.RequestLoanAppId = New Nullable(Of Integer)(LoanAppId)
            reqLoanApp.LoanHeadId = New Nullable(Of Integer)(LoanHeadId)
            reqLoanApp.LoanAmount = New Nullable(Of Decimal)(LoanAmount)
            reqLoanApp.PeriodInMonths = New Nullable(Of Integer)(PeriodInMonths)
            reqLoanApp.ExpiryDate = New Nullable(Of Date)(ExpiryDate)
            adOptions.Entity = reqLoanApp
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.CommandTimeout = 10000
            ' The update is the only write in this method and runs without a transaction.
            returnValue = AdDataAccessComponent.Update(adOptions)
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
            reqLoanApp = Nothing
        End Try
        Return returnValue   ' if 0 then updation failed
    End Function
    ''' <summary>
    ''' Returns a request's status text only if the request belongs to the given login. A wrong
    ''' login or an unknown id returns Nothing; otherwise the first column of the first row is
    ''' returned.
    ''' </summary>
    Public Function GetLoanAppStatus(ByVal RequestId As Integer, ByVal LoginId As Integer) As String Implements IRequest.GetLoanAppStatus
        Dim adOptions As New AdDataAccessOptions
        Dim StatusText As String
        Try
            Dim sb As New Text.StringBuilder
            ' Both ids are Integers converted to text, so request 58 and login 7 give "where
            ' hd_Request.RequestId=58 and hd_Request.LoginId=7".
            sb.Append("SELECT hd_RequestStatus.StatusText FROM dbo.hd_RequestStatus INNER JOIN hd_Request ON dbo.hd_RequestStatus.RequestStatusId = dbo.hd_Request.RequestStatusId where hd_Request.RequestId=" & Convert.ToString(RequestId) & " and hd_Request.LoginId=" & Convert.ToString(LoginId) & "")
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.Query = sb.ToString
            Dim ds As DataSet = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
            If ds.Tables(0).Rows.Count > 0 Then
                StatusText = ds.Tables(0).Rows(0).Item(0).ToString()
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return StatusText
    End Function
    ''' <summary>
    ''' Returns the first table from pr_hd_RequestLoanApp for the request and login. The parameter
    ''' names here have no "@" prefix, unlike most calls in this class. Tables(0) throws
    ''' IndexOutOfRangeException if the procedure returns no table.
    ''' </summary>
    Public Function GetLoanAppDetails(ByVal RequestId As Integer, ByVal LoginId As Integer) As DataTable Implements IRequest.GetLoanAppDetails
        Dim adOptions As New AdDataAccessOptions
        Dim adDataset As DataSet
        Dim adDatatable As New DataTable
        Dim paramList As Dictionary(Of String, Object)
        Try
            adOptions.StoredProcedureName = "pr_hd_RequestLoanApp"
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            paramList = New Dictionary(Of String, Object)
            paramList.Add("p_RequestId", RequestId)
            paramList.Add("p_LoginId", LoginId)
            adOptions.StoredProcedureParamList = paramList
            adDataset = AdDataAccessComponent.Execute(adOptions)
            adDatatable = adDataset.Tables(0)
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
        End Try
        Return adDatatable
    End Function
    ''' <summary>
    ''' Deletes a loan application. It looks up RequestLoanAppId for the RequestId, then in one
    ''' transaction deletes the hd_RequestLoanApp row and then the hd_Request row, returning the
    ''' count reported by the second delete. Exceptions are caught and rolled back but not rethrown,
    ''' so a failed delete returns 0 instead of raising.
    ''' </summary>
    Public Function DeleteLoanApplication(ByVal RequestId As Integer) As Integer Implements IRequest.DeleteLoanApplication
        Dim sbquery As New Text.StringBuilder
        sbquery.Append("Select hdl.RequestLoanAppId from hd_RequestLoanApp hdl INNER JOIN hd_Request hdr ON hdl.RequestId=hdr.RequestId where hdr.RequestId=" & Convert.ToString(RequestId) & "")
        Dim chkAdoption As New AdDataAccessOptions
        chkAdoption.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString") 'gwt RequestLoanAppId according to the RequestId 
        chkAdoption.Query = sbquery.ToString
        Dim result1 As DataSet = AdDataAccessComponent.Select(chkAdoption.Query, chkAdoption.ConnectionInfo)
        Dim LoanAppId As Integer
        If (result1.Tables(0).Rows.Count > 0) Then
            LoanAppId = Convert.ToInt32(result1.Tables(0).Rows(0).Item(0).ToString())   'Get the Primary key for deletion
        End If
        Dim db As New Database("BankHoConnectionString")
        Dim adOptions As New AdDataAccessOptions
        Dim adDelOptionReq As New AdDataAccessOptions
        Dim adDelOptionLoanApp As New AdDataAccessOptions
        Dim reqLoanApp As New hd_RequestLoanApp
        Dim req As New hd_Request
        Dim retValue As Integer
        Using dbConnection As DbConnection = db.CreateConnection()
            dbConnection.Open()
            Dim transaction As DbTransaction = dbConnection.BeginTransaction()
            Try
                reqLoanApp.RequestLoanAppId = New Nullable(Of Integer)(LoanAppId)
                adDelOptionLoanApp.Entity = reqLoanApp
                adDelOptionLoanApp.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adDelOptionLoanApp.Transaction = transaction
                ' The child row is deleted first, so no hd_RequestLoanApp row is left referring to
                ' a removed hd_Request.
                AdDataAccessComponent.Delete(adDelOptionLoanApp)

                req.RequestId = New Nullable(Of Integer)(RequestId)
                adDelOptionReq.Entity = req
                adDelOptionReq.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adDelOptionReq.Transaction = transaction
                ' Only the parent delete's count becomes the result; the child delete's count is
                ' not kept.
                Dim deletedCount As Integer = AdDataAccessComponent.Delete(adDelOptionReq)

                transaction.Commit()
                retValue = deletedCount
            Catch ex As Exception
                transaction.Rollback()
            Finally
                adDelOptionReq = Nothing
                adDelOptionLoanApp = Nothing
                transaction = Nothing
                reqLoanApp = Nothing
                req = Nothing
            End Try
        End Using
        Return retValue
    End Function
#End Region

#Region "Get All Request"
    ''' <summary>
    ''' Lists all requests of a login, newest first, with a display label built in SQL: RequestId 42
    ''' whose type text is T becomes "[42] - T". The Integer login id is formatted into the WHERE
    ''' clause.
    ''' </summary>
    Public Function GetAllRequestByLoginId(ByVal loginId As Integer) As DataSet Implements IRequest.GetAllRequestByLoginId

        Dim ds As DataSet
        Try
            Dim query As New Text.StringBuilder()
            ' CONVERT(VARCHAR, ...) turns the numeric RequestId into text so it can be joined with
            ' the brackets and the type name.
            query.Append("SELECT  ( '[' + CONVERT(VARCHAR, hid.RequestId) + ']' + ' - ' + hdt.RequestType )")
            query.Append("AS RequestType, hid.RequestId FROM hd_Request hid INNER JOIN hd_RequestType hdt ")
            query.AppendFormat("ON hid.RequestType = hdt.RequestTypeId WHERE hid.LoginId = {0} ORDER By RequestId DESC", loginId)
            Dim adOptions As New AdDataAccessOptions

            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.Query = query.ToString()
            ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)

        Catch ex As Exception
            Throw ex
        End Try
        Return ds
    End Function

    Public Function GetRequestDetailsByRequestId(ByVal Requestd As Integer) As DataSet Implements IRequest.GetRequestDetailsByRequestId

        Dim ds As DataSet


        Try
            Dim adOptions As New AdDataAccessOptions


            adOptions.StoredProcedureName = "pr_hd_GetRequestDetailsById"
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")

            Dim paramList As New Dictionary(Of String, Object)
            paramList.Add("p_requestId", Requestd)

            adOptions.StoredProcedureParamList = paramList
            ds = AdDataAccessComponent.Execute(adOptions)
            If Not String.IsNullOrEmpty(paramList("@error").ToString()) Then
                Throw New ApplicationException(paramList("@error").ToString())
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return ds

    End Function
#End Region

#Region "AccountStatement"
    ''' <summary>
    ''' Files an account-statement request. Pr_c_chkAccountReq first checks for a request by the
    ''' same login and account for the same dates, and any row returns 0. Otherwise hd_Request and
    ''' hd_RequestAccountStatement are inserted in one transaction, the second carrying the new
    ''' RequestId, FromDate and ToDate. The new RequestId is returned. The signature puts ToDate
    ''' before FromDate, so positional callers must pass ToDate first.
    ''' </summary>
    Public Function SaveAccountSatementRequest(ByVal loginId As Integer, ByVal orgElementId As Integer, ByVal AccountId As Integer, ByVal ToDate As Date, ByVal FromDate As Date) As Integer Implements IRequest.SaveAccountSatementRequest

        Dim strQuery As New Text.StringBuilder()
        Dim adOptions As New AdDataAccessOptions
        Dim returnValue As Integer

        Try
            adOptions.StoredProcedureName = "Pr_c_chkAccountReq"
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            Dim statementRequestParamList As New Dictionary(Of String, Object)
            statementRequestParamList.Add("@p_loginId", loginId)
            statementRequestParamList.Add("@p_AccountId", AccountId)
            statementRequestParamList.Add("@p_FromDate", FromDate)
            statementRequestParamList.Add("@p_ToDate", ToDate)

            adOptions.StoredProcedureParamList = statementRequestParamList

            Dim result As DataSet = AdDataAccessComponent.Execute(adOptions)
            returnValue = 0
            ' Any row from the check counts as an existing request, so the method keeps
            ' returnValue at 0 and skips the inserts.
            If ((result.Tables(0).Rows.Count > 0)) Then
                returnValue = 0
            Else


                Dim db As New Database("BankHoConnectionString")
                Dim reqAccStatement As New hd_Request
                Dim reqAccStat As New hd_RequestAccountStatement


                Using dbConnection As DbConnection = db.CreateConnection()
                    dbConnection.Open()
                    Dim transaction As DbTransaction = dbConnection.BeginTransaction()
                    Try

                        reqAccStatement.RequestDateTime = New Nullable(Of Date)(DateTime.Now)
                        reqAccStatement.RequestStatusId = New Nullable(Of Integer)(Request.eRequestStatus.Account_Statement_Pending)
                        reqAccStatement.RequestType = New Nullable(Of Integer)(Request.eRequestType.Account_Statement)
                        reqAccStatement.AccountId = New Nullable(Of Integer)(AccountId)
                        reqAccStatement.LoginId = New Nullable(Of Integer)(loginId)
                        reqAccStatement.OrgElementId = New Nullable(Of Integer)(orgElementId)
                        adOptions.Entity = reqAccStatement
                        adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                        adOptions.CommandTimeout = 10000
                        adOptions.Transaction = transaction
                        AdDataAccessComponent.Insert(adOptions)
                        ' The generated key of the hd_Request insert is captured before
                        ' adOptions.Entity is switched to the statement row.
                        Dim retVal As Integer = adOptions.NewPkValue

                        reqAccStat.RequestId = New Nullable(Of Integer)(retVal)
                        reqAccStat.FromDate = New Nullable(Of Date)(FromDate)
                        reqAccStat.ToDate = New Nullable(Of Date)(ToDate)
                        adOptions.Entity = reqAccStat
                        adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                        adOptions.CommandTimeout = 10000
                        adOptions.Transaction = transaction
                        AdDataAccessComponent.Insert(adOptions)
                        transaction.Commit()
                        ' returnValue is set only after Commit, so a rollback leaves it at 0
                        ' before the rethrow.
                        returnValue = retVal
                    Catch ex As Exception
                        transaction.Rollback()
                        Throw ex
                    Finally
                        transaction = Nothing
                        adOptions = Nothing
                        reqAccStatement = Nothing
                        reqAccStat = Nothing
                    End Try
                End Using
            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return returnValue
    End Function
#End Region

#Region "EMIChart"
    ''' <summary>
    ''' Runs Pr_c_EMIChart with the open date, amount, rate, installment and period and returns its
    ''' DataSet. The parameter names carry neither an "@" nor a "p_" prefix.
    ''' </summary>
    Public Function GetEMIChart(ByVal AccountOpenDate As Date, ByVal LoanAmount As Double, ByVal RateofInterest As Double, ByVal InstallmentAmount As Double, ByVal Period As Integer) As DataSet Implements IRequest.GetEMIChart

        Dim adOptions As New AdDataAccessOptions
        Dim sds As DataSet
        Dim paramList As Dictionary(Of String, Object)

        Try
            adOptions.StoredProcedureName = "Pr_c_EMIChart"
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            paramList = New Dictionary(Of String, Object)
            paramList.Add("AccountOpenDate", AccountOpenDate)
            paramList.Add("LoanAmount", LoanAmount)
            paramList.Add("RateofInterest", RateofInterest)
            paramList.Add("InstallmentAmount", InstallmentAmount)
            paramList.Add("Period", Period)
            adOptions.StoredProcedureParamList = paramList
            sds = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
        End Try
        Return sds
    End Function
#End Region

#Region "FD And RD Recknor"

    ''' <summary>
    ''' Works in two modes. With showAvailScheme, the amount, period, unit, date and extra rate go
    ''' to pr_b_GetSchemeByAmountAndPeriod, whose DataSet is returned as is. Otherwise
    ''' pr_b_RdFdReadyRecknor_V3 is called, and the method builds a one-row table from its interest
    ''' and maturity output values.
    ''' </summary>
    Public Function GetFDRecknor(ByVal interestCalcMethod As Integer?, ByVal amount As Decimal, ByVal depositDate As Date, ByVal period As Integer, ByVal periodUnit As Integer, ByVal interestRate As Decimal, _
                                 ByVal extraInterestRate As Decimal, ByVal showAvailScheme As Boolean, ByVal repaymentFreq As Integer, ByVal compoundingFreq As Integer) As DataSet Implements IRequest.GetFDRecknor

        Dim ds As New DataSet
        Dim dt As New DataTable
        ' DataColumnCollection.Add(name) creates columns of type String, so interest and maturity
        ' are returned as text, not numbers.
        dt.Columns.Add("InterestAmount")
        dt.Columns.Add("MaturityAmount")

        Dim adOptions As New AdDataAccessOptions

        Try
            If showAvailScheme = True Then
                adOptions.StoredProcedureName = "pr_b_GetSchemeByAmountAndPeriod"
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                Dim paramlist As New Dictionary(Of String, Object)
                paramlist.Add("p_DepositAmount", amount)
                paramlist.Add("p_DepositPeriod", period)
                paramlist.Add("p_PeriodUnit", periodUnit)
                paramlist.Add("p_DepositDate", depositDate)
                paramlist.Add("p_ExtraInterestRate", extraInterestRate)
                ' p_isFd is 1 here and 0 in GetRDRecknor, which calls the same procedure.
                paramlist.Add("p_isFd", 1)
                adOptions.StoredProcedureParamList = paramlist
                ds = AdDataAccessComponent.Execute(adOptions)
            Else
                adOptions.StoredProcedureName = "pr_b_RdFdReadyRecknor_V3"
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                Dim paramlist As New Dictionary(Of String, Object)
                paramlist.Add("p_accountTypeCode", 75)  'account type code for fd is 75
                paramlist.Add("p_Amount", amount)
                paramlist.Add("p_InterestRate", interestRate)
                paramlist.Add("p_Period", period)
                paramlist.Add("p_PeriodUnit", periodUnit)
                ' interestCalcMethod is an Integer?. A value without content is placed in the
                ' dictionary as Nothing.
                paramlist.Add("p_CalculationMethod", interestCalcMethod)
                paramlist.Add("p_PaymentFrequency", repaymentFreq)
                paramlist.Add("p_CompoundingFrequency", compoundingFreq)
                adOptions.StoredProcedureParamList = paramlist
                AdDataAccessComponent.Execute(adOptions)

                Dim dr As DataRow = dt.NewRow()
                ' These output keys were never added here. Dictionary's indexer throws
                ' KeyNotFoundException for a missing key, so both reads depend on Execute adding
                ' the procedure's outputs to paramlist.
                dr("InterestAmount") = paramlist("@p_out_InterestAmount").ToString()
                dr("MaturityAmount") = paramlist("@p_out_MaturityAmount").ToString()
                dt.Rows.Add(dr)
                ds.Tables.Add(dt)
            End If
            Return ds
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
        End Try
    End Function

    ''' <summary>
    ''' RD version of GetFDRecknor. The scheme branch sends p_isFd = 0. The calculation branch sends
    ''' account type "rd" and calculation method 0, and returns only the maturity output in a
    ''' one-row String column.
    ''' </summary>
    Public Function GetRDRecknor(ByVal amount As Decimal, ByVal depositDate As Date, ByVal period As Integer, ByVal periodUnit As Integer, ByVal interestRate As Decimal, _
                                 ByVal extraInterestRate As Decimal, ByVal showAvailScheme As Boolean) As DataSet Implements IRequest.GetRDRecknor

        Dim ds As New DataSet
        Dim dt As New DataTable
        dt.Columns.Add("MaturityAmount")

        Dim adOptions As New AdDataAccessOptions

        Try
            If showAvailScheme = True Then
                adOptions.StoredProcedureName = "pr_b_GetSchemeByAmountAndPeriod"
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                Dim paramlist As New Dictionary(Of String, Object)
                paramlist.Add("p_DepositAmount", amount)
                paramlist.Add("p_DepositPeriod", period)
                paramlist.Add("p_PeriodUnit", periodUnit)
                paramlist.Add("p_DepositDate", depositDate)
                paramlist.Add("p_ExtraInterestRate", extraInterestRate)
                paramlist.Add("p_isFd", 0)
                adOptions.StoredProcedureParamList = paramlist
                ds = AdDataAccessComponent.Execute(adOptions)
            Else
                adOptions.StoredProcedureName = "pr_b_RdFdReadyRecknor_V3"
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                Dim paramlist As New Dictionary(Of String, Object)
                paramlist.Add("p_accountTypeCode", "rd")  'account type code for rd is "rd"
                paramlist.Add("p_Amount", amount)
                paramlist.Add("p_InterestRate", interestRate)
                paramlist.Add("p_Period", period)
                paramlist.Add("p_PeriodUnit", periodUnit)
                paramlist.Add("p_CalculationMethod", 0)
                adOptions.StoredProcedureParamList = paramlist
                Dim result As DataSet = AdDataAccessComponent.Execute(adOptions)

                Dim dr As DataRow = dt.NewRow()
                ' The maturity figure is taken from the output entry in paramlist, not from a
                ' table in the returned DataSet.
                dr("MaturityAmount") = paramlist("@p_out_MaturityAmount").ToString()
                dt.Rows.Add(dr)
                ds.Tables.Add(dt)
            End If
            Return ds
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
        End Try
    End Function
#End Region

#Region "Amortization Chart"
    ''' <summary>
    ''' Builds a repayment schedule through pr_b_getRepaySch. installmentAmount is forwarded only
    ''' for methods 1037, 1038 and 1039, each under a different parameter name. For any other method
    ''' it is not sent at all.
    ''' </summary>
    Public Function GetAmortizationChart_IBL(ByVal method As Integer, ByVal installmentAmount As Decimal, ByVal noOfInstal As Integer, ByVal principleRepaymentFrequency As Integer, ByVal interestRepaymentFrequency As Integer, ByVal compoundingFrequency As Integer, ByVal amount As Decimal, ByVal disbrushmentDate As Date, ByVal firstInstallmentDate As Date, ByVal firstInterestInstallmentDate As Date, ByVal loanPeriod As Double, ByVal loanPeriodUnit As Integer, ByVal interestRate As Double) As DataSet Implements IRequest.GetAmortizationChart_IBL

        Dim sds As New DataSet

        Dim adOptions As New AdDataAccessOptions
        Try
            adOptions.StoredProcedureName = "pr_b_getRepaySch"
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.StoredProcedureParamList = New Dictionary(Of String, Object)

            adOptions.StoredProcedureParamList.Add("@p_method", method)
            adOptions.StoredProcedureParamList.Add("@p_noOfInstl", noOfInstal)
            adOptions.StoredProcedureParamList.Add("@p_PrinRepayFreq", principleRepaymentFrequency)
            adOptions.StoredProcedureParamList.Add("@p_IntRepayFreq", interestRepaymentFrequency)
            adOptions.StoredProcedureParamList.Add("@p_CompFreq", compoundingFrequency)
            adOptions.StoredProcedureParamList.Add("@p_amount", amount)
            adOptions.StoredProcedureParamList.Add("@p_disbDate", disbrushmentDate)
            adOptions.StoredProcedureParamList.Add("@p_firstInstDate", firstInstallmentDate)
            adOptions.StoredProcedureParamList.Add("@p_firstIntInstDate", firstInterestInstallmentDate)
            ' loanPeriod is a Double sent as text. Double.ToString uses the current culture, so
            ' 12.5 can become "12.5" or "12,5" depending on the server's settings.
            adOptions.StoredProcedureParamList.Add("@p_period", loanPeriod.ToString())
            adOptions.StoredProcedureParamList.Add("@p_periodUnit", loanPeriodUnit)
            adOptions.StoredProcedureParamList.Add("@p_rate", interestRate)

            ' Example: method 1038 with installmentAmount 5000 adds @p_saleValue = 5000, and
            ' neither @p_totalInterest nor @p_rentalAmount is present.
            If method = 1037 Then
                adOptions.StoredProcedureParamList.Add("@p_totalInterest", installmentAmount)
            End If
            If method = 1038 Then
                adOptions.StoredProcedureParamList.Add("@p_saleValue", installmentAmount)
            End If
            If method = 1039 Then
                adOptions.StoredProcedureParamList.Add("@p_rentalAmount", installmentAmount)
            End If

            sds = AdDataAccessComponent.Execute(adOptions)

        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing

        End Try
        Return sds
    End Function

    ''' <summary>
    ''' Uses the same procedure and builds the same parameters as GetAmortizationChart_IBL; the two
    ''' differ only in the interface member they implement.
    ''' </summary>
    Public Function GetAmortizationChart(ByVal method As Integer, ByVal installmentAmount As Decimal, ByVal noOfInstal As Integer, ByVal principleRepaymentFrequency As Integer, ByVal interestRepaymentFrequency As Integer, ByVal compoundingFrequency As Integer, ByVal amount As Decimal, ByVal disbrushmentDate As Date, ByVal firstInstallmentDate As Date, ByVal firstInterestInstallmentDate As Date, ByVal loanPeriod As Double, ByVal loanPeriodUnit As Integer, ByVal interestRate As Double) As DataSet Implements IRequest.GetAmortizationChart

        Dim sds As New DataSet

        Dim adOptions As New AdDataAccessOptions
        Try
            adOptions.StoredProcedureName = "pr_b_getRepaySch"
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.StoredProcedureParamList = New Dictionary(Of String, Object)

            adOptions.StoredProcedureParamList.Add("@p_method", method)
            adOptions.StoredProcedureParamList.Add("@p_noOfInstl", noOfInstal)
            adOptions.StoredProcedureParamList.Add("@p_PrinRepayFreq", principleRepaymentFrequency)
            adOptions.StoredProcedureParamList.Add("@p_IntRepayFreq", interestRepaymentFrequency)
            adOptions.StoredProcedureParamList.Add("@p_CompFreq", compoundingFrequency)
            adOptions.StoredProcedureParamList.Add("@p_amount", amount)
            adOptions.StoredProcedureParamList.Add("@p_disbDate", disbrushmentDate)
            adOptions.StoredProcedureParamList.Add("@p_firstInstDate", firstInstallmentDate)
            adOptions.StoredProcedureParamList.Add("@p_firstIntInstDate", firstInterestInstallmentDate)
            adOptions.StoredProcedureParamList.Add("@p_period", loanPeriod.ToString())
            adOptions.StoredProcedureParamList.Add("@p_periodUnit", loanPeriodUnit)
            adOptions.StoredProcedureParamList.Add("@p_rate", interestRate)

            If method = 1037 Then
                adOptions.StoredProcedureParamList.Add("@p_totalInterest", installmentAmount)
            End If
            If method = 1038 Then
                adOptions.StoredProcedureParamList.Add("@p_saleValue", installmentAmount)
            End If
            If method = 1039 Then
                adOptions.StoredProcedureParamList.Add("@p_rentalAmount", installmentAmount)
            End If

            sds = AdDataAccessComponent.Execute(adOptions)

        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing

        End Try
        Return sds
    End Function

    Public Function GetAmortizationChart_Urban(ByVal method As Integer, ByVal ExpiryDate As Date, ByVal InterestCompoundingFrequency As Integer, ByVal InstallmentAppliedFrequency As Integer, ByVal amount As Decimal, ByVal disbrushmentDate As Date, ByVal firstInstallmentDate As Date, ByVal loanPeriod As Double, ByVal interestRate As Double) As System.Data.DataSet Implements IRequest.GetAmortizationChart_Urban
        Dim sds As New DataSet

        Dim adOptions As New AdDataAccessOptions
        Try
            adOptions.StoredProcedureName = "pr_c_LoanRepayment"
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.StoredProcedureParamList = New Dictionary(Of String, Object)

            adOptions.StoredProcedureParamList.Add("@p_emiCalculationType", method)
            adOptions.StoredProcedureParamList.Add("@p_interestCompoundingFrequency", InterestCompoundingFrequency)
            adOptions.StoredProcedureParamList.Add("@p_installmentApplicationFrequency", InstallmentAppliedFrequency)
            adOptions.StoredProcedureParamList.Add("@p_disbursedAmount", amount)
            adOptions.StoredProcedureParamList.Add("@p_disbursementDate", disbrushmentDate)
            adOptions.StoredProcedureParamList.Add("@p_firstInstallmentDate", firstInstallmentDate)
            adOptions.StoredProcedureParamList.Add("@p_periodInMonths", loanPeriod.ToString())
            adOptions.StoredProcedureParamList.Add("@p_interestRate", interestRate)
            adOptions.StoredProcedureParamList.Add("@p_expiryDate", ExpiryDate)


            sds = AdDataAccessComponent.Execute(adOptions)

        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing

        End Try
        Return sds


    End Function

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Runs a caller-built SELECT on the "BankHoConnectionString" connection. It returns True when
    ''' the first table has no rows and False when it has at least one, so False means a matching
    ''' request already exists.
    ''' </summary>
    Private Function IsRequestNotExist(ByVal query As String) As Boolean
        Dim adOptions As New AdDataAccessOptions
        Try
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.Query = query
            Dim result As DataSet = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
            If ((result.Tables(0).Rows.Count > 0)) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Finds pending loan requests (status 101) for a login and loan head. When requestid has a
    ''' value, that request is left out: UpdateLoanRequest passes its own id so the row being edited
    ''' is ignored, while SaveLoanRequest passes Nothing and checks all rows.
    ''' </summary>
    Private Function CheckCustomer(ByVal LoginId As Integer, ByVal LoanType As Integer, ByVal requestid As Integer?) As DataSet
        Dim adoptions As New AdDataAccessOptions
        Dim ds As DataSet
        Try
            Dim sb As New Text.StringBuilder
            ' VB's & operator turns the enum into its numeric text, so this clause reads
            ' "a1.RequestStatusId=101".
            sb.Append("Select a1.LoginId,a1.RequestStatusId,a2.LoanHeadId from hd_Request a1 INNER JOIN hd_RequestLoanApp a2 ON a1.RequestId=a2.RequestId where a1.LoginId=" & Convert.ToString(LoginId) & " and a1.RequestStatusId=" & Request.eRequestStatus.Loan_Application_Pending & " and a2.LoanHeadId=" & Convert.ToString(LoanType) & "")
            If (requestid.HasValue) Then
                ' Example: requestid 30 appends " AND a1.RequestId <> 30".
                sb.AppendFormat(" AND a1.RequestId <> {0}", requestid.Value)
            End If
            adoptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adoptions.Query = sb.ToString
            ds = AdDataAccessComponent.Select(adoptions.Query, adoptions.ConnectionInfo)

        Catch ex As Exception
            Throw ex
        Finally
            adoptions = Nothing
        End Try
        Return ds
    End Function


#End Region

#Region "FD Payment Schedule and Deposit Scheme"



    Public Function GetFDPayMentSchedule(ByVal calculationMethod As Integer, ByVal periodUnit As Integer, ByVal period As Integer, ByVal amount As Decimal, ByVal interestRate As Decimal, ByVal effectiveDate As DateTime, ByVal transferFrequency As Integer, ByVal paymentFrequency As Integer) As DataSet Implements IRequest.GetFDPayMentSchedule

        Dim ds As DataSet
        Dim adOptions As New AdDataAccessOptions

        Try
            adOptions.StoredProcedureName = "Pr_x_GenerateFDSchedule"
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.StoredProcedureParamList = New Dictionary(Of String, Object)
            adOptions.StoredProcedureParamList.Add("@p_calculationMethod", calculationMethod)
            adOptions.StoredProcedureParamList.Add("@p_periodType", periodUnit)
            adOptions.StoredProcedureParamList.Add("@p_period", period)
            adOptions.StoredProcedureParamList.Add("@p_amount", amount)
            adOptions.StoredProcedureParamList.Add("@p_interestRate", interestRate)
            adOptions.StoredProcedureParamList.Add("@p_effectiveDate", effectiveDate)
            adOptions.StoredProcedureParamList.Add("@p_transferFrequency", transferFrequency)
            adOptions.StoredProcedureParamList.Add("@p_paymentFrequency", paymentFrequency)
            adOptions.StoredProcedureParamList.Add("@p_showRecord", 1)
            adOptions.StoredProcedureParamList.Add("@p_Out_InterestAmount", 0)
            adOptions.StoredProcedureParamList.Add("@error", String.Empty)

            ds = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Returns either a scheme list or one scheme's profit-share frequency, depending on value.
    ''' value is a String compared with the number 0, so VB converts it to a number first. "0" or
    ''' "00" take the list branch, any other number takes the lookup branch, and non-numeric text
    ''' throws InvalidCastException.
    ''' </summary>
    Public Function GetDepositScheme(ByVal value As String) As DataSet Implements IRequest.GetDepositScheme

        Dim ds As DataSet
        Try
            'if passed scheme id is 0 then all cumulative schemes are returned in the dataset
            If (value = 0) Then
                Dim sb As New Text.StringBuilder
                sb.Append("select DepositSchemeId,schemeName , ProfitShareFrequency,InterestCalculationMethod ")
                sb.Append("from d_depositscheme  where ProductPrinciple IN (1412,1413) AND profitsharefrequency IS NOT Null ")
                Dim adOptions As New AdDataAccessOptions
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.Query = sb.ToString
                ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
                Return ds
            Else
                Dim sb As New Text.StringBuilder
                ' Convert.ToInt64 parses the text again, so "15" becomes "DepositSchemeId =15" in
                ' the SQL.
                sb.Append("select ProfitShareFrequency from d_depositscheme  where DepositSchemeId =" & Convert.ToInt64(value) & "")
                Dim adOptions As New AdDataAccessOptions
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.Query = sb.ToString
                ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
                Return ds
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "GetLoan"
    ''' <summary>
    ''' Returns scheme names, ids and calculation type ids for the listed calculation types by
    ''' joining p_scheme to p_schemedetails. A scheme appears once for each matching detail row.
    ''' </summary>
    Public Function GetloanScheme() As DataSet Implements IRequest.GetloanScheme
        Dim ds As DataSet
        Try
            Dim sb As New Text.StringBuilder
            sb.Append("select a.name,a.schemeid,b.calculationtypeid from p_scheme  a inner join p_schemedetails b on (a.schemeid =b.schemeid) where calculationtypeid IN(1031,1033,1036 ,1037,1038,1039)")
            Dim adOptions As New AdDataAccessOptions
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.Query = sb.ToString
            ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
        Catch ex As Exception
            Throw ex

        End Try
        Return ds
    End Function
#End Region

#Region "Show All Request"

    ''' <summary>
    ''' Returns the RequestType of one request. ReqID is parsed with Convert.ToInt64, so non-numeric
    ''' text throws FormatException before any query is sent, and "58" becomes "RequestId =58".
    ''' </summary>
    Public Function GetAllRequestType(ByVal ReqID As String) As DataSet Implements IRequest.GetAllRequestType
        Dim ds As DataSet
        Try

            Dim sb As New Text.StringBuilder
            sb.Append("SELECT Requesttype FROM dbo.hd_Request where  RequestId =" & Convert.ToInt64(ReqID) & "")
            Dim adOptions As New AdDataAccessOptions
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.Query = sb.ToString
            ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)

        Catch ex As Exception
            Throw ex
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Mode 0 returns the fund-transfer request row with its status text. Any other Mode returns
    ''' the display labels ("number - head name") of the two given accounts. ReqID is used only for
    ''' Mode 0, and the account ids only otherwise.
    ''' </summary>
    Public Function GetFundTransferRequest(ByVal ReqID As String, ByVal AccountIDOne As Integer, ByVal AccountIDTwo As Integer, ByVal Mode As Integer) As DataSet Implements IRequest.GetFundTransferRequest
        Dim ds As DataSet
        Try
            If Mode = 0 Then
                Dim sb As New Text.StringBuilder
                ' The AccountId column comes back under the alias 'rf.CreditAccountNo', a name
                ' that contains a dot, so consumers must read the column by that exact text.
                sb.Append(" SELECT rf.RequestFundTransferId,rf.RequestId,rf.AccountId 'rf.CreditAccountNo',rf.TransferAccountId ,	rf.amount,	rf.PaymentOptionId,rf.FrequencyPeriod,rf.SchedulePaymentDays , rf.NoOfPayments,rf.startdate,rs.StatusText FROM hd_RequestFundTransfer rf INNER JOIN hd_Request r ON r.RequestId = rf.RequestId INNER JOIN  hd_RequestStatus rs ON r.RequestStatusId = rs.RequestStatusId where rf.RequestId =" & Convert.ToInt64(ReqID) & "")
                Dim adOptions As New AdDataAccessOptions
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.Query = sb.ToString
                ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)

            Else
                Dim sb As New Text.StringBuilder
                sb.AppendFormat("SELECT a.AccountId, a.AccountNumberForDisplay + ' - ' + ah.HeadName FROM dbo.b_Account a INNER                              JOIN dbo.g_AccountHead ah ON ah.AccountHeadId =a.AccountHeadId WHERE accountId IN ({0},{1})", AccountIDOne, AccountIDTwo)

                Dim adOptions As New AdDataAccessOptions
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.Query = sb.ToString
                ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Returns the loan request's head name, amount, period, expiry, status text and officer remark
    ''' for one RequestId. The id text is parsed with Convert.ToInt64 first.
    ''' </summary>
    Public Function GetLoanDetailsRequest(ByVal ReqID As String) As DataSet Implements IRequest.GetLoanDetailsRequest
        Dim ds As DataSet
        Try
            Dim sb As New Text.StringBuilder
            sb.Append("SELECT gh.HeadName,rl.LoanAmount,rl.PeriodInMonths,rl.ExpiryDate,rs.StatusText,r.RemarkByBankOfficer FROM  hd_RequestLoanApp rl INNER JOIN dbo.g_AccountHead gh ON gh.AccountHeadId = rl.LoanHeadId INNER JOIN hd_Request r ON r.RequestId = rl.RequestId  INNER JOIN  hd_RequestStatus rs ON r.RequestStatusId = rs.RequestStatusId  where rl.RequestId =" & Convert.ToInt64(ReqID) & "")
            Dim adOptions As New AdDataAccessOptions
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.Query = sb.ToString
            ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)

        Catch ex As Exception
            Throw ex
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Mode 0 returns the statement request with its period, its status text exposed as
    ''' RequestDetails ('' when null), and the officer remark. Any other Mode returns the display
    ''' label of AccountId.
    ''' </summary>
    Public Function GetAccountstatementDetails(ByVal ReqID As String, ByVal Mode As Integer, ByVal AccountId As Integer) As DataSet Implements IRequest.GetAccountstatementDetails
        Dim ds As DataSet
        Try
            If Mode = 0 Then

                Dim sb As New Text.StringBuilder

                sb.Append("SELECT r.AccountId,rs.RequestId,rs.FromDate,rs.ToDate, isnull(hrs.StatusText,'') 'RequestDetails',r.RemarkByBankOfficer FROM hd_RequestAccountStatement Rs INNER JOIN dbo.hd_Request r ON r.RequestId= rs.RequestId INNER JOIN  hd_RequestStatus hrs ON r.RequestStatusId = hrs.RequestStatusId where rs.RequestId =" & Convert.ToInt64(ReqID) & "")

                Dim adOptions As New AdDataAccessOptions
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.Query = sb.ToString
                ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)

            Else

                Dim sb As New Text.StringBuilder
                sb.Append("SELECT a.AccountId, a.AccountNumberForDisplay + ' - ' + ah.HeadName " +
                                            "FROM dbo.b_Account a INNER" +
                                           " JOIN dbo.g_AccountHead ah ON ah.AccountHeadId " +
                                            "=a.AccountHeadId WHERE accountId =" & AccountId & "")
                Dim adOptions As New AdDataAccessOptions
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.Query = sb.ToString
                ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return ds
    End Function
    'Added on 10/6/2014
    Public Function GetStopPaymentDetails(ByVal ReqID As String, ByVal Mode As Integer, ByVal AccountId As Integer) As DataSet Implements IRequest.GetStopPaymentDetails
        Dim ds As DataSet
        Try
            If Mode = 0 Then
                Dim sb As New Text.StringBuilder
                sb.Append("SELECT rs.RequestStopPaymentId,rs.RequestId,rs.AccountId,rs.ChequeNumber,rs.ChequeBookNumber,rs.ChequeDate,rs.ChequeIssuedTo,rs.ChequeAmount ,hrs.StatusText,r.RemarkByBankOfficer FROM hd_RequestStopPayment rs INNER JOIN dbo.hd_Request r ON r.RequestId = rs.RequestId INNER JOIN  hd_RequestStatus hrs ON r.RequestStatusId = hrs.RequestStatusId where rs.RequestId =" & Convert.ToInt64(ReqID) & "")
                Dim adOptions As New AdDataAccessOptions
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.Query = sb.ToString
                ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
            Else
                Dim sb As New Text.StringBuilder
                sb.Append("SELECT a.AccountId, a.AccountNumberForDisplay + ' - ' + ah.HeadName " +
                                            "FROM dbo.b_Account a INNER" +
                                           " JOIN dbo.g_AccountHead ah ON ah.AccountHeadId " +
                                            "=a.AccountHeadId WHERE accountId =" & AccountId & "")
                Dim adOptions As New AdDataAccessOptions
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.Query = sb.ToString
                ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)

            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Same as GetStopPaymentDetails, except that Mode 0 also returns rs.ChequeBookChoice.
    ''' </summary>
    Public Function GetStopPaymentDetails_IBL(ByVal ReqID As String, ByVal Mode As Integer, ByVal AccountId As Integer) As DataSet Implements IRequest.GetStopPaymentDetails_IBL
        Dim ds As DataSet
        Try
            If Mode = 0 Then
                Dim sb As New Text.StringBuilder
                sb.Append("SELECT rs.RequestStopPaymentId,rs.RequestId,rs.AccountId,rs.ChequeNumber,rs.ChequeBookNumber,rs.ChequeDate,rs.ChequeIssuedTo,rs.ChequeAmount ,hrs.StatusText,r.RemarkByBankOfficer ,rs.ChequeBookChoice FROM hd_RequestStopPayment rs INNER JOIN dbo.hd_Request r ON r.RequestId = rs.RequestId INNER JOIN  hd_RequestStatus hrs ON r.RequestStatusId = hrs.RequestStatusId where rs.RequestId =" & Convert.ToInt64(ReqID) & "")
                Dim adOptions As New AdDataAccessOptions
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.Query = sb.ToString
                ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
            Else
                Dim sb As New Text.StringBuilder
                sb.Append("SELECT a.AccountId, a.AccountNumberForDisplay + ' - ' + ah.HeadName " +
                                            "FROM dbo.b_Account a INNER" +
                                           " JOIN dbo.g_AccountHead ah ON ah.AccountHeadId " +
                                            "=a.AccountHeadId WHERE accountId =" & AccountId & "")
                Dim adOptions As New AdDataAccessOptions
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.Query = sb.ToString
                ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)

            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' value "0" returns all login text rows. "1" or "2" with a non-empty heading returns that
    ''' heading's subtexts. Any other combination reaches End Function and returns Nothing. Single
    ''' quotes in value1 are doubled so the heading stays inside the SQL literal. The "1" and "2"
    ''' branches differ only in the letter case of SPACE.
    ''' </summary>
    Public Function GetloginHeaderText1(ByVal value As String, ByVal value1 As String) As DataSet Implements IRequest.GetloginHeaderText1
        Try
            Dim sb As New Text.StringBuilder
            Dim adOptions As New AdDataAccessOptions
            If (value = "0") Then
                sb.Append("select * from hd_LoginText")
                adOptions.Query = sb.ToString
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                Return AdDataAccessComponent.Select(adOptions)
            ElseIf ((value = "1" AndAlso Not String.IsNullOrEmpty(value1))) Then
                ' '*'+SPACE(4)+subtext turns a subtext "abc" into "*    abc" in the subtext
                ' column.
                sb.Append("select '*'+SPACE (4)+lts.subtext subtext  from hd_LoginText_Subtext lts ")
                sb.Append("INNER join dbo.hd_LoginText lt ON lt.LoginTextId=lts.LoginTextId where lt.Heading='" & value1.Replace("'", "''") & "'")
                adOptions.Query = sb.ToString
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                Return AdDataAccessComponent.Select(adOptions)
            ElseIf ((value = "2" AndAlso Not String.IsNullOrEmpty(value1))) Then
                sb.Append("select '*'+space(4)+lts.subtext subtext from hd_LoginText_Subtext lts ")
                sb.Append("INNER join dbo.hd_LoginText lt ON lt.LoginTextId=lts.LoginTextId where lt.Heading='" & value1.Replace("'", "''") & "'")
                adOptions.Query = sb.ToString
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                Return AdDataAccessComponent.Select(adOptions)

            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns every WorkingDate row of b_WorkingDate whose DayEndFlag is 0.
    ''' </summary>
    Public Function GetWorkingDate() As System.Data.DataSet Implements IRequest.GetWorkingDate
        Dim sb As New Text.StringBuilder
        Dim adOptions As New AdDataAccessOptions
        Try
            sb.Append("SELECT WorkingDate FROM dbo.b_WorkingDate  WHERE DayEndFlag =0")
            adOptions.Query = sb.ToString
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            Return AdDataAccessComponent.Select(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "Stop Payments"
    ''' <summary>
    ''' Returns cheque-range details for an account from pr_hd_GetRangeofChequeDetails on the
    ''' org-specific connection.
    ''' </summary>
    Public Function GetRangeCheckbook_IBL(ByVal AccountID As Integer, ByVal orgElementId As Integer) As DataSet Implements IRequest.GetRangeCheckbook_IBL
        Dim ds As DataSet
        Dim _ConnectionString As String = ""
        _ConnectionString = AppGlobal.GetConnectionString(orgElementId)
        Dim adOptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim ParamlistThree As New Dictionary(Of String, Object)
        Try
            adOptions.StoredProcedureName = "pr_hd_GetRangeofChequeDetails"
            adOptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            paramList.Add("@P_AccountID", AccountID)
            adOptions.StoredProcedureParamList = paramList
            ds = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Range-aware version of SaveStopPaymentRequest. The duplicate check also sends the choose
    ''' option, the cheque-book detail id and the in-range cheque numbers. The insert also sends the
    ''' book choice, the cheque-number list, the range bounds, a range remark, the in-range numbers
    ''' and the detail id. It returns 0 for a duplicate or an empty result, and otherwise the new
    ''' RequestId from the first row.
    ''' </summary>
    Public Function SaveStopPaymentRequest_IBL(ByVal loginId As Integer, ByVal orgElementId As Integer, ByVal AccountId As Integer, ByVal chequeNo As Integer, ByVal chqueDate As DateTime, ByVal issuedTo As String, ByVal amount As Decimal, ByVal remarks As String, ByVal ChequeBookNumber As Integer, ByVal ChoiceNo As Integer, ByVal chequeNumbers As String, ByVal fromRange As String, ByVal toRange As String, ByVal RangeRemark As String, ByVal ChequeNumbersInRange As String, ByVal ChequeBookDetailId As String, ByVal ChooseOption As Integer) As Integer Implements IRequest.SaveStopPaymentRequest_IBL
        Dim adOptionsCheck As New AdDataAccessOptions
        Dim adOptions As New AdDataAccessOptions
        Dim paramListCheck As New Dictionary(Of String, Object)
        Dim paramList As New Dictionary(Of String, Object)
        Dim intReqId As Integer = 0
        Dim ds As DataSet
        Try
            adOptionsCheck.StoredProcedureName = "Pr_c_CheckStopPaymentRequest"
            adOptionsCheck.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            paramListCheck.Add("@p_loginId", loginId)
            paramListCheck.Add("@p_AccountId", AccountId)
            paramListCheck.Add("@p_chequeNo", chequeNo)
            paramListCheck.Add("@p_ChequeBookNumber", ChequeBookNumber)
            paramListCheck.Add("@p_chqueDate", chqueDate)
            paramListCheck.Add("@p_amount", amount)
            paramListCheck.Add("@P_ChooseOption", ChooseOption)
            paramListCheck.Add("@P_ChequeBookDetailId", ChequeBookDetailId)
            paramListCheck.Add("@P_ChequeNumber", ChequeNumbersInRange)

            adOptionsCheck.StoredProcedureParamList = paramListCheck
            ds = AdDataAccessComponent.Execute(adOptionsCheck)
            If ds.Tables(0).Rows.Count > 0 Then
                intReqId = 0
            Else
                adOptions.StoredProcedureName = "pr_hd_SaveStopPaymentRequest"
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                paramList.Add("@p_AccountId", AccountId)

                paramList.Add("@p_LoginId", loginId)

                paramList.Add("@p_OrgElementId", orgElementId)
                paramList.Add("@p_RequestStatusId", Request.eRequestStatus.StopPaymentPending)
                paramList.Add("@p_RequestDateTime", Now())

                paramList.Add("@p_RequestDetails", remarks)
                paramList.Add("@p_RequestType", Request.eRequestType.StopPayment)

                paramList.Add("@p_ChequeNumber", chequeNo)
                paramList.Add("@p_ChequeBookNumber", ChequeBookNumber)
                paramList.Add("@p_ChequeDate", chqueDate)
                paramList.Add("@p_ChequeIssuedTo", issuedTo)
                paramList.Add("@p_ChequeAmount", amount)

                paramList.Add("@p_CreatedBy", loginId)
                paramList.Add("@p_CreatedOn", DateTime.Now)
                'Added on 11/2/2014
                paramList.Add("@p_CheckBookChoice", ChoiceNo)
                paramList.Add("@P_ChecknumberRange", chequeNumbers)
                paramList.Add("@P_FromRange", fromRange)
                paramList.Add("@P_ToRange", toRange)
                paramList.Add("@P_Remark", RangeRemark)
                paramList.Add("@p_ChecknumbeInRange", ChequeNumbersInRange)
                paramList.Add("@P_ChequeBookDetailId", ChequeBookDetailId)
                adOptions.StoredProcedureParamList = paramList
                ds = AdDataAccessComponent.Execute(adOptions)
                If ds.Tables(0).Rows.Count > 0 Then
                    intReqId = CType(ds.Tables(0).Rows(0)("RequestId").ToString, Integer)
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return intReqId
    End Function

    ''' <summary>
    ''' Returns the stop-payment range rows for a cheque-book detail id. The text is parsed with
    ''' Convert.ToInt64 first, so non-numeric input throws FormatException.
    ''' </summary>
    Public Function GetCheckDetailID(ByVal ChequeBookDetailId As String) As System.Data.DataSet Implements IRequest.GetCheckDetailID
        Dim adOptions As New AdDataAccessOptions
        Dim sb As New Text.StringBuilder
        Try
            sb.Append("SELECT * FROM hd_RequestStopPaymentRangeOfCheck  WHERE ChequeBookDetailId =" & Convert.ToInt64(ChequeBookDetailId) & "")
            adOptions.Query = sb.ToString
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            Return AdDataAccessComponent.Select(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the account, amendment date, LC number, officer remark and status text of one LC
    ''' amendment request by joining hd_Request, hd_requestlcamendment and hd_RequestStatus.
    ''' </summary>
    Public Function GetLCAmendmentRequestDetails(ByVal request_Id As Integer) As System.Data.DataSet Implements IRequest.GetLCAmendmentRequestDetails

        Dim dsreq As New DataSet
        Dim adoptions As New AdDataAccessOptions
        Dim sb As New Text.StringBuilder
        Try
            sb.Append(String.Format("SELECT hr.AccountId,slc.Amendmentdate,slc.lcapplicationno,hr.RemarkByBankOfficer,rs.statustext FROM dbo.hd_Request hr "))
            sb.Append("INNER JOIN hd_requestlcamendment slc ON hr.RequestId=slc.requestid ")
            sb.Append("INNER JOIN  hd_RequestStatus rs ON hr.RequestStatusId = rs.RequestStatusId ")
            ' request_Id is turned into text and formatted into the clause, so 58 gives "WHERE
            ' hr.RequestId = 58".
            sb.AppendFormat("WHERE hr.RequestId = {0}", Convert.ToString(request_Id))

            adoptions.Query = sb.ToString()
            adoptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            dsreq = AdDataAccessComponent.Select(adoptions)

        Catch ex As Exception
            Throw ex
        End Try
        Return dsreq

    End Function
    ''' <summary>
    ''' Runs pr_hd_StopPaymentRangeOfCheck for a request id. The empty dictionary assigned first is
    ''' replaced at once by paramList.
    ''' </summary>
    Public Function GetStopPaymentDetails_RangeOfCheck(ByVal requestid As Integer) As System.Data.DataSet Implements IRequest.GetStopPaymentDetails_RangeOfCheck
        Dim paramList As New Dictionary(Of String, Object)
        Dim dsReq As New DataSet
        Dim adOptions As New AdDataAccessOptions
        Try
            paramList.Add("@RequestId", requestid)
            adOptions.StoredProcedureName = "pr_hd_StopPaymentRangeOfCheck"
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.StoredProcedureParamList = New Dictionary(Of String, Object)
            adOptions.StoredProcedureParamList = paramList
            dsReq = AdDataAccessComponent.Execute(adOptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function
#End Region

#Region "Fund Transfer"
    Public Function SaveIntraBankFundTransfer(ByVal AccountId As Integer, ByVal userid As Integer, ByVal orgelementid As Integer, ByVal RequestStatus As String, ByVal RequestType As String, ByVal FundTransferType As Integer, ByVal uxBenAccNo As String, ByVal uxAmount As String, ByVal uxRemarks As String, ByVal FromAccountNumber As String, ByVal FromOrgElementId As Integer, ByVal ToOrgElementId As Integer) As Integer Implements IRequest.SaveIntraBankFundTransfer
        Try
            Dim dsReq As New DataSet
            Dim adOptions As New AdDataAccessOptions
            Dim paramlist As New Dictionary(Of String, Object)
            Dim retNewReqId As Integer = 0

            paramlist.Add("@p_AccountId", AccountId)
            paramlist.Add("@p_LoginId", userid)
            paramlist.Add("@p_OrgElementId", orgelementid)
            paramlist.Add("@p_RequestStatusId", Request.eRequestStatus.FundTransfer_Pending)
            paramlist.Add("@p_RequestDateTime", Now())
            paramlist.Add("@p_RequestDetails", uxRemarks)
            paramlist.Add("@p_RequestType", Request.eRequestType.FundTransfer)

            paramlist.Add("@p_FundTransferType", FundTransferType)
            paramlist.Add("@p_BeneficiaryAccountNumber", uxBenAccNo)
            paramlist.Add("@p_FromAccountId", AccountId)
            ' Convert.ToDecimal parses under the current culture. Nothing gives 0, while an empty
            ' or non-numeric string throws FormatException before anything is sent.
            paramlist.Add("@p_Amount", Convert.ToDecimal(uxAmount))

            paramlist.Add("@p_CreatedBy", userid)
            paramlist.Add("@p_CreatedOn", Now())
            'Added on 12/5/2014
            paramlist.Add("@p_FromAccountNumber", FromAccountNumber)
            paramlist.Add("@p_FromOrgElementId", FromOrgElementId)
            paramlist.Add("@p_ToOrgElementId", ToOrgElementId)

            adOptions.StoredProcedureName = "pr_hd_RequestFundTransfer"
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.StoredProcedureParamList = paramlist
            dsReq = AdDataAccessComponent.Execute(adOptions)
            If dsReq.Tables(0).Rows.Count > 0 Then
                retNewReqId = CType(dsReq.Tables(0).Rows(0)("RequestId").ToString, Integer)
            End If
            Return retNewReqId

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Public Function SaveInterBankFundTransfer(ByVal AccountId As Integer, ByVal userid As Integer, ByVal orgelementid As Integer, ByVal RequestStatus As String, ByVal RequestType As String, ByVal FundTransferType As Integer, ByVal bank As String, ByVal branch As String, ByVal uxBenAccNo As String, ByVal uxAmount As String, ByVal uxRemarks As String, ByVal FromAccountNumber As String, ByVal FromOrgElementId As Integer, ByVal bankname As String, ByVal branchname As String) As Integer Implements IRequest.SaveInterBankFundTransfer
        Try
            Dim dsReq As New DataSet
            Dim adOptions As New AdDataAccessOptions
            Dim paramlist As New Dictionary(Of String, Object)
            Dim retNewReqId As Integer = 0

            paramlist.Add("@p_AccountId", AccountId)
            paramlist.Add("@p_LoginId", userid)
            paramlist.Add("@p_OrgElementId", orgelementid)
            paramlist.Add("@p_RequestStatusId", Request.eRequestStatus.FundTransfer_Pending)
            paramlist.Add("@p_RequestDateTime", Now())
            paramlist.Add("@p_RequestDetails", uxRemarks)
            paramlist.Add("@p_RequestType", Request.eRequestType.FundTransfer)

            paramlist.Add("@p_FundTransferType", FundTransferType)
            paramlist.Add("@p_FromAccountId", AccountId)
            ' The bank and branch ids arrive as text and are sent as given; the display names
            ' travel separately in @p_BankName and @p_BranchName.
            paramlist.Add("@p_BranchId", branch)
            paramlist.Add("@p_BankId", bank)
            paramlist.Add("@p_BeneficiaryAccountNumber", uxBenAccNo)
            paramlist.Add("@p_Amount", Convert.ToDecimal(uxAmount))

            paramlist.Add("@p_CreatedBy", userid)
            paramlist.Add("@p_CreatedOn", Now())
            'Added on 12/5/2014
            paramlist.Add("@p_FromAccountNumber", FromAccountNumber)
            paramlist.Add("@p_FromOrgElementId", FromOrgElementId)
            'Added on 23/5/2014
            paramlist.Add("@p_BankName", bankname)
            paramlist.Add("@p_BranchName", branchname)
            adOptions.StoredProcedureName = "pr_hd_RequestFundTransfer"
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.StoredProcedureParamList = paramlist
            dsReq = AdDataAccessComponent.Execute(adOptions)
            If dsReq.Tables(0).Rows.Count > 0 Then
                retNewReqId = CType(dsReq.Tables(0).Rows(0)("RequestId").ToString, Integer)
            End If
            Return retNewReqId

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Lists banks for fund transfers through pr_hd_BindBank_FT on the org-specific connection,
    ''' sending no parameters.
    ''' </summary>
    Public Function BindBank_FT(ByVal orgelementid As Integer) As System.Data.DataSet Implements IRequest.BindBank_FT
        Dim adoptions As New AdDataAccessOptions
        Dim dsReq As DataSet
        Dim paramList As New Dictionary(Of String, Object)
        Try
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adoptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adoptions.StoredProcedureName = "pr_hd_BindBank_FT"
            adoptions.StoredProcedureParamList = paramList
            dsReq = AdDataAccessComponent.Execute(adoptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function
    ''' <summary>
    ''' Lists the branches of the given bank id text via pr_hd_BindBranches_FT.
    ''' </summary>
    Public Function BindBranches_FT(ByVal orgelementid As Integer, ByVal bankid As String) As System.Data.DataSet Implements IRequest.BindBranches_FT
        Dim adoptions As New AdDataAccessOptions
        Dim dsReq As DataSet
        Dim paramList As New Dictionary(Of String, Object)
        Try
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adoptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            paramList.Add("@p_BankListId", bankid)
            adoptions.StoredProcedureName = "pr_hd_BindBranches_FT"
            adoptions.StoredProcedureParamList = paramList
            dsReq = AdDataAccessComponent.Execute(adoptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function
    ''' <summary>
    ''' Returns one fund-transfer request's details via pr_hd_GetFundTransferRequest on the
    ''' "BankHoConnectionString" connection.
    ''' </summary>
    Public Function getfundtransfer_IBL(ByVal Request_Id As Integer) As DataSet Implements IRequest.getfundtransfer_IBL
        Try
            Dim dsReq As New DataSet
            Dim adoptions As New AdDataAccessOptions
            Dim paramList As New Dictionary(Of String, Object)
            adoptions.StoredProcedureName = "pr_hd_GetFundTransferRequest"
            adoptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            paramList.Add("@p_requestid", Request_Id)
            adoptions.StoredProcedureParamList = paramList
            dsReq = AdDataAccessComponent.Execute(adoptions)
            Return dsReq
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Swift Request"
    ''' <summary>
    ''' Files a Swift transfer request. pr_c_checkRequestSwiftTransfer first looks for a request
    ''' with the same date, remitter, email and amount, and a match returns 0. Otherwise
    ''' pr_hd_RequestSwiftTransfer inserts it with status SwiftRequest_Pending (901) and type
    ''' SwiftRequest (9). It returns the RequestId of the first row, or 0.
    ''' </summary>
    Public Function SaveSwiftRequest(ByVal loginid As Integer, ByVal AccountId As Integer, ByVal OrgElementId As Integer, ByVal RequestStatusId As Integer, ByVal RequestType As Integer _
                                     , ByVal SwiftDate As String, ByVal RemittersName As String, ByVal RemittersAddress As String, ByVal ContactName As String _
                                     , ByVal PhoneNumber As String, ByVal Email As String, ByVal AmountOfTransfer As Decimal, ByVal Fee As String _
                                     , ByVal TransferAmount As Decimal, ByVal CurrencyId As Integer, ByVal IntermediaryBank As String, ByVal SwiftBICCode As String _
                                     , ByVal BeneficiaryBankAcNo As String, ByVal BeneficiaryName As String, ByVal BeneficiaryBank As String, ByVal BeneficiaryAcNo As String _
                                     , ByVal Swift_Mandatory As String, ByVal BeneficiaryBankAdd As String, ByVal DestinationCountry As String, ByVal BankIdentifier As String _
                                     , ByVal PaymentDetails As String, ByVal IsChargesBy As String) As Integer Implements IRequest.SaveSwiftRequest
        Try
            Dim adOptions As New AdDataAccessOptions
            Dim adOptionsCheck As New AdDataAccessOptions
            Dim paramlist As New Dictionary(Of String, Object)
            Dim dsReq As New DataSet
            Dim paramListCheck As New Dictionary(Of String, Object)
            Dim retNewReqId As Integer = 0

            adOptionsCheck.StoredProcedureName = "pr_c_checkRequestSwiftTransfer"
            adOptionsCheck.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            ' CType parses SwiftDate under the current culture. Text that is not a date throws
            ' InvalidCastException before the duplicate check runs.
            paramListCheck.Add("@p_SwiftDate", CType(SwiftDate, Date))
            paramListCheck.Add("@p_RemittersName", RemittersName)
            paramListCheck.Add("@p_Email", Email)
            paramListCheck.Add("@p_AmountOfTransfer", AmountOfTransfer)

            adOptionsCheck.StoredProcedureParamList = paramListCheck
            Dim resultCheck As DataSet = AdDataAccessComponent.Execute(adOptionsCheck)

            If ((resultCheck.Tables(0).Rows.Count > 0)) Then
                retNewReqId = 0
            Else
                paramlist.Add("@p_LoginId", loginid)
                paramlist.Add("@p_AccountId", AccountId)

                paramlist.Add("@p_OrgElementId", OrgElementId)
                paramlist.Add("@p_RequestStatusId", Request.eRequestStatus.SwiftRequest_Pending)
                paramlist.Add("@p_RequestDateTime", Now())
                ' RequestDetails is always the literal "SwiftRequest", not a remark from the
                ' caller.
                paramlist.Add("@p_RequestDetails", "SwiftRequest")
                paramlist.Add("@p_RequestType", Request.eRequestType.SwiftRequest)

                paramlist.Add("@p_SwiftDate", CType(SwiftDate, Date))
                paramlist.Add("@p_RemittersName", RemittersName)
                paramlist.Add("@p_RemittersAddress", RemittersAddress)
                paramlist.Add("@p_ContactName", ContactName)
                paramlist.Add("@p_PhoneNumber", PhoneNumber)
                paramlist.Add("@p_Email", Email)
                paramlist.Add("@p_AmountOfTransfer", AmountOfTransfer)
                ' Fee is optional: an empty string or Nothing leaves @p_Fee out, and otherwise
                ' Convert.ToDecimal parses it.
                If Not String.IsNullOrEmpty(Fee) Then paramlist.Add("@p_Fee", Convert.ToDecimal(Fee))
                paramlist.Add("@p_TransferAmount", TransferAmount)
                paramlist.Add("@p_CurrencyId", CurrencyId)
                paramlist.Add("@p_IntermediaryBank", IntermediaryBank)
                paramlist.Add("@p_SwiftBICCode", SwiftBICCode)
                paramlist.Add("@p_BeneficiaryBankAcNo", BeneficiaryBankAcNo)
                paramlist.Add("@p_BeneficiaryName", BeneficiaryName)
                paramlist.Add("@p_BeneficiaryBank", BeneficiaryBank)
                paramlist.Add("@p_BeneficiaryAcNo", BeneficiaryAcNo)
                paramlist.Add("@p_Swift_Mandatory", Swift_Mandatory)
                paramlist.Add("@p_BeneficiaryBankAdd", BeneficiaryBankAdd)

                paramlist.Add("@p_DestinationCountry", DestinationCountry)
                paramlist.Add("@p_BankIdentifier", BankIdentifier)
                paramlist.Add("@p_PaymentDetails", PaymentDetails)
                ' IsChargesBy must be text that converts to Boolean, such as "True", "False" or a
                ' number; anything else throws InvalidCastException before the insert.
                paramlist.Add("@p_IsChargesBy", CType(IsChargesBy, Boolean))
                paramlist.Add("@p_CreatedBy", loginid)
                paramlist.Add("@p_CreatedOn", Now())

                adOptions.StoredProcedureName = "pr_hd_RequestSwiftTransfer"
                adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
                adOptions.StoredProcedureParamList = paramlist

                dsReq = AdDataAccessComponent.Execute(adOptions)
                If dsReq.Tables(0).Rows.Count > 0 Then
                    retNewReqId = CType(dsReq.Tables(0).Rows(0)("RequestId").ToString, Integer)
                End If

            End If

            Return retNewReqId

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns one wire-transfer request's details through pr_hd_GetWireTransferRequest.
    ''' </summary>
    Public Function Get_WireTransferDetails(ByVal RequestId As Integer) As DataSet Implements IRequest.Get_WireTransferDetails
        Try
            Dim dsReq As New DataSet
            Dim adoptions As New AdDataAccessOptions
            Dim paramList As New Dictionary(Of String, Object)
            adoptions.StoredProcedureName = "pr_hd_GetWireTransferRequest"
            adoptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            paramList.Add("@p_Requestid", RequestId)
            adoptions.StoredProcedureParamList = paramList
            dsReq = AdDataAccessComponent.Execute(adoptions)
            Return dsReq
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "BindCurrency & Cheque Book Existing or not checking"

    ''' <summary>
    ''' Lists currencies via pr_hd_BindCurrency, sending no parameters.
    ''' </summary>
    Public Function BindCurrency() As DataSet Implements IRequest.BindCurrency
        Dim dsReq As New DataSet
        Dim adoptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Try
            adoptions.StoredProcedureName = "pr_hd_BindCurrency"
            adoptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adoptions.StoredProcedureParamList = paramList
            dsReq = AdDataAccessComponent.Execute(adoptions)
            Return dsReq
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs pr_hd_ChequefacilityExistorNot for an account on the org-specific connection and
    ''' returns its rows unchanged.
    ''' </summary>
    Public Function CheckChequeBookExistorNot(ByVal AccountId As Integer, ByVal orgelementid As Integer) As DataSet Implements IRequest.CheckChequeBookExistorNot
        Dim dsReq As New DataSet
        Dim adoptions As New AdDataAccessOptions
        Dim paramList As New Dictionary(Of String, Object)
        Dim _ConnectionString As String = ""
        Try
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)
            adoptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adoptions.StoredProcedureName = "pr_hd_ChequefacilityExistorNot"
            paramList.Add("@P_AccountId", AccountId)
            adoptions.StoredProcedureParamList = paramList
            dsReq = AdDataAccessComponent.Execute(adoptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return dsReq
    End Function
#End Region

#Region "IRequest Bg Type Bind"

    ''' <summary>
    ''' Private, so it is reachable only through an IRequest reference, as BindBgType. Returns the
    ''' BG types from pr_hd_BGType.
    ''' </summary>
    Private Function IRequest_BindBgType(ByVal orgelementid As Integer) As DataSet Implements IRequest.BindBgType

        Dim ds As DataSet
        Dim adoptions As New AdDataAccessOptions
        Try
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(orgelementid)

            adoptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            adoptions.StoredProcedureName = "pr_hd_BGType"

            adoptions.StoredProcedureParamList = New Dictionary(Of String, Object)
            ds = AdDataAccessComponent.Execute(adoptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return ds
    End Function

#End Region

#Region "Get Customer's Accounts Currency"
    ''' <summary>
    ''' Also private, reachable only as IRequest.GetCurrencyAccount. Returns one column, currency,
    ''' for the account in the given org element. That is the account head's currency id, or the id
    ''' of the domestic currency when the head's value is null or 0. Example: a null head currency
    ''' becomes 0 through isnull, so the domestic id is returned. The subquery must yield one row,
    ''' or SQL Server raises an error.
    ''' </summary>
    Private Function IRequest_GetCurrencyAccount(ByVal AccountID As Integer, ByVal Orgelementid As Integer) As DataSet Implements IRequest.GetCurrencyAccount

        Dim ds As New DataSet
        Dim adoptions As New AdDataAccessOptions
        Dim sb As New Text.StringBuilder
        Try
            Dim _ConnectionString As String = ""
            _ConnectionString = AppGlobal.GetConnectionString(Orgelementid)

            sb.AppendFormat("select (case when isnull(ga.currencyid,0)=0 then (select currencyid  from g_currency  where isnull(isdomestic,0)=1 ) else  ga.currencyid end)currency from b_account b " & _
                            " inner join dbo.g_accounthead ga on b.accountheadid = ga.accountheadid" & _
                            " where b.accountid ={0} and b.orgelementid = {1}", AccountID, Orgelementid)
            adoptions.Query = sb.ToString()
            adoptions.ConnectionInfo = New AdConnectionInfo(_ConnectionString)
            ds = AdDataAccessComponent.Select(adoptions)
        Catch ex As Exception
            Throw ex
        End Try
        Return ds
    End Function
#End Region


#Region "Save Cheque Request"
    Public Function SavingChequeRequest(ByVal AccountNo As String, ByVal NoOfChequeBook As Integer) As String Implements IRequest.SavingChequeRequest
        Try
            ' Check whether Bank account number is provided
            If String.IsNullOrEmpty(AccountNo) Then ' If not provided, set appropriate error message and exit
                ErrorMsg = "01 | Account Number cannot be blank"
                Return ErrorMsg
            End If

            ' Check whether Bank account number provided is numeric or not
            If Not IsNumeric(AccountNo) Then ' If not numeric, set appropriate error message and exit
                ErrorMsg = "02 | Account Number should be numeric"
                Return ErrorMsg
            End If

            ' Check whether No of Cheque Book is provided
            If String.IsNullOrEmpty(NoOfChequeBook) Then ' If not provided, set appropriate error message and exit
                ErrorMsg = "03 | No. Of Cheque Book cannot be blank"
                Return ErrorMsg
            End If

            ' Check whether No. Of Cheque Book provided is numeric or not
            If Not IsNumeric(NoOfChequeBook) Then ' If not numeric, set appropriate error message and exit
                ErrorMsg = "04 | No. Of Cheque Book should be numeric"
                Return ErrorMsg
            End If
            'Saving Cheque Request Details
            ErrorMsg = ValidateSavingChequeRequest(AccountNo, NoOfChequeBook)
            ' The validator returns only its success text, and the "00 | " prefix is added here. A
            ' validator failure throws instead and is caught below.
            ErrorMsg = "00 | " & ErrorMsg
            Return ErrorMsg
        Catch ex As Exception
            ' Every exception, including data-layer errors and the procedure's @error text, comes
            ' back as a returned string rather than being thrown, so callers must check the
            ' leading code.
            Return "99 | " & ex.Message
        End Try
    End Function

    Private Function ValidateSavingChequeRequest(ByVal AccountNo As String, ByVal NoOfChequeBook As Integer) As String
        Dim adOptions As AdDataAccessOptions = Nothing
        Dim paramList As Dictionary(Of String, Object) = Nothing
        Try
            paramList = New Dictionary(Of String, Object)
            ' The account number text is sent as given, so "00123" keeps its leading zeros.
            paramList.Add("@p_accountId", AccountNo)
            paramList.Add("@p_NoOfChequeBook", NoOfChequeBook)
            paramList.Add("@error", String.Empty)
            adOptions = New AdDataAccessOptions
            adOptions.StoredProcedureParamList = paramList
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.StoredProcedureName = "pr_b_SaveChequeBookRequest"
            AdDataAccessComponent.Execute(adOptions)
            ' paramList("@error") is an Object passed where a String is expected. VB converts it,
            ' which compiles only with Option Strict Off.
            If Not String.IsNullOrEmpty(paramList("@error")) Then
                Throw New ApplicationException(paramList("@error"))
            Else
                ErrorMsg = "Cheque Book request saved successfully."
            End If
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
            paramList = Nothing
        End Try
        Return ErrorMsg
    End Function
#End Region

#Region "Saving Deposite"

#Region "Get Deposite Type"
    ''' <summary>
    ''' Returns the b_code rows with CodeId 78, 79 or 75 as the deposit types.
    ''' </summary>
    Public Function GetDepositeType() As DataSet Implements IRequest.GetDepositeType
        Dim ds As DataSet
        Dim adOptions As New AdDataAccessOptions
        Try
            Dim sb As New Text.StringBuilder
            sb.Append(" SELECT CodeId,Description from b_code WHERE CodeId in (78,79,75)")
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.Query = sb.ToString
            ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
        End Try
        Return ds
    End Function
#End Region

#Region "Get Currency Type"
    ''' <summary>
    ''' Returns every currency except CurrencyID 1.
    ''' </summary>
    Public Function GetCurrencyType() As DataSet Implements IRequest.GetCurrencyType
        Dim ds As DataSet
        Dim adOptions As New AdDataAccessOptions
        Try
            Dim sb As New Text.StringBuilder
            sb.Append(" select CurrencyID,CurrencyDescription FROM g_Currency Where CurrencyID<>1")
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.Query = sb.ToString
            ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
        End Try
        Return ds
    End Function
#End Region

#Region "Get Statement Frequency"
    ''' <summary>
    ''' Returns the 'PF' code rows except CodeId 240 and 241.
    ''' </summary>
    Public Function GetAccStatementFrequency() As DataSet Implements IRequest.GetAccStatementFrequency
        Dim ds As DataSet
        Dim adOptions As New AdDataAccessOptions
        Try
            Dim sb As New Text.StringBuilder
            sb.Append("SELECT CodeId,Description from b_code WHERE Maincode='PF' And CodeID NOT in (240,241)")
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.Query = sb.ToString
            ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)
        Catch ex As Exception
            Throw ex
        Finally
            adOptions = Nothing
        End Try
        Return ds
    End Function
#End Region

#Region "Check for Duplicate"
    ''' <summary>
    ''' Deposit version of CheckCustomer. It finds requests by the same login and deposit type in
    ''' status 101, the same Loan_Application_Pending value that SaveDepositeRequest stores, and can
    ''' leave out one RequestId.
    ''' </summary>
    Private Function CheckCustomerForDepositeAccApp(ByVal LoginId As Integer, ByVal DepositeAccType As Integer, ByVal requestid As Integer?) As DataSet
        Dim adoptions As New AdDataAccessOptions
        Dim ds As DataSet
        Try
            Dim sb As New Text.StringBuilder
            ' Example: login 7 and deposit type 78 give "a1.LoginId=7 and a1.RequestStatusId=101
            ' and a2.DepositTypeID=78".
            sb.Append("Select a1.LoginId,a1.RequestStatusId,a2.DepositTypeID from hd_Request a1 INNER JOIN hd_RequestDepositApp a2 ON a1.RequestId=a2.RequestId where a1.LoginId=" & Convert.ToString(LoginId) & " and a1.RequestStatusId=" & Request.eRequestStatus.Loan_Application_Pending & " and a2.DepositTypeID=" & Convert.ToString(DepositeAccType) & "")
            If (requestid.HasValue) Then
                sb.AppendFormat(" AND a1.RequestId <> {0}", requestid.Value)
            End If
            adoptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adoptions.Query = sb.ToString
            ds = AdDataAccessComponent.Select(adoptions.Query, adoptions.ConnectionInfo)

        Catch ex As Exception
            Throw ex
        Finally
            adoptions = Nothing
        End Try
        Return ds
    End Function
#End Region


#Region "Save Deposit Request"
    Public Function SaveDepositeRequest(ByVal LoginId As Integer, ByVal orgElementId As Integer, ByVal DepositeTypeId As Integer, ByVal CurrencyTypeId As Integer, ByVal AccStatementFrequencyId As Integer, ByVal IsChequeBookRequired As Int16, ByVal Remarks As String, ByVal DepositAmount As Decimal, ByVal PeriodInMonths As Integer, ByVal LinkCheckingAccountid As Integer, ByVal ExpiryDate As DateTime, ByVal AccountID As Integer) As Integer Implements IRequest.SaveDepositeRequest
        Dim adoptions As New AdDataAccessOptions
        Dim result As DataSet = CheckCustomerForDepositeAccApp(LoginId, DepositeTypeId, Nothing)    'Check if any saved request is there with Loan pending against same customer for same facility
        Dim returnValue As Integer
        Try
            ' When a pending request of the same type exists, returnValue is still its default 0.
            If result.Tables(0).Rows.Count > 0 Then
                Return returnValue
            End If
            Dim ds As New DataTable
            adoptions.StoredProcedureName = "pr_hdCRUDDepositeAccRequest"
            adoptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            Dim paramlist As New Dictionary(Of String, Object)

            paramlist.Add("@p_LoginId", LoginId)
            paramlist.Add("@p_AccountId", AccountID)
            paramlist.Add("@p_OrgElementId", orgElementId)
            paramlist.Add("@p_RequestStatusId", Request.eRequestStatus.Loan_Application_Pending)
            ' Status is sent as 101 and type as DepositeAccount, which is 10 as the tenth member
            ' of eRequestType counting from 1.
            paramlist.Add("@p_RequestType", Request.eRequestType.DepositeAccount)

            paramlist.Add("@p_DepositTypeID", DepositeTypeId)
            paramlist.Add("@p_CurrencyTypeID", CurrencyTypeId)
            paramlist.Add("@p_AccStatementFrequencyTypeID", AccStatementFrequencyId)
            paramlist.Add("@p_IsChequeBookRequired", IsChequeBookRequired)
            paramlist.Add("@p_Remarks", Remarks)
            paramlist.Add("@p_LinkedCheckingAccountID", LinkCheckingAccountid)
            paramlist.Add("@p_Period", PeriodInMonths)
            paramlist.Add("@p_DepositAmount", DepositAmount)
            ' Both keys are seeded with 0 so they exist in the list before Execute. The request id
            ' is read back from the first one afterwards.
            paramlist.Add("@p_RequestId", 0)
            paramlist.Add("@DepositApplicationId", 0)


            adoptions.StoredProcedureParamList = paramlist
            AdDataAccessComponent.Execute(adoptions)
            ' CInt reads what is in @p_RequestId after Execute. If the entry still holds the 0
            ' sent in, the method returns 0.
            returnValue = CInt(paramlist("@p_RequestId"))
        Catch ex As Exception
            Throw ex
        Finally
            adoptions = Nothing
        End Try

        Return returnValue
    End Function
#End Region

#Region "GetDepositeApplicationRequest"
    ''' <summary>
    ''' Returns one deposit request's type, statement frequency, currency, cheque-book flag, status
    ''' text, officer remark and remarks. The flag reads 'YES' or 'NO', and null or 0 gives 'NO'.
    ''' </summary>
    Public Function GetDepositeApplicationRequest(ByVal ReqID As String) As DataSet Implements IRequest.GetDepositeApplicationRequest
        Dim ds As DataSet
        Try
            Dim sb As New Text.StringBuilder
            sb.Append(" Select gh.Description DepositeType,c1.Description AccStafrequency, ")
            sb.Append(" c.CurrencyDescription CurrencyUsed,Case When ISNULL(IsChequeBookRequired,0)=0 Then 'NO' ELSE 'YES' END  IsChequeBookRequired, ")
            sb.Append(" rs.StatusText, r.RemarkByBankOfficer ,rl.Remarks ")
            sb.Append(" From hd_RequestDepositApp rl INNER Join dbo.b_Code gh ON gh.CodeId = rl.DepositTypeID  ")
            sb.Append(" INNER Join dbo.b_Code c1 ON c1.CodeId = rl.AccStatementFrequencyTypeID  ")
            sb.Append(" INNER Join dbo.g_Currency c ON c.CurrencyID = rl.CurrencyTypeID  ")
            sb.Append(" INNER Join hd_Request r ON r.RequestId = rl.RequestId   ")
            sb.Append(" INNER Join  hd_RequestStatus rs ON r.RequestStatusId = rs.RequestStatusId   ")
            sb.AppendFormat(" where rl.RequestId = {0}", Convert.ToInt64(ReqID))
            Dim adOptions As New AdDataAccessOptions
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")
            adOptions.Query = sb.ToString
            ds = AdDataAccessComponent.Select(adOptions.Query, adOptions.ConnectionInfo)

        Catch ex As Exception
            Throw ex
        End Try
        Return ds
    End Function
#End Region

#Region "GetCheckingAccounts"

    ''' <summary>
    ''' Lists the checking accounts a login can link, via pr_hd_getCheckingAccountsToLink.
    ''' CurrencyId defaults to 0 when omitted and is sent like any other value.
    ''' </summary>
    Public Function GetCheckingAccounts(ByVal LoginId As String, Optional ByVal CurrencyId As Integer = 0) As DataSet Implements IRequest.GetCheckingAccounts
        Try
            Dim adOptions As New AdDataAccessOptions
            Dim dt As New DataTable

            adOptions.StoredProcedureName = "pr_hd_getCheckingAccountsToLink"
            adOptions.ConnectionInfo = New AdConnectionInfo("BankHoConnectionString")

            Dim param As New Dictionary(Of String, Object)
            param.Add("@p_LoginId", LoginId)

            ' The IsSingleDB app setting must exist, because AppSettings returns Nothing for a
            ' missing key and ToString then throws NullReferenceException. The value "0" sends 0;
            ' any other value, such as "1" or "true", sends 1.
            If (System.Configuration.ConfigurationManager.AppSettings("IsSingleDB").ToString = "0") Then
                param.Add("@p_IsSingleDB", 0)
            Else
                param.Add("@p_IsSingleDB", 1)
            End If

            param.Add("@p_CurrencyID", CurrencyId)


            adOptions.StoredProcedureParamList = param

            Dim result As DataSet = AdDataAccessComponent.Execute(adOptions)


            Return result
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#End Region

#Region "Request Status and Type"
    ''' <summary>
    ''' These status ids are written into hd_Request.RequestStatusId and into the duplicate-check
    ''' queries. Changing a number here changes which rows those checks find.
    ''' </summary>
    Private Enum eRequestStatus
        Loan_Application_Pending = 101
        ChequeBookIssuePending = 201
        StopPaymentPending = 301
        DDIssuePending = 401
        ITCertificateIssuePending = 501
        Account_Statement_Pending = 601
        FundTransfer_Pending = 701
        LCAmendment_Pending = 801
        SwiftRequest_Pending = 901
    End Enum
    ''' <summary>
    ''' Only the first member has an explicit value; each later one is one higher. So
    ''' ChequeBookIssue is 2, StopPayment 3, Account_Statement 6, FundTransfer 7, LCAmendment 8,
    ''' SwiftRequest 9 and DepositeAccount 10. Inserting or reordering a member shifts every value
    ''' after it.
    ''' </summary>
    Private Enum eRequestType
        Loan_Application = 1
        ChequeBookIssue
        StopPayment
        ITCertificateIssue
        DDIssue
        Account_Statement
        FundTransfer
        LCAmendment
        SwiftRequest
        DepositeAccount

    End Enum


#End Region


End Class
