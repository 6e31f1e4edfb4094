' WCF service contract for customer requests and trade-finance work: cheque books and stop
' payments, loan and deposit applications, statement requests, EMI, deposit and amortization
' calculators, BG, SG and LC applications with amendments, inquiries and bank replies, and
' intra-bank, inter-bank and wire transfers. Save, submit, update and delete calls return
' Integers, and most reads return DataSets, with GetLoanAppStatus and SavingChequeRequest
' returning Strings and GetLoanAppDetails a DataTable. Operation and parameter names form the wire
' contract, so several look-alike operations stay distinct only by name and cannot be merged or
' renamed without changing what clients call.
Imports System.ServiceModel

<ServiceContract()>
Public Interface IRequest

    ''' <summary>
    ''' Three counts arrive together, noOfLeaves, QuantityPerBook and NumberOfChequeBook, each an
    ''' Integer; SavingChequeRequest further down takes an account number String instead of ids.
    ''' </summary>
    <OperationContract()>
    Function SaveChequeBookRequest(loginId As Integer, orgElementId As Integer, accountId As Integer, noOfLeaves As Integer, remarks As String, QuantityPerBook As Integer, NumberOfChequeBook As Integer) As Integer

    ''' <summary>
    ''' Same nine parameters, in the same order, as SubmitStopPaymentDetails; only the operation
    ''' name tells the two apart on the wire.
    ''' </summary>
    <OperationContract()>
    Function SaveStopPaymentRequest(loginId As Integer, orgElementId As Integer, AccountId As Integer, chequeNo As Integer, chqueDate As DateTime, issuedTo As String, amount As Decimal, remarks As String, ChequeBookNumber As Integer) As Integer

    ''' <summary>
    ''' Must keep its own name: its parameter list is identical to SaveStopPaymentRequest, so
    ''' merging or renaming would change which operation existing clients reach.
    ''' </summary>
    <OperationContract()>
    Function SubmitStopPaymentDetails(loginId As Integer, orgElementId As Integer, AccountId As Integer, chequeNo As Integer, chqueDate As DateTime, issuedTo As String, amount As Decimal, remarks As String, ChequeBookNumber As Integer) As Integer

    ''' <summary>
    ''' GetLoanType and GetLoanType_IBL both take no input; they are separate operations, so a
    ''' client picks one by name.
    ''' </summary>
    <OperationContract()>
    Function GetLoanType() As DataSet

    <OperationContract()>
    Function GetLoanType_IBL() As DataSet

    ''' <summary>
    ''' LoanAmount is an Integer, so a fractional amount such as 1500.75 cannot arrive as sent; only
    ''' whole numbers fit this parameter.
    ''' </summary>
    <OperationContract()>
    Function SaveLoanRequest(LoginId As Integer, orgElementId As Integer, LoanHeadId As Integer, LoanAmount As Integer, PeriodInMonths As Integer, ExpiryDate As Date, AccountID As Integer) As Integer

    ''' <summary>
    ''' Identifies the request by RequestId and carries no orgElementId or AccountID, unlike
    ''' SaveLoanRequest.
    ''' </summary>
    <OperationContract()>
    Function UpdateLoanRequest(LoginId As Integer, RequestId As Integer, LoanHeadId As Integer, LoanAmount As Integer, PeriodInMonths As Integer, ExpiryDate As Date) As Integer


    ''' <summary>
    ''' Status comes back as a String, while GetLoanAppDetails below returns a bare DataTable.
    ''' </summary>
    <OperationContract()>
    Function GetLoanAppStatus(RequestId As Integer, LoginId As Integer) As String

    ''' <summary>
    ''' A DataTable return needs a TableName for WCF to serialize it; an unnamed table fails during
    ''' serialization.
    ''' </summary>
    <OperationContract()>
    Function GetLoanAppDetails(RequestId As Integer, LoginId As Integer) As DataTable


    ''' <summary>
    ''' Takes only RequestId, with no LoginId, so the id alone selects the application.
    ''' </summary>
    <OperationContract()>
    Function DeleteLoanApplication(RequestId As Integer) As Integer

    ''' <summary>
    ''' Lists by loginId, whereas GetRequestDetailsByRequestId reads by a single request id.
    ''' </summary>
    <OperationContract()>
    Function GetAllRequestByLoginId(loginId As Integer) As DataSet

    <OperationContract()>
    Function GetRequestDetailsByRequestId(Requestd As Integer) As DataSet

    ''' <summary>
    ''' ToDate comes before FromDate, so a positional caller asking for a statement from the first
    ''' to the last day of a month passes the last day first.
    ''' </summary>
    <OperationContract()>
    Function SaveAccountSatementRequest(loginId As Integer, orgElementId As Integer, AccountId As Integer, ToDate As Date, FromDate As Date) As Integer

    ''' <summary>
    ''' Amounts and rate are Double here, not Decimal, so values such as 0.1 are held only
    ''' approximately in binary floating point.
    ''' </summary>
    <OperationContract()>
    Function GetEMIChart(AccountOpenDate As Date, LoanAmount As Double, RateofInterest As Double, InstallmentAmount As Double, Period As Integer) As DataSet

    ''' <summary>
    ''' interestCalcMethod is Nullable, so a client may send Nothing and it travels as a nil
    ''' element; the other numeric parameters always carry a value.
    ''' </summary>
    <OperationContract()>
    Function GetFDRecknor(interestCalcMethod As Nullable(Of Integer), amount As Decimal, depositDate As DateTime, period As Integer, periodUnit As Integer, interestRate As Decimal, extraInterestRate As Decimal, showAvailScheme As Boolean, repaymentFreq As Integer, compoundingFreq As Integer) As DataSet

    ''' <summary>
    ''' Same shape as GetFDRecknor minus interestCalcMethod, repaymentFreq and compoundingFreq.
    ''' </summary>
    <OperationContract()>
    Function GetRDRecknor(amount As Decimal, depositDate As DateTime, period As Integer, periodUnit As Integer, interestRate As Decimal, extraInterestRate As Decimal, showAvailScheme As Boolean) As DataSet

    ''' <summary>
    ''' loanPeriod is a Double paired with an Integer loanPeriodUnit, so a fractional period such as
    ''' 1.5 can be sent; money is Decimal but interestRate is Double.
    ''' </summary>
    <OperationContract()>
    Function GetAmortizationChart(method As Integer, installmentAmount As Decimal, noOfInstal As Integer,
    principleRepaymentFrequency As Integer, interestRepaymentFrequency As Integer,
    compoundingFrequency As Integer, amount As Decimal, disbrushmentDate As Date, firstInstallmentDate As Date, firstInterestInstallmentDate As Date, loanPeriod As Double,
    loanPeriodUnit As Integer, interestRate As Double) As DataSet

    ''' <summary>
    ''' Drops installmentAmount, noOfInstal, firstInterestInstallmentDate and loanPeriodUnit from
    ''' the GetAmortizationChart shape, adding ExpiryDate and two frequency codes.
    ''' </summary>
    <OperationContract()>
    Function GetAmortizationChart_Urban(method As Integer, ExpiryDate As Date, InterestCompoundingFrequency As Integer, InstallmentAppliedFrequency As Integer, amount As Decimal, disbrushmentDate As Date, firstInstallmentDate As Date, loanPeriod As Double, interestRate As Double) As DataSet


    ''' <summary>
    ''' Money and rate are Decimal here, with period and periodUnit split as in the recknor calls.
    ''' </summary>
    <OperationContract()>
    Function GetFDPayMentSchedule(calculationMethod As Integer, periodUnit As Integer, period As Integer,
                                          amount As Decimal, interestRate As Decimal, effectiveDate As Date, transferFrequency As Integer, paymentFrequency As Integer) As DataSet
    ''' <summary>
    ''' GetDepositScheme filters by one String value; GetloanScheme below takes no input.
    ''' </summary>
    <OperationContract()>
    Function GetDepositScheme(value As String) As DataSet
    <OperationContract()>
    Function GetloanScheme() As DataSet

    ''' <summary>
    ''' ReqID arrives as a String in this and the following request-detail reads, unlike the Integer
    ''' RequestId of the loan calls.
    ''' </summary>
    <OperationContract()>
    Function GetAllRequestType(ReqID As String) As DataSet

    <OperationContract()>
    Function GetFundTransferRequest(ReqID As String, AccountIDOne As Integer, AccountIDTwo As Integer, Mode As Integer) As DataSet

    <OperationContract()>
    Function GetLoanDetailsRequest(ReqID As String) As DataSet

    ''' <summary>
    ''' Shares the ReqID, Mode, AccountId shape with GetStopPaymentDetails and
    ''' GetStopPaymentDetails_IBL.
    ''' </summary>
    <OperationContract()>
    Function GetAccountstatementDetails(ReqID As String, Mode As Integer, AccountId As Integer) As DataSet

    <OperationContract()>
    Function GetStopPaymentDetails(ReqID As String, Mode As Integer, AccountId As Integer) As DataSet

    ''' <summary>
    ''' Parameter list matches GetAmortizationChart exactly; the two differ only by operation name.
    ''' </summary>
    <OperationContract()>
    Function GetAmortizationChart_IBL(method As Integer, installmentAmount As Decimal, noOfInstal As Integer,
    principleRepaymentFrequency As Integer, interestRepaymentFrequency As Integer,
    compoundingFrequency As Integer, amount As Decimal, disbrushmentDate As Date, firstInstallmentDate As Date, firstInterestInstallmentDate As Date, loanPeriod As Double,
    loanPeriodUnit As Integer, interestRate As Double) As DataSet

    <OperationContract()>
    Function GetloginHeaderText1(value As String, value1 As String) As DataSet

    ''' <summary>
    ''' The caller passes both a BgType String and its BgtypeSelectIndex Integer, and both
    ''' uxCurrencySelectedValue and Currency Strings; LimitSanctioned is an Integer while
    ''' GuranteeAmount is Decimal.
    ''' </summary>
    <OperationContract()>
    Function SaveBgApplication(AccountId As Integer, ApplicantName As String, ApplicantAddress As String, LimitSanctioned As Integer,
                              SanctionDate As DateTime, ExpiryDate As DateTime, BGNo As String, BgType As String, BgtypeSelectIndex As Integer, GuranteeAmount As Decimal, Purpose As String, BeneficiaryName As String, uxCurrencySelectedValue As String, Currency As String, UserId As Integer, Id As Integer, orgelementid As Integer,
                               GuaranteeFromDate As Date, GuaranteeToDate As Date, ClaimFromDate As Date, ClaimToDate As Date) As Integer

    ''' <summary>
    ''' BG search, load and delete take Integer keys with orgelementid, while SubmitBG and
    ''' Load_BgHistoryDeatils take the BG id as a String.
    ''' </summary>
    <OperationContract()>
    Function SearchBGApplication(AccountId As Integer, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function LoadBGApplication(id As Integer, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function DeleteBGApplication(id As Integer, orgelementid As Integer) As Integer

    ''' <summary>
    ''' The three uxRBIs values and three uxTXTIs values all travel as Strings; uxShipmentDate is
    ''' the only DateTime and uxGoodsAmount the only Decimal.
    ''' </summary>
    <OperationContract()>
    Function SaveSGApplication(AccountId As Integer, Id As Integer, uxRBIsCollectionBillNo As String, uxRBIsLetterOfCredit As String, uxRBIsOtherRefNo As String,
                               uxApplicantName As String, uxApplicantAddress As String, uxApplicantAccNo As String, uxCustomerRefNo As String, uxApplicantContactNo As String,
                               uxShipperName As String, uxConsigneeName As String, uxConsigneeAddress As String, uxBillOfLadingNo As String,
                               uxVesselName As String, uxVoyageFlightNo As String, uxShipmentDate As DateTime, uxShippingCompanyName As String,
                               uxGoodsDescription As String, uxGoodsQty As Integer, uxGoodsAmount As Decimal, uxGoodsCurrencySelectedValue As String,
                              uxPlaceOfLoading As String, uxPlaceOfDischarge As String, uxTXTIsCollectionBillNo As String, uxTXTIsLetterOfCredit As String,
                              uxTXTIsOtherRefNo As String, UserId As Integer, orgelementid As Integer) As Integer

    <OperationContract()>
    Function SearchSGApplication(AccountId As Integer, orgelementid As Integer) As DataSet

    ''' <summary>
    ''' sgid is an Integer for load and delete, yet SubmitSG and Load_SGDetails take the SG id as a
    ''' String.
    ''' </summary>
    <OperationContract()>
    Function LoadSGApplication(sgid As Integer, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function DeleteSGApplication(sgid As Integer, orgelementid As Integer) As Integer

    ''' <summary>
    ''' Keys on a String LCId, as do the LC history and inquiry-detail reads further down.
    ''' </summary>
    <OperationContract()>
    Function Load_LcDetails(LCId As String, orgelementid As Integer) As DataSet

    ''' <summary>
    ''' SubmitSG, SubmitLc and SubmitBG share one shape: id String, UserId, a system id String and
    ''' orgelementid.
    ''' </summary>
    <OperationContract()>
    Function SubmitSG(sgid As String, UserId As Integer, uxSGSystemId As String, orgelementid As Integer) As Integer

    <OperationContract()>
    Function SubmitLc(lcid As String, UserId As Integer, uxSystemId As String, orgelementid As Integer) As Integer

    <OperationContract()>
    Function Load_SGDetails(SGId As String, orgelementid As Integer) As DataSet

    ''' <summary>
    ''' The grid-count reads take only orgelementid, with no account filter, and return DataSets
    ''' rather than numbers.
    ''' </summary>
    <OperationContract()>
    Function Get_LcGridCount(orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Get_SgGridCount(orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Get_BgGridCount(orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Load_BGDetails(BGId As Integer, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function SubmitBG(bgid As String, UserId As Integer, uxSystemId As String, orgelementid As Integer) As Integer

    ''' <summary>
    ''' saveLCBankMessage, SaveSGBankMessage and SaveBGBankMessage share one shape: id, an accept
    ''' Boolean, remarks, UserId, system id String and orgelementid.
    ''' </summary>
    <OperationContract()>
    Function saveLCBankMessage(id As Integer, uxIsAccepted As Boolean, uxRemarks As String, UserId As Integer, uxSystemId As String, orgelementid As Integer) As Integer

    <OperationContract()>
    Function SaveSGBankMessage(id As Integer, uxSGIsAccepted As Boolean, uxSGRemarks As String, UserId As Integer, uxSGSystemId As String, orgelementid As Integer) As Integer

    <OperationContract()>
    Function GetSgMessage_GridCount(orgelementid As Integer) As DataSet

    <OperationContract()>
    Function GetMessage_BgGridCount(orgelementid As Integer) As DataSet

    <OperationContract()>
    Function SaveBGBankMessage(id As Integer, uxBGIsAccepted As Boolean, uxBGRemarks As String, UserId As Integer, uxBgSystemId As String, orgelementid As Integer) As Integer

    ''' <summary>
    ''' Amounts and dates here are Strings apart from uxLastShipmentDate, so nothing in the contract
    ''' rejects non-numeric amount text.
    ''' </summary>
    <OperationContract()>
    Function SaveLCAmendment(LCAmendmentId As Integer, id As Integer, Lid As Integer, uxLCExpiryDateNew As String, uxNewExpiryDate As String, uxAmendmentDate As String, uxOriginalLCAmount As String, uxIncrementLCAmount As String, uxDecreaseLCAmount As String, uxNewLCAmount As String, uxNewAdditionalAmount As String, uxShipmentFrom As String, uxShipmentTo As String,
            uxLastShipmentDate As Date, uxNewShipmentPeriod As String, uxNewPlaceofLoading As String, uxNewPlaceofDischarge As String, uxDescription As String, uxPrincipleAccountNo As String, uxFeeAccountNo As String, uxGoodsDescription As String, uxPartShipment As String, uxTransShipment As String, UserId As Integer, orgelementid As Integer) As Integer

    ''' <summary>
    ''' Both ids are Strings here, unlike the Integer keys of Load_LCAmendment.
    ''' </summary>
    <OperationContract()>
    Function DeleteLcAmendment(SystemID As String, id As String, orgelementid As Integer) As Integer

    <OperationContract()>
    Function GetLCAmendment(AccountId As Integer, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Load_LCAmendment(lcAmendmentId As Integer, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Load_ByGrid(id As Integer, orgelementid As Integer) As DataSet

    ''' <summary>
    ''' GoodsAmount and NewGoodsAmount are Decimal and NewGoodsQty an Integer, while sgid stays a
    ''' String.
    ''' </summary>
    <OperationContract()>
    Function SaveSGAmendment(Id As Integer, sgid As String, GoodsAmount As Decimal, NewGoodsQty As Integer, NewGoodsAmount As Decimal, NewGoodsDescription As String, UserId As Integer, orgelementid As Integer) As Integer

    <OperationContract()>
    Function SearchSGAmendment(AccountId As Integer, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Load_SGAmendmentDetails(selectid As String, orgelementid As Integer) As DataSet

    ''' <summary>
    ''' DeleteSGAmendment takes String ids but DeleteBGAmendment takes Integers; callers convert to
    ''' whichever type each operation declares.
    ''' </summary>
    <OperationContract()>
    Function DeleteSGAmendment(SGAmendmentId As String, SGApplicationId As String, orgelementid As Integer) As Integer

    <OperationContract()>
    Function Load_BySGGrid(sgid As String, orgelementid As Integer) As DataSet

    ''' <summary>
    ''' Mixes types: uxGuranteeAmount and uxAmendmentCharges are Decimal, while the increment,
    ''' decrease and new amount fields are Strings.
    ''' </summary>
    <OperationContract()>
    Function Save_BGAmendment(Id As Integer, bgid As String, uxNewApplicantName As String, uxNewApplicantAddress As String, uxNewBeneficiaryName As String, uxGuranteeAmount As Decimal, uxIncrementBGAmount As String, uxDecreaseBGAmount As String, uxNewBGAmounthdn As String, uxAmendmentCharges As Decimal, uxNewExpiryDate As Date, UserId As Integer, orgelementid As Integer) As Integer

    <OperationContract()>
    Function Search_BGAmendment(AccountId As Integer, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Load_BGAmendmentDetails(id As Integer, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Load_BGByGrid(bgid As Integer, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function DeleteBGAmendment(BGAmendmentId As Integer, BGApplicationId As Integer, orgelementid As Integer) As Integer

    ''' <summary>
    ''' Every filter except AccountId and orgelementid is a String, including the shipment-date
    ''' range, so the contract checks no date format.
    ''' </summary>
    <OperationContract()>
    Function Load_LCInquiry(AccountId As Integer, IsImport As String, uxSystemID As String, uxReferenceNo As String, uxBeneficiary As String, uxCurrencyCode As String, uxFromLastShipmentDate As String, uxToLastShipmentDate As String, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Load_SGInquiry(AccountId As Integer, uxSGSystemId As String, uxSgApplicantName As String, uxSgShipperName As String, uxSgVoyageFlightNo As String, uxSgShipperCompName As String, uxSgCurrencyCode As String, uxFromSgShipmentDate As String, uxToSgShipmentDate As String, orgelementid As Integer) As DataSet

    ''' <summary>
    ''' Two date ranges, sanction and expiry, arrive as String pairs alongside the other text
    ''' filters.
    ''' </summary>
    <OperationContract()>
    Function Load_BGInquiry(AccountId As Integer, uxBgSystemId As String, uxBgApplicantName As String, uxBgBeneficiary As String, uxBgPurpose As String, uxBgNo As String,
                            uxBgCurrencyCode As String, uxBgFromSanctionDate As String, uxBgToSanctionDate As String, uxBgFromExpiryDate As String, uxBgToExpiryDate As String, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Load_OngoingTasks(orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Load_OutstandingAmount(AccountId As Integer, orgelementid As Integer) As DataSet

    ''' <summary>
    ''' The three history reads key on String ids with orgelementid.
    ''' </summary>
    <OperationContract()>
    Function Load_LcHistoryDeatils(LCID As String, orgelementid As Integer) As DataSet
    <OperationContract()>
    Function Load_SgHistoryDeatils(SGId As String, orgelementid As Integer) As DataSet
    <OperationContract()>
    Function Load_BgHistoryDeatils(BGId As String, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Load_LcInquiryDeatils(LCId As String, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Load_BgInquiryDeatils(BGId As String, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function Load_SgInquiryDeatils(SGId As String, orgelementid As Integer) As DataSet

    ''' <summary>
    ''' Takes no input and returns a DataSet, not a Date value.
    ''' </summary>
    <OperationContract()>
    Function GetWorkingDate() As DataSet

    <OperationContract()>
    Function loadLCNumber(accountid As Integer, orgelementID As Integer) As DataSet

    ''' <summary>
    ''' Keyed by the uxLCNumberType String; Save_LCAmendment takes the same LCNumberType alongside
    ''' an Integer lcapplicationid.
    ''' </summary>
    <OperationContract()>
    Function load_lcapplicationid(uxLCNumberType As String, orgelementID As Integer) As DataSet

    ''' <summary>
    ''' Differs from SaveLCAmendment only by the underscore in its name, and carries request status,
    ''' type and remark rather than amendment figures.
    ''' </summary>
    <OperationContract()>
    Function Save_LCAmendment(UserID As Integer, AccountId As Integer, lcapplicationid As Integer, LCNumberType As String, uxAmendmentDate As String, orgelementID As Integer, RequestStatus As Integer, remark As String, RequestType As Integer) As Integer

    <OperationContract()>
    Function GetRangeCheckbook_IBL(AccountID As Integer, orgElementId As Integer) As DataSet
    ''' <summary>
    ''' Begins with SaveStopPaymentRequest's nine parameters and adds ChoiceNo, ChooseOption and
    ''' range fields; the ranges and cheque number lists travel as Strings.
    ''' </summary>
    <OperationContract()>
    Function SaveStopPaymentRequest_IBL(loginId As Integer, orgElementId As Integer,
                                    AccountId As Integer, chequeNo As Integer, chqueDate As DateTime, issuedTo As String, amount As Decimal, remarks As String, ChequeBookNumber As Integer, ChoiceNo As Integer,
                                    chequeNumbers As String, fromRange As String, toRange As String, RangeRemark As String, ChequeNumbersInRange As String,
                                    ChequeBookDetailId As String, ChooseOption As Integer) As Integer

    <OperationContract()>
    Function GetCheckDetailID(ChequeBookDetailId As String) As DataSet

    <OperationContract()>
    Function GetLCAmendmentRequestDetails(request_Id As Integer) As DataSet

    <OperationContract()>
    Function GetStopPaymentDetails_IBL(ReqID As String, Mode As Integer, AccountId As Integer) As DataSet

    <OperationContract()>
    Function GetStopPaymentDetails_RangeOfCheck(requestid As Integer) As DataSet

    ''' <summary>
    ''' uxAmount is a String, not Decimal; FromOrgElementId and ToOrgElementId are sent separately
    ''' from orgelementid.
    ''' </summary>
    <OperationContract()>
    Function SaveIntraBankFundTransfer(AccountId As Integer, userid As Integer, orgelementid As Integer, RequestStatus As String, RequestType As String, FundTransferType As Integer, uxBenAccNo As String,
                             uxAmount As String, uxRemarks As String, FromAccountNumber As String, FromOrgElementId As Integer, ToOrgElementId As Integer) As Integer

    ''' <summary>
    ''' Carries bank and branch as well as bankname and branchname, all Strings, and has no
    ''' ToOrgElementId.
    ''' </summary>
    <OperationContract()>
    Function SaveInterBankFundTransfer(AccountId As Integer, userid As Integer, orgelementid As Integer, RequestStatus As String, RequestType As String, FundTransferType As Integer, bank As String, branch As String, uxBenAccNo As String,
                            uxAmount As String, uxRemarks As String, FromAccountNumber As String, FromOrgElementId As Integer, bankname As String, branchname As String) As Integer
    <OperationContract()>
    Function BindBank_FT(orgelementid As Integer) As DataSet
    ''' <summary>
    ''' bankid is a String here, paired with orgelementid.
    ''' </summary>
    <OperationContract()>
    Function BindBranches_FT(orgelementid As Integer, bankid As String) As DataSet
    <OperationContract()>
    Function getfundtransfer_IBL(Request_Id As Integer) As DataSet
    ''' <summary>
    ''' Twenty-seven parameters that positional callers must match in order; AmountOfTransfer and
    ''' TransferAmount are Decimal, but Fee and SwiftDate are Strings.
    ''' </summary>
    <OperationContract()>
    Function SaveSwiftRequest(loginid As Integer, AccountId As Integer, OrgElementId As Integer, RequestStatusId As Integer, RequestType As Integer,
                              SwiftDate As String, RemittersName As String, RemittersAddress As String, ContactName As String, PhoneNumber As String, Email As String,
                              AmountOfTransfer As Decimal, Fee As String, TransferAmount As Decimal, CurrencyId As Integer, IntermediaryBank As String, SwiftBICCode As String,
                              BeneficiaryBankAcNo As String, BeneficiaryName As String, BeneficiaryBank As String, BeneficiaryAcNo As String, Swift_Mandatory As String, BeneficiaryBankAdd As String,
                              DestinationCountry As String, BankIdentifier As String, PaymentDetails As String, IsChargesBy As String) As Integer
    <OperationContract()>
    Function Get_WireTransferDetails(RequestId As Integer) As DataSet
    <OperationContract()>
    Function BindCurrency() As DataSet

    ''' <summary>
    ''' Returns a DataSet rather than a Boolean.
    ''' </summary>
    <OperationContract()>
    Function CheckChequeBookExistorNot(AccountId As Integer, orgelementid As Integer) As DataSet

    <OperationContract()>
    Function BindBgType(orgelementid As Integer) As DataSet
    <OperationContract()>
    Function GetCurrencyAccount(AccountID As Integer, Orgelementid As Integer) As DataSet

    ''' <summary>
    ''' Takes an account number String and returns a String, unlike SaveChequeBookRequest's ids and
    ''' Integer result.
    ''' </summary>
    <OperationContract()>
    Function SavingChequeRequest(AccountNo As String, NoOfChequeBook As Integer) As String

    <OperationContract()>
    Function GetDepositeType() As DataSet

    <OperationContract()>
    Function GetCurrencyType() As DataSet

    <OperationContract()>
    Function GetAccStatementFrequency() As DataSet

    ''' <summary>
    ''' IsChequeBookRequired is an Int16, not a Boolean, so it accepts -32768 to 32767;
    ''' LinkCheckingAccountid and AccountID are separate Integers.
    ''' </summary>
    <OperationContract()>
    Function SaveDepositeRequest(LoginId As Integer, orgElementId As Integer, DepositeTypeId As Integer, CurrencyTypeId As Integer, AccStatementFrequencyId As Integer,
                        IsChequeBookRequired As Int16, Remarks As String, DepositAmount As Decimal, PeriodInMonths As Integer, LinkCheckingAccountid As Integer,
                        ExpiryDate As Date, AccountID As Integer) As Integer

    <OperationContract()>
    Function GetDepositeApplicationRequest(ReqID As String) As DataSet

    ''' <summary>
    ''' The default CurrencyId of 0 lives only in the .NET signature; WSDL metadata carries no
    ''' default, so clients built from it pass the value. LoginId is a String here.
    ''' </summary>
    <OperationContract()>
    Function GetCheckingAccounts(LoginId As String, Optional CurrencyId As Integer = 0) As DataSet

End Interface
