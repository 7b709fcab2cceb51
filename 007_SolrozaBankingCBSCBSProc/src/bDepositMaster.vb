' Keeps one term-deposit record in memory and carries out the deposit arithmetic and checks that
' act on it. GetRecord fetches the row through the deposit data layer into rsMain and spreads it
' over the mvar fields via FillProperties. InsertUpdateRecord writes the fields back into rsMain
' via FillRs before the data layer saves it, so an update relies on rsMain from an earlier load.
' GetInterest works out recurring, simple or compounded interest and applies the branch round-off
' and minimum, GetMaturity adds the principal to it, and CalculatePrematureInterest feeds it the
' premature term and rate. The IsValidFor checks clear mvarErrorStr, run every test and append one
' pipe-ended message per failure. Option Strict Off lets the many Object, Short and Long values
' convert implicitly, so a bad value shows up as a run-time cast or overflow error, which each
' method rethrows through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSDB
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Utility

Partial Public Class bDepositMaster
    Inherits BusinessCommon
    Implements IDisposable


#Region "Class Variables"

    Private disposed As Boolean
    ''' <summary>
    ''' Every Catch block below passes this string to LANVOVEXError as its third argument, after the
    ''' method name, so each wrapped exception is built with both the module and the method it came
    ''' from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDepositMaster"

    'Deposit Type
    Private Const CSTCUMMDEP As String = "Cummulative"
    Private Const CSTNONCUMMDEP As String = "Non-Cummulative"

    ''' <summary>
    ''' Each field backs one property below, and the setters copy the value in with no range or
    ''' consistency checks, so validation rests with the caller. Several figures come in pairs, such
    ''' as due and paid or credit and debit, and nothing here keeps a pair in step.
    ''' </summary>
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarDepositNumber As Short
    Private mvarScheme As Short
    Private mvarReceiptNumber As String
    Private mvarDepositAmount As Decimal
    Private mvarDepositDate As Object
    Private mvarDepositSource As Short
    Private mvarPeriodMonth As Short
    Private mvarPeriodDays As Short
    Private mvarDicgcfees As Short
    Private mvarITCode As Short
    Private mvarCountry As Short
    Private mvarFEAmount As Decimal
    Private mvarFERate As Decimal
    Private mvarFECurrency As Short
    Private mvarPartWithdrawalTotal As Short
    Private mvarPartWithdrawal As Decimal
    Private mvarPartWithdrawalDue As Decimal
    Private mvarPartWithdrawalPaid As Decimal
    Private mvarPartWithdrawalTax As Decimal
    Private mvarPartWithdrawalDate As Object
    Private mvarPartWithrawalMaturity As Decimal
    Private mvarInterestIndicator As Short
    Private mvarInterestPattern As Short
    Private mvarInterestRate As Decimal
    Private mvarInterestFrequency As Short
    Private mvarInterestAmount As Decimal
    Private mvarInterestProvision As Decimal
    Private mvarInterestPaid As Decimal
    Private mvarProvisionDate As Object
    Private mvarProvisionDueDate As Object
    Private mvarInterestPaidDate As Object
    Private mvarInterestReference As Short
    Private mvarMaturityAmount As Decimal
    Private mvarMaturityDate As Object
    Private mvarInstallmentFrequency As Short
    Private mvarInstallmentAmount As Decimal
    Private mvarDueInstallament As Short
    Private mvarPaidInstallment As Short
    Private mvarInstallmentPaidDate As Object
    Private mvarInstallmentDueDate As Object
    Private mvarPenalPattern As Short
    Private mvarPenalAmount As Decimal
    Private mvaroverduedate As Object
    Private mvarClosingAmount As Decimal
    Private mvarClosingDate As Object
    Private mvarClosingSource As Short
    Private mvarFERateClosing As Decimal
    Private mvarPaymentMode As Short
    Private mvarAgent As Integer
    Private mvarTDS As Short
    Private mvarCummulativeTax As Decimal
    Private mvarYearlyTax As Decimal
    Private mvarFiscalAmount As Decimal
    Private mvarExcessInterest As Decimal
    Private mvarMaturityProvision As Decimal
    Private mvarProduct As Decimal
    Private mvarAccumulateInterest As Decimal
    Private mvarTdsMaturity As Decimal
    Private mvarMaturityProvDate As Object
    Private mvarOriginalDepoDate As Object
    Private mvarOriginalReceiptNo As String
    Private mvarDateOfDeposit As Object
    Private mvarRenewalDate As Object
    Private mvarNoOfRenewal As Short
    Private mvarTotalRenewal As Short
    Private mvarSBLinkBranchCode As Integer
    Private mvarSBLinkAccount As Double
    Private mvarFirstDeposit As Decimal
    Private mvarRDtoFDLinkBranchCode As Integer
    Private mvarRDtoFDLinkAccount As Double
    Private mvarByOldRate As Decimal
    Private mvarIntFrequency As Short
    Private mvarFDRprinted As Short
    Private mvarFDRinCostody As Short
    Private mvarLien As Short
    Private mvarLienReference As Short
    Private mvarLienAmount As Decimal
    Private mvarInterestPayment As Short
    Private mvarStatus As Short
    ''' <summary>
    ''' GetRecord overwrites this with pPreMatRate on each successful load, and it is 0 when that
    ''' argument is left out. CalculatePrematureInterest converts it with CDec and passes it to
    ''' GetInterest as the rate for every premature stretch, both the recurring and the fixed part.
    ''' </summary>
    Private mvarPreMatureInterestRate As Single
    ''' <summary>
    ''' CalculatePrematureInterest assigns this only at its very end, so a run that throws partway
    ''' leaves the figure from the previous run in place. Each run replaces the value rather than
    ''' adding to it.
    ''' </summary>
    Private mvarPreMatureInterest As Decimal
    ''' <summary>
    ''' CalculateLateInstallmentCharges resets this to 0 before it tests anything, so a deposit with
    ''' nothing late, or with a due date IsDate rejects, reads 0 rather than a charge left over from
    ''' an earlier call.
    ''' </summary>
    Private mvarLateInstallmentCharges As Decimal
    ''' <summary>
    ''' CalculateLateInstallmentCharges converts WorkingDate with CDate, so by the time that method
    ''' runs it must hold something CDate accepts. Nothing or DBNull here would raise an exception,
    ''' which is then wrapped and rethrown.
    ''' </summary>
    Private mvarWorkingDate As Object
    ''' <summary>
    ''' The validation checks trim this before comparing it with "R", while
    ''' CalculatePrematureInterest compares it exactly as stored. GetRecord derives it from the
    ''' account type only when the loaded value is blank.
    ''' </summary>
    Private mvarSchemeNature As String
    Private NewInterest As Decimal
    Private mvarTaxAmount As Decimal
    ''' <summary>
    ''' Messages collect here, each one ending in "|". GetRecord replaces the whole string when no
    ''' deposit is found, the IsValidFor checks clear it before testing, and isValidGeneral only
    ''' appends, so what it adds depends on whether its caller cleared the string first.
    ''' </summary>
    Private mvarErrorStr As String
    Private mvarCashWithdrawalLimit As Decimal
    Private mvarInterestCreditToAccount As Double
    Private mvarAmountDebitCredit As Decimal
    Private mvarIntAmtCreditToAc As Decimal
    Private mvarInterestDebitToAccount As Decimal
    Private mvarInterestCreditToPL As Decimal
    Private mvarInterestDebitToPL As Decimal
    Private mvarInterestCreditToPayable As Decimal
    Private mvarInterestDebitToPayable As Decimal
    Private mvarInterestProvisionCreditToPayable As Decimal
    Private mvarInterestProvisionDebitToPayable As Decimal
    Private mvarInterestProvisionCreditToPL As Decimal
    Private mvarInterestProvisionDebitToPL As Decimal
    Private mvarExcessInterestCreditToAccount As Decimal
    Private mvarExcessInterestDebitToPL As Decimal
    Private mvarExcessInterestCreditToPayable As Decimal
    Private mvarInterestCreditToOverdueAccount As Decimal
    Private mvarInterestDebitToOverdueAccount As Decimal
    Private mvarAmountCreditToOverdueAccount As Decimal
    Private mvarAmountDebitToOverDueAccount As Decimal
    Private mvarAmountCreditToAccount As Decimal
    Private mvarAmountDebitToAccount As Decimal
    Private mvarTDSDebitToAccount As Decimal
    Private mvarTDSDebitToPayable As Decimal
    Private mvarTDSCreditToTDSGL As Decimal
    Public ExInterest As Decimal
    Private mvarIncomeTaxCode As Short
    Private mvarRenewAmtFromIntPayable As Decimal
    Private mvarRenewAmtFromDepositAmt As Decimal
    Private mvarRenewAmtOverMaturity As Decimal
    Private mvarDepositType As String
    Private mvarITCodeDesc As String
    Private mvarAcStatusDesc As String
    Private mvarReceiptPrintCnt As Short
    Private mvarLastPrintDate As Object
    Private mvarIsFwdChqIssued As Byte
    Private mvarMaturityCrAcNo As Double
    Private mvarTDSFromAcNo As Double
    Private mvarRenewInstruction As Short
    Private mvarRenewalPeriodDays As Short
    Private mvarRenewalPeriodMonth As Short
    Private mvarRenewWithInterest As Short
    Private mvarEnticipatedInterest As Decimal
    Private mvarEnticipatedTDS As Decimal
    Private mvarAcName As String
    Private mvarReceiptInCustody As Byte ' to avoid conflict in custody concept start
    Private mvarCustodyDate As Object
    Private mvarCustodyRemarks As String
    Private mvarCustodyOperator As Short
    Private mvarCustodySupervisor As Short
    Private mvarCustodyNode As Integer ' to avoid conflict in custody concept end
    Private mvarIsCustodyAuthorised As Byte
    Private mvarCustodyRevokeDate As Object
    Private mvarCustodyRevokeOperator As Short
    Private mvarCustodyRevokeSupervisor As Short
    Private mvarIsCustodyRevokeAuthorised As Byte
    Private mvarRevokeNode As Integer
    Private mvarExtConvRenInd As Byte ' 1 For Ext, 0 For Conventional
    Private mvarOldAcNo As Double
    Private mvarOldDepositNumber As Short
    Private mvarTDSReceived As Decimal
    Private mvarCurrencyCode As String
    Private mvarTDIntDistributionStr As String
    Private mvarTDMatDistributionStr As String
    Private mvarPrematureCompoundedReq As Boolean ' Used in case of quarterly calc if tax if compounded.
    Private mvarCalcInterestOnIntRest As Boolean ' Used to find the interest rate on which frequent int is to be paid and diagno and modified Interest causing problem.
    Private mvarExcessIntRate As Decimal
    Private mvarWithdrawalWithInterest As Boolean
    ''' <summary>
    ''' GetRecord overwrites this with pIntRateForPremature on each successful load, and it is 0
    ''' when the argument is left out. A value set through IntRateForPremature before a load
    ''' therefore does not survive it. A failed load returns before reaching the assignment and
    ''' leaves the value alone.
    ''' </summary>
    Private mvarIntRateForPremature As Short

    Private Const vcInterest As Byte = 0
    Private Const vcMaturity As Byte = 1
    Private Const vcAcParaFldNoOfAutoRenewals As Short = 1

    Private mvarNetDepositPayableAmt As Decimal
    ''' <summary>
    ''' Public fields, unlike the properties, are written directly by callers with no accessor in
    ''' between, so nothing sees or checks a change to them.
    ''' </summary>
    Public DispAcCurrency As String
    ''' <summary>
    ''' GetRecord calls the account lookup whenever either DispAcAlpha or DispAcCurrency is empty or
    ''' Nothing, so a caller that fills both beforehand skips that call. GetInterest reads
    ''' DispAcCurrency as the currency for its branch round-off lookup and overwrites it when it is
    ''' given a currency code.
    ''' </summary>
    Public DispAcAlpha As String
    Public InterestPaymentDetail As bInterestPaymentDetail
    ''' <summary>
    ''' These public fields are separate from the mvarPartWithdrawal fields behind the properties of
    ''' similar names. Writing PartWithdrawalDue leaves mPartWithdrawalDue unchanged, and the other
    ''' way round, so any copying between the two sets is left to callers.
    ''' </summary>
    Public mPartWithdrawalDue As Decimal
    Public mPartWithdrawalPaid As Decimal
    Public mPartWithdrawalTax As Decimal
    Public mPartWithdrawalTdsMaturity As Decimal
    Public mPartWithdrawalMaturity As Decimal
    Private mvarPrematureRate As Decimal
    Private mvarPrematureAmount As Decimal
    Private mvarIntThroughECS As Boolean
    Private mvarECSRefAuto As Integer
    Private mvarOtherDepInTDCashLimit As Byte
    Private mvarIsForPartWith As Boolean
    Private mvarDoNotFillOtherProperties As Boolean
    Private mvarFDODActivated As Boolean
    Private mvarDailyDepPayment As Boolean
    Private bytProductcode As Byte
    Private mvarPremMonthForSimpleInt As Short
    Private mvarOldMatAmt As Decimal
    Private mvarInstAmt As Decimal
    Private mvarTDSRecoverable As Decimal
    Private mvarTDSCalcRecoverable As Decimal
    Private mvarPLACForPenalPremComm As Double
    Private mvarPenalonPrematureClose As Decimal
    'Note that in case of SB Link do not use PLAC of Interest collection in case of deposits and loans.
    Private mvarRepoRateReq As Short
    Private mvarRepoPattern As Short
    Private mvarRepoRate As Decimal
    Private mvarToSpreadRate As Decimal
    Private mvarMargin As Decimal
    Private mvarMinRate As Decimal
    Private mvarMaxRate As Decimal
    Private mvarTenderDepositName As String
    Public mvarInterestSlabs As String
    Private mvarCorrOperator As Integer
    ''' <summary>
    ''' Table shared between GetRecord and InsertUpdateRecord. GetRecord replaces it with whatever
    ''' the data layer returns, even an empty table. InsertUpdateRecord reuses it for an update, or
    ''' rebuilds it as one blank row for an insert or when it is still Nothing, and reads the saved
    ''' deposit number back from row 0.
    ''' </summary>
    Private rsMain As DataTable
    Public IsForFixMaturityAmt As Boolean
    Public blnFromDayBegin As Boolean
    Public IsForSafixReversal As Boolean
    Public IsVoucherTypePartWith As Boolean
    Public mIsForIntCalc As Boolean
    Public mNodeId As Integer

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Any Byte is accepted. Only 1 and 0 carry the meaning noted on the field.
    ''' </summary>
    Public Property ExtConvRenInd() As Byte
        Get
            ExtConvRenInd = mvarExtConvRenInd
        End Get
        Set(ByVal Value As Byte)
            mvarExtConvRenInd = Value
        End Set
    End Property

    Public Property AcName() As String
        Get
            AcName = mvarAcName
        End Get
        Set(ByVal Value As String)
            mvarAcName = Value
        End Set
    End Property

    ''' <summary>
    ''' isValidGeneral checks this branch when no branch code is passed, and GetInterest uses it for
    ''' the branch round-off lookup, so set it before calling either of them.
    ''' </summary>
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Account numbers are held as Double. Whole numbers stay exact only up to 2^53, that is
    ''' 9,007,199,254,740,992, so longer numbers lose their last digits. The same holds for
    ''' SBLinkAccount, RDtoFDLinkAccount, OldAcNo, MaturityCrAcNo and TDSFromAcNo.
    ''' </summary>
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            ' After a successful InsertUpdateRecord this is reassigned from row 0 of rsMain, so
            ' whatever was set before the save is replaced by the number the data layer stored.
            mvarDepositNumber = Value
        End Set
    End Property

    Public Property Scheme() As Short
        Get
            Scheme = mvarScheme
        End Get
        Set(ByVal Value As Short)
            mvarScheme = Value
        End Set
    End Property

    Public Property ReceiptNumber() As String
        Get
            ReceiptNumber = mvarReceiptNumber
        End Get
        Set(ByVal Value As String)
            mvarReceiptNumber = Value
        End Set
    End Property

    Public Property DepositAmount() As Decimal
        Get
            DepositAmount = mvarDepositAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarDepositAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object rather than Date, like every other date property here, so it can carry Nothing
    ''' or DBNull.Value as well as a date. Converting DBNull.Value with CDate raises
    ''' InvalidCastException, and converting Nothing gives the default Date. Callers check for both
    ''' before converting.
    ''' </summary>
    Public Property DepositDate() As Object
        Get
            DepositDate = mvarDepositDate
        End Get
        Set(ByVal Value As Object)
            ' CalculatePrematureInterest converts this with CDate to get the start of the
            ' premature term, so it must hold a date before that method runs.
            mvarDepositDate = Value
        End Set
    End Property

    Public Property DepositSource() As Short
        Get
            DepositSource = mvarDepositSource
        End Get
        Set(ByVal Value As Short)
            mvarDepositSource = Value
        End Set
    End Property

    ''' <summary>
    ''' Short, so a term above 32767 cannot be held. With Option Strict Off, assigning a larger
    ''' Integer raises OverflowException. PeriodDays has the same limit.
    ''' </summary>
    Public Property PeriodMonth() As Short
        Get
            PeriodMonth = mvarPeriodMonth
        End Get
        Set(ByVal Value As Short)
            mvarPeriodMonth = Value
        End Set
    End Property

    Public Property PeriodDays() As Short
        Get
            PeriodDays = mvarPeriodDays
        End Get
        Set(ByVal Value As Short)
            mvarPeriodDays = Value
        End Set
    End Property

    Public Property Dicgcfees() As Short
        Get
            Dicgcfees = mvarDicgcfees
        End Get
        Set(ByVal Value As Short)
            mvarDicgcfees = Value
        End Set
    End Property

    Public Property ITCode() As Short
        Get
            ITCode = mvarITCode
        End Get
        Set(ByVal Value As Short)
            mvarITCode = Value
        End Set
    End Property

    Public Property Country() As Short
        Get
            Country = mvarCountry
        End Get
        Set(ByVal Value As Short)
            mvarCountry = Value
        End Set
    End Property

    Public Property FEAmount() As Decimal
        Get
            FEAmount = mvarFEAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarFEAmount = Value
        End Set
    End Property

    Public Property FERate() As Decimal
        Get
            FERate = mvarFERate
        End Get
        Set(ByVal Value As Decimal)
            mvarFERate = Value
        End Set
    End Property

    Public Property FECurrency() As Short
        Get
            FECurrency = mvarFECurrency
        End Get
        Set(ByVal Value As Short)
            mvarFECurrency = Value
        End Set
    End Property

    Public Property PartWithdrawalTotal() As Short
        Get
            PartWithdrawalTotal = mvarPartWithdrawalTotal
        End Get
        Set(ByVal Value As Short)
            mvarPartWithdrawalTotal = Value
        End Set
    End Property

    Public Property PartWithdrawal() As Decimal
        Get
            PartWithdrawal = mvarPartWithdrawal
        End Get
        Set(ByVal Value As Decimal)
            ' CalculatePrematureInterest subtracts this from DepositAmount to get the principal of
            ' a non-recurring deposit. For example, 100000 deposited with 20000 withdrawn earns
            ' premature interest on 80000. The recurring path ignores it.
            mvarPartWithdrawal = Value
        End Set
    End Property

    Public Property PartWithdrawalDue() As Decimal
        Get
            PartWithdrawalDue = mvarPartWithdrawalDue
        End Get
        Set(ByVal Value As Decimal)
            mvarPartWithdrawalDue = Value
        End Set
    End Property

    Public Property PartWithdrawalPaid() As Decimal
        Get
            PartWithdrawalPaid = mvarPartWithdrawalPaid
        End Get
        Set(ByVal Value As Decimal)
            mvarPartWithdrawalPaid = Value
        End Set
    End Property

    Public Property PartWithdrawalTax() As Decimal
        Get
            PartWithdrawalTax = mvarPartWithdrawalTax
        End Get
        Set(ByVal Value As Decimal)
            mvarPartWithdrawalTax = Value
        End Set
    End Property

    Public Property PartWithdrawalDate() As Object
        Get
            PartWithdrawalDate = mvarPartWithdrawalDate
        End Get
        Set(ByVal Value As Object)
            mvarPartWithdrawalDate = Value
        End Set
    End Property

    Public Property PartWithrawalMaturity() As Decimal
        Get
            PartWithrawalMaturity = mvarPartWithrawalMaturity
        End Get
        Set(ByVal Value As Decimal)
            mvarPartWithrawalMaturity = Value
        End Set
    End Property

    Public Property InterestIndicator() As Short
        Get
            InterestIndicator = mvarInterestIndicator
        End Get
        Set(ByVal Value As Short)
            ' In GetInterest, 2 selects simple interest and 1 makes the period counter run. Any
            ' other value leaves prowcount at 0, so the compounding formula raises to the power 0
            ' and reduces to simple interest on the months or days. CalculatePrematureInterest
            ' passes this field straight through.
            mvarInterestIndicator = Value
        End Set
    End Property

    Public Property InterestPattern() As Short
        Get
            InterestPattern = mvarInterestPattern
        End Get
        Set(ByVal Value As Short)
            mvarInterestPattern = Value
        End Set
    End Property

    Public Property InterestRate() As Decimal
        Get
            InterestRate = mvarInterestRate
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestRate = Value
        End Set
    End Property

    Public Property InterestFrequency() As Short
        Get
            InterestFrequency = mvarInterestFrequency
        End Get
        Set(ByVal Value As Short)
            ' GetInterest maps 2, 3 and 4 to periods of 3, 6 and 12 months. Any other value,
            ' including 0 and 1, means monthly periods. Only 1 can reach the discounted formula,
            ' which also needs simple interest and a discounted deposit.
            mvarInterestFrequency = Value
        End Set
    End Property

    Public Property InterestAmount() As Decimal
        Get
            InterestAmount = mvarInterestAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestAmount = Value
        End Set
    End Property

    Public Property InterestProvision() As Decimal
        Get
            InterestProvision = mvarInterestProvision
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestProvision = Value
        End Set
    End Property

    Public Property InterestPaid() As Decimal
        Get
            InterestPaid = mvarInterestPaid
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestPaid = Value
        End Set
    End Property

    Public Property ProvisionDate() As Object
        Get
            ProvisionDate = mvarProvisionDate
        End Get
        Set(ByVal Value As Object)
            mvarProvisionDate = Value
        End Set
    End Property

    Public Property ProvisionDueDate() As Object
        Get
            ProvisionDueDate = mvarProvisionDueDate
        End Get
        Set(ByVal Value As Object)
            mvarProvisionDueDate = Value
        End Set
    End Property

    Public Property InterestPaidDate() As Object
        Get
            InterestPaidDate = mvarInterestPaidDate
        End Get
        Set(ByVal Value As Object)
            mvarInterestPaidDate = Value
        End Set
    End Property

    Public Property InterestReference() As Short
        Get
            InterestReference = mvarInterestReference
        End Get
        Set(ByVal Value As Short)
            mvarInterestReference = Value
        End Set
    End Property

    Public Property MaturityAmount() As Decimal
        Get
            MaturityAmount = mvarMaturityAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarMaturityAmount = Value
        End Set
    End Property

    Public Property MaturityDate() As Object
        Get
            MaturityDate = mvarMaturityDate
        End Get
        Set(ByVal Value As Object)
            mvarMaturityDate = Value
        End Set
    End Property

    Public Property InstallmentFrequency() As Short
        Get
            InstallmentFrequency = mvarInstallmentFrequency
        End Get
        Set(ByVal Value As Short)
            mvarInstallmentFrequency = Value
        End Set
    End Property

    Public Property InstallmentAmount() As Decimal
        Get
            InstallmentAmount = mvarInstallmentAmount
        End Get
        Set(ByVal Value As Decimal)
            ' Any amount above 0 switches GetInterest and GetMaturity to the recurring formulas
            ' whatever SchemeNature holds. CalculatePrematureInterest passes it only on its "R"
            ' path and passes 0 for every fixed-deposit stretch.
            mvarInstallmentAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' NetDueInstallments reads this value through the property, so a change here shifts the net
    ''' count straight away.
    ''' </summary>
    Public Property DueInstallament() As Short
        Get
            DueInstallament = mvarDueInstallament
        End Get
        Set(ByVal Value As Short)
            mvarDueInstallament = Value
        End Set
    End Property

    Public Property PaidInstallment() As Short
        Get
            PaidInstallment = mvarPaidInstallment
        End Get
        Set(ByVal Value As Short)
            mvarPaidInstallment = Value
        End Set
    End Property

    Public Property InstallmentPaidDate() As Object
        Get
            InstallmentPaidDate = mvarInstallmentPaidDate
        End Get
        Set(ByVal Value As Object)
            mvarInstallmentPaidDate = Value
        End Set
    End Property

    Public Property InstallmentDueDate() As Object
        Get
            InstallmentDueDate = mvarInstallmentDueDate
        End Get
        Set(ByVal Value As Object)
            ' CalculateLateInstallmentCharges uses this only when IsDate accepts it. Nothing,
            ' DBNull or text that is not a date produces no late charge at all, even with
            ' instalments outstanding.
            mvarInstallmentDueDate = Value
        End Set
    End Property

    Public Property PenalPattern() As Short
        Get
            PenalPattern = mvarPenalPattern
        End Get
        Set(ByVal Value As Short)
            ' Passed to GetRDPenalCharges as text through CStr, so pattern 3 reaches it as "3".
            mvarPenalPattern = Value
        End Set
    End Property

    Public Property PenalAmount() As Decimal
        Get
            PenalAmount = mvarPenalAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarPenalAmount = Value
        End Set
    End Property

    Public Property overduedate() As Object
        Get
            overduedate = mvaroverduedate
        End Get
        Set(ByVal Value As Object)
            mvaroverduedate = Value
        End Set
    End Property

    Public Property ClosingAmount() As Decimal
        Get
            ClosingAmount = mvarClosingAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarClosingAmount = Value
        End Set
    End Property

    Public Property ClosingDate() As Object
        Get
            ClosingDate = mvarClosingDate
        End Get
        Set(ByVal Value As Object)
            mvarClosingDate = Value
        End Set
    End Property

    Public Property ClosingSource() As Short
        Get
            ClosingSource = mvarClosingSource
        End Get
        Set(ByVal Value As Short)
            mvarClosingSource = Value
        End Set
    End Property

    Public Property FERateClosing() As Decimal
        Get
            FERateClosing = mvarFERateClosing
        End Get
        Set(ByVal Value As Decimal)
            mvarFERateClosing = Value
        End Set
    End Property

    Public Property PaymentMode() As Short
        Get
            PaymentMode = mvarPaymentMode
        End Get
        Set(ByVal Value As Short)
            mvarPaymentMode = Value
        End Set
    End Property

    Public Property Agent() As Integer
        Get
            Agent = mvarAgent
        End Get
        Set(ByVal Value As Integer)
            mvarAgent = Value
        End Set
    End Property

    Public Property TDS() As Short
        Get
            TDS = mvarTDS
        End Get
        Set(ByVal Value As Short)
            mvarTDS = Value
        End Set
    End Property

    Public Property CummulativeTax() As Decimal
        Get
            CummulativeTax = mvarCummulativeTax
        End Get
        Set(ByVal Value As Decimal)
            mvarCummulativeTax = Value
        End Set
    End Property

    Public Property YearlyTax() As Decimal
        Get
            YearlyTax = mvarYearlyTax
        End Get
        Set(ByVal Value As Decimal)
            mvarYearlyTax = Value
        End Set
    End Property

    Public Property FiscalAmount() As Decimal
        Get
            FiscalAmount = mvarFiscalAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarFiscalAmount = Value
        End Set
    End Property

    Public Property ExcessInterest() As Decimal
        Get
            ExcessInterest = mvarExcessInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarExcessInterest = Value
        End Set
    End Property

    Public Property MaturityProvision() As Decimal
        Get
            MaturityProvision = mvarMaturityProvision
        End Get
        Set(ByVal Value As Decimal)
            mvarMaturityProvision = Value
        End Set
    End Property

    Public Property Product() As Decimal
        Get
            Product = mvarProduct
        End Get
        Set(ByVal Value As Decimal)
            mvarProduct = Value
        End Set
    End Property

    Public Property AccumulateInterest() As Decimal
        Get
            AccumulateInterest = mvarAccumulateInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarAccumulateInterest = Value
        End Set
    End Property

    Public Property TdsMaturity() As Decimal
        Get
            TdsMaturity = mvarTdsMaturity
        End Get
        Set(ByVal Value As Decimal)
            mvarTdsMaturity = Value
        End Set
    End Property

    Public Property MaturityProvDate() As Object
        Get
            MaturityProvDate = mvarMaturityProvDate
        End Get
        Set(ByVal Value As Object)
            mvarMaturityProvDate = Value
        End Set
    End Property

    Public Property OriginalDepoDate() As Object
        Get
            OriginalDepoDate = mvarOriginalDepoDate
        End Get
        Set(ByVal Value As Object)
            mvarOriginalDepoDate = Value
        End Set
    End Property

    Public Property OriginalReceiptNo() As String
        Get
            OriginalReceiptNo = mvarOriginalReceiptNo
        End Get
        Set(ByVal Value As String)
            mvarOriginalReceiptNo = Value
        End Set
    End Property

    Public Property DateOfDeposit() As Object
        Get
            DateOfDeposit = mvarDateOfDeposit
        End Get
        Set(ByVal Value As Object)
            mvarDateOfDeposit = Value
        End Set
    End Property

    Public Property RenewalDate() As Object
        Get
            RenewalDate = mvarRenewalDate
        End Get
        Set(ByVal Value As Object)
            mvarRenewalDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing here ties NoOfRenewal to TotalRenewal. Each is set on its own.
    ''' </summary>
    Public Property NoOfRenewal() As Short
        Get
            NoOfRenewal = mvarNoOfRenewal
        End Get
        Set(ByVal Value As Short)
            mvarNoOfRenewal = Value
        End Set
    End Property

    Public Property TotalRenewal() As Short
        Get
            TotalRenewal = mvarTotalRenewal
        End Get
        Set(ByVal Value As Short)
            mvarTotalRenewal = Value
        End Set
    End Property

    Public Property SBLinkBranchCode() As Integer
        Get
            SBLinkBranchCode = mvarSBLinkBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarSBLinkBranchCode = Value
        End Set
    End Property

    Public Property SBLinkAccount() As Double
        Get
            SBLinkAccount = mvarSBLinkAccount
        End Get
        Set(ByVal Value As Double)
            mvarSBLinkAccount = Value
        End Set
    End Property

    Public Property FirstDeposit() As Decimal
        Get
            FirstDeposit = mvarFirstDeposit
        End Get
        Set(ByVal Value As Decimal)
            mvarFirstDeposit = Value
        End Set
    End Property

    Public Property RDtoFDLinkBranchCode() As Integer
        Get
            RDtoFDLinkBranchCode = mvarRDtoFDLinkBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarRDtoFDLinkBranchCode = Value
        End Set
    End Property

    Public Property RDtoFDLinkAccount() As Double
        Get
            RDtoFDLinkAccount = mvarRDtoFDLinkAccount
        End Get
        Set(ByVal Value As Double)
            mvarRDtoFDLinkAccount = Value
        End Set
    End Property

    Public Property ByOldRate() As Decimal
        Get
            ByOldRate = mvarByOldRate
        End Get
        Set(ByVal Value As Decimal)
            mvarByOldRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from InterestFrequency. Neither setter touches the other field.
    ''' </summary>
    Public Property IntFrequency() As Short
        Get
            IntFrequency = mvarIntFrequency
        End Get
        Set(ByVal Value As Short)
            mvarIntFrequency = Value
        End Set
    End Property

    Public Property FDRprinted() As Short
        Get
            FDRprinted = mvarFDRprinted
        End Get
        Set(ByVal Value As Short)
            mvarFDRprinted = Value
        End Set
    End Property

    Public Property FDRinCostody() As Short
        Get
            FDRinCostody = mvarFDRinCostody
        End Get
        Set(ByVal Value As Short)
            mvarFDRinCostody = Value
        End Set
    End Property

    Public Property Lien() As Short
        Get
            Lien = mvarLien
        End Get
        Set(ByVal Value As Short)
            mvarLien = Value
        End Set
    End Property

    Public Property LienReference() As Short
        Get
            LienReference = mvarLienReference
        End Get
        Set(ByVal Value As Short)
            mvarLienReference = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored apart from Lien and DepositAmount. No check here keeps the lien amount within the
    ''' deposit.
    ''' </summary>
    Public Property LienAmount() As Decimal
        Get
            LienAmount = mvarLienAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarLienAmount = Value
        End Set
    End Property

    Public Property InterestPayment() As Short
        Get
            InterestPayment = mvarInterestPayment
        End Get
        Set(ByVal Value As Short)
            mvarInterestPayment = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            ' Each IsValidFor check refuses status 9 and adds the same resource message for it,
            ' while every other value passes this test.
            mvarStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' There is no setter, so code outside the class can only read this. The field keeps its
    ''' default of 0 until the class itself assigns it.
    ''' </summary>
    Public ReadOnly Property CashWithdrawalLimit() As Decimal
        Get
            CashWithdrawalLimit = mvarCashWithdrawalLimit
        End Get
    End Property

    Public Property TaxAmount() As Decimal
        Get
            TaxAmount = mvarTaxAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTaxAmount = Value
        End Set
    End Property

    Public Property IncomeTaxCode() As Short
        Get
            IncomeTaxCode = mvarIncomeTaxCode
        End Get
        Set(ByVal Value As Short)
            mvarIncomeTaxCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other posting figures, which are Decimal, this one is a Double. An amount such as
    ''' 0.1 is held only approximately, and sums of it can differ in the last digits from the
    ''' Decimal figures.
    ''' </summary>
    Public Property InterestCreditToAccount() As Double
        Get
            InterestCreditToAccount = _
            mvarInterestCreditToAccount
        End Get
        Set(ByVal Value As Double)
            mvarInterestCreditToAccount = Value
        End Set
    End Property

    Public Property IsFwdChqIssued() As Byte
        Get
            IsFwdChqIssued = mvarIsFwdChqIssued
        End Get
        Set(ByVal Value As Byte)
            mvarIsFwdChqIssued = Value
        End Set
    End Property

    Public Property LastPrintDate() As Object
        Get
            LastPrintDate = mvarLastPrintDate
        End Get
        Set(ByVal Value As Object)
            mvarLastPrintDate = Value
        End Set
    End Property

    Public Property ReceiptPrintCnt() As Short
        Get
            ReceiptPrintCnt = mvarReceiptPrintCnt
        End Get
        Set(ByVal Value As Short)
            mvarReceiptPrintCnt = Value
        End Set
    End Property

    Public Property MaturityCrAcNo() As Double
        Get
            MaturityCrAcNo = mvarMaturityCrAcNo
        End Get
        Set(ByVal Value As Double)
            mvarMaturityCrAcNo = Value
        End Set
    End Property

    Public Property TDSFromAcNo() As Double
        Get
            TDSFromAcNo = mvarTDSFromAcNo
        End Get
        Set(ByVal Value As Double)
            mvarTDSFromAcNo = Value
        End Set
    End Property

    Public Property EnticipatedInterest() As Decimal
        Get
            EnticipatedInterest = mvarEnticipatedInterest
        End Get
        Set(ByVal Value As Decimal)
            mvarEnticipatedInterest = Value
        End Set
    End Property

    Public Property EnticipatedTDS() As Decimal
        Get
            EnticipatedTDS = mvarEnticipatedTDS
        End Get
        Set(ByVal Value As Decimal)
            mvarEnticipatedTDS = Value
        End Set
    End Property

    ''' <summary>
    ''' Independent of FDRinCostody. Setting one leaves the other as it was.
    ''' </summary>
    Public Property ReceiptInCustody() As Byte
        Get
            ReceiptInCustody = mvarReceiptInCustody
        End Get
        Set(ByVal Value As Byte)
            ' The interest-payment and part-withdrawal checks refuse only a value of exactly 1.
            ' Any other Byte, 2 included, passes those checks.
            mvarReceiptInCustody = Value
        End Set
    End Property

    Public Property CustodyDate() As Object
        Get
            CustodyDate = mvarCustodyDate
        End Get
        Set(ByVal Value As Object)
            mvarCustodyDate = Value
        End Set
    End Property

    Public Property CustodyRemarks() As String
        Get
            CustodyRemarks = mvarCustodyRemarks
        End Get
        Set(ByVal Value As String)
            mvarCustodyRemarks = Value
        End Set
    End Property

    Public Property IsCustodyAuthorised() As Byte
        Get
            IsCustodyAuthorised = mvarIsCustodyAuthorised
        End Get
        Set(ByVal Value As Byte)
            mvarIsCustodyAuthorised = Value
        End Set
    End Property

    Public Property CustodyOperator() As Short
        Get
            CustodyOperator = mvarCustodyOperator
        End Get
        Set(ByVal Value As Short)
            mvarCustodyOperator = Value
        End Set
    End Property

    Public Property CustodySupervisor() As Short
        Get
            CustodySupervisor = mvarCustodySupervisor
        End Get
        Set(ByVal Value As Short)
            mvarCustodySupervisor = Value
        End Set
    End Property

    Public Property CustodyRevokeDate() As Object
        Get
            CustodyRevokeDate = mvarCustodyRevokeDate
        End Get
        Set(ByVal Value As Object)
            mvarCustodyRevokeDate = Value
        End Set
    End Property

    Public Property IsCustodyRevokeAuthorised() As Byte
        Get
            IsCustodyRevokeAuthorised = mvarIsCustodyRevokeAuthorised
        End Get
        Set(ByVal Value As Byte)
            mvarIsCustodyRevokeAuthorised = Value
        End Set
    End Property

    Public Property CustodyRevokeOperator() As Short
        Get
            CustodyRevokeOperator = mvarCustodyRevokeOperator
        End Get
        Set(ByVal Value As Short)
            mvarCustodyRevokeOperator = Value
        End Set
    End Property

    Public Property CustodyRevokeSupervisor() As Short
        Get
            CustodyRevokeSupervisor = mvarCustodyRevokeSupervisor
        End Get
        Set(ByVal Value As Short)
            mvarCustodyRevokeSupervisor = Value
        End Set
    End Property

    Public Property CustodyNode() As Integer
        Get
            CustodyNode = mvarCustodyNode
        End Get
        Set(ByVal Value As Integer)
            mvarCustodyNode = Value
        End Set
    End Property

    Public Property RevokeNode() As Integer
        Get
            RevokeNode = mvarRevokeNode
        End Get
        Set(ByVal Value As Integer)
            mvarRevokeNode = Value
        End Set
    End Property

    Public Property OldAcNo() As Double
        Get
            OldAcNo = mvarOldAcNo
        End Get
        Set(ByVal Value As Double)
            mvarOldAcNo = Value
        End Set
    End Property

    Public Property OldDepositNumber() As Short
        Get
            OldDepositNumber = mvarOldDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarOldDepositNumber = Value
        End Set
    End Property

    Public Property TDSReceived() As Decimal
        Get
            TDSReceived = mvarTDSReceived
        End Get
        Set(ByVal Value As Decimal)
            mvarTDSReceived = Value
        End Set
    End Property

    ''' <summary>
    ''' From here on, each posting figure is a separate bucket. Setting a credit leaves the matching
    ''' debit unchanged, so the caller sets both sides of an entry independently.
    ''' </summary>
    Public Property AmountDebitCredit() As Decimal
        Get
            AmountDebitCredit = mvarAmountDebitCredit
        End Get
        Set(ByVal Value As Decimal)
            mvarAmountDebitCredit = Value
        End Set
    End Property

    Public Property IntAmtCreditToAc() As Decimal
        Get
            IntAmtCreditToAc = mvarIntAmtCreditToAc
        End Get
        Set(ByVal Value As Decimal)
            mvarIntAmtCreditToAc = Value
        End Set
    End Property

    Public Property InterestDebitToAccount() As Decimal
        Get
            InterestDebitToAccount = mvarInterestDebitToAccount
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestDebitToAccount = Value
        End Set
    End Property

    Public Property InterestCreditToPL() As Decimal
        Get
            InterestCreditToPL = mvarInterestCreditToPL
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestCreditToPL = Value
        End Set
    End Property

    Public Property InterestDebitToPL() As Decimal
        Get
            InterestDebitToPL = mvarInterestDebitToPL
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestDebitToPL = Value
        End Set
    End Property

    Public Property InterestCreditToPayable() As Decimal
        Get
            InterestCreditToPayable = mvarInterestCreditToPayable
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestCreditToPayable = Value
        End Set
    End Property

    Public Property InterestDebitToPayable() As Decimal
        Get
            InterestDebitToPayable = mvarInterestDebitToPayable
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestDebitToPayable = Value
        End Set
    End Property

    Public Property InterestDebitToOverDueAccount() As Decimal
        Get
            InterestDebitToOverDueAccount = _
            mvarInterestDebitToOverdueAccount
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestDebitToOverdueAccount = Value
        End Set
    End Property

    Public Property InterestCreditToOverDueAccount() As Decimal
        Get
            InterestCreditToOverDueAccount = _
            mvarInterestCreditToOverdueAccount
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestCreditToOverdueAccount = Value
        End Set
    End Property

    Public Property AmountDebitToOverDueAccount() As Decimal
        Get
            AmountDebitToOverDueAccount = _
            mvarAmountDebitToOverDueAccount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmountDebitToOverDueAccount = Value
        End Set
    End Property

    Public Property AmountCreditToOverDueAccount() As Decimal
        Get
            AmountCreditToOverDueAccount = _
            mvarAmountCreditToOverdueAccount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmountCreditToOverdueAccount = Value
        End Set
    End Property

    Public Property AmountDebitToAccount() As Decimal
        Get
            AmountDebitToAccount = _
            mvarAmountDebitToAccount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmountDebitToAccount = Value
        End Set
    End Property

    Public Property AmountCreditToAccount() As Decimal
        Get
            AmountCreditToAccount = _
            mvarAmountCreditToAccount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmountCreditToAccount = Value
        End Set
    End Property

    Public Property ExcessInterestCreditToAccount() As Decimal
        Get
            ExcessInterestCreditToAccount = _
            mvarExcessInterestCreditToAccount
        End Get
        Set(ByVal Value As Decimal)
            mvarExcessInterestCreditToAccount = Value
        End Set
    End Property

    Public Property ExcessInterestDebitToPL() As Decimal
        Get
            ExcessInterestDebitToPL = mvarExcessInterestDebitToPL
        End Get
        Set(ByVal Value As Decimal)
            mvarExcessInterestDebitToPL = Value
        End Set
    End Property

    Public Property ExcessInterestCreditToPayable() As Decimal
        Get
            ExcessInterestCreditToPayable = _
            mvarExcessInterestCreditToPayable
        End Get
        Set(ByVal Value As Decimal)
            mvarExcessInterestCreditToPayable = Value
        End Set
    End Property

    Public Property TDSDebitToAccount() As Decimal
        Get
            TDSDebitToAccount = mvarTDSDebitToAccount
        End Get
        Set(ByVal Value As Decimal)
            mvarTDSDebitToAccount = Value
        End Set
    End Property

    Public Property TDSDebitToPayable() As Decimal
        Get
            TDSDebitToPayable = mvarTDSDebitToPayable
        End Get
        Set(ByVal Value As Decimal)
            mvarTDSDebitToPayable = Value
        End Set
    End Property

    Public Property TDSCreditToTDSGL() As Decimal
        Get
            TDSCreditToTDSGL = mvarTDSCreditToTDSGL
        End Get
        Set(ByVal Value As Decimal)
            mvarTDSCreditToTDSGL = Value
        End Set
    End Property

    Public Property InterestProvisionCreditToPayable() As Decimal
        Get
            InterestProvisionCreditToPayable = _
            mvarInterestProvisionCreditToPayable
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestProvisionCreditToPayable = Value
        End Set
    End Property

    Public Property InterestProvisionDebitToPayable() As Decimal
        Get
            InterestProvisionDebitToPayable = mvarInterestProvisionDebitToPayable
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestProvisionDebitToPayable = Value
        End Set
    End Property

    Public Property InterestProvisionCreditToPL() As Decimal
        Get
            InterestProvisionCreditToPL = mvarInterestProvisionCreditToPL
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestProvisionCreditToPL = Value
        End Set
    End Property

    Public Property InterestProvisionDebitToPL() As Decimal
        Get
            InterestProvisionDebitToPL = mvarInterestProvisionDebitToPL
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestProvisionDebitToPL = Value
        End Set
    End Property

    Public Property FDODActivated() As Boolean
        Get
            FDODActivated = mvarFDODActivated
        End Get
        Set(ByVal Value As Boolean)
            mvarFDODActivated = Value
        End Set
    End Property

    Public Property RenewAmtFromIntPayable() As Decimal
        Get
            RenewAmtFromIntPayable = mvarRenewAmtFromIntPayable
        End Get
        Set(ByVal Value As Decimal)
            mvarRenewAmtFromIntPayable = Value
        End Set
    End Property


    Public Property RenewAmtFromDepositAmt() As Decimal
        Get
            RenewAmtFromDepositAmt = mvarRenewAmtFromDepositAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarRenewAmtFromDepositAmt = Value
        End Set
    End Property

    Public Property RenewAmtOverMaturity() As Decimal
        Get
            RenewAmtOverMaturity = mvarRenewAmtOverMaturity
        End Get
        Set(ByVal Value As Decimal)
            mvarRenewAmtOverMaturity = Value
        End Set
    End Property

    ''' <summary>
    ''' Depends only on Acno. Set Acno before reading this, or the result reflects whatever account
    ''' number the object held before.
    ''' </summary>
    Public ReadOnly Property AccountType() As Short
        Get
            ' Not stored. It is worked out from mvarAcno on every read, so it always follows the
            ' current Acno and has no setter.
            AccountType = gAccountType(mvarAcno)
        End Get
    End Property

    Public Property SchemeNature() As String
        Get
            SchemeNature = mvarSchemeNature
        End Get
        Set(ByVal Value As String)
            mvarSchemeNature = Value
        End Set
    End Property

    ''' <summary>
    ''' Gives the instalments still owed, clamped at zero. With DueInstallament 5 and
    ''' PaidInstallment 3 the result is 2. With 3 due and 5 paid it is 0, never -2.
    ''' </summary>
    Public ReadOnly Property NetDueInstallments() As Short
        Get
            If DueInstallament > PaidInstallment Then
                ' Short minus Short stays Short, and VB checks integer overflow. This holds only
                ' while PaidInstallment is not negative: 32767 due with -1 paid would overflow.
                Return DueInstallament - PaidInstallment
            Else
                ' Also covers equal counts, so 4 due and 4 paid gives 0.
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Stored as given. No check here ties it to FECurrency, which is held separately as a Short
    ''' code.
    ''' </summary>
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Short, like the other pattern and indicator values. Any value in range is accepted, and the
    ''' setter does not check it against the scheme.
    ''' </summary>
    Public Property IntRateForPremature() As Short
        Get
            IntRateForPremature = mvarIntRateForPremature
        End Get
        Set(ByVal Value As Short)
            mvarIntRateForPremature = Value
        End Set
    End Property

    Public Property RepoRateReq() As Short
        Get
            RepoRateReq = mvarRepoRateReq
        End Get
        Set(ByVal Value As Short)
            mvarRepoRateReq = Value
        End Set
    End Property

    Public Property RepoPattern() As Short
        Get
            RepoPattern = mvarRepoPattern
        End Get
        Set(ByVal Value As Short)
            mvarRepoPattern = Value
        End Set
    End Property

    Public Property RepoRate() As Decimal
        Get
            RepoRate = mvarRepoRate
        End Get
        Set(ByVal Value As Decimal)
            mvarRepoRate = Value
        End Set
    End Property

    Public Property ToSpreadRate() As Decimal
        Get
            ToSpreadRate = mvarToSpreadRate
        End Get
        Set(ByVal Value As Decimal)
            mvarToSpreadRate = Value
        End Set
    End Property

    Public Property Margin() As Decimal
        Get
            Margin = mvarMargin
        End Get
        Set(ByVal Value As Decimal)
            mvarMargin = Value
        End Set
    End Property

    ''' <summary>
    ''' MinRate and MaxRate are stored as given. Nothing here checks that MinRate does not exceed
    ''' MaxRate, or holds InterestRate between them.
    ''' </summary>
    Public Property MinRate() As Decimal
        Get
            MinRate = mvarMinRate
        End Get
        Set(ByVal Value As Decimal)
            mvarMinRate = Value
        End Set
    End Property

    Public Property MaxRate() As Decimal
        Get
            MaxRate = mvarMaxRate
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxRate = Value
        End Set
    End Property

#End Region


#Region "Record access and deposit calculations"

    ''' <summary>
    ''' Loads one deposit of an account into this object. It returns False, with ErrorStr set,
    ''' when no such deposit exists. pIntRateForPremature and pPreMatRate are kept for the
    ''' premature-rate lookup done while the other properties are filled.
    ''' </summary>
    Public Function GetRecord(ByVal AccountID As Double, Optional ByVal SerialNumber As Short = 1, Optional ByRef pTrnFDType As EnumClass.TrnFDOptionEnum = Nothing, _
    Optional ByVal dt As DataTable = Nothing, Optional ByVal pIntRateForPremature As Short = 0, Optional ByVal pPreMatRate As Single = 0) As Boolean
        Dim objDeposit As CBSData.dDepositmaster
        Dim objAccounts As CBSData.dAccounts
        Try
            objDeposit = New CBSData.dDepositmaster
            ' The account number is narrowed to Long for the data layer. CType rounds a fractional
            ' Double to the nearest whole number with halves going to the even side, so 12.5
            ' becomes 12 and 13.5 becomes 14.
            rsMain = objDeposit.GetRecord(CType(AccountID, Long), SerialNumber)
            ' An empty result means no deposit under that account and serial. rsMain now holds
            ' that empty table, the message replaces rather than appends to mvarErrorStr, and the
            ' properties keep whatever an earlier load put in them.
            If rsMain.Rows.Count = 0 Then
                mvarErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0510") & "|"
                Return False
            End If
            ' Both are set before FillProperties runs so that they are already in place while it
            ' fills the rest of the object.
            mvarIntRateForPremature = pIntRateForPremature
            mvarPreMatureInterestRate = pPreMatRate
            FillProperties()
            ' Or evaluates both sides, and VB string comparison treats Nothing as equal to "", so
            ' the lookup runs whenever either display field is unset. It is skipped only when both
            ' already hold text.
            If DispAcAlpha = "" Or DispAcCurrency = "" Then
                objAccounts = New CBSData.dAccounts
                objAccounts.GetAcAlpha_Name_Currency(Acno, DispAcAlpha, AcName, DispAcCurrency)
            End If
            ' This runs after FillProperties, so a scheme nature stored in the record wins. Only a
            ' blank one is derived, from the account type that AccountType works out from the Acno
            ' just loaded.
            If mvarSchemeNature.ToString.Trim = "" Then
                mvarSchemeNature = GetSchemeNature(AccountType)
            End If
            Return True
        Catch ex As Exception
            ' Any exception, including one from the data layer, is wrapped with the method name
            ' and rethrown. The Finally block still drops both data-object references on the way
            ' out.
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objDeposit = Nothing
            objAccounts = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves this deposit. Insert adds a new row, and the data layer gives it the next deposit
    ''' number of the account, which is copied back to DepositNumber. Any other mode writes the
    ''' loaded row, recording a change-history entry for each field that changed.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objDeposit As CBSData.dDepositmaster
        Try
            objDeposit = New CBSData.dDepositmaster
            ' Or evaluates both sides, which is harmless here because the UpdateMode test needs
            ' nothing from rsMain. Fetching serial 0 serves only for the table it returns: its
            ' rows are cleared and one blank row is added for FillRs to fill.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = objDeposit.GetRecord(CType(Acno, Long), 0)
                rsMain.Clear()
                rsMain.Rows.Add(rsMain.NewRow)
            Else
                ' For an update, RecordChanges runs while rsMain still holds the values as loaded.
                ' It has to come before FillRs, because FillRs would overwrite those loaded values
                ' with the current properties before any comparison could be made.
                RecordChanges()
            End If
            FillRs()
            ' The function's result is exactly what the data layer reports. The deposit number is
            ' read back only when that report is True, so a failed save leaves DepositNumber as it
            ' was.
            InsertUpdateRecord = objDeposit.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
                ' With Option Strict Off, the Object cell converts implicitly to Short. A DBNull
                ' there would raise InvalidCastException, which the Catch wraps and rethrows.
                ' Going through the property sets mvarDepositNumber.
                DepositNumber = rsMain.Rows(0).Item("DepositNumber")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objDeposit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the deposits of one account straight from the data layer. The account number is
    ''' narrowed to Long the same way as in GetRecord, and the three flags are passed through
    ''' without checks to choose which deposits come back.
    ''' </summary>
    Public Function GetList(ByVal AcNo As Double, Optional ByVal GetCloseDeposit As Boolean = False, Optional ByVal IsForMultipleWithdraw As Boolean = False, Optional ByVal IsForLienCancellation As Boolean = False) As DataTable
        Try
            Return New CBSData.dDepositmaster().GetList(CType(AcNo, Long), GetCloseDeposit, IsForMultipleWithdraw, IsForLienCancellation)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Rate of an interest pattern for an amount and period as on a date; with
    ''' iGetPreMatureRate the pattern's premature rate.
    ''' </summary>
    Public Function FindRate(ByVal iPattern As Short, ByVal dDate As Date, ByVal dAmount As Decimal, ByVal iMonths As Short, _
                      ByVal iDays As Short, Optional ByVal iGetPreMatureRate As Boolean = False) As Single
        Dim objBFDIR As bFDInterestRate
        Try
            objBFDIR = New bFDInterestRate
            ' The call passes iDays before iMonths, the reverse of this method's own parameter
            ' order, so a change to either signature must keep that pair lined up. The result
            ' comes back as Single, about seven significant digits.
            FindRate = objBFDIR.GetInterestRate(iPattern, dDate, dAmount, iDays, iMonths, iGetPreMatureRate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindRate", g_modName)
        Finally
            objBFDIR = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Interest on a deposit for a period. With an instalment amount the recurring-deposit
    ''' formula is used (instalments carried month by month, 30-day months). Otherwise
    ''' InterestIndicator 2, or CalculateNonCumm, gives simple interest (months at Rate/1200,
    ''' days over 365), and any other indicator compounds per interest period (Frequency 2, 3, 4
    ''' = quarterly, half-yearly, yearly; else monthly). The result is rounded by the branch
    ''' scheme's round-off (0.01 when none) and is 0 below the minimum interest to pay. With
    ''' blnIsPassBrActypevalue the given round-off and minimum are used instead of the lookup.
    ''' </summary>
    Public Function GetInterest(ByVal vNature As EnumClass.TDNatureEnum, ByVal iActype As Short, ByVal Amount As Decimal, _
    ByVal iMonths As Short, ByVal iDays As Short, ByVal DepositDate As Date, ByVal MaturityDate As Date, _
    ByVal Rate As Decimal, ByVal InterestIndicator As Short, ByVal Frequency As Short, ByVal isdiscounted As Boolean, _
    Optional ByVal InstalmentAmount As Decimal = 0, Optional ByVal CalculateNonCumm As Boolean = False, _
    Optional ByVal CalcOnRest As Boolean = True, Optional ByVal pCurrencyCode As String = "", _
    Optional ByVal blnIsPassBrActypevalue As Boolean = False, Optional ByVal sngCreditInterestRoundOff As Single = 0, _
    Optional ByVal decMinimumInterestToPay As Decimal = 0) As Decimal
        ' Months per period: Frequency 2, 3 or 4 gives 3, 6 or 12, and anything else gives 1. Both
        ' the recurring loop and the period counter step by this.
        Dim intFreq As Short
        Dim dteMaturmonth As Date
        ' Reused with two meanings: in the date-based branches it is a day count from
        ' dteMaturmonth to MaturityDate, but in the compounding branch with iDays 0 it is
        ' overwritten with the months left over.
        Dim dtePeriod As Long
        Dim objAcBr As bAccountTypeBr
        Dim mRoundOff As Single
        Dim MiniIntToPay As Decimal
        ' Number of whole periods between DepositDate and MaturityDate. It stays 0 when the
        ' counting loop is skipped, which makes the compound power 1 and the period term of the
        ' simple formula 0.
        Dim prowcount As Short
        Dim TotalDays As Integer
        Dim TotalDepSlabArea As Decimal
        Try
            ' Start of the leftover stretch. It stays at DepositDate when no whole period fits or
            ' the loop is skipped, and otherwise ends up at the end of the last whole period.
            dteMaturmonth = DepositDate
            Select Case Frequency
                Case 2 : intFreq = 3
                Case 3 : intFreq = 6
                Case 4 : intFreq = 12
                Case Else : intFreq = 1
            End Select

            ' Recurring branch: the passed Amount is reset to 0 and ignored, and the term is
            ' turned into 30-day months. For example, 12 months and 15 days gives TotalDays 375
            ' and Mmonths 375 \ 30 = 12.
            If InstalmentAmount > 0 Then
                Dim tempdeposit As Decimal
                Dim Mmonths As Short
                Dim PrinPeriod As Decimal
                TotalDays = iMonths * 30 + iDays
                Amount = 0
                Mmonths = TotalDays \ 30
                ' Instalments paid within one period weighted by the months each one earns. With
                ' intFreq 3 that is 3+2+1 = 6 instalment-months, so 1000 a month gives PrinPeriod
                ' 6000.
                PrinPeriod = ((intFreq * (intFreq + 1)) * InstalmentAmount) / 2
                ' Each pass covers one whole period: interest on the running balance for intFreq
                ' months plus interest on that period's instalments. The balance then becomes the
                ' interest so far plus every instalment paid by month inc. At 12% quarterly with
                ' 1000 a month, pass one adds 60 and sets the balance to 3060. Pass two adds 91.8
                ' + 60, making the interest 211.8 and the balance 6211.8.
                For inc As Short = intFreq To Mmonths Step intFreq
                    TotalDepSlabArea = TotalDepSlabArea + ((Amount * Rate * intFreq) / 1200) + ((PrinPeriod * Rate) / 1200)
                    Amount = TotalDepSlabArea + (InstalmentAmount * inc)
                Next
                ' Months left after the last whole period. With TotalDays 375 and intFreq 3, 375 \
                ' 30 \ 3 is 4, so 360 days are covered. The result (375 - 360) / 30 = 0.5 is
                ' stored in a Short, which rounds halves to even and gives 0, while 1.5 would give
                ' 2.
                Mmonths = (TotalDays - ((TotalDays \ 30 \ intFreq) * 30 * intFreq)) / 30
                ' Leftover interest base: the carried balance for each leftover month plus the new
                ' instalments weighted like PrinPeriod. For example, a balance of 3060 over 2
                ' months at 1000 gives 6120 + 3000 = 9120.
                tempdeposit = (Amount * Mmonths) + (((Mmonths * (Mmonths + 1)) * InstalmentAmount) / 2)
                ' Skipped when no months are left, which also covers a term ending exactly on a
                ' period boundary, so no leftover interest is added in that case.
                If Mmonths <> 0 Then
                    TotalDepSlabArea = TotalDepSlabArea + ((tempdeposit * Rate) / 1200)
                End If
            Else
                ' Whole periods are counted by calendar months only for indicator 1, or for
                ' indicator 2 on rest with a non-zero month term. Every other case leaves
                ' prowcount at 0 and measures the leftover days from DepositDate.
                If InterestIndicator = 1 Or ((iMonths <> 0) And CalcOnRest = True And InterestIndicator = 2) Then
                    ' Counts the full periods ending on or before MaturityDate. Quarterly over 11
                    ' months and 15 days, the ends of months 3, 6 and 9 fit but month 12 does not,
                    ' so prowcount is 3. DateAdd clamps to the last day of a shorter month.
                    While DateAdd(DateInterval.Month, (prowcount * intFreq) + intFreq, DepositDate) <= MaturityDate
                        prowcount = prowcount + 1
                        dteMaturmonth = DateAdd(DateInterval.Month, prowcount * intFreq, DepositDate)
                    End While
                End If
                ' Days from the end of the last whole period to maturity. A MaturityDate before
                ' that point would give a negative count, which is floored at 0.
                dtePeriod = DateDiff(DateInterval.Day, dteMaturmonth, MaturityDate)
                If dtePeriod < 0 Then dtePeriod = 0

                ' Simple interest is used when the indicator is 2 or when the caller forces
                ' non-cumulative calculation through CalculateNonCumm, whatever the indicator
                ' says.
                If (InterestIndicator = 2) Or CalculateNonCumm Then
                    If Frequency = 1 And isdiscounted Then
                        ' Monthly discounted interest: the monthly payment of the quarterly
                        ' compounded yield, for the whole periods and the days beyond them.
                        Dim PPMT As Double
                        Dim Irate As Double = Rate
                        PPMT = (Irate * 1.036) - (Irate / 10)
                        PPMT = Amount + Irate * PPMT / 3000 * Amount / 100
                        PPMT = PPMT * ((1 + Irate / 400) ^ 4) - PPMT
                        ' Int truncates rather than rounds the value to six decimals. With a
                        ' present value of 0, the first period's principal part equals the whole
                        ' level payment, and passing the negated figure as the future value makes
                        ' that payment positive.
                        TotalDepSlabArea = (Int(Microsoft.VisualBasic.Financial.PPmt(Irate / 1200, 1, 12, 0, -PPMT) * 1000000)) / 1000000
                        ' The monthly figure times the whole months counted, plus a share for the
                        ' leftover days at 12/365 of a month's figure per day.
                        TotalDepSlabArea = (TotalDepSlabArea * prowcount * intFreq) + (((TotalDepSlabArea * dtePeriod) * 12) / 365)
                    ElseIf CalcOnRest = True Then
                        ' On rest, the term comes from iMonths and iDays, not from the dates. For
                        ' example, 100000 at 6% for 12 months and 10 days gives 6000 + 164.3835…,
                        ' about 6164.38 before rounding.
                        TotalDepSlabArea = (Amount * Rate * (iMonths / 1200)) + (Amount * Rate * (iDays / 36500))
                    Else
                        ' Whole periods from the counter plus leftover days by date. When the
                        ' counter did not run, prowcount is 0 and this is simply the days from
                        ' DepositDate to MaturityDate.
                        TotalDepSlabArea = (Amount * Rate * ((prowcount * intFreq) / 1200)) + (Amount * Rate * (dtePeriod / 36500))
                    End If
                Else
                    ' Compound growth over the whole periods, principal included. For example,
                    ' 100000 at 8% quarterly for 4 periods gives 100000 × 1.02^4 = 108243.216.
                    TotalDepSlabArea = Amount * ((1 + ((intFreq / 1200) * Rate)) ^ prowcount)
                    ' With no odd days, the leftover is counted in months: iMonths less the months
                    ' already compounded, at the simple monthly rate on the grown amount. Fourteen
                    ' months quarterly uses 12 in 4 periods and leaves 2. Subtracting Amount
                    ' leaves only the interest.
                    If iDays = 0 Then
                        dtePeriod = iMonths - (prowcount * intFreq)
                        If dtePeriod < 0 Then dtePeriod = 0
                        TotalDepSlabArea = ((TotalDepSlabArea * Rate * dtePeriod) / 1200) + TotalDepSlabArea - Amount
                    Else
                        ' With odd days, dtePeriod still holds the day count from dteMaturmonth,
                        ' so the leftover earns simple daily interest on the grown amount before
                        ' the principal is taken off.
                        TotalDepSlabArea = ((TotalDepSlabArea * Rate * dtePeriod) / 36500) + TotalDepSlabArea - Amount
                    End If
                End If
            End If

            ' Lets a caller that already holds the branch settings skip the account-type lookup on
            ' each call, which matters when interest is worked out for many deposits in a row.
            If blnIsPassBrActypevalue Then
                mRoundOff = sngCreditInterestRoundOff
                MiniIntToPay = decMinimumInterestToPay
            Else
                objAcBr = New bAccountTypeBr
                ' A given currency code overwrites the public DispAcCurrency field, so that field
                ' stays changed after this call returns.
                If pCurrencyCode <> "" Then DispAcCurrency = pCurrencyCode
                ' When the branch account-type record is not found, mRoundOff and MiniIntToPay
                ' both stay 0, so rounding falls back to 0.01 and no minimum applies.
                If objAcBr.GetRecord(iActype, mvarBranchCode, DispAcCurrency, True) Then
                    mRoundOff = CSng(objAcBr.CreditInterestRoundOff)
                    MiniIntToPay = CDec(objAcBr.MinInterestTopay)
                End If
                objAcBr = Nothing
            End If
            If mRoundOff = 0 Then mRoundOff = 0.01
            TotalDepSlabArea = AmountRoundOff(TotalDepSlabArea, mRoundOff, False)
            ' The minimum is tested against the rounded figure, and a result exactly equal to the
            ' minimum is kept.
            If TotalDepSlabArea < MiniIntToPay Then TotalDepSlabArea = 0
            Return TotalDepSlabArea
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterest", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Maturity value: the principal (the deposit amount, or for a recurring deposit the
    ''' instalments of the period) plus GetInterest for the period.
    ''' </summary>
    Public Function GetMaturity(ByVal vNature As EnumClass.TDNatureEnum, ByVal iActype As Short, ByVal Amount As Decimal, _
    ByVal iMonths As Short, ByVal iDays As Short, ByVal DepositDate As Date, ByVal MaturityDate As Date, _
    ByVal Rate As Decimal, ByVal InterestIndicator As Short, ByVal Frequency As Short, ByVal isdiscounted As Boolean, _
    ByVal InstalmentAmount As Decimal, Optional ByVal pCurrencyCode As String = "", _
    Optional ByVal CalculateNonCumm As Boolean = False, Optional ByVal CalcOnRest As Boolean = True) As Decimal
        Dim decPrincipal As Decimal
        Try
            ' For a recurring deposit the principal is the instalment times the whole 30-day
            ' months. For example, 12 months and 15 days at 1000 gives 375 \ 30 = 12, so 12000.
            If InstalmentAmount > 0 Then
                decPrincipal = InstalmentAmount * ((iMonths * 30 + iDays) \ 30)
            Else
                decPrincipal = Amount
            End If
            ' The branch settings are not passed, so GetInterest looks them up and may overwrite
            ' DispAcCurrency. The unrounded principal is added to the rounded interest, and on the
            ' recurring path the Amount passed here is discarded by GetInterest.
            Return decPrincipal + GetInterest(vNature, iActype, Amount, iMonths, iDays, DepositDate, MaturityDate, Rate, InterestIndicator, _
                                              Frequency, isdiscounted, InstalmentAmount, CalculateNonCumm, CalcOnRest, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMaturity", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Premature interest on the whole deposit at the premature rate, kept in
    ''' PreMatureInterest. A recurring deposit earns on its instalments for the months run,
    ''' plus fixed-deposit interest for the time after the RD period (with instalments still
    ''' due, only when pRDIntOnEntPrd is 1). Other deposits earn on the deposit amount less part
    ''' withdrawals for the premature months and days.
    ''' </summary>
    Private Sub CalculatePrematureInterest(ByVal pCurrencyCode As String, ByVal pRDIntOnEntPrd As Short)
        Dim mMaturityDate As Date
        Dim NewMatDate As Date
        Dim blnDiscounted As Boolean
        Dim decInterest As Decimal
        Try
            ' Any non-zero InterestReference marks the deposit as discounted. That changes the
            ' result only where GetInterest takes its discounted branch.
            blnDiscounted = Not (IsDBNull(InterestReference) Or InterestReference = 0)
            ' The premature end is counted from DepositDate by PreMatureMonths only. The odd days
            ' are added later, on each path separately.
            mMaturityDate = DateAdd(DateInterval.Month, PreMatureMonths, CDate(DepositDate))
            If mvarSchemeNature = "R" Then
                ' Recurring stretch: instalments over PreMatureMonths with no odd days. The False
                ' and True before the currency set CalculateNonCumm to False and CalcOnRest to
                ' True.
                decInterest = GetInterest(EnumClass.TDNatureEnum.RecurringDeposit, AccountType, DepositAmount, PreMatureMonths, 0, CDate(DepositDate), mMaturityDate, _
                                          CDec(mvarPreMatureInterestRate), mvarInterestIndicator, mvarInterestFrequency, blnDiscounted, mvarInstallmentAmount, False, True, pCurrencyCode)
                If PreMatureFDMonthsAfterRD <> 0 Or PreMatureDays <> 0 Then
                    ' Not applies to the whole bracket. The fixed stretch is added unless the
                    ' deposit is premature with instalments outstanding, and pRDIntOnEntPrd 1 adds
                    ' it even then. For example, with 6 due, 4 paid and premature, it is added
                    ' only when pRDIntOnEntPrd is 1.
                    If Not (IsPreMature And mvarDueInstallament > mvarPaidInstallment) Or pRDIntOnEntPrd = 1 Then
                        NewMatDate = mMaturityDate
                        ' The fixed stretch starts where the recurring months end and runs
                        ' PreMatureFDMonthsAfterRD months, then PreMatureDays days. DepositAmount
                        ' is its principal, and 0 instalments keeps GetInterest on its
                        ' non-recurring branch.
                        mMaturityDate = DateAdd(DateInterval.Day, PreMatureDays, DateAdd(DateInterval.Month, PreMatureFDMonthsAfterRD, NewMatDate))
                        decInterest = decInterest + GetInterest(EnumClass.TDNatureEnum.FixedDeposit, AccountType, DepositAmount, PreMatureFDMonthsAfterRD, PreMatureDays, NewMatDate, mMaturityDate, _
                                                                CDec(mvarPreMatureInterestRate), mvarInterestIndicator, mvarInterestFrequency, blnDiscounted, 0, False, True, pCurrencyCode)
                    End If
                End If
            Else
                ' For a non-recurring deposit the end date gains the odd days on top of
                ' PreMatureMonths, so GetInterest's date-based counting covers the full premature
                ' term.
                mMaturityDate = DateAdd(DateInterval.Day, PreMatureDays, mMaturityDate)
                ' PrematureCompoundedreq goes in as CalculateNonCumm, so when it is set the
                ' premature interest is simple even for a compounding indicator.
                ' CalcInterestOnIntRest chooses between the term-based and the date-based simple
                ' formulas.
                decInterest = GetInterest(EnumClass.TDNatureEnum.FixedDeposit, AccountType, DepositAmount - PartWithdrawal, PreMatureMonths, PreMatureDays, CDate(DepositDate), mMaturityDate, _
                                          CDec(mvarPreMatureInterestRate), mvarInterestIndicator, mvarInterestFrequency, blnDiscounted, 0, PrematureCompoundedreq, CalcInterestOnIntRest, pCurrencyCode)
            End If
            mvarPreMatureInterest = decInterest
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculatePrematureInterest", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Late-instalment charges of a recurring deposit: with instalments due and unpaid and the
    ''' instalment due date before the working date, the penal pattern's charge for the days late
    ''' on the unpaid instalments. Otherwise 0.
    ''' </summary>
    Private Sub CalculateLateInstallmentCharges()
        Dim intLateDays As Short
        Try
            mvarLateInstallmentCharges = 0
            ' AndAlso skips the CDate conversions when IsDate rejects the due date, so an unusable
            ' value yields 0 instead of an exception.
            If mvarDueInstallament > mvarPaidInstallment AndAlso IsDate(mvarInstallmentDueDate) Then
                ' The comparison is strict, so an instalment due on the working date itself is not
                ' yet late.
                If CDate(mvarInstallmentDueDate) < CDate(WorkingDate) Then
                    ' DateDiff returns a Long, and Option Strict Off narrows it to Short here,
                    ' which holds up to 32767 days.
                    intLateDays = DateDiff(DateInterval.Day, CDate(mvarInstallmentDueDate), CDate(WorkingDate))
                    ' The charge base is the instalment times the unpaid count. For example, 500 a
                    ' month with 5 due and 2 paid gives 1500. The pattern goes in as text and the
                    ' last argument is an empty string.
                    mvarLateInstallmentCharges = GetRDPenalCharges(mvarAcno, intLateDays, mvarInstallmentAmount * (mvarDueInstallament - mvarPaidInstallment), CStr(mvarPenalPattern), "")
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculateLateInstallmentCharges", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' The branch (pBrCode, or the deposit's own branch when -1) must exist and not be locked.
    ''' Each failure appends a message to ErrorStr.
    ''' </summary>
    Private Function isValidGeneral(Optional ByVal pBrCode As Integer = -1) As Boolean
        Dim lBrMaster As bBranchMaster
        Try
            ' Leaving pBrCode at -1 selects the deposit's own branch, so -1 itself cannot be
            ' checked as a branch code.
            If pBrCode = -1 Then pBrCode = mvarBranchCode
            lBrMaster = New bBranchMaster
            ' Starts True, and each failed test turns it False. Messages are appended, so a caller
            ' that clears mvarErrorStr first gets only the messages from this call.
            isValidGeneral = True
            If lBrMaster.GetRecord(pBrCode) Then
                ' Only SystemLock exactly 1 counts as locked. Any other value passes.
                If lBrMaster.SystemLock = 1 Then
                    isValidGeneral = False
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0130") & "|"
                End If
            Else
                ' A missing branch gets its own message, separate from the locked case, so the
                ' caller can tell the two apart.
                isValidGeneral = False
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0131") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidGeneral", g_modName)
        Finally
            lBrMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A recurring-deposit instalment needs a live recurring deposit (scheme nature "R", not
    ''' closed) on a valid branch.
    ''' </summary>
    Public Function IsValidForRecurringInstalment() As Boolean
        Try
            ' Cleared first so that messages from an earlier load or check do not carry over into
            ' this result.
            mvarErrorStr = ""
            ' Every test runs even after one has failed, so all problems are reported together in
            ' mvarErrorStr, one after another.
            IsValidForRecurringInstalment = isValidGeneral()
            If Trim(mvarSchemeNature) <> "R" Then
                ' This message is a literal string rather than a GetBusinessMessage lookup, unlike
                ' the other messages here.
                mvarErrorStr = mvarErrorStr & "Deposit is not a recurring deposit|"
                IsValidForRecurringInstalment = False
            End If
            If mvarStatus = 9 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0546") & "|"
                IsValidForRecurringInstalment = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForRecurringInstalment", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Interest can be paid on a live deposit (not closed) on a valid branch whose receipt is not
    ''' in custody and which has no other interest payment waiting in the queue (pAuto is the
    ''' transaction being entered, left out of that check).
    ''' </summary>
    Public Function IsValidForInterestPayment(ByVal pAuto As Object) As Boolean
        Dim objdDailyTransaction As CBSData.dDailytransactions
        Try
            mvarErrorStr = ""
            IsValidForInterestPayment = isValidGeneral()
            If mvarStatus = 9 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0546") & "|"
                IsValidForInterestPayment = False
            End If
            If ReceiptInCustody = 1 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0526") & "|"
                IsValidForInterestPayment = False
            End If
            ' Concatenating with "" turns Nothing into text before Val, so a missing pAuto gives 0
            ' and the queue check is skipped. Val reads only leading digits, so "12abc" gives 12.
            If Val(pAuto & "") <> 0 Then
                objdDailyTransaction = New CBSData.dDailytransactions
                ' CInt rounds Val's result with halves going to the even side, so "7.5" is looked
                ' up as 8 and "8.5" also as 8.
                If objdDailyTransaction.IsTransactionAlreadyInQueue(mvarAcno, mvarDepositNumber, VoucherTypesEnum.Term_Deposit_Interest_Payment, CInt(Val(pAuto & ""))) Then
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0527") & "|"
                    IsValidForInterestPayment = False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForInterestPayment", g_modName)
        Finally
            objdDailyTransaction = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A part withdrawal needs a live, non-recurring deposit on a valid branch whose receipt is
    ''' not in custody, of a scheme found in the account types for pCurrencyCode.
    ''' </summary>
    Public Function IsValidForPartWithdrawal(ByVal pCurrencyCode As String) As Boolean
        Dim objAccountType As bAccountType
        Try
            mvarErrorStr = ""
            IsValidForPartWithdrawal = isValidGeneral()
            If mvarStatus = 9 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0546") & "|"
                IsValidForPartWithdrawal = False
            End If
            If ReceiptInCustody = 1 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0526") & "|"
                IsValidForPartWithdrawal = False
            End If
            ' The comparison is trimmed, so a padded "R " also counts as recurring here.
            If Trim(mvarSchemeNature) = "R" Then
                mvarErrorStr = mvarErrorStr & "Part withdrawal is not allowed on a recurring deposit|"
                IsValidForPartWithdrawal = False
            End If
            objAccountType = New bAccountType
            ' This test runs last, after the others have already added their messages. The scheme
            ' needs an account-type record for the given currency, and a missing record fails the
            ' check.
            If Not objAccountType.GetRecord(Scheme, pCurrencyCode) Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0577") & "|"
                IsValidForPartWithdrawal = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForPartWithdrawal", g_modName)
        Finally
            objAccountType = Nothing
        End Try
    End Function

#End Region


End Class
