' Stores the values that describe one deposit booking (amounts, rates, dates, counts, linked
' account numbers, split-credit slots, nominee and custody details) in private fields. Each field
' sits behind a public property whose getter returns it and whose setter overwrites it. No member
' shown computes a value or calls another member, so properties can be read and written in any
' order. Dates that may be absent are typed Object, while a few are typed Date and so always hold
' some value. Because Option Strict Off is set, mismatched assignments compile and any failure
' shows up only at run time.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Utils

Partial Public Class bDepositBooking
    Inherits BusinessCommon
    ''' <summary>
    ''' Partial data holder for one term deposit. Every property stores exactly what it is given
    ''' and returns it unchanged. None of them checks range, Nothing or
    ''' consistency with the other fields, so any such check has to happen before assignment.
    ''' Keep this constant equal to the namespace plus the class name if either is renamed.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDepositBooking"

    ''' <summary>
    ''' Numeric fields like this one start at 0 when the object is created. A value of 0 therefore
    ''' reads the same whether it was assigned or never set, and a caller that must tell the two
    ''' apart has to track that itself.
    ''' </summary>
    Private mvarAutoNo As Integer 'local copy
    Private mvarClgTrnBranch As Integer 'local copy
    Private mvarClgTrnAuto As Integer 'local copy
    ''' <summary>
    ''' Date is a value type, so this field can never be empty. Before any assignment, or after
    ''' Nothing is assigned, it holds #1/1/0001 12:00:00 AM#, and a test for "no date" must compare
    ''' against that value.
    ''' </summary>
    Private mvarClgTrnDate As Date 'local copy
    Private mvarBranchCode As Integer 'local copy
    ''' <summary>
    ''' Account numbers here are held as Double, which represents every whole number only up to 2^53
    ''' (9,007,199,254,740,992). Larger numbers may not survive an assignment exactly, and a value
    ''' with a fractional part stays fractional because nothing rounds it.
    ''' </summary>
    Private mvarAcno As Double 'local copy
    ''' <summary>
    ''' Short fields accept -32,768 to 32,767. Under Option Strict Off, assigning a wider type still
    ''' compiles, and an out-of-range value such as 40000 throws OverflowException at the
    ''' assignment.
    ''' </summary>
    Private mvarScheme As Short 'local copy
    ''' <summary>
    ''' String fields start as Nothing, not as an empty string.
    ''' </summary>
    Private mvarReceiptNumber As String 'local copy
    ''' <summary>
    ''' Decimal keeps base-ten amounts exact, so 0.10 + 0.20 gives exactly 0.30 here, where Double
    ''' arithmetic would not.
    ''' </summary>
    Private mvarDepositAmount As Decimal 'local copy
    ''' <summary>
    ''' Object-typed dates can hold Nothing, a Date, DBNull.Value or any other value, which lets a
    ''' missing date be carried. CDate(Nothing) returns #1/1/0001#, but CDate(DBNull.Value) or a
    ''' non-date string throws InvalidCastException, so check the runtime type or use IsDate before
    ''' converting.
    ''' </summary>
    Private mvarDepositDate As Object 'local copy
    Private mvarDepositSource As Short 'local copy
    ''' <summary>
    ''' The period is kept as two separate Short fields, months and days, and nothing here combines
    ''' them into one length or an end date.
    ''' </summary>
    Private mvarPeriodMonth As Short 'local copy
    Private mvarPeriodDays As Short 'local copy
    Private mvarDicgcfees As Short 'local copy
    Private mvarITCode As Short 'local copy
    Private mvarCountry As Short 'local copy
    ''' <summary>
    ''' FEAmount, FERate and FECurrency are independent fields. Nothing here derives one from the
    ''' others, so changing one leaves the rest as they were.
    ''' </summary>
    Private mvarFEAmount As Decimal 'local copy
    Private mvarFERate As Decimal 'local copy
    Private mvarFECurrency As Short 'local copy
    ''' <summary>
    ''' This count is a Short while the other part-withdrawal fields are Decimal. Assigning a
    ''' Decimal to it under Option Strict Off rounds to the nearest whole number with ties to even,
    ''' so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Private mvarPartWithdrawalTotal As Short 'local copy
    Private mvarPartWithdrawal As Decimal 'local copy
    Private mvarPartWithdrawalDue As Decimal 'local copy
    Private mvarPartWithdrawalPaid As Decimal 'local copy
    Private mvarPartWithdrawalTax As Decimal 'local copy
    ''' <summary>
    ''' Another Object date; the same conversion rules as for the deposit date apply before treating
    ''' it as a Date.
    ''' </summary>
    Private mvarPartWithdrawalDate As Object 'local copy
    Private mvarPartWithrawalMaturity As Decimal 'local copy
    Private mvarInterestIndicator As Short 'local copy
    Private mvarInterestPattern As Short 'local copy
    ''' <summary>
    ''' The rate is kept at whatever scale the caller supplies. Nothing here converts between a
    ''' figure such as 7.5 and one such as 0.075.
    ''' </summary>
    Private mvarInterestRate As Decimal 'local copy
    Private mvarInterestFrequency As Short 'local copy
    Private mvarInterestAmount As Decimal 'local copy
    Private mvarInterestProvision As Decimal 'local copy
    Private mvarInterestPaid As Decimal 'local copy
    ''' <summary>
    ''' ProvisionDate, ProvisionDueDate and InterestPaidDate are each Object, so any one of them can
    ''' be absent while the others hold dates.
    ''' </summary>
    Private mvarProvisionDate As Object 'local copy
    Private mvarProvisionDueDate As Object 'local copy
    Private mvarInterestPaidDate As Object 'local copy
    Private mvarInterestReference As Short 'local copy
    ''' <summary>
    ''' MaturityAmount is stored, not derived from DepositAmount, InterestRate or the period, so it
    ''' changes only when assigned directly.
    ''' </summary>
    Private mvarMaturityAmount As Decimal 'local copy
    Private mvarMaturityDate As Object 'local copy
    Private mvarInstallmentFrequency As Short 'local copy
    Private mvarInstallmentAmount As Decimal 'local copy
    Private mvarDueInstallament As Short 'local copy
    Private mvarPaidInstallment As Short 'local copy
    Private mvarInstallmentPaidDate As Object 'local copy
    Private mvarInstallmentDueDate As Object 'local copy
    Private mvarPenalPattern As Short 'local copy
    Private mvarPenalAmount As Decimal 'local copy
    Private mvaroverduedate As Object 'local copy
    Private mvarClosingAmount As Decimal 'local copy
    Private mvarClosingDate As Object 'local copy
    Private mvarClosingSource As Short 'local copy
    ''' <summary>
    ''' The closing rate has its own field, so assigning it leaves FERate unchanged.
    ''' </summary>
    Private mvarFERateClosing As Decimal 'local copy
    Private mvarPaymentMode As Short 'local copy
    ''' <summary>
    ''' Agent is an Integer (up to 2,147,483,647), wider than the Short codes around it, so values
    ''' from it cannot be moved into those fields beyond 32,767 without OverflowException.
    ''' </summary>
    Private mvarAgent As Integer 'local copy
    Private mvarTDS As Short 'local copy
    Private mvarCummulativeTax As Decimal 'local copy
    Private mvarYearlyTax As Decimal 'local copy
    Private mvarFiscalAmount As Decimal 'local copy
    Private mvarExcessInterest As Decimal 'local copy
    Private mvarMaturityProvision As Decimal 'local copy
    ''' <summary>
    ''' Decimal holds magnitudes up to about 7.9 × 10^28 with 28 to 29 significant digits, without
    ''' the binary rounding a Double would add.
    ''' </summary>
    Private mvarProduct As Decimal 'local copy
    Private mvarAccumulateInterest As Decimal 'local copy
    Private mvarTdsMaturity As Decimal 'local copy
    Private mvarMaturityProvDate As Object 'local copy
    Private mvarOriginalDepoDate As Object 'local copy
    Private mvarOriginalReceiptNo As String 'local copy
    Private mvarDateOfDeposit As Object 'local copy
    ''' <summary>
    ''' RenewalDate, NoOfRenewal and TotalRenewal are separate fields. Assigning one does not change
    ''' the others.
    ''' </summary>
    Private mvarRenewalDate As Object 'local copy
    Private mvarNoOfRenewal As Short 'local copy
    Private mvarTotalRenewal As Short 'local copy
    Private mvarSBLinkBranchCode As Integer 'local copy
    ''' <summary>
    ''' Each linked account here is split into an Integer branch field and a Double account field,
    ''' and the two are set independently.
    ''' </summary>
    Private mvarSBLinkAccount As Double 'local copy
    Private mvarFirstDeposit As Decimal 'local copy
    Private mvarRDtoFDLinkBranchCode As Integer 'local copy
    Private mvarRDtoFDLinkAccount As Double 'local copy
    Private mvarByOldRate As Decimal 'local copy
    Private mvarIntFrequency As Short 'local copy
    Private mvarFDRprinted As Short 'local copy
    Private mvarFDRinCostody As Short 'local copy
    Private mvarLien As Short 'local copy
    Private mvarLienReference As Short 'local copy
    Private mvarLienAmount As Decimal 'local copy
    Private mvarInterestPayment As Short 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarReceiptPrintCnt As Short 'local copy
    Private mvarLastPrintDate As Object 'local copy
    ''' <summary>
    ''' Byte flags hold 0 to 255. Under Option Strict Off, assigning True stores 255, not 1, so a
    ''' test written as "= 1" fails for a flag that was set from a Boolean.
    ''' </summary>
    Private mvarIsFwdChqIssued As Byte 'local copy
    Private mvarMaturityCrAcNo As Double 'local copy
    Private mvarTDSFromAcNo As Double 'local copy
    Private mvarEnticipatedInterest As Decimal 'local copy
    Private mvarEnticipatedTDS As Decimal
    ''' <summary>
    ''' The renewal settings are four independent Short fields. As with the deposit period, months
    ''' and days are kept apart and never combined here.
    ''' </summary>
    Private mvarRenewInstruction As Short
    Private mvarRenewalPeriodDays As Short
    Private mvarRenewalPeriodMonth As Short
    Private mvarRenewWithInterest As Short
    ''' <summary>
    ''' Custody placing and revoking each keep their own date, operator, supervisor, node and Byte
    ''' authorised flag. Nothing here links a revoke to an earlier custody entry.
    ''' </summary>
    Private mvarReceiptInCustody As Byte
    Private mvarCustodyDate As Object
    Private mvarCustodyRemarks As String
    Private mvarCustodyOperator As Short
    Private mvarCustodySupervisor As Short
    Private mvarIsCustodyAuthorised As Byte
    Private mvarCustodyRevokeDate As Object
    Private mvarCustodyRevokeOperator As Short
    Private mvarCustodyRevokeSupervisor As Short
    Private mvarIsCustodyRevokeAuthorised As Byte
    Private mvarRevokeNode As Integer
    Private mvarCustodyNode As Integer
    Private mvarExtConvRenInd As Byte
    ''' <summary>
    ''' This account number is a Double, while the IntCrAcNo slots below are Long. Moving a value
    ''' between them under Option Strict Off converts it implicitly and rounds any fraction.
    ''' </summary>
    Private mvarInterestCreditToAccount As Double
    ''' <summary>
    ''' Boolean fields start as False.
    ''' </summary>
    Private mvarIntThroughECS As Boolean
    Private mvarECSRefAuto As Integer
    Private mvarFDODActivated As Boolean
    Private mvarTDSRecoverable As Decimal

    ''' <summary>
    ''' Five numbered interest-credit slots, each an account paired with a percentage of the same
    ''' number. There is no array, so a sixth slot would need a new field pair and property pair.
    ''' Long holds whole numbers up to 9,223,372,036,854,775,807.
    ''' </summary>
    Private mvarIntCrAcNo1 As Long
    Private mvarIntCrPerc1 As Decimal
    Private mvarIntCrAcNo2 As Long
    Private mvarIntCrPerc2 As Decimal
    Private mvarIntCrAcNo3 As Long
    Private mvarIntCrPerc3 As Decimal
    Private mvarIntCrAcNo4 As Long
    Private mvarIntCrPerc4 As Decimal
    Private mvarIntCrAcNo5 As Long
    Private mvarIntCrPerc5 As Decimal


    ''' <summary>
    ''' The maturity-credit slots mirror the interest-credit slots: five Long and Decimal pairs, all
    ''' starting at 0, so an unused slot reads as account 0 with percentage 0.
    ''' </summary>
    Private mvarMatCrAcNo1 As Long
    Private mvarMatCrPerc1 As Decimal
    Private mvarMatCrAcNo2 As Long
    Private mvarMatCrPerc2 As Decimal
    Private mvarMatCrAcNo3 As Long
    Private mvarMatCrPerc3 As Decimal
    Private mvarMatCrAcNo4 As Long
    Private mvarMatCrPerc4 As Decimal
    Private mvarMatCrAcNo5 As Long
    Private mvarMatCrPerc5 As Decimal

    Private mvarPostingStatus As Short
    Private mvarDailyAuto As Integer
    ''' <summary>
    ''' This date is typed Date rather than Object, so unlike the deposit dates it can never be
    ''' absent. An unset value reads as #1/1/0001#.
    ''' </summary>
    Private mvarDailyTrnDate As Date
    Private mvarDepNo As Short
    ''' <summary>
    ''' Five nominee slots of six fields each, numbered 1 to 5. An unfilled slot still shows code 0,
    ''' percentage 0 and a #1/1/0001# birth date, so those fields alone cannot show whether the slot
    ''' is in use.
    ''' </summary>
    Private mvarNomNm1 As String
    ''' <summary>
    ''' The relation is kept both as an Integer code and as a String name. Setting one does not
    ''' update the other.
    ''' </summary>
    Private mvarNomRelCd1 As Integer
    Private mvarNomRelNm1 As String
    ''' <summary>
    ''' The birth date is a Date, not an Object, so a missing birth date cannot be held as Nothing.
    ''' Assigning Nothing stores #1/1/0001#.
    ''' </summary>
    Private mvarNomBirthDate1 As Date
    ''' <summary>
    ''' Shares are Decimal, so values such as 33.33 + 33.33 + 33.34 add to exactly 100.00.
    ''' </summary>
    Private mvarNomPerc1 As Decimal
    Private mvarNomCustNo1 As Integer
    Private mvarNomNm2 As String
    Private mvarNomRelCd2 As Integer
    Private mvarNomRelNm2 As String
    Private mvarNomBirthDate2 As Date
    Private mvarNomPerc2 As Decimal
    Private mvarNomCustNo2 As Integer
    Private mvarNomNm3 As String
    Private mvarNomRelCd3 As Integer
    Private mvarNomRelNm3 As String
    Private mvarNomBirthDate3 As Date
    Private mvarNomPerc3 As Decimal
    Private mvarNomCustNo3 As Integer
    Private mvarNomNm4 As String
    Private mvarNomRelCd4 As Integer
    Private mvarNomRelNm4 As String
    Private mvarNomBirthDate4 As Date
    Private mvarNomPerc4 As Decimal
    Private mvarNomCustNo4 As Integer
    Private mvarNomNm5 As String
    Private mvarNomRelCd5 As Integer
    Private mvarNomRelNm5 As String
    Private mvarNomBirthDate5 As Date
    Private mvarNomPerc5 As Decimal
    Private mvarNomCustNo5 As Integer
    ''' <summary>
    ''' Two remark slots, each a String text with an Integer type code. The code starts at 0 and the
    ''' text at Nothing.
    ''' </summary>
    Private mvarRemarks1 As String
    Private mvarRemarksType1 As Integer
    Private mvarRemarks2 As String
    Private mvarRemarksType2 As Integer
    Private mvarTenderDepositName As String


    ''' <summary>
    ''' These Decimal fields start at 0 and keep whatever was last assigned for the life of the
    ''' instance.
    ''' </summary>
    Private vsCharges3 As Decimal
    Private vsInterest3 As Decimal
    Private vsPenal3 As Decimal
    Private vsPrincipal3 As Decimal
    Private vsReceivableNPAInt As Decimal

    ''' <summary>
    ''' Backing field for ErrorStr; it starts as Nothing.
    ''' </summary>
    Private _ErrorStr As String

    ''' <summary>
    ''' Each instance creates its own empty DataTable, with no columns or rows, when it is
    ''' constructed. Because it is initialised here, rsMain is not Nothing unless some code assigns
    ''' Nothing to it.
    ''' </summary>
    Private rsMain As DataTable = New DataTable

    ''' <summary>
    ''' VB's = operator treats a Nothing string as equal to "", so ErrorStr = "" is True before any
    ''' assignment. ErrorStr.Length, however, throws NullReferenceException in that state, while
    ''' String.IsNullOrEmpty handles both cases.
    ''' </summary>
    Public Property ErrorStr() As String
        Get
            Return _ErrorStr
        End Get
        Set(ByVal value As String)
            _ErrorStr = value
        End Set
    End Property

    Public Property AutoNo() As Integer
        Get
            Return mvarAutoNo
        End Get
        Set(ByVal value As Integer)
            mvarAutoNo = value
        End Set
    End Property

    Public Property ClgTrnBranch() As Integer
        Get
            Return mvarClgTrnBranch
        End Get
        Set(ByVal value As Integer)
            mvarClgTrnBranch = value
        End Set
    End Property

    Public Property ClgTrnAuto() As Integer
        Get
            Return mvarClgTrnAuto
        End Get
        Set(ByVal value As Integer)
            mvarClgTrnAuto = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Date, so Nothing cannot mean "no date" here. Passing Nothing to the setter stores
    ''' #1/1/0001#.
    ''' </summary>
    Public Property ClgTrnDate() As Date
        Get
            Return mvarClgTrnDate
        End Get
        Set(ByVal value As Date)
            mvarClgTrnDate = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    ''' <summary>
    ''' Under Option Strict Off, a String such as "1234567" assigned here is converted at run time.
    ''' A non-numeric string throws InvalidCastException before the setter runs.
    ''' </summary>
    Public Property Acno() As Double
        Get
            Return mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property

    Public Property Scheme() As Short
        Get
            Return mvarScheme
        End Get
        Set(ByVal value As Short)
            mvarScheme = value
        End Set
    End Property

    Public Property ReceiptNumber() As String
        Get
            Return mvarReceiptNumber
        End Get
        Set(ByVal value As String)
            mvarReceiptNumber = value
        End Set
    End Property

    Public Property DepositAmount() As Decimal
        Get
            Return mvarDepositAmount
        End Get
        Set(ByVal value As Decimal)
            mvarDepositAmount = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns Object, so with Option Strict Off "Dim d As Date = DepositDate" compiles
    ''' and converts at run time. It yields #1/1/0001# for Nothing and throws InvalidCastException
    ''' for DBNull or a non-date string.
    ''' </summary>
    Public Property DepositDate() As Object
        Get
            Return mvarDepositDate
        End Get
        Set(ByVal value As Object)
            mvarDepositDate = value
        End Set
    End Property

    Public Property DepositSource() As Short
        Get
            Return mvarDepositSource
        End Get
        Set(ByVal value As Short)
            mvarDepositSource = value
        End Set
    End Property

    Public Property PeriodMonth() As Short
        Get
            Return mvarPeriodMonth
        End Get
        Set(ByVal value As Short)
            mvarPeriodMonth = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer expression such as 1200 * 30 = 36,000 is above 32,767, so assigning it here
    ''' throws OverflowException during the implicit conversion, before the setter body runs.
    ''' </summary>
    Public Property PeriodDays() As Short
        Get
            Return mvarPeriodDays
        End Get
        Set(ByVal value As Short)
            mvarPeriodDays = value
        End Set
    End Property

    Public Property Dicgcfees() As Short
        Get
            Return mvarDicgcfees
        End Get
        Set(ByVal value As Short)
            mvarDicgcfees = value
        End Set
    End Property

    Public Property ITCode() As Short
        Get
            Return mvarITCode
        End Get
        Set(ByVal value As Short)
            mvarITCode = value
        End Set
    End Property

    Public Property Country() As Short
        Get
            Return mvarCountry
        End Get
        Set(ByVal value As Short)
            mvarCountry = value
        End Set
    End Property

    Public Property FEAmount() As Decimal
        Get
            Return mvarFEAmount
        End Get
        Set(ByVal value As Decimal)
            mvarFEAmount = value
        End Set
    End Property

    Public Property FERate() As Decimal
        Get
            Return mvarFERate
        End Get
        Set(ByVal value As Decimal)
            mvarFERate = value
        End Set
    End Property

    Public Property FECurrency() As Short
        Get
            Return mvarFECurrency
        End Get
        Set(ByVal value As Short)
            mvarFECurrency = value
        End Set
    End Property

    Public Property PartWithdrawalTotal() As Short
        Get
            Return mvarPartWithdrawalTotal
        End Get
        Set(ByVal value As Short)
            mvarPartWithdrawalTotal = value
        End Set
    End Property

    Public Property PartWithdrawal() As Decimal
        Get
            Return mvarPartWithdrawal
        End Get
        Set(ByVal value As Decimal)
            mvarPartWithdrawal = value
        End Set
    End Property

    Public Property PartWithdrawalDue() As Decimal
        Get
            Return mvarPartWithdrawalDue
        End Get
        Set(ByVal value As Decimal)
            mvarPartWithdrawalDue = value
        End Set
    End Property

    Public Property PartWithdrawalPaid() As Decimal
        Get
            Return mvarPartWithdrawalPaid
        End Get
        Set(ByVal value As Decimal)
            mvarPartWithdrawalPaid = value
        End Set
    End Property

    Public Property PartWithdrawalTax() As Decimal
        Get
            Return mvarPartWithdrawalTax
        End Get
        Set(ByVal value As Decimal)
            mvarPartWithdrawalTax = value
        End Set
    End Property

    Public Property PartWithdrawalDate() As Object
        Get
            Return mvarPartWithdrawalDate
        End Get
        Set(ByVal value As Object)
            mvarPartWithdrawalDate = value
        End Set
    End Property

    Public Property PartWithrawalMaturity() As Decimal
        Get
            Return mvarPartWithrawalMaturity
        End Get
        Set(ByVal value As Decimal)
            mvarPartWithrawalMaturity = value
        End Set
    End Property

    Public Property InterestIndicator() As Short
        Get
            Return mvarInterestIndicator
        End Get
        Set(ByVal value As Short)
            mvarInterestIndicator = value
        End Set
    End Property

    Public Property InterestPattern() As Short
        Get
            Return mvarInterestPattern
        End Get
        Set(ByVal value As Short)
            mvarInterestPattern = value
        End Set
    End Property

    Public Property InterestRate() As Decimal
        Get
            Return mvarInterestRate
        End Get
        Set(ByVal value As Decimal)
            mvarInterestRate = value
        End Set
    End Property

    Public Property InterestFrequency() As Short
        Get
            Return mvarInterestFrequency
        End Get
        Set(ByVal value As Short)
            mvarInterestFrequency = value
        End Set
    End Property

    Public Property InterestAmount() As Decimal
        Get
            Return mvarInterestAmount
        End Get
        Set(ByVal value As Decimal)
            mvarInterestAmount = value
        End Set
    End Property

    Public Property InterestProvision() As Decimal
        Get
            Return mvarInterestProvision
        End Get
        Set(ByVal value As Decimal)
            mvarInterestProvision = value
        End Set
    End Property

    Public Property InterestPaid() As Decimal
        Get
            Return mvarInterestPaid
        End Get
        Set(ByVal value As Decimal)
            mvarInterestPaid = value
        End Set
    End Property

    Public Property ProvisionDate() As Object
        Get
            Return mvarProvisionDate
        End Get
        Set(ByVal value As Object)
            mvarProvisionDate = value
        End Set
    End Property

    Public Property ProvisionDueDate() As Object
        Get
            Return mvarProvisionDueDate
        End Get
        Set(ByVal value As Object)
            mvarProvisionDueDate = value
        End Set
    End Property

    Public Property InterestPaidDate() As Object
        Get
            Return mvarInterestPaidDate
        End Get
        Set(ByVal value As Object)
            mvarInterestPaidDate = value
        End Set
    End Property

    Public Property InterestReference() As Short
        Get
            Return mvarInterestReference
        End Get
        Set(ByVal value As Short)
            mvarInterestReference = value
        End Set
    End Property

    Public Property MaturityAmount() As Decimal
        Get
            Return mvarMaturityAmount
        End Get
        Set(ByVal value As Decimal)
            mvarMaturityAmount = value
        End Set
    End Property

    ''' <summary>
    ''' Returned as Object, so comparing two of these dates late-binds at run time. Convert both to
    ''' Date first when either might be Nothing or DBNull.
    ''' </summary>
    Public Property MaturityDate() As Object
        Get
            Return mvarMaturityDate
        End Get
        Set(ByVal value As Object)
            mvarMaturityDate = value
        End Set
    End Property

    Public Property InstallmentFrequency() As Short
        Get
            Return mvarInstallmentFrequency
        End Get
        Set(ByVal value As Short)
            mvarInstallmentFrequency = value
        End Set
    End Property

    Public Property InstallmentAmount() As Decimal
        Get
            Return mvarInstallmentAmount
        End Get
        Set(ByVal value As Decimal)
            mvarInstallmentAmount = value
        End Set
    End Property

    Public Property DueInstallament() As Short
        Get
            Return mvarDueInstallament
        End Get
        Set(ByVal value As Short)
            mvarDueInstallament = value
        End Set
    End Property

    Public Property PaidInstallment() As Short
        Get
            Return mvarPaidInstallment
        End Get
        Set(ByVal value As Short)
            mvarPaidInstallment = value
        End Set
    End Property

    Public Property InstallmentPaidDate() As Object
        Get
            Return mvarInstallmentPaidDate
        End Get
        Set(ByVal value As Object)
            mvarInstallmentPaidDate = value
        End Set
    End Property

    Public Property InstallmentDueDate() As Object
        Get
            Return mvarInstallmentDueDate
        End Get
        Set(ByVal value As Object)
            mvarInstallmentDueDate = value
        End Set
    End Property

    Public Property PenalPattern() As Short
        Get
            Return mvarPenalPattern
        End Get
        Set(ByVal value As Short)
            mvarPenalPattern = value
        End Set
    End Property

    Public Property PenalAmount() As Decimal
        Get
            Return mvarPenalAmount
        End Get
        Set(ByVal value As Decimal)
            mvarPenalAmount = value
        End Set
    End Property

    ''' <summary>
    ''' VB names are case-insensitive, so this property can be written as OverdueDate or any other
    ''' casing and still resolve to the same member. A second member whose name differs only in case
    ''' would not compile.
    ''' </summary>
    Public Property overduedate() As Object
        Get
            Return mvaroverduedate
        End Get
        Set(ByVal value As Object)
            mvaroverduedate = value
        End Set
    End Property

    Public Property ClosingAmount() As Decimal
        Get
            Return mvarClosingAmount
        End Get
        Set(ByVal value As Decimal)
            mvarClosingAmount = value
        End Set
    End Property

    Public Property ClosingDate() As Object
        Get
            Return mvarClosingDate
        End Get
        Set(ByVal value As Object)
            mvarClosingDate = value
        End Set
    End Property

    Public Property ClosingSource() As Short
        Get
            Return mvarClosingSource
        End Get
        Set(ByVal value As Short)
            mvarClosingSource = value
        End Set
    End Property

    Public Property FERateClosing() As Decimal
        Get
            Return mvarFERateClosing
        End Get
        Set(ByVal value As Decimal)
            mvarFERateClosing = value
        End Set
    End Property

    Public Property PaymentMode() As Short
        Get
            Return mvarPaymentMode
        End Get
        Set(ByVal value As Short)
            mvarPaymentMode = value
        End Set
    End Property

    Public Property Agent() As Integer
        Get
            Return mvarAgent
        End Get
        Set(ByVal value As Integer)
            mvarAgent = value
        End Set
    End Property

    Public Property TDS() As Short
        Get
            Return mvarTDS
        End Get
        Set(ByVal value As Short)
            mvarTDS = value
        End Set
    End Property

    Public Property CummulativeTax() As Decimal
        Get
            Return mvarCummulativeTax
        End Get
        Set(ByVal value As Decimal)
            mvarCummulativeTax = value
        End Set
    End Property

    Public Property YearlyTax() As Decimal
        Get
            Return mvarYearlyTax
        End Get
        Set(ByVal value As Decimal)
            mvarYearlyTax = value
        End Set
    End Property

    Public Property FiscalAmount() As Decimal
        Get
            Return mvarFiscalAmount
        End Get
        Set(ByVal value As Decimal)
            mvarFiscalAmount = value
        End Set
    End Property

    Public Property ExcessInterest() As Decimal
        Get
            Return mvarExcessInterest
        End Get
        Set(ByVal value As Decimal)
            mvarExcessInterest = value
        End Set
    End Property

    Public Property MaturityProvision() As Decimal
        Get
            Return mvarMaturityProvision
        End Get
        Set(ByVal value As Decimal)
            mvarMaturityProvision = value
        End Set
    End Property

    Public Property Product() As Decimal
        Get
            Return mvarProduct
        End Get
        Set(ByVal value As Decimal)
            mvarProduct = value
        End Set
    End Property

    Public Property AccumulateInterest() As Decimal
        Get
            Return mvarAccumulateInterest
        End Get
        Set(ByVal value As Decimal)
            mvarAccumulateInterest = value
        End Set
    End Property

    Public Property TdsMaturity() As Decimal
        Get
            Return mvarTdsMaturity
        End Get
        Set(ByVal value As Decimal)
            mvarTdsMaturity = value
        End Set
    End Property

    Public Property MaturityProvDate() As Object
        Get
            Return mvarMaturityProvDate
        End Get
        Set(ByVal value As Object)
            mvarMaturityProvDate = value
        End Set
    End Property

    Public Property OriginalDepoDate() As Object
        Get
            Return mvarOriginalDepoDate
        End Get
        Set(ByVal value As Object)
            mvarOriginalDepoDate = value
        End Set
    End Property

    Public Property OriginalReceiptNo() As String
        Get
            Return mvarOriginalReceiptNo
        End Get
        Set(ByVal value As String)
            mvarOriginalReceiptNo = value
        End Set
    End Property

    Public Property DateOfDeposit() As Object
        Get
            Return mvarDateOfDeposit
        End Get
        Set(ByVal value As Object)
            mvarDateOfDeposit = value
        End Set
    End Property

    Public Property RenewalDate() As Object
        Get
            Return mvarRenewalDate
        End Get
        Set(ByVal value As Object)
            mvarRenewalDate = value
        End Set
    End Property

    ''' <summary>
    ''' NoOfRenewal and TotalRenewal are both Short counters. Adding 1 past 32,767 throws
    ''' OverflowException, because VB checks integer overflow by default.
    ''' </summary>
    Public Property NoOfRenewal() As Short
        Get
            Return mvarNoOfRenewal
        End Get
        Set(ByVal value As Short)
            mvarNoOfRenewal = value
        End Set
    End Property

    Public Property TotalRenewal() As Short
        Get
            Return mvarTotalRenewal
        End Get
        Set(ByVal value As Short)
            mvarTotalRenewal = value
        End Set
    End Property

    Public Property SBLinkBranchCode() As Integer
        Get
            Return mvarSBLinkBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarSBLinkBranchCode = value
        End Set
    End Property

    Public Property SBLinkAccount() As Double
        Get
            Return mvarSBLinkAccount
        End Get
        Set(ByVal value As Double)
            mvarSBLinkAccount = value
        End Set
    End Property

    ''' <summary>
    ''' FirstDeposit is a separate Decimal from DepositAmount. Assigning either one leaves the other
    ''' unchanged.
    ''' </summary>
    Public Property FirstDeposit() As Decimal
        Get
            Return mvarFirstDeposit
        End Get
        Set(ByVal value As Decimal)
            mvarFirstDeposit = value
        End Set
    End Property

    Public Property RDtoFDLinkBranchCode() As Integer
        Get
            Return mvarRDtoFDLinkBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarRDtoFDLinkBranchCode = value
        End Set
    End Property

    Public Property RDtoFDLinkAccount() As Double
        Get
            Return mvarRDtoFDLinkAccount
        End Get
        Set(ByVal value As Double)
            mvarRDtoFDLinkAccount = value
        End Set
    End Property

    Public Property ByOldRate() As Decimal
        Get
            Return mvarByOldRate
        End Get
        Set(ByVal value As Decimal)
            mvarByOldRate = value
        End Set
    End Property

    Public Property IntFrequency() As Short
        Get
            Return mvarIntFrequency
        End Get
        Set(ByVal value As Short)
            mvarIntFrequency = value
        End Set
    End Property

    ''' <summary>
    ''' FDRprinted and FDRinCostody are Short, while ReceiptInCustody and the custody authorised
    ''' flags are Byte. A value moved between them is converted, and True becomes -1 as a Short but
    ''' 255 as a Byte.
    ''' </summary>
    Public Property FDRprinted() As Short
        Get
            Return mvarFDRprinted
        End Get
        Set(ByVal value As Short)
            mvarFDRprinted = value
        End Set
    End Property

    Public Property FDRinCostody() As Short
        Get
            Return mvarFDRinCostody
        End Get
        Set(ByVal value As Short)
            mvarFDRinCostody = value
        End Set
    End Property

    Public Property Lien() As Short
        Get
            Return mvarLien
        End Get
        Set(ByVal value As Short)
            mvarLien = value
        End Set
    End Property

    Public Property LienReference() As Short
        Get
            Return mvarLienReference
        End Get
        Set(ByVal value As Short)
            mvarLienReference = value
        End Set
    End Property

    Public Property InterestPayment() As Short
        Get
            Return mvarInterestPayment
        End Get
        Set(ByVal value As Short)
            mvarInterestPayment = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    ''' <summary>
    ''' A Short counter. Incrementing it beyond 32,767 throws OverflowException rather than wrapping
    ''' around.
    ''' </summary>
    Public Property ReceiptPrintCnt() As Short
        Get
            Return mvarReceiptPrintCnt
        End Get
        Set(ByVal value As Short)
            mvarReceiptPrintCnt = value
        End Set
    End Property

    ''' <summary>
    ''' Another Object date; until assigned it returns Nothing, not #1/1/0001#.
    ''' </summary>
    Public Property LastPrintDate() As Object
        Get
            Return mvarLastPrintDate
        End Get
        Set(ByVal value As Object)
            mvarLastPrintDate = value
        End Set
    End Property

    Public Property IsFwdChqIssued() As Byte
        Get
            Return mvarIsFwdChqIssued
        End Get
        Set(ByVal value As Byte)
            mvarIsFwdChqIssued = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a Double. A caller passing it to a Long slot under Option Strict Off gets implicit
    ''' rounding with ties to even, so 10.5 becomes 10.
    ''' </summary>
    Public Property InterestCreditToAccount() As Double
        Get
            Return mvarInterestCreditToAccount
        End Get
        Set(ByVal value As Double)
            mvarInterestCreditToAccount = value
        End Set
    End Property

    Public Property MaturityCrAcNo() As Double
        Get
            Return mvarMaturityCrAcNo
        End Get
        Set(ByVal value As Double)
            mvarMaturityCrAcNo = value
        End Set
    End Property

    Public Property TDSFromAcNo() As Double
        Get
            Return mvarTDSFromAcNo
        End Get
        Set(ByVal value As Double)
            mvarTDSFromAcNo = value
        End Set
    End Property

    ''' <summary>
    ''' RenewWithInterest and RenewInstruction are Short, not Boolean. With Option Strict Off,
    ''' assigning True stores -1 and assigning False stores 0.
    ''' </summary>
    Public Property RenewWithInterest() As Short
        Get
            Return mvarRenewWithInterest
        End Get
        Set(ByVal value As Short)
            mvarRenewWithInterest = value
        End Set
    End Property

    Public Property RenewInstruction() As Short
        Get
            Return mvarRenewInstruction
        End Get
        Set(ByVal value As Short)
            mvarRenewInstruction = value
        End Set
    End Property

    Public Property RenewalPeriodDays() As Short
        Get
            Return mvarRenewalPeriodDays
        End Get
        Set(ByVal value As Short)
            mvarRenewalPeriodDays = value
        End Set
    End Property

    Public Property RenewalPeriodMonth() As Short
        Get
            Return mvarRenewalPeriodMonth
        End Get
        Set(ByVal value As Short)
            mvarRenewalPeriodMonth = value
        End Set
    End Property

    Public Property EnticipatedTDS() As Decimal
        Get
            Return mvarEnticipatedTDS
        End Get
        Set(ByVal value As Decimal)
            mvarEnticipatedTDS = value
        End Set
    End Property

    Public Property EnticipatedInterest() As Decimal
        Get
            Return mvarEnticipatedInterest
        End Get
        Set(ByVal value As Decimal)
            mvarEnticipatedInterest = value
        End Set
    End Property

    ''' <summary>
    ''' A Byte flag, so assigning a Boolean True stores 255. Code that sets it to 1 elsewhere and
    ''' tests it against True through late binding still treats any non-zero value as True.
    ''' </summary>
    Public Property ReceiptInCustody() As Byte
        Get
            Return mvarReceiptInCustody
        End Get
        Set(ByVal value As Byte)
            mvarReceiptInCustody = value
        End Set
    End Property

    Public Property CustodyDate() As Object
        Get
            Return mvarCustodyDate
        End Get
        Set(ByVal value As Object)
            mvarCustodyDate = value
        End Set
    End Property

    Public Property CustodyRemarks() As String
        Get
            Return mvarCustodyRemarks
        End Get
        Set(ByVal value As String)
            mvarCustodyRemarks = value
        End Set
    End Property

    ''' <summary>
    ''' IsCustodyAuthorised and IsCustodyRevokeAuthorised are independent Byte flags. Setting one
    ''' does not reset the other.
    ''' </summary>
    Public Property IsCustodyAuthorised() As Byte
        Get
            Return mvarIsCustodyAuthorised
        End Get
        Set(ByVal value As Byte)
            mvarIsCustodyAuthorised = value
        End Set
    End Property

    Public Property CustodyOperator() As Short
        Get
            Return mvarCustodyOperator
        End Get
        Set(ByVal value As Short)
            mvarCustodyOperator = value
        End Set
    End Property

    Public Property CustodySupervisor() As Short
        Get
            Return mvarCustodySupervisor
        End Get
        Set(ByVal value As Short)
            mvarCustodySupervisor = value
        End Set
    End Property

    Public Property CustodyRevokeDate() As Object
        Get
            Return mvarCustodyRevokeDate
        End Get
        Set(ByVal value As Object)
            mvarCustodyRevokeDate = value
        End Set
    End Property

    Public Property IsCustodyRevokeAuthorised() As Byte
        Get
            Return mvarIsCustodyRevokeAuthorised
        End Get
        Set(ByVal value As Byte)
            mvarIsCustodyRevokeAuthorised = value
        End Set
    End Property

    Public Property CustodyRevokeOperator() As Short
        Get
            Return mvarCustodyRevokeOperator
        End Get
        Set(ByVal value As Short)
            mvarCustodyRevokeOperator = value
        End Set
    End Property

    Public Property CustodyRevokeSupervisor() As Short
        Get
            Return mvarCustodyRevokeSupervisor
        End Get
        Set(ByVal value As Short)
            mvarCustodyRevokeSupervisor = value
        End Set
    End Property

    ''' <summary>
    ''' The node values are Integer while the operator and supervisor values are Short, so node
    ''' numbers above 32,767 fit here but not in those fields.
    ''' </summary>
    Public Property CustodyNode() As Integer
        Get
            Return mvarCustodyNode
        End Get
        Set(ByVal value As Integer)
            mvarCustodyNode = value
        End Set
    End Property

    Public Property RevokeNode() As Integer
        Get
            Return mvarRevokeNode
        End Get
        Set(ByVal value As Integer)
            mvarRevokeNode = value
        End Set
    End Property

    Public Property ExtConvRenInd() As Byte
        Get
            Return mvarExtConvRenInd
        End Get
        Set(ByVal value As Byte)
            mvarExtConvRenInd = value
        End Set
    End Property

    ''' <summary>
    ''' Under Option Strict Off, assigning a number here stores False for 0 and True for any
    ''' non-zero value, so 2 and -1 both read back as True.
    ''' </summary>
    Public Property FDODActivated() As Boolean
        Get
            Return mvarFDODActivated
        End Get
        Set(ByVal value As Boolean)
            mvarFDODActivated = value
        End Set
    End Property

    Public Property IntThroughECS() As Boolean
        Get
            Return mvarIntThroughECS
        End Get
        Set(ByVal value As Boolean)
            mvarIntThroughECS = value
        End Set
    End Property

    ''' <summary>
    ''' Integer reference that starts at 0. Setting IntThroughECS does not assign it, and assigning
    ''' it does not set IntThroughECS.
    ''' </summary>
    Public Property ECSRefAuto() As Integer
        Get
            Return mvarECSRefAuto
        End Get
        Set(ByVal value As Integer)
            mvarECSRefAuto = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal amount that starts at 0; it is kept separate from TDS, CummulativeTax and YearlyTax,
    ''' and none of them is recalculated when it changes.
    ''' </summary>
    Public Property TDSRecoverable() As Decimal
        Get
            Return mvarTDSRecoverable
        End Get
        Set(ByVal value As Decimal)
            mvarTDSRecoverable = value
        End Set
    End Property

    ''' <summary>
    ''' Long account slot. A Double account number from Acno or MaturityCrAcNo assigned here is
    ''' converted implicitly and rounded if it carries a fraction.
    ''' </summary>
    Public Property IntCrAcNo1() As Long
        Get
            Return mvarIntCrAcNo1
        End Get
        Set(ByVal value As Long)
            mvarIntCrAcNo1 = value
        End Set
    End Property

    ''' <summary>
    ''' The percentage for slot 1 of the interest-credit split. It is a Decimal, so shares such as
    ''' 50.00 + 25.00 + 25.00 total exactly 100.00.
    ''' </summary>
    Public Property IntCrPerc1() As Decimal
        Get
            Return mvarIntCrPerc1
        End Get
        Set(ByVal value As Decimal)
            mvarIntCrPerc1 = value
        End Set
    End Property

    Public Property IntCrAcNo2() As Long
        Get
            Return mvarIntCrAcNo2
        End Get
        Set(ByVal value As Long)
            mvarIntCrAcNo2 = value
        End Set
    End Property

    Public Property IntCrPerc2() As Decimal
        Get
            Return mvarIntCrPerc2
        End Get
        Set(ByVal value As Decimal)
            mvarIntCrPerc2 = value
        End Set
    End Property

    Public Property IntCrAcNo3() As Long
        Get
            Return mvarIntCrAcNo3
        End Get
        Set(ByVal value As Long)
            mvarIntCrAcNo3 = value
        End Set
    End Property

    Public Property IntCrPerc3() As Decimal
        Get
            Return mvarIntCrPerc3
        End Get
        Set(ByVal value As Decimal)
            mvarIntCrPerc3 = value
        End Set
    End Property

    Public Property IntCrAcNo4() As Long
        Get
            Return mvarIntCrAcNo4
        End Get
        Set(ByVal value As Long)
            mvarIntCrAcNo4 = value
        End Set
    End Property

    Public Property IntCrPerc4() As Decimal
        Get
            Return mvarIntCrPerc4
        End Get
        Set(ByVal value As Decimal)
            mvarIntCrPerc4 = value
        End Set
    End Property

    Public Property IntCrAcNo5() As Long
        Get
            Return mvarIntCrAcNo5
        End Get
        Set(ByVal value As Long)
            mvarIntCrAcNo5 = value
        End Set
    End Property

    Public Property IntCrPerc5() As Decimal
        Get
            Return mvarIntCrPerc5
        End Get
        Set(ByVal value As Decimal)
            mvarIntCrPerc5 = value
        End Set
    End Property

    ''' <summary>
    ''' The first maturity-credit account slot. It is read together with MatCrPerc1, and slots 2 to
    ''' 5 follow the same pairing.
    ''' </summary>
    Public Property MatCrAcNo1() As Long
        Get
            Return mvarMatCrAcNo1
        End Get
        Set(ByVal value As Long)
            mvarMatCrAcNo1 = value
        End Set
    End Property

    Public Property MatCrPerc1() As Decimal
        Get
            Return mvarMatCrPerc1
        End Get
        Set(ByVal value As Decimal)
            mvarMatCrPerc1 = value
        End Set
    End Property

    Public Property MatCrAcNo2() As Long
        Get
            Return mvarMatCrAcNo2
        End Get
        Set(ByVal value As Long)
            mvarMatCrAcNo2 = value
        End Set
    End Property

    Public Property MatCrPerc2() As Decimal
        Get
            Return mvarMatCrPerc2
        End Get
        Set(ByVal value As Decimal)
            mvarMatCrPerc2 = value
        End Set
    End Property

    Public Property MatCrAcNo3() As Long
        Get
            Return mvarMatCrAcNo3
        End Get
        Set(ByVal value As Long)
            mvarMatCrAcNo3 = value
        End Set
    End Property

    Public Property MatCrPerc3() As Decimal
        Get
            Return mvarMatCrPerc3
        End Get
        Set(ByVal value As Decimal)
            mvarMatCrPerc3 = value
        End Set
    End Property

    Public Property MatCrAcNo4() As Long
        Get
            Return mvarMatCrAcNo4
        End Get
        Set(ByVal value As Long)
            mvarMatCrAcNo4 = value
        End Set
    End Property

    Public Property MatCrPerc4() As Decimal
        Get
            Return mvarMatCrPerc4
        End Get
        Set(ByVal value As Decimal)
            mvarMatCrPerc4 = value
        End Set
    End Property

    Public Property MatCrAcNo5() As Long
        Get
            Return mvarMatCrAcNo5
        End Get
        Set(ByVal value As Long)
            mvarMatCrAcNo5 = value
        End Set
    End Property

    Public Property MatCrPerc5() As Decimal
        Get
            Return mvarMatCrPerc5
        End Get
        Set(ByVal value As Decimal)
            mvarMatCrPerc5 = value
        End Set
    End Property

    ''' <summary>
    ''' Short status code that starts at 0, so 0 also serves as the value before any assignment.
    ''' </summary>
    Public Property PostingStatus() As Short
        Get
            Return mvarPostingStatus
        End Get
        Set(ByVal value As Short)
            mvarPostingStatus = value
        End Set
    End Property

    Public Property DailyAuto() As Integer
        Get
            Return mvarDailyAuto
        End Get
        Set(ByVal value As Integer)
            mvarDailyAuto = value
        End Set
    End Property

    ''' <summary>
    ''' Date-typed like ClgTrnDate. Assigning Nothing stores #1/1/0001# rather than leaving it
    ''' empty.
    ''' </summary>
    Public Property DailyTrnDate() As Date
        Get
            Return mvarDailyTrnDate
        End Get
        Set(ByVal value As Date)
            mvarDailyTrnDate = value
        End Set
    End Property

    Public Property DepNo() As Short
        Get
            Return mvarDepNo
        End Get
        Set(ByVal value As Short)
            mvarDepNo = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as Nothing. Compare with = "" or use String.IsNullOrEmpty, because .Length on an
    ''' unset name throws NullReferenceException.
    ''' </summary>
    Public Property NomNm1() As String
        Get
            Return mvarNomNm1
        End Get
        Set(ByVal value As String)
            mvarNomNm1 = value
        End Set
    End Property

    Public Property NomRelCd1() As Integer
        Get
            Return mvarNomRelCd1
        End Get
        Set(ByVal value As Integer)
            mvarNomRelCd1 = value
        End Set
    End Property

    Public Property NomRelNm1() As String
        Get
            Return mvarNomRelNm1
        End Get
        Set(ByVal value As String)
            mvarNomRelNm1 = value
        End Set
    End Property

    ''' <summary>
    ''' Birth dates cannot be absent. An unset nominee reads as born on #1/1/0001#, so an age
    ''' computed from it comes out around two thousand years.
    ''' </summary>
    Public Property NomBirthDate1() As Date
        Get
            Return mvarNomBirthDate1
        End Get
        Set(ByVal value As Date)
            mvarNomBirthDate1 = value
        End Set
    End Property

    ''' <summary>
    ''' Percentages of the five slots are not totalled anywhere here. A caller can sum NomPerc1 to
    ''' NomPerc5 as Decimal and get exact results, for example 40.5 + 59.5 = 100.0.
    ''' </summary>
    Public Property NomPerc1() As Decimal
        Get
            Return mvarNomPerc1
        End Get
        Set(ByVal value As Decimal)
            mvarNomPerc1 = value
        End Set
    End Property

    Public Property NomCustNo1() As Integer
        Get
            Return mvarNomCustNo1
        End Get
        Set(ByVal value As Integer)
            mvarNomCustNo1 = value
        End Set
    End Property

    Public Property NomNm2() As String
        Get
            Return mvarNomNm2
        End Get
        Set(ByVal value As String)
            mvarNomNm2 = value
        End Set
    End Property

    Public Property NomRelCd2() As Integer
        Get
            Return mvarNomRelCd2
        End Get
        Set(ByVal value As Integer)
            mvarNomRelCd2 = value
        End Set
    End Property

    Public Property NomRelNm2() As String
        Get
            Return mvarNomRelNm2
        End Get
        Set(ByVal value As String)
            mvarNomRelNm2 = value
        End Set
    End Property

    Public Property NomBirthDate2() As Date
        Get
            Return mvarNomBirthDate2
        End Get
        Set(ByVal value As Date)
            mvarNomBirthDate2 = value
        End Set
    End Property

    Public Property NomPerc2() As Decimal
        Get
            Return mvarNomPerc2
        End Get
        Set(ByVal value As Decimal)
            mvarNomPerc2 = value
        End Set
    End Property

    Public Property NomCustNo2() As Integer
        Get
            Return mvarNomCustNo2
        End Get
        Set(ByVal value As Integer)
            mvarNomCustNo2 = value
        End Set
    End Property

    Public Property NomNm3() As String
        Get
            Return mvarNomNm3
        End Get
        Set(ByVal value As String)
            mvarNomNm3 = value
        End Set
    End Property

    Public Property NomRelCd3() As Integer
        Get
            Return mvarNomRelCd3
        End Get
        Set(ByVal value As Integer)
            mvarNomRelCd3 = value
        End Set
    End Property

    Public Property NomRelNm3() As String
        Get
            Return mvarNomRelNm3
        End Get
        Set(ByVal value As String)
            mvarNomRelNm3 = value
        End Set
    End Property

    Public Property NomBirthDate3() As Date
        Get
            Return mvarNomBirthDate3
        End Get
        Set(ByVal value As Date)
            mvarNomBirthDate3 = value
        End Set
    End Property

    Public Property NomPerc3() As Decimal
        Get
            Return mvarNomPerc3
        End Get
        Set(ByVal value As Decimal)
            mvarNomPerc3 = value
        End Set
    End Property

    Public Property NomCustNo3() As Integer
        Get
            Return mvarNomCustNo3
        End Get
        Set(ByVal value As Integer)
            mvarNomCustNo3 = value
        End Set
    End Property

    Public Property NomNm4() As String
        Get
            Return mvarNomNm4
        End Get
        Set(ByVal value As String)
            mvarNomNm4 = value
        End Set
    End Property

    Public Property NomRelCd4() As Integer
        Get
            Return mvarNomRelCd4
        End Get
        Set(ByVal value As Integer)
            mvarNomRelCd4 = value
        End Set
    End Property

    Public Property NomRelNm4() As String
        Get
            Return mvarNomRelNm4
        End Get
        Set(ByVal value As String)
            mvarNomRelNm4 = value
        End Set
    End Property

    Public Property NomBirthDate4() As Date
        Get
            Return mvarNomBirthDate4
        End Get
        Set(ByVal value As Date)
            mvarNomBirthDate4 = value
        End Set
    End Property

    Public Property NomPerc4() As Decimal
        Get
            Return mvarNomPerc4
        End Get
        Set(ByVal value As Decimal)
            mvarNomPerc4 = value
        End Set
    End Property

    Public Property NomCustNo4() As Integer
        Get
            Return mvarNomCustNo4
        End Get
        Set(ByVal value As Integer)
            mvarNomCustNo4 = value
        End Set
    End Property

    ''' <summary>
    ''' The fifth nominee name slot follows the same rules as slot 1: it starts as Nothing and is
    ''' independent of the other slots.
    ''' </summary>
    Public Property NomNm5() As String
        Get
            Return mvarNomNm5
        End Get
        Set(ByVal value As String)
            mvarNomNm5 = value
        End Set
    End Property
End Class
