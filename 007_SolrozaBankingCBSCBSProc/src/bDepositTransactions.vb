''' <summary>
''' Holds one deposit transaction as typed properties and moves it between those properties and a
''' DataTable, rsMain, that the data-layer class dDepositTransactions fills and saves. GetRecord and
''' GetRecordByDepAcNo fetch the table, and when it has a row, FillProperties copies row 0 into the
''' properties, reading nulls as 0, an empty string or DBNull.Value. InsertUpdateRecord goes the
''' other way. It prepares rsMain, FillRs copies the properties into row 0 and writes most zeros and
''' empty strings as nulls, and the table goes back to the data layer. rsMain is the state all of
''' these share. An update therefore depends on an earlier fetch on the same instance having left a
''' row in it.
''' </summary>
Public Class bDepositTransactions
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError together with the method name, so every rethrown error names this class.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDepositTransactions"

    ''' <summary>
    ''' Each mvar field backs exactly one public property, and the methods below read and write the
    ''' properties rather than these fields. Integer, Short, Double and Decimal fields start at 0
    ''' and String fields start at Nothing until FillProperties or a caller sets them.
    ''' </summary>
    Private mvarBranchCode As Integer              'local copy
    ''' <summary>
    ''' Dates are held as Object rather than Date so they can carry DBNull.Value, which
    ''' FillProperties stores for a null column. A new instance holds Nothing here until a record is
    ''' loaded or a caller assigns a value.
    ''' </summary>
    Private mvarTrnDate As Object 'local copy
    Private mvarTDBatchNumber As Integer              'local copy
    ''' <summary>
    ''' Acno and the other Double fields (OldAcNo, SBLinkAccount, RDtoFDLinkAccount, MaturityCrAcNo,
    ''' TDSFromAcNo, InterestCreditToAccount) are compared with 0 in FillRs, so a value of 0.0 is
    ''' saved as null.
    ''' </summary>
    Private mvarAcno As Double              'local copy
    ''' <summary>
    ''' GetRecordByDepAcNo takes its deposit number as an Integer, but this field is a Short. A
    ''' matching row whose DepositNumber exceeds 32767 therefore fails when FillProperties assigns
    ''' it.
    ''' </summary>
    Private mvarDepositNumber As Short              'local copy
    Private mvarScheme As Short              'local copy
    ''' <summary>
    ''' String fields are loaded as an empty string when the column is null. FillRs saves an empty
    ''' string as null, so both states map to the same stored value.
    ''' </summary>
    Private mvarReceiptNumber As String              'local copy
    Private mvarDepositAmount As Decimal              'local copy
    Private mvarDepositDate As Object 'local copy
    Private mvarDepositSource As Short              'local copy
    Private mvarPeriodMonth As Short              'local copy
    Private mvarPeriodDays As Short              'local copy
    Private mvarDicgcfees As Short              'local copy
    Private mvarITCode As Short              'local copy
    Private mvarCountry As Short              'local copy
    Private mvarFEAmount As Decimal              'local copy
    Private mvarFERate As Decimal              'local copy
    Private mvarFECurrency As Short              'local copy
    Private mvarPartWithdrawalTotal As Short              'local copy
    Private mvarPartWithdrawal As Decimal              'local copy
    Private mvarPartWithdrawalDue As Decimal              'local copy
    Private mvarPartWithdrawalPaid As Decimal              'local copy
    Private mvarPartWithdrawalTax As Decimal              'local copy
    Private mvarPartWithdrawalDate As Object 'local copy
    Private mvarPartWithrawalMaturity As Decimal              'local copy
    Private mvarInterestIndicator As Short              'local copy
    Private mvarInterestPattern As Short              'local copy
    Private mvarInterestRate As Decimal              'local copy
    Private mvarInterestFrequency As Short              'local copy
    Private mvarInterestAmount As Decimal              'local copy
    Private mvarInterestProvision As Decimal              'local copy
    Private mvarInterestPaid As Decimal              'local copy
    Private mvarProvisionDate As Object 'local copy
    Private mvarProvisionDueDate As Object 'local copy
    Private mvarInterestPaidDate As Object 'local copy
    Private mvarInterestReference As Short              'local copy
    Private mvarMaturityAmount As Decimal              'local copy
    Private mvarMaturityDate As Object 'local copy
    Private mvarInstallmentFrequency As Short              'local copy
    Private mvarInstallmentAmount As Decimal              'local copy
    Private mvarDueInstallament As Short              'local copy
    Private mvarPaidInstallment As Short              'local copy
    Private mvarInstallmentPaidDate As Object 'local copy
    Private mvarInstallmentDueDate As Object 'local copy
    Private mvarPenalPattern As Short              'local copy
    Private mvarPenalAmount As Decimal              'local copy
    Private mvaroverduedate As Object 'local copy
    Private mvarClosingAmount As Decimal              'local copy
    Private mvarClosingDate As Object 'local copy
    Private mvarClosingSource As Short              'local copy
    Private mvarFERateClosing As Decimal              'local copy
    Private mvarPaymentMode As Short              'local copy
    Private mvarAgent As Integer             'local copy
    Private mvarTDS As Short              'local copy
    Private mvarCummulativeTax As Decimal              'local copy
    Private mvarYearlyTax As Decimal              'local copy
    Private mvarFiscalAmount As Decimal              'local copy
    Private mvarExcessInterest As Decimal              'local copy
    Private mvarMaturityProvision As Decimal              'local copy
    Private mvarProduct As Decimal              'local copy
    Private mvarAccumulateInterest As Decimal              'local copy
    Private mvarTdsMaturity As Decimal              'local copy
    Private mvarMaturityProvDate As Object 'local copy
    Private mvarOriginalDepoDate As Object 'local copy
    Private mvarOriginalReceiptNo As String              'local copy
    Private mvarOldAcNo As Double              'local copy
    Private mvarOldDepositNumber As Short              'local copy
    Private mvarDateOfDeposit As Object 'local copy
    Private mvarRenewalDate As Object 'local copy
    Private mvarNoOfRenewal As Short              'local copy
    Private mvarTotalRenewal As Short              'local copy
    Private mvarSBLinkBranchCode As Integer              'local copy
    Private mvarSBLinkAccount As Double              'local copy
    Private mvarFirstDeposit As Decimal              'local copy
    Private mvarRDtoFDLinkBranchCode As Integer              'local copy
    Private mvarRDtoFDLinkAccount As Double              'local copy
    Private mvarByOldRate As Decimal              'local copy
    Private mvarIntFrequency As Short              'local copy
    Private mvarFDRprinted As Short              'local copy
    Private mvarFDRinCostody As Short              'local copy
    Private mvarLien As Short              'local copy
    Private mvarLienReference As Short              'local copy
    Private mvarInterestPayment As Short              'local copy
    ''' <summary>
    ''' Status is the only Short field that FillRs writes without a zero check, so its 0 is saved as
    ''' 0 and not as null.
    ''' </summary>
    Private mvarStatus As Short              'local copy
    Private mvarReceiptPrintCnt As Short              'local copy
    Private mvarLastPrintDate As Object 'local copy
    Private mvarIsFwdChqIssued As Short              'local copy
    Private mvarMaturityCrAcNo As Double             'local copy
    Private mvarTDSFromAcNo As Double              'local copy
    Private mvarEnticipatedInterest As Decimal              'local copy
    Private mvarEnticipatedTDS As Decimal           'local copy
    Private mvarRenewInstruction As Short              'local copy
    Private mvarRenewalPeriodDays As Short              'local copy
    Private mvarRenewalPeriodMonth As Short              'local copy
    Private mvarRenewWithInterest As Short              'local copy
    Private mvarReceiptInCustody As Short              'local copy
    Private mvarCustodyDate As Object 'local copy
    Private mvarCustodyRemarks As String             'local copy
    Private mvarCustodyOperator As Integer             'local copy
    Private mvarCustodySupervisor As Integer              'local copy
    Private mvarIsCustodyAuthorised As Short              'local copy
    Private mvarCustodyRevokeDate As Object 'local copy
    Private mvarCustodyRevokeOperator As Integer              'local copy
    Private mvarCustodyRevokeSupervisor As Integer              'local copy
    Private mvarIsCustodyRevokeAuthorised As Short              'local copy
    Private mvarRevokeNode As Integer              'local copy
    Private mvarCustodyNode As Integer              'local copy
    Private mvarExtConvRenInd As Short              'local copy
    Private mvarInterestCreditToAccount As Double              'local copy
    Private mvarTDSReceived As Decimal              'local copy
    Private mvarPrematureRate As Decimal              'local copy
    Private mvarPrematureAmount As Decimal              'local copy
    Private mvarTDSRecoverable As Decimal              'local copy
    ''' <summary>
    ''' The fields from mvarRepoRateReq to mvarMaxRate are written by FillRs exactly as they stand.
    ''' A 0 in any of them is saved as 0, unlike most fields above, where 0 becomes null.
    ''' </summary>
    Private mvarRepoRateReq As Short
    Private mvarRepoPattern As Short
    Private mvarRepoRate As Decimal
    Private mvarToSpreadRate As Decimal
    Private mvarMargin As Decimal
    Private mvarMinRate As Decimal
    Private mvarMaxRate As Decimal
    ''' <summary>
    ''' FillRs trims this name before testing it for emptiness, which is different from the plain
    ''' comparison with "" used for ReceiptNumber, OriginalReceiptNo and CustodyRemarks.
    ''' </summary>
    Private mvarTenderDepositName As String
    ''' <summary>
    ''' Every load and save goes through this table, and FillProperties and FillRs touch only its
    ''' first row. It starts as an empty table with no columns, so FillRs fails on it until
    ''' GetRecord, GetRecordByDepAcNo or InsertUpdateRecord replaces it with a table from the data
    ''' layer.
    ''' </summary>
    Dim rsMain As New DataTable
    ''' <summary>
    ''' A null column loads as 0, and FillRs saves 0 back as null. For example, a BranchCode of 101
    ''' is written as 101, while one left at 0 before an insert reaches the row as DBNull.Value.
    ''' </summary>
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal vData As Integer)
            mvarBranchCode = vData
        End Set
    End Property


    ''' <summary>
    ''' InsertUpdateRecord passes this value to GetRecord for its lookup, so it matters before an
    ''' insert as well as being saved. FillRs copies it to the TrnDate column without an IsDate
    ''' check, so DBNull.Value or any other Object it holds is written as is.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal vData As Object)
            mvarTrnDate = vData
        End Set
    End Property

    ''' <summary>
    ''' An Integer that round-trips through the zero-to-null rule. A null column loads as 0 and is
    ''' saved back as null; 0 is never stored in the TDBatchNumber column.
    ''' </summary>
    Public Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal vData As Integer)
            mvarTDBatchNumber = vData
        End Set
    End Property


    ''' <summary>
    ''' Held as a Double. FillRs writes null when the value equals 0, so a deposit with Acno 0 is
    ''' stored without an account number.
    ''' </summary>
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal vData As Double)
            mvarAcno = vData
        End Set
    End Property


    ''' <summary>
    ''' A null DepositNumber column loads as 0, and a DepositNumber of 0 is written as null. Any
    ''' nonzero Short, including a negative one such as -1, is written unchanged.
    ''' </summary>
    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal vData As Short)
            mvarDepositNumber = vData
        End Set
    End Property


    Public Property Scheme() As Short
        Get
            Scheme = mvarScheme
        End Get
        Set(ByVal vData As Short)
            mvarScheme = vData
        End Set
    End Property


    ''' <summary>
    ''' A null column loads as "". FillRs saves both "" and Nothing as null, because in Visual Basic
    ''' the = operator treats Nothing as equal to "".
    ''' </summary>
    Public Property ReceiptNumber() As String
        Get
            ReceiptNumber = mvarReceiptNumber
        End Get
        Set(ByVal vData As String)
            mvarReceiptNumber = vData
        End Set
    End Property


    ''' <summary>
    ''' Decimal. A value of 0.00 equals 0, so FillRs writes null for it, while a negative amount
    ''' such as -1.50 is written unchanged.
    ''' </summary>
    Public Property DepositAmount() As Decimal
        Get
            DepositAmount = mvarDepositAmount
        End Get
        Set(ByVal vData As Decimal)
            mvarDepositAmount = vData
        End Set
    End Property


    ''' <summary>
    ''' FillRs copies DepositDate to the row without an IsDate check. A DBNull.Value loaded by
    ''' FillProperties is written back as null, and a Date is written as that date.
    ''' </summary>
    Public Property DepositDate() As Object
        Get
            DepositDate = mvarDepositDate
        End Get
        Set(ByVal vData As Object)
            mvarDepositDate = vData
        End Set
    End Property


    Public Property DepositSource() As Short
        Get
            DepositSource = mvarDepositSource
        End Get
        Set(ByVal vData As Short)
            mvarDepositSource = vData
        End Set
    End Property


    Public Property PeriodMonth() As Short
        Get
            PeriodMonth = mvarPeriodMonth
        End Get
        Set(ByVal vData As Short)
            mvarPeriodMonth = vData
        End Set
    End Property


    Public Property PeriodDays() As Short
        Get
            PeriodDays = mvarPeriodDays
        End Get
        Set(ByVal vData As Short)
            mvarPeriodDays = vData
        End Set
    End Property


    Public Property Dicgcfees() As Short
        Get
            Dicgcfees = mvarDicgcfees
        End Get
        Set(ByVal vData As Short)
            mvarDicgcfees = vData
        End Set
    End Property


    Public Property ITCode() As Short
        Get
            ITCode = mvarITCode
        End Get
        Set(ByVal vData As Short)
            mvarITCode = vData
        End Set
    End Property


    Public Property Country() As Short
        Get
            Country = mvarCountry
        End Get
        Set(ByVal vData As Short)
            mvarCountry = vData
        End Set
    End Property


    ''' <summary>
    ''' Like the other Decimal amounts, 0 on save becomes null and null on load becomes 0. A stored
    ''' amount and a missing amount are therefore indistinguishable after a load.
    ''' </summary>
    Public Property FEAmount() As Decimal
        Get
            FEAmount = mvarFEAmount
        End Get
        Set(ByVal vData As Decimal)
            mvarFEAmount = vData
        End Set
    End Property


    Public Property FERate() As Decimal
        Get
            FERate = mvarFERate
        End Get
        Set(ByVal vData As Decimal)
            mvarFERate = vData
        End Set
    End Property


    Public Property FECurrency() As Short
        Get
            FECurrency = mvarFECurrency
        End Get
        Set(ByVal vData As Short)
            mvarFECurrency = vData
        End Set
    End Property


    Public Property PartWithdrawalTotal() As Short
        Get
            PartWithdrawalTotal = mvarPartWithdrawalTotal
        End Get
        Set(ByVal vData As Short)
            mvarPartWithdrawalTotal = vData
        End Set
    End Property


    Public Property PartWithdrawal() As Decimal
        Get
            PartWithdrawal = mvarPartWithdrawal
        End Get
        Set(ByVal vData As Decimal)
            mvarPartWithdrawal = vData
        End Set
    End Property


    Public Property PartWithdrawalDue() As Decimal
        Get
            PartWithdrawalDue = mvarPartWithdrawalDue
        End Get
        Set(ByVal vData As Decimal)
            mvarPartWithdrawalDue = vData
        End Set
    End Property


    Public Property PartWithdrawalPaid() As Decimal
        Get
            PartWithdrawalPaid = mvarPartWithdrawalPaid
        End Get
        Set(ByVal vData As Decimal)
            mvarPartWithdrawalPaid = vData
        End Set
    End Property


    Public Property PartWithdrawalTax() As Decimal
        Get
            PartWithdrawalTax = mvarPartWithdrawalTax
        End Get
        Set(ByVal vData As Decimal)
            mvarPartWithdrawalTax = vData
        End Set
    End Property


    ''' <summary>
    ''' Written by FillRs without an IsDate check, as are TrnDate, DepositDate, ProvisionDate,
    ''' ProvisionDueDate, InterestPaidDate and MaturityDate. Whatever Object is held goes straight
    ''' to the column.
    ''' </summary>
    Public Property PartWithdrawalDate() As Object
        Get
            PartWithdrawalDate = mvarPartWithdrawalDate
        End Get
        Set(ByVal vData As Object)
            mvarPartWithdrawalDate = vData
        End Set
    End Property


    Public Property PartWithrawalMaturity() As Decimal
        Get
            PartWithrawalMaturity = mvarPartWithrawalMaturity
        End Get
        Set(ByVal vData As Decimal)
            mvarPartWithrawalMaturity = vData
        End Set
    End Property


    Public Property InterestIndicator() As Short
        Get
            InterestIndicator = mvarInterestIndicator
        End Get
        Set(ByVal vData As Short)
            mvarInterestIndicator = vData
        End Set
    End Property


    Public Property InterestPattern() As Short
        Get
            InterestPattern = mvarInterestPattern
        End Get
        Set(ByVal vData As Short)
            mvarInterestPattern = vData
        End Set
    End Property


    ''' <summary>
    ''' Decimal. A rate of 0 is saved as null, so reloading it gives 0 again. A rate of 7.25 is
    ''' saved and reloaded as 7.25.
    ''' </summary>
    Public Property InterestRate() As Decimal
        Get
            InterestRate = mvarInterestRate
        End Get
        Set(ByVal vData As Decimal)
            mvarInterestRate = vData
        End Set
    End Property


    Public Property InterestFrequency() As Short
        Get
            InterestFrequency = mvarInterestFrequency
        End Get
        Set(ByVal vData As Short)
            mvarInterestFrequency = vData
        End Set
    End Property


    Public Property InterestAmount() As Decimal
        Get
            InterestAmount = mvarInterestAmount
        End Get
        Set(ByVal vData As Decimal)
            mvarInterestAmount = vData
        End Set
    End Property


    Public Property InterestProvision() As Decimal
        Get
            InterestProvision = mvarInterestProvision
        End Get
        Set(ByVal vData As Decimal)
            mvarInterestProvision = vData
        End Set
    End Property


    Public Property InterestPaid() As Decimal
        Get
            InterestPaid = mvarInterestPaid
        End Get
        Set(ByVal vData As Decimal)
            mvarInterestPaid = vData
        End Set
    End Property


    Public Property ProvisionDate() As Object
        Get
            ProvisionDate = mvarProvisionDate
        End Get
        Set(ByVal vData As Object)
            mvarProvisionDate = vData
        End Set
    End Property


    Public Property ProvisionDueDate() As Object
        Get
            ProvisionDueDate = mvarProvisionDueDate
        End Get
        Set(ByVal vData As Object)
            mvarProvisionDueDate = vData
        End Set
    End Property


    Public Property InterestPaidDate() As Object
        Get
            InterestPaidDate = mvarInterestPaidDate
        End Get
        Set(ByVal vData As Object)
            mvarInterestPaidDate = vData
        End Set
    End Property


    Public Property InterestReference() As Short
        Get
            InterestReference = mvarInterestReference
        End Get
        Set(ByVal vData As Short)
            mvarInterestReference = vData
        End Set
    End Property


    Public Property MaturityAmount() As Decimal
        Get
            MaturityAmount = mvarMaturityAmount
        End Get
        Set(ByVal vData As Decimal)
            mvarMaturityAmount = vData
        End Set
    End Property


    ''' <summary>
    ''' Written without an IsDate check, so a string assigned here reaches the MaturityDate column
    ''' as the string and is left to the DataRow to convert.
    ''' </summary>
    Public Property MaturityDate() As Object
        Get
            MaturityDate = mvarMaturityDate
        End Get
        Set(ByVal vData As Object)
            mvarMaturityDate = vData
        End Set
    End Property


    Public Property InstallmentFrequency() As Short
        Get
            InstallmentFrequency = mvarInstallmentFrequency
        End Get
        Set(ByVal vData As Short)
            mvarInstallmentFrequency = vData
        End Set
    End Property


    Public Property InstallmentAmount() As Decimal
        Get
            InstallmentAmount = mvarInstallmentAmount
        End Get
        Set(ByVal vData As Decimal)
            mvarInstallmentAmount = vData
        End Set
    End Property


    Public Property DueInstallament() As Short
        Get
            DueInstallament = mvarDueInstallament
        End Get
        Set(ByVal vData As Short)
            mvarDueInstallament = vData
        End Set
    End Property


    Public Property PaidInstallment() As Short
        Get
            PaidInstallment = mvarPaidInstallment
        End Get
        Set(ByVal vData As Short)
            mvarPaidInstallment = vData
        End Set
    End Property


    ''' <summary>
    ''' FillRs writes this column only when IsDate accepts the value. DBNull.Value, Nothing or a
    ''' string that does not read as a date are all saved as null.
    ''' </summary>
    Public Property InstallmentPaidDate() As Object
        Get
            InstallmentPaidDate = mvarInstallmentPaidDate
        End Get
        Set(ByVal vData As Object)
            mvarInstallmentPaidDate = vData
        End Set
    End Property


    ''' <summary>
    ''' Uses the same IsDate rule as InstallmentPaidDate. A Date value is written, and anything
    ''' IsDate rejects is written as null.
    ''' </summary>
    Public Property InstallmentDueDate() As Object
        Get
            InstallmentDueDate = mvarInstallmentDueDate
        End Get
        Set(ByVal vData As Object)
            mvarInstallmentDueDate = vData
        End Set
    End Property


    Public Property PenalPattern() As Short
        Get
            PenalPattern = mvarPenalPattern
        End Get
        Set(ByVal vData As Short)
            mvarPenalPattern = vData
        End Set
    End Property


    Public Property PenalAmount() As Decimal
        Get
            PenalAmount = mvarPenalAmount
        End Get
        Set(ByVal vData As Decimal)
            mvarPenalAmount = vData
        End Set
    End Property


    ''' <summary>
    ''' The lowercase property name maps to the OverDueDate column in both FillProperties and
    ''' FillRs. Saving uses the IsDate rule, so a non-date value becomes null.
    ''' </summary>
    Public Property overduedate() As Object
        Get
            overduedate = mvaroverduedate
        End Get
        Set(ByVal vData As Object)
            mvaroverduedate = vData
        End Set
    End Property


    Public Property ClosingAmount() As Decimal
        Get
            ClosingAmount = mvarClosingAmount
        End Get
        Set(ByVal vData As Decimal)
            mvarClosingAmount = vData
        End Set
    End Property


    ''' <summary>
    ''' The IsDate check in FillRs means a ClosingDate left as DBNull.Value by a load is saved as
    ''' null rather than as some default date.
    ''' </summary>
    Public Property ClosingDate() As Object
        Get
            ClosingDate = mvarClosingDate
        End Get
        Set(ByVal vData As Object)
            mvarClosingDate = vData
        End Set
    End Property


    Public Property ClosingSource() As Short
        Get
            ClosingSource = mvarClosingSource
        End Get
        Set(ByVal vData As Short)
            mvarClosingSource = vData
        End Set
    End Property


    Public Property FERateClosing() As Decimal
        Get
            FERateClosing = mvarFERateClosing
        End Get
        Set(ByVal vData As Decimal)
            mvarFERateClosing = vData
        End Set
    End Property


    Public Property PaymentMode() As Short
        Get
            PaymentMode = mvarPaymentMode
        End Get
        Set(ByVal vData As Short)
            mvarPaymentMode = vData
        End Set
    End Property


    Public Property Agent() As Integer
        Get
            Agent = mvarAgent
        End Get
        Set(ByVal vData As Integer)
            mvarAgent = vData
        End Set
    End Property


    Public Property TDS() As Short
        Get
            TDS = mvarTDS
        End Get
        Set(ByVal vData As Short)
            mvarTDS = vData
        End Set
    End Property


    Public Property CummulativeTax() As Decimal
        Get
            CummulativeTax = mvarCummulativeTax
        End Get
        Set(ByVal vData As Decimal)
            mvarCummulativeTax = vData
        End Set
    End Property


    Public Property YearlyTax() As Decimal
        Get
            YearlyTax = mvarYearlyTax
        End Get
        Set(ByVal vData As Decimal)
            mvarYearlyTax = vData
        End Set
    End Property


    Public Property FiscalAmount() As Decimal
        Get
            FiscalAmount = mvarFiscalAmount
        End Get
        Set(ByVal vData As Decimal)
            mvarFiscalAmount = vData
        End Set
    End Property


    Public Property ExcessInterest() As Decimal
        Get
            ExcessInterest = mvarExcessInterest
        End Get
        Set(ByVal vData As Decimal)
            mvarExcessInterest = vData
        End Set
    End Property


    Public Property MaturityProvision() As Decimal
        Get
            MaturityProvision = mvarMaturityProvision
        End Get
        Set(ByVal vData As Decimal)
            mvarMaturityProvision = vData
        End Set
    End Property


    Public Property Product() As Decimal
        Get
            Product = mvarProduct
        End Get
        Set(ByVal vData As Decimal)
            mvarProduct = vData
        End Set
    End Property


    Public Property AccumulateInterest() As Decimal
        Get
            AccumulateInterest = mvarAccumulateInterest
        End Get
        Set(ByVal vData As Decimal)
            mvarAccumulateInterest = vData
        End Set
    End Property


    Public Property TdsMaturity() As Decimal
        Get
            TdsMaturity = mvarTdsMaturity
        End Get
        Set(ByVal vData As Decimal)
            mvarTdsMaturity = vData
        End Set
    End Property


    ''' <summary>
    ''' Follows the IsDate rule on save, as do OriginalDepoDate, DateOfDeposit, RenewalDate,
    ''' LastPrintDate, CustodyDate and CustodyRevokeDate.
    ''' </summary>
    Public Property MaturityProvDate() As Object
        Get
            MaturityProvDate = mvarMaturityProvDate
        End Get
        Set(ByVal vData As Object)
            mvarMaturityProvDate = vData
        End Set
    End Property


    Public Property OriginalDepoDate() As Object
        Get
            OriginalDepoDate = mvarOriginalDepoDate
        End Get
        Set(ByVal vData As Object)
            mvarOriginalDepoDate = vData
        End Set
    End Property


    ''' <summary>
    ''' A null column loads as "". An empty or Nothing value is saved as null, while a value of a
    ''' single space is saved as a space, because no trim is applied.
    ''' </summary>
    Public Property OriginalReceiptNo() As String
        Get
            OriginalReceiptNo = mvarOriginalReceiptNo
        End Get
        Set(ByVal vData As String)
            mvarOriginalReceiptNo = vData
        End Set
    End Property


    Public Property OldAcNo() As Double
        Get
            OldAcNo = mvarOldAcNo
        End Get
        Set(ByVal vData As Double)
            mvarOldAcNo = vData
        End Set
    End Property


    Public Property OldDepositNumber() As Short
        Get
            OldDepositNumber = mvarOldDepositNumber
        End Get
        Set(ByVal vData As Short)
            mvarOldDepositNumber = vData
        End Set
    End Property


    Public Property DateOfDeposit() As Object
        Get
            DateOfDeposit = mvarDateOfDeposit
        End Get
        Set(ByVal vData As Object)
            mvarDateOfDeposit = vData
        End Set
    End Property


    Public Property RenewalDate() As Object
        Get
            RenewalDate = mvarRenewalDate
        End Get
        Set(ByVal vData As Object)
            mvarRenewalDate = vData
        End Set
    End Property


    Public Property NoOfRenewal() As Short
        Get
            NoOfRenewal = mvarNoOfRenewal
        End Get
        Set(ByVal vData As Short)
            mvarNoOfRenewal = vData
        End Set
    End Property


    Public Property TotalRenewal() As Short
        Get
            TotalRenewal = mvarTotalRenewal
        End Get
        Set(ByVal vData As Short)
            mvarTotalRenewal = vData
        End Set
    End Property


    Public Property SBLinkBranchCode() As Integer
        Get
            SBLinkBranchCode = mvarSBLinkBranchCode
        End Get
        Set(ByVal vData As Integer)
            mvarSBLinkBranchCode = vData
        End Set
    End Property


    Public Property SBLinkAccount() As Double
        Get
            SBLinkAccount = mvarSBLinkAccount
        End Get
        Set(ByVal vData As Double)
            mvarSBLinkAccount = vData
        End Set
    End Property


    Public Property FirstDeposit() As Decimal
        Get
            FirstDeposit = mvarFirstDeposit
        End Get
        Set(ByVal vData As Decimal)
            mvarFirstDeposit = vData
        End Set
    End Property


    Public Property RDtoFDLinkBranchCode() As Integer
        Get
            RDtoFDLinkBranchCode = mvarRDtoFDLinkBranchCode
        End Get
        Set(ByVal vData As Integer)
            mvarRDtoFDLinkBranchCode = vData
        End Set
    End Property


    Public Property RDtoFDLinkAccount() As Double
        Get
            RDtoFDLinkAccount = mvarRDtoFDLinkAccount
        End Get
        Set(ByVal vData As Double)
            mvarRDtoFDLinkAccount = vData
        End Set
    End Property


    Public Property ByOldRate() As Decimal
        Get
            ByOldRate = mvarByOldRate
        End Get
        Set(ByVal vData As Decimal)
            mvarByOldRate = vData
        End Set
    End Property


    Public Property IntFrequency() As Short
        Get
            IntFrequency = mvarIntFrequency
        End Get
        Set(ByVal vData As Short)
            mvarIntFrequency = vData
        End Set
    End Property


    Public Property FDRprinted() As Short
        Get
            FDRprinted = mvarFDRprinted
        End Get
        Set(ByVal vData As Short)
            mvarFDRprinted = vData
        End Set
    End Property


    Public Property FDRinCostody() As Short
        Get
            FDRinCostody = mvarFDRinCostody
        End Get
        Set(ByVal vData As Short)
            mvarFDRinCostody = vData
        End Set
    End Property


    Public Property Lien() As Short
        Get
            Lien = mvarLien
        End Get
        Set(ByVal vData As Short)
            mvarLien = vData
        End Set
    End Property


    Public Property LienReference() As Short
        Get
            LienReference = mvarLienReference
        End Get
        Set(ByVal vData As Short)
            mvarLienReference = vData
        End Set
    End Property


    Public Property InterestPayment() As Short
        Get
            InterestPayment = mvarInterestPayment
        End Get
        Set(ByVal vData As Short)
            mvarInterestPayment = vData
        End Set
    End Property


    ''' <summary>
    ''' A null Status loads as 0, but FillRs writes Status without a zero check. A null Status
    ''' column read and saved again therefore ends as 0.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal vData As Short)
            mvarStatus = vData
        End Set
    End Property


    Public Property ReceiptPrintCnt() As Short
        Get
            ReceiptPrintCnt = mvarReceiptPrintCnt
        End Get
        Set(ByVal vData As Short)
            mvarReceiptPrintCnt = vData
        End Set
    End Property


    ''' <summary>
    ''' FillRs writes this value through an If block rather than IIf, with the same outcome. A value
    ''' IsDate accepts is written, and any other value becomes null.
    ''' </summary>
    Public Property LastPrintDate() As Object
        Get
            LastPrintDate = mvarLastPrintDate
        End Get
        Set(ByVal vData As Object)
            mvarLastPrintDate = vData
        End Set
    End Property


    Public Property IsFwdChqIssued() As Short
        Get
            IsFwdChqIssued = mvarIsFwdChqIssued
        End Get
        Set(ByVal vData As Short)
            mvarIsFwdChqIssued = vData
        End Set
    End Property


    Public Property MaturityCrAcNo() As Double
        Get
            MaturityCrAcNo = mvarMaturityCrAcNo
        End Get
        Set(ByVal vData As Double)
            mvarMaturityCrAcNo = vData
        End Set
    End Property


    Public Property TDSFromAcNo() As Double
        Get
            TDSFromAcNo = mvarTDSFromAcNo
        End Get
        Set(ByVal vData As Double)
            mvarTDSFromAcNo = vData
        End Set
    End Property


    Public Property EnticipatedInterest() As Decimal
        Get
            EnticipatedInterest = mvarEnticipatedInterest
        End Get
        Set(ByVal vData As Decimal)
            mvarEnticipatedInterest = vData
        End Set
    End Property


    Public Property EnticipatedTDS() As Decimal
        Get
            EnticipatedTDS = mvarEnticipatedTDS
        End Get
        Set(ByVal vData As Decimal)
            mvarEnticipatedTDS = vData
        End Set
    End Property


    Public Property RenewInstruction() As Short
        Get
            RenewInstruction = mvarRenewInstruction
        End Get
        Set(ByVal vData As Short)
            mvarRenewInstruction = vData
        End Set
    End Property


    Public Property RenewalPeriodDays() As Short
        Get
            RenewalPeriodDays = mvarRenewalPeriodDays
        End Get
        Set(ByVal vData As Short)
            mvarRenewalPeriodDays = vData
        End Set
    End Property


    Public Property RenewalPeriodMonth() As Short
        Get
            RenewalPeriodMonth = mvarRenewalPeriodMonth
        End Get
        Set(ByVal vData As Short)
            mvarRenewalPeriodMonth = vData
        End Set
    End Property


    Public Property RenewWithInterest() As Short
        Get
            RenewWithInterest = mvarRenewWithInterest
        End Get
        Set(ByVal vData As Short)
            mvarRenewWithInterest = vData
        End Set
    End Property


    Public Property ReceiptInCustody() As Short
        Get
            ReceiptInCustody = mvarReceiptInCustody
        End Get
        Set(ByVal vData As Short)
            mvarReceiptInCustody = vData
        End Set
    End Property


    ''' <summary>
    ''' Saved through the same If block pattern as LastPrintDate. A Date is written, and
    ''' DBNull.Value or a non-date is saved as null.
    ''' </summary>
    Public Property CustodyDate() As Object
        Get
            CustodyDate = mvarCustodyDate
        End Get
        Set(ByVal vData As Object)
            mvarCustodyDate = vData
        End Set
    End Property


    ''' <summary>
    ''' A null column loads as "". FillRs saves "" or Nothing as null, but saves whitespace-only
    ''' remarks unchanged.
    ''' </summary>
    Public Property CustodyRemarks() As String
        Get
            CustodyRemarks = mvarCustodyRemarks
        End Get
        Set(ByVal vData As String)
            mvarCustodyRemarks = vData
        End Set
    End Property


    Public Property CustodyOperator() As Integer
        Get
            CustodyOperator = mvarCustodyOperator
        End Get
        Set(ByVal vData As Integer)
            mvarCustodyOperator = vData
        End Set
    End Property


    Public Property CustodySupervisor() As Integer
        Get
            CustodySupervisor = mvarCustodySupervisor
        End Get
        Set(ByVal vData As Integer)
            mvarCustodySupervisor = vData
        End Set
    End Property


    Public Property IsCustodyAuthorised() As Short
        Get
            IsCustodyAuthorised = mvarIsCustodyAuthorised
        End Get
        Set(ByVal vData As Short)
            mvarIsCustodyAuthorised = vData
        End Set
    End Property


    ''' <summary>
    ''' Uses the IsDate rule on save. A revoke date left as DBNull.Value stays null in the row.
    ''' </summary>
    Public Property CustodyRevokeDate() As Object
        Get
            CustodyRevokeDate = mvarCustodyRevokeDate
        End Get
        Set(ByVal vData As Object)
            mvarCustodyRevokeDate = vData
        End Set
    End Property


    Public Property CustodyRevokeOperator() As Integer
        Get
            CustodyRevokeOperator = mvarCustodyRevokeOperator
        End Get
        Set(ByVal vData As Integer)
            mvarCustodyRevokeOperator = vData
        End Set
    End Property


    Public Property CustodyRevokeSupervisor() As Integer
        Get
            CustodyRevokeSupervisor = mvarCustodyRevokeSupervisor
        End Get
        Set(ByVal vData As Integer)
            mvarCustodyRevokeSupervisor = vData
        End Set
    End Property


    Public Property IsCustodyRevokeAuthorised() As Short
        Get
            IsCustodyRevokeAuthorised = mvarIsCustodyRevokeAuthorised
        End Get
        Set(ByVal vData As Short)
            mvarIsCustodyRevokeAuthorised = vData
        End Set
    End Property


    Public Property RevokeNode() As Integer
        Get
            RevokeNode = mvarRevokeNode
        End Get
        Set(ByVal vData As Integer)
            mvarRevokeNode = vData
        End Set
    End Property


    Public Property CustodyNode() As Integer
        Get
            CustodyNode = mvarCustodyNode
        End Get
        Set(ByVal vData As Integer)
            mvarCustodyNode = vData
        End Set
    End Property


    Public Property ExtConvRenInd() As Short
        Get
            ExtConvRenInd = mvarExtConvRenInd
        End Get
        Set(ByVal vData As Short)
            mvarExtConvRenInd = vData
        End Set
    End Property


    Public Property InterestCreditToAccount() As Double
        Get
            InterestCreditToAccount = mvarInterestCreditToAccount
        End Get
        Set(ByVal vData As Double)
            mvarInterestCreditToAccount = vData
        End Set
    End Property


    Public Property TDSReceived() As Decimal
        Get
            TDSReceived = mvarTDSReceived
        End Get
        Set(ByVal vData As Decimal)
            mvarTDSReceived = vData
        End Set
    End Property


    Public Property PrematureRate() As Decimal
        Get
            PrematureRate = mvarPrematureRate
        End Get
        Set(ByVal vData As Decimal)
            mvarPrematureRate = vData
        End Set
    End Property


    Public Property PrematureAmount() As Decimal
        Get
            PrematureAmount = mvarPrematureAmount
        End Get
        Set(ByVal vData As Decimal)
            mvarPrematureAmount = vData
        End Set
    End Property


    Public Property TDSRecoverable() As Decimal
        Get
            TDSRecoverable = mvarTDSRecoverable
        End Get
        Set(ByVal vData As Decimal)
            mvarTDSRecoverable = vData
        End Set
    End Property

    ''' <summary>
    ''' A null column loads as 0, and FillRs writes 0 back as 0. So a RepoRateReq column that was
    ''' null becomes 0 after one load and save.
    ''' </summary>
    Public Property RepoRateReq() As Short
        Get
            Return mvarRepoRateReq
        End Get
        Set(ByVal value As Short)
            mvarRepoRateReq = value
        End Set
    End Property

    Public Property RepoPattern() As Short
        Get
            Return mvarRepoPattern
        End Get
        Set(ByVal value As Short)
            mvarRepoPattern = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal, written without a zero check. A null RepoRate loads as 0.00 and is saved as 0.00,
    ''' while 6.5 round-trips as 6.5.
    ''' </summary>
    Public Property RepoRate() As Decimal
        Get
            Return mvarRepoRate
        End Get
        Set(ByVal value As Decimal)
            mvarRepoRate = value
        End Set
    End Property

    Public Property ToSpreadRate() As Decimal
        Get
            Return mvarToSpreadRate
        End Get
        Set(ByVal value As Decimal)
            mvarToSpreadRate = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other repo fields, a null Margin column becomes 0 after a load and save, because
    ''' FillRs writes the value even when it is 0.
    ''' </summary>
    Public Property Margin() As Decimal
        Get
            Return mvarMargin
        End Get
        Set(ByVal value As Decimal)
            mvarMargin = value
        End Set
    End Property

    Public Property MinRate() As Decimal
        Get
            Return mvarMinRate
        End Get
        Set(ByVal value As Decimal)
            mvarMinRate = value
        End Set
    End Property

    Public Property MaxRate() As Decimal
        Get
            Return mvarMaxRate
        End Get
        Set(ByVal value As Decimal)
            mvarMaxRate = value
        End Set
    End Property

    ''' <summary>
    ''' A null column loads as "". On save, the name is trimmed after appending "", so Nothing, ""
    ''' and "   " are all stored as null, while " ABC " is stored with its spaces.
    ''' </summary>
    Public Property TenderDepositName() As String
        Get
            Return mvarTenderDepositName
        End Get
        Set(ByVal value As String)
            mvarTenderDepositName = value
        End Set
    End Property


    ''' <summary>
    ''' Copies the first row of rsMain into the properties, one column per property. It needs at
    ''' least one row and every named column. GetRecord and GetRecordByDepAcNo call it only after
    ''' checking Rows.Count, and a missing column name makes Item throw. Null numbers become 0, null
    ''' strings become "", and null dates stay DBNull.Value.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' Only Rows(0) is read. Any further rows returned by the data layer are ignored here
            ' and are left in rsMain unchanged.
            With rsMain
                ' IIf is a function, so both branches are evaluated before the choice, and the
                ' column is read even when it is null. The chosen Object is converted to the
                ' property's type on assignment, and a value out of range throws. For example, a
                ' Scheme column holding 40000 does not fit a Short (-32768 to 32767), so it raises
                ' an overflow that is rethrown through LANVOVEXError.
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                ' A null date keeps DBNull.Value instead of a default Date, so the Object-typed
                ' property can tell a missing date from a real one. IsDate in FillRs returns False
                ' for it.
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), DBNull.Value, .Rows(0).Item("TrnDate"))
                TDBatchNumber = IIf(IsDBNull(.Rows(0).Item("TDBatchNumber")), 0, .Rows(0).Item("TDBatchNumber"))
                ' The column value is converted to Double on assignment. A null Acno gives 0,
                ' which FillRs later saves as null again.
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                DepositNumber = IIf(IsDBNull(.Rows(0).Item("DepositNumber")), 0, .Rows(0).Item("DepositNumber"))
                Scheme = IIf(IsDBNull(.Rows(0).Item("Scheme")), 0, .Rows(0).Item("Scheme"))
                ' A null ReceiptNumber becomes "", and FillRs turns "" back into null. A null
                ' therefore round-trips as null, while a stored "" becomes null after a save.
                ReceiptNumber = IIf(IsDBNull(.Rows(0).Item("ReceiptNumber")), "", .Rows(0).Item("ReceiptNumber"))
                ' Decimal columns use the same pattern. The 0 given for a null is an Integer that
                ' the Decimal property converts, so a null DepositAmount reads as 0.00.
                DepositAmount = IIf(IsDBNull(.Rows(0).Item("DepositAmount")), 0, .Rows(0).Item("DepositAmount"))
                DepositDate = IIf(IsDBNull(.Rows(0).Item("DepositDate")), DBNull.Value, .Rows(0).Item("DepositDate"))
                DepositSource = IIf(IsDBNull(.Rows(0).Item("DepositSource")), 0, .Rows(0).Item("DepositSource"))
                PeriodMonth = IIf(IsDBNull(.Rows(0).Item("PeriodMonth")), 0, .Rows(0).Item("PeriodMonth"))
                PeriodDays = IIf(IsDBNull(.Rows(0).Item("PeriodDays")), 0, .Rows(0).Item("PeriodDays"))
                Dicgcfees = IIf(IsDBNull(.Rows(0).Item("Dicgcfees")), 0, .Rows(0).Item("Dicgcfees"))
                ITCode = IIf(IsDBNull(.Rows(0).Item("ITCode")), 0, .Rows(0).Item("ITCode"))
                Country = IIf(IsDBNull(.Rows(0).Item("Country")), 0, .Rows(0).Item("Country"))
                FEAmount = IIf(IsDBNull(.Rows(0).Item("FEAmount")), 0, .Rows(0).Item("FEAmount"))
                FERate = IIf(IsDBNull(.Rows(0).Item("FERate")), 0, .Rows(0).Item("FERate"))
                FECurrency = IIf(IsDBNull(.Rows(0).Item("FECurrency")), 0, .Rows(0).Item("FECurrency"))
                PartWithdrawalTotal = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalTotal")), 0, .Rows(0).Item("PartWithdrawalTotal"))
                PartWithdrawal = IIf(IsDBNull(.Rows(0).Item("PartWithdrawal")), 0, .Rows(0).Item("PartWithdrawal"))
                PartWithdrawalDue = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalDue")), 0, .Rows(0).Item("PartWithdrawalDue"))
                PartWithdrawalPaid = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalPaid")), 0, .Rows(0).Item("PartWithdrawalPaid"))
                PartWithdrawalTax = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalTax")), 0, .Rows(0).Item("PartWithdrawalTax"))
                PartWithdrawalDate = IIf(IsDBNull(.Rows(0).Item("PartWithdrawalDate")), DBNull.Value, .Rows(0).Item("PartWithdrawalDate"))
                PartWithrawalMaturity = IIf(IsDBNull(.Rows(0).Item("PartWithrawalMaturity")), 0, .Rows(0).Item("PartWithrawalMaturity"))
                InterestIndicator = IIf(IsDBNull(.Rows(0).Item("InterestIndicator")), 0, .Rows(0).Item("InterestIndicator"))
                InterestPattern = IIf(IsDBNull(.Rows(0).Item("InterestPattern")), 0, .Rows(0).Item("InterestPattern"))
                InterestRate = IIf(IsDBNull(.Rows(0).Item("InterestRate")), 0, .Rows(0).Item("InterestRate"))
                InterestFrequency = IIf(IsDBNull(.Rows(0).Item("InterestFrequency")), 0, .Rows(0).Item("InterestFrequency"))
                InterestAmount = IIf(IsDBNull(.Rows(0).Item("InterestAmount")), 0, .Rows(0).Item("InterestAmount"))
                InterestProvision = IIf(IsDBNull(.Rows(0).Item("InterestProvision")), 0, .Rows(0).Item("InterestProvision"))
                InterestPaid = IIf(IsDBNull(.Rows(0).Item("InterestPaid")), 0, .Rows(0).Item("InterestPaid"))
                ProvisionDate = IIf(IsDBNull(.Rows(0).Item("ProvisionDate")), DBNull.Value, .Rows(0).Item("ProvisionDate"))
                ProvisionDueDate = IIf(IsDBNull(.Rows(0).Item("ProvisionDueDate")), DBNull.Value, .Rows(0).Item("ProvisionDueDate"))
                InterestPaidDate = IIf(IsDBNull(.Rows(0).Item("InterestPaidDate")), DBNull.Value, .Rows(0).Item("InterestPaidDate"))
                InterestReference = IIf(IsDBNull(.Rows(0).Item("InterestReference")), 0, .Rows(0).Item("InterestReference"))
                MaturityAmount = IIf(IsDBNull(.Rows(0).Item("MaturityAmount")), 0, .Rows(0).Item("MaturityAmount"))
                MaturityDate = IIf(IsDBNull(.Rows(0).Item("MaturityDate")), DBNull.Value, .Rows(0).Item("MaturityDate"))
                InstallmentFrequency = IIf(IsDBNull(.Rows(0).Item("InstallmentFrequency")), 0, .Rows(0).Item("InstallmentFrequency"))
                InstallmentAmount = IIf(IsDBNull(.Rows(0).Item("InstallmentAmount")), 0, .Rows(0).Item("InstallmentAmount"))
                DueInstallament = IIf(IsDBNull(.Rows(0).Item("DueInstallament")), 0, .Rows(0).Item("DueInstallament"))
                PaidInstallment = IIf(IsDBNull(.Rows(0).Item("PaidInstallment")), 0, .Rows(0).Item("PaidInstallment"))
                InstallmentPaidDate = IIf(IsDBNull(.Rows(0).Item("InstallmentPaidDate")), DBNull.Value, .Rows(0).Item("InstallmentPaidDate"))
                InstallmentDueDate = IIf(IsDBNull(.Rows(0).Item("InstallmentDueDate")), DBNull.Value, .Rows(0).Item("InstallmentDueDate"))
                PenalPattern = IIf(IsDBNull(.Rows(0).Item("PenalPattern")), 0, .Rows(0).Item("PenalPattern"))
                PenalAmount = IIf(IsDBNull(.Rows(0).Item("PenalAmount")), 0, .Rows(0).Item("PenalAmount"))
                ' The column is named OverDueDate here and in FillRs, while the property is
                ' overduedate. Renaming either side must keep these two strings matching the
                ' table.
                overduedate = IIf(IsDBNull(.Rows(0).Item("OverDueDate")), DBNull.Value, .Rows(0).Item("OverDueDate"))
                ClosingAmount = IIf(IsDBNull(.Rows(0).Item("ClosingAmount")), 0, .Rows(0).Item("ClosingAmount"))
                ClosingDate = IIf(IsDBNull(.Rows(0).Item("ClosingDate")), DBNull.Value, .Rows(0).Item("ClosingDate"))
                ClosingSource = IIf(IsDBNull(.Rows(0).Item("ClosingSource")), 0, .Rows(0).Item("ClosingSource"))
                FERateClosing = IIf(IsDBNull(.Rows(0).Item("FERateClosing")), 0, .Rows(0).Item("FERateClosing"))
                PaymentMode = IIf(IsDBNull(.Rows(0).Item("PaymentMode")), 0, .Rows(0).Item("PaymentMode"))
                Agent = IIf(IsDBNull(.Rows(0).Item("Agent")), 0, .Rows(0).Item("Agent"))
                TDS = IIf(IsDBNull(.Rows(0).Item("TDS")), 0, .Rows(0).Item("TDS"))
                CummulativeTax = IIf(IsDBNull(.Rows(0).Item("CummulativeTax")), 0, .Rows(0).Item("CummulativeTax"))
                YearlyTax = IIf(IsDBNull(.Rows(0).Item("YearlyTax")), 0, .Rows(0).Item("YearlyTax"))
                FiscalAmount = IIf(IsDBNull(.Rows(0).Item("FiscalAmount")), 0, .Rows(0).Item("FiscalAmount"))
                ExcessInterest = IIf(IsDBNull(.Rows(0).Item("ExcessInterest")), 0, .Rows(0).Item("ExcessInterest"))
                MaturityProvision = IIf(IsDBNull(.Rows(0).Item("MaturityProvision")), 0, .Rows(0).Item("MaturityProvision"))
                Product = IIf(IsDBNull(.Rows(0).Item("Product")), 0, .Rows(0).Item("Product"))
                AccumulateInterest = IIf(IsDBNull(.Rows(0).Item("AccumulateInterest")), 0, .Rows(0).Item("AccumulateInterest"))
                TdsMaturity = IIf(IsDBNull(.Rows(0).Item("TdsMaturity")), 0, .Rows(0).Item("TdsMaturity"))
                MaturityProvDate = IIf(IsDBNull(.Rows(0).Item("MaturityProvDate")), DBNull.Value, .Rows(0).Item("MaturityProvDate"))
                OriginalDepoDate = IIf(IsDBNull(.Rows(0).Item("OriginalDepoDate")), DBNull.Value, .Rows(0).Item("OriginalDepoDate"))
                OriginalReceiptNo = IIf(IsDBNull(.Rows(0).Item("OriginalReceiptNo")), "", .Rows(0).Item("OriginalReceiptNo"))
                OldAcNo = IIf(IsDBNull(.Rows(0).Item("OldAcNo")), 0, .Rows(0).Item("OldAcNo"))
                OldDepositNumber = IIf(IsDBNull(.Rows(0).Item("OldDepositNumber")), 0, .Rows(0).Item("OldDepositNumber"))
                DateOfDeposit = IIf(IsDBNull(.Rows(0).Item("DateOfDeposit")), DBNull.Value, .Rows(0).Item("DateOfDeposit"))
                RenewalDate = IIf(IsDBNull(.Rows(0).Item("RenewalDate")), DBNull.Value, .Rows(0).Item("RenewalDate"))
                NoOfRenewal = IIf(IsDBNull(.Rows(0).Item("NoOfRenewal")), 0, .Rows(0).Item("NoOfRenewal"))
                TotalRenewal = IIf(IsDBNull(.Rows(0).Item("TotalRenewal")), 0, .Rows(0).Item("TotalRenewal"))
                SBLinkBranchCode = IIf(IsDBNull(.Rows(0).Item("SBLinkBranchCode")), 0, .Rows(0).Item("SBLinkBranchCode"))
                SBLinkAccount = IIf(IsDBNull(.Rows(0).Item("SBLinkAccount")), 0, .Rows(0).Item("SBLinkAccount"))
                FirstDeposit = IIf(IsDBNull(.Rows(0).Item("FirstDeposit")), 0, .Rows(0).Item("FirstDeposit"))
                RDtoFDLinkBranchCode = IIf(IsDBNull(.Rows(0).Item("RDtoFDLinkBranchCode")), 0, .Rows(0).Item("RDtoFDLinkBranchCode"))
                RDtoFDLinkAccount = IIf(IsDBNull(.Rows(0).Item("RDtoFDLinkAccount")), 0, .Rows(0).Item("RDtoFDLinkAccount"))
                ByOldRate = IIf(IsDBNull(.Rows(0).Item("ByOldRate")), 0, .Rows(0).Item("ByOldRate"))
                IntFrequency = IIf(IsDBNull(.Rows(0).Item("IntFrequency")), 0, .Rows(0).Item("IntFrequency"))
                FDRprinted = IIf(IsDBNull(.Rows(0).Item("FDRprinted")), 0, .Rows(0).Item("FDRprinted"))
                FDRinCostody = IIf(IsDBNull(.Rows(0).Item("FDRinCostody")), 0, .Rows(0).Item("FDRinCostody"))
                Lien = IIf(IsDBNull(.Rows(0).Item("Lien")), 0, .Rows(0).Item("Lien"))
                LienReference = IIf(IsDBNull(.Rows(0).Item("LienReference")), 0, .Rows(0).Item("LienReference"))
                InterestPayment = IIf(IsDBNull(.Rows(0).Item("InterestPayment")), 0, .Rows(0).Item("InterestPayment"))
                ' A null Status loads as 0. Because FillRs writes Status without a zero test, the
                ' row then holds 0 where it held null.
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                ReceiptPrintCnt = IIf(IsDBNull(.Rows(0).Item("ReceiptPrintCnt")), 0, .Rows(0).Item("ReceiptPrintCnt"))
                LastPrintDate = IIf(IsDBNull(.Rows(0).Item("LastPrintDate")), DBNull.Value, .Rows(0).Item("LastPrintDate"))
                IsFwdChqIssued = IIf(IsDBNull(.Rows(0).Item("IsFwdChqIssued")), 0, .Rows(0).Item("IsFwdChqIssued"))
                MaturityCrAcNo = IIf(IsDBNull(.Rows(0).Item("MaturityCrAcNo")), 0, .Rows(0).Item("MaturityCrAcNo"))
                TDSFromAcNo = IIf(IsDBNull(.Rows(0).Item("TDSFromAcNo")), 0, .Rows(0).Item("TDSFromAcNo"))
                EnticipatedInterest = IIf(IsDBNull(.Rows(0).Item("EnticipatedInterest")), 0, .Rows(0).Item("EnticipatedInterest"))
                EnticipatedTDS = IIf(IsDBNull(.Rows(0).Item("EnticipatedTDS")), 0, .Rows(0).Item("EnticipatedTDS"))
                RenewInstruction = IIf(IsDBNull(.Rows(0).Item("RenewInstruction")), 0, .Rows(0).Item("RenewInstruction"))
                RenewalPeriodDays = IIf(IsDBNull(.Rows(0).Item("RenewalPeriodDays")), 0, .Rows(0).Item("RenewalPeriodDays"))
                RenewalPeriodMonth = IIf(IsDBNull(.Rows(0).Item("RenewalPeriodMonth")), 0, .Rows(0).Item("RenewalPeriodMonth"))
                RenewWithInterest = IIf(IsDBNull(.Rows(0).Item("RenewWithInterest")), 0, .Rows(0).Item("RenewWithInterest"))
                ReceiptInCustody = IIf(IsDBNull(.Rows(0).Item("ReceiptInCustody")), 0, .Rows(0).Item("ReceiptInCustody"))
                CustodyDate = IIf(IsDBNull(.Rows(0).Item("CustodyDate")), DBNull.Value, .Rows(0).Item("CustodyDate"))
                CustodyRemarks = IIf(IsDBNull(.Rows(0).Item("CustodyRemarks")), "", .Rows(0).Item("CustodyRemarks"))
                CustodyOperator = IIf(IsDBNull(.Rows(0).Item("CustodyOperator")), 0, .Rows(0).Item("CustodyOperator"))
                CustodySupervisor = IIf(IsDBNull(.Rows(0).Item("CustodySupervisor")), 0, .Rows(0).Item("CustodySupervisor"))
                IsCustodyAuthorised = IIf(IsDBNull(.Rows(0).Item("IsCustodyAuthorised")), 0, .Rows(0).Item("IsCustodyAuthorised"))
                CustodyRevokeDate = IIf(IsDBNull(.Rows(0).Item("CustodyRevokeDate")), DBNull.Value, .Rows(0).Item("CustodyRevokeDate"))
                CustodyRevokeOperator = IIf(IsDBNull(.Rows(0).Item("CustodyRevokeOperator")), 0, .Rows(0).Item("CustodyRevokeOperator"))
                CustodyRevokeSupervisor = IIf(IsDBNull(.Rows(0).Item("CustodyRevokeSupervisor")), 0, .Rows(0).Item("CustodyRevokeSupervisor"))
                IsCustodyRevokeAuthorised = IIf(IsDBNull(.Rows(0).Item("IsCustodyRevokeAuthorised")), 0, .Rows(0).Item("IsCustodyRevokeAuthorised"))
                RevokeNode = IIf(IsDBNull(.Rows(0).Item("RevokeNode")), 0, .Rows(0).Item("RevokeNode"))
                CustodyNode = IIf(IsDBNull(.Rows(0).Item("CustodyNode")), 0, .Rows(0).Item("CustodyNode"))
                ExtConvRenInd = IIf(IsDBNull(.Rows(0).Item("ExtConvRenInd")), 0, .Rows(0).Item("ExtConvRenInd"))
                InterestCreditToAccount = IIf(IsDBNull(.Rows(0).Item("InterestCreditToAccount")), 0, .Rows(0).Item("InterestCreditToAccount"))
                TDSReceived = IIf(IsDBNull(.Rows(0).Item("TDSReceived")), 0, .Rows(0).Item("TDSReceived"))
                PrematureRate = IIf(IsDBNull(.Rows(0).Item("PrematureRate")), 0, .Rows(0).Item("PrematureRate"))
                PrematureAmount = IIf(IsDBNull(.Rows(0).Item("PrematureAmount")), 0, .Rows(0).Item("PrematureAmount"))
                TDSRecoverable = IIf(IsDBNull(.Rows(0).Item("TDSRecoverable")), 0, .Rows(0).Item("TDSRecoverable"))
                ' The repo columns default to 0 on load like the others. Since FillRs writes them
                ' unchanged, a null in any of them becomes 0 on the next save.
                RepoRateReq = IIf(IsDBNull(.Rows(0).Item("RepoRateReq")), 0, .Rows(0).Item("RepoRateReq"))
                RepoPattern = IIf(IsDBNull(.Rows(0).Item("RepoPattern")), 0, .Rows(0).Item("RepoPattern"))
                RepoRate = IIf(IsDBNull(.Rows(0).Item("RepoRate")), 0, .Rows(0).Item("RepoRate"))
                ToSpreadRate = IIf(IsDBNull(.Rows(0).Item("ToSpreadRate")), 0, .Rows(0).Item("ToSpreadRate"))
                Margin = IIf(IsDBNull(.Rows(0).Item("Margin")), 0, .Rows(0).Item("Margin"))
                MinRate = IIf(IsDBNull(.Rows(0).Item("MinRate")), 0, .Rows(0).Item("MinRate"))
                MaxRate = IIf(IsDBNull(.Rows(0).Item("MaxRate")), 0, .Rows(0).Item("MaxRate"))
                ' A null name loads as "". FillRs maps "" back to null through its trim test, so a
                ' null name round-trips as null.
                TenderDepositName = IIf(IsDBNull(.Rows(0).Item("TenderDepositName")), "", .Rows(0).Item("TenderDepositName"))
            End With
        Catch excp As Exception
            ' An error partway through leaves the properties already assigned above the failing
            ' line changed and the rest untouched, before the exception is rethrown.
            Throw LANVOVEXError(excp, "FillProperties", g_modName)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Copies every property into rsMain.Rows(0); this is the reverse of FillProperties. It needs
    ''' at least one row, or Rows(0) throws and the error is rethrown through LANVOVEXError. Most
    ''' numeric and string fields are written as null when they are zero or empty. So a stored 0
    ''' does not survive a load and save: a PeriodDays of 0 loads as 0 and is written back as NULL.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' FillRs writes only Rows(0). When InsertUpdateRecord has just added a row to a table
            ' that was empty, that new row is Rows(0). Otherwise the row written is the first one
            ' the data layer returned.
            With rsMain
                ' IIf returns an Object, either DBNull.Value or the boxed property value, and the
                ' DataRow converts it to the column type. For example, BranchCode 101 is written
                ' as 101 and BranchCode 0 as null.
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                ' TrnDate is copied as is, with no IsDate or zero test, so DBNull.Value loaded
                ' earlier goes back unchanged.
                .Rows(0).Item("TrnDate") = TrnDate
                .Rows(0).Item("TDBatchNumber") = IIf(TDBatchNumber = 0, DBNull.Value, TDBatchNumber)
                .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0).Item("DepositNumber") = IIf(DepositNumber = 0, DBNull.Value, DepositNumber)
                .Rows(0).Item("Scheme") = IIf(Scheme = 0, DBNull.Value, Scheme)
                ' The = comparison treats Nothing as "", so a ReceiptNumber never assigned is also
                ' written as null.
                .Rows(0).Item("ReceiptNumber") = IIf(ReceiptNumber = "", DBNull.Value, ReceiptNumber)
                ' A Decimal 0.00 equals 0 and is written as null. A negative amount is nonzero and
                ' is written unchanged.
                .Rows(0).Item("DepositAmount") = IIf(DepositAmount = 0, DBNull.Value, DepositAmount)
                ' DepositDate and PartWithdrawalDate are written without an IsDate check, so any
                ' Object they hold reaches the row directly.
                .Rows(0).Item("DepositDate") = DepositDate
                .Rows(0).Item("DepositSource") = IIf(DepositSource = 0, DBNull.Value, DepositSource)
                .Rows(0).Item("PeriodMonth") = IIf(PeriodMonth = 0, DBNull.Value, PeriodMonth)
                .Rows(0).Item("PeriodDays") = IIf(PeriodDays = 0, DBNull.Value, PeriodDays)
                .Rows(0).Item("Dicgcfees") = IIf(Dicgcfees = 0, DBNull.Value, Dicgcfees)
                .Rows(0).Item("ITCode") = IIf(ITCode = 0, DBNull.Value, ITCode)
                .Rows(0).Item("Country") = IIf(Country = 0, DBNull.Value, Country)
                .Rows(0).Item("FEAmount") = IIf(FEAmount = 0, DBNull.Value, FEAmount)
                .Rows(0).Item("FERate") = IIf(FERate = 0, DBNull.Value, FERate)
                .Rows(0).Item("FECurrency") = IIf(FECurrency = 0, DBNull.Value, FECurrency)
                .Rows(0).Item("PartWithdrawalTotal") = IIf(PartWithdrawalTotal = 0, DBNull.Value, PartWithdrawalTotal)
                .Rows(0).Item("PartWithdrawal") = IIf(PartWithdrawal = 0, DBNull.Value, PartWithdrawal)
                .Rows(0).Item("PartWithdrawalDue") = IIf(PartWithdrawalDue = 0, DBNull.Value, PartWithdrawalDue)
                .Rows(0).Item("PartWithdrawalPaid") = IIf(PartWithdrawalPaid = 0, DBNull.Value, PartWithdrawalPaid)
                .Rows(0).Item("PartWithdrawalTax") = IIf(PartWithdrawalTax = 0, DBNull.Value, PartWithdrawalTax)
                .Rows(0).Item("PartWithdrawalDate") = PartWithdrawalDate
                .Rows(0).Item("PartWithrawalMaturity") = IIf(PartWithrawalMaturity = 0, DBNull.Value, PartWithrawalMaturity)
                .Rows(0).Item("InterestIndicator") = IIf(InterestIndicator = 0, DBNull.Value, InterestIndicator)
                .Rows(0).Item("InterestPattern") = IIf(InterestPattern = 0, DBNull.Value, InterestPattern)
                .Rows(0).Item("InterestRate") = IIf(InterestRate = 0, DBNull.Value, InterestRate)
                .Rows(0).Item("InterestFrequency") = IIf(InterestFrequency = 0, DBNull.Value, InterestFrequency)
                .Rows(0).Item("InterestAmount") = IIf(InterestAmount = 0, DBNull.Value, InterestAmount)
                .Rows(0).Item("InterestProvision") = IIf(InterestProvision = 0, DBNull.Value, InterestProvision)
                .Rows(0).Item("InterestPaid") = IIf(InterestPaid = 0, DBNull.Value, InterestPaid)
                ' ProvisionDate, ProvisionDueDate and InterestPaidDate are copied as is, in
                ' contrast to the IsDate-checked dates further down.
                .Rows(0).Item("ProvisionDate") = ProvisionDate
                .Rows(0).Item("ProvisionDueDate") = ProvisionDueDate
                .Rows(0).Item("InterestPaidDate") = InterestPaidDate
                .Rows(0).Item("InterestReference") = IIf(InterestReference = 0, DBNull.Value, InterestReference)
                .Rows(0).Item("MaturityAmount") = IIf(MaturityAmount = 0, DBNull.Value, MaturityAmount)
                ' MaturityDate is also copied without an IsDate check. A string value is left for
                ' the DataRow to convert to the column type.
                .Rows(0).Item("MaturityDate") = MaturityDate
                .Rows(0).Item("InstallmentFrequency") = IIf(InstallmentFrequency = 0, DBNull.Value, InstallmentFrequency)
                .Rows(0).Item("InstallmentAmount") = IIf(InstallmentAmount = 0, DBNull.Value, InstallmentAmount)
                .Rows(0).Item("DueInstallament") = IIf(DueInstallament = 0, DBNull.Value, DueInstallament)
                .Rows(0).Item("PaidInstallment") = IIf(PaidInstallment = 0, DBNull.Value, PaidInstallment)
                ' From here on most dates pass through IsDate. A Date value is written, and
                ' DBNull.Value, Nothing or a non-date string are written as null.
                .Rows(0).Item("InstallmentPaidDate") = IIf(Not IsDate(InstallmentPaidDate), DBNull.Value, InstallmentPaidDate)
                .Rows(0).Item("InstallmentDueDate") = IIf(Not IsDate(InstallmentDueDate), DBNull.Value, InstallmentDueDate)
                .Rows(0).Item("PenalPattern") = IIf(PenalPattern = 0, DBNull.Value, PenalPattern)
                .Rows(0).Item("PenalAmount") = IIf(PenalAmount = 0, DBNull.Value, PenalAmount)
                ' The property overduedate is written to the column named OverDueDate, the same
                ' name FillProperties reads.
                .Rows(0).Item("OverDueDate") = IIf(Not IsDate(overduedate), DBNull.Value, overduedate)
                .Rows(0).Item("ClosingAmount") = IIf(ClosingAmount = 0, DBNull.Value, ClosingAmount)
                .Rows(0).Item("ClosingDate") = IIf(Not IsDate(ClosingDate), DBNull.Value, ClosingDate)
                .Rows(0).Item("ClosingSource") = IIf(ClosingSource = 0, DBNull.Value, ClosingSource)
                .Rows(0).Item("FERateClosing") = IIf(FERateClosing = 0, DBNull.Value, FERateClosing)
                .Rows(0).Item("PaymentMode") = IIf(PaymentMode = 0, DBNull.Value, PaymentMode)
                .Rows(0).Item("Agent") = IIf(Agent = 0, DBNull.Value, Agent)
                .Rows(0).Item("TDS") = IIf(TDS = 0, DBNull.Value, TDS)
                .Rows(0).Item("CummulativeTax") = IIf(CummulativeTax = 0, DBNull.Value, CummulativeTax)
                .Rows(0).Item("YearlyTax") = IIf(YearlyTax = 0, DBNull.Value, YearlyTax)
                .Rows(0).Item("FiscalAmount") = IIf(FiscalAmount = 0, DBNull.Value, FiscalAmount)
                .Rows(0).Item("ExcessInterest") = IIf(ExcessInterest = 0, DBNull.Value, ExcessInterest)
                .Rows(0).Item("MaturityProvision") = IIf(MaturityProvision = 0, DBNull.Value, MaturityProvision)
                .Rows(0).Item("Product") = IIf(Product = 0, DBNull.Value, Product)
                .Rows(0).Item("AccumulateInterest") = IIf(AccumulateInterest = 0, DBNull.Value, AccumulateInterest)
                .Rows(0).Item("TdsMaturity") = IIf(TdsMaturity = 0, DBNull.Value, TdsMaturity)
                ' MaturityProvDate, OriginalDepoDate, DateOfDeposit and RenewalDate use the IsDate
                ' rule, so a value that is not a date is never written to these columns.
                .Rows(0).Item("MaturityProvDate") = IIf(Not IsDate(MaturityProvDate), DBNull.Value, MaturityProvDate)
                .Rows(0).Item("OriginalDepoDate") = IIf(Not IsDate(OriginalDepoDate), DBNull.Value, OriginalDepoDate)
                ' OriginalReceiptNo uses the plain "" test. An empty value or Nothing is written
                ' as null, but a string of spaces is written unchanged.
                .Rows(0).Item("OriginalReceiptNo") = IIf(OriginalReceiptNo = "", DBNull.Value, OriginalReceiptNo)
                .Rows(0).Item("OldAcNo") = IIf(OldAcNo = 0, DBNull.Value, OldAcNo)
                .Rows(0).Item("OldDepositNumber") = IIf(OldDepositNumber = 0, DBNull.Value, OldDepositNumber)
                .Rows(0).Item("DateOfDeposit") = IIf(Not IsDate(DateOfDeposit), DBNull.Value, DateOfDeposit)
                .Rows(0).Item("RenewalDate") = IIf(Not IsDate(RenewalDate), DBNull.Value, RenewalDate)
                .Rows(0).Item("NoOfRenewal") = IIf(NoOfRenewal = 0, DBNull.Value, NoOfRenewal)
                .Rows(0).Item("TotalRenewal") = IIf(TotalRenewal = 0, DBNull.Value, TotalRenewal)
                .Rows(0).Item("SBLinkBranchCode") = IIf(SBLinkBranchCode = 0, DBNull.Value, SBLinkBranchCode)
                .Rows(0).Item("SBLinkAccount") = IIf(SBLinkAccount = 0, DBNull.Value, SBLinkAccount)
                .Rows(0).Item("FirstDeposit") = IIf(FirstDeposit = 0, DBNull.Value, FirstDeposit)
                .Rows(0).Item("RDtoFDLinkBranchCode") = IIf(RDtoFDLinkBranchCode = 0, DBNull.Value, RDtoFDLinkBranchCode)
                .Rows(0).Item("RDtoFDLinkAccount") = IIf(RDtoFDLinkAccount = 0, DBNull.Value, RDtoFDLinkAccount)
                .Rows(0).Item("ByOldRate") = IIf(ByOldRate = 0, DBNull.Value, ByOldRate)
                .Rows(0).Item("IntFrequency") = IIf(IntFrequency = 0, DBNull.Value, IntFrequency)
                .Rows(0).Item("FDRprinted") = IIf(FDRprinted = 0, DBNull.Value, FDRprinted)
                .Rows(0).Item("FDRinCostody") = IIf(FDRinCostody = 0, DBNull.Value, FDRinCostody)
                .Rows(0).Item("Lien") = IIf(Lien = 0, DBNull.Value, Lien)
                .Rows(0).Item("LienReference") = IIf(LienReference = 0, DBNull.Value, LienReference)
                .Rows(0).Item("InterestPayment") = IIf(InterestPayment = 0, DBNull.Value, InterestPayment)
                ' Status is written unconditionally, so a Status of 0 is stored as 0. It is the
                ' only Short property written this way outside the repo group below.
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("ReceiptPrintCnt") = IIf(ReceiptPrintCnt = 0, DBNull.Value, ReceiptPrintCnt)
                ' The If block does the same as the IIf lines nearby. A value IsDate accepts is
                ' written, and anything else becomes null.
                If Not IsDate(LastPrintDate) Then
                    .Rows(0).Item("LastPrintDate") = DBNull.Value
                Else
                    .Rows(0).Item("LastPrintDate") = LastPrintDate
                End If
                .Rows(0).Item("IsFwdChqIssued") = IIf(IsFwdChqIssued = 0, DBNull.Value, IsFwdChqIssued)
                .Rows(0).Item("MaturityCrAcNo") = IIf(MaturityCrAcNo = 0, DBNull.Value, MaturityCrAcNo)
                .Rows(0).Item("TDSFromAcNo") = IIf(TDSFromAcNo = 0, DBNull.Value, TDSFromAcNo)
                .Rows(0).Item("EnticipatedInterest") = IIf(EnticipatedInterest = 0, DBNull.Value, EnticipatedInterest)
                .Rows(0).Item("EnticipatedTDS") = IIf(EnticipatedTDS = 0, DBNull.Value, EnticipatedTDS)
                .Rows(0).Item("RenewInstruction") = IIf(RenewInstruction = 0, DBNull.Value, RenewInstruction)
                .Rows(0).Item("RenewalPeriodDays") = IIf(RenewalPeriodDays = 0, DBNull.Value, RenewalPeriodDays)
                .Rows(0).Item("RenewalPeriodMonth") = IIf(RenewalPeriodMonth = 0, DBNull.Value, RenewalPeriodMonth)
                .Rows(0).Item("RenewWithInterest") = IIf(RenewWithInterest = 0, DBNull.Value, RenewWithInterest)
                .Rows(0).Item("ReceiptInCustody") = IIf(ReceiptInCustody = 0, DBNull.Value, ReceiptInCustody)
                ' CustodyDate follows the same If block rule as LastPrintDate, so a custody date
                ' that IsDate rejects is stored as null.
                If Not IsDate(CustodyDate) Then
                    .Rows(0).Item("CustodyDate") = DBNull.Value
                Else
                    .Rows(0).Item("CustodyDate") = CustodyDate
                End If
                ' CustodyRemarks uses the plain "" test, so whitespace-only remarks are saved as
                ' they are rather than as null.
                .Rows(0).Item("CustodyRemarks") = IIf(CustodyRemarks = "", DBNull.Value, CustodyRemarks)
                .Rows(0).Item("CustodyOperator") = IIf(CustodyOperator = 0, DBNull.Value, CustodyOperator)
                .Rows(0).Item("CustodySupervisor") = IIf(CustodySupervisor = 0, DBNull.Value, CustodySupervisor)
                .Rows(0).Item("IsCustodyAuthorised") = IIf(IsCustodyAuthorised = 0, DBNull.Value, IsCustodyAuthorised)
                ' CustodyRevokeDate uses the IsDate rule through IIf, so DBNull.Value from a load
                ' is written back as null.
                .Rows(0).Item("CustodyRevokeDate") = IIf(Not IsDate(CustodyRevokeDate), DBNull.Value, CustodyRevokeDate)
                .Rows(0).Item("CustodyRevokeOperator") = IIf(CustodyRevokeOperator = 0, DBNull.Value, CustodyRevokeOperator)
                .Rows(0).Item("CustodyRevokeSupervisor") = IIf(CustodyRevokeSupervisor = 0, DBNull.Value, CustodyRevokeSupervisor)
                .Rows(0).Item("IsCustodyRevokeAuthorised") = IIf(IsCustodyRevokeAuthorised = 0, DBNull.Value, IsCustodyRevokeAuthorised)
                .Rows(0).Item("RevokeNode") = IIf(RevokeNode = 0, DBNull.Value, RevokeNode)
                .Rows(0).Item("CustodyNode") = IIf(CustodyNode = 0, DBNull.Value, CustodyNode)
                .Rows(0).Item("ExtConvRenInd") = IIf(ExtConvRenInd = 0, DBNull.Value, ExtConvRenInd)
                .Rows(0).Item("InterestCreditToAccount") = IIf(InterestCreditToAccount = 0, DBNull.Value, InterestCreditToAccount)
                .Rows(0).Item("TDSReceived") = IIf(TDSReceived = 0, DBNull.Value, TDSReceived)
                .Rows(0).Item("PrematureRate") = IIf(PrematureRate = 0, DBNull.Value, PrematureRate)
                .Rows(0).Item("PrematureAmount") = IIf(PrematureAmount = 0, DBNull.Value, PrematureAmount)
                .Rows(0).Item("TDSRecoverable") = IIf(TDSRecoverable = 0, DBNull.Value, TDSRecoverable)
                ' RepoRateReq through MaxRate are written without any zero test. A 0 held in any
                ' of them is stored as 0, and so are the 0 values that FillProperties gave for
                ' null columns.
                .Rows(0).Item("RepoRateReq") = RepoRateReq
                .Rows(0).Item("RepoPattern") = RepoPattern
                .Rows(0).Item("RepoRate") = RepoRate
                .Rows(0).Item("ToSpreadRate") = ToSpreadRate
                .Rows(0).Item("Margin") = Margin
                .Rows(0).Item("MinRate") = MinRate
                .Rows(0).Item("MaxRate") = MaxRate
                ' Appending "" turns Nothing into "" before Trim, so Trim never sees Nothing. For
                ' example, "   " trims to "" and is written as null, while " ABC " is written with
                ' its spaces.
                .Rows(0).Item("TenderDepositName") = IIf(Trim(TenderDepositName & "") = "", DBNull.Value, TenderDepositName)
            End With
        Catch excp As Exception
            ' An error partway through leaves the columns of Rows(0) already assigned above it
            ' changed, and nothing restores them before the exception is rethrown.
            Throw LANVOVEXError(excp, "FillRs", g_modName)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the record for a branch, transaction date and batch number through the data layer
    ''' and stores the result in rsMain. When the result has a row, it loads row 0 into the
    ''' properties and returns True. With no rows it returns the Function default, False, and leaves
    ''' the properties unchanged. rsMain still holds the empty result, so a later Update-mode
    ''' InsertUpdateRecord has no Rows(0) to write.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pTDBatchNumber As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objDeposit As Solroza.Banking.CBS.CBSData.dDepositTransactions
        Try
            objDeposit = New Solroza.Banking.CBS.CBSData.dDepositTransactions
            ' rsMain is replaced before the row count is known. If the data layer returned
            ' Nothing, the Rows access below would throw a NullReferenceException, which is
            ' rethrown.
            rsMain = objDeposit.GetRecord(pBranchId, pTrnDate, pTDBatchNumber, "", Nothing)
            ' Rows.Count is an Integer used as a condition, so 0 is False and any positive count
            ' is True. For example, with a count of 2 the condition is True, but only the first
            ' row is loaded.
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", g_modName)
        Finally
            ' Finally runs on success, on the False path and on error alike. Only the local
            ' reference to the data-layer object is cleared.
            objDeposit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as GetRecord but also passes pAcno and pDepNo to the data layer's
    ''' GetRecordByDepAcNo. It returns True after loading row 0, and otherwise returns the Function
    ''' default, False. In both cases it replaces rsMain, so a save that follows works on whatever
    ''' table this call received.
    ''' </summary>
    Public Function GetRecordByDepAcNo(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pTDBatchNumber As Integer, ByVal pAcno As Double, ByVal pDepNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objDeposit As Solroza.Banking.CBS.CBSData.dDepositTransactions
        Try
            objDeposit = New Solroza.Banking.CBS.CBSData.dDepositTransactions
            ' pDepNo is an Integer while the DepositNumber property is a Short. A returned row
            ' whose DepositNumber exceeds 32767 throws in FillProperties and is rethrown.
            rsMain = objDeposit.GetRecordByDepAcNo(pBranchId, pTrnDate, pTDBatchNumber, pAcno, pDepNo, "", Nothing)
            ' As in GetRecord, a count of 0 skips the load and returns False, while any positive
            ' count loads only the first row.
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecordByDepAcNo", g_modName)
        Finally
            ' Finally clears only the local reference to the data-layer object, on every exit
            ' path.
            objDeposit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through the data layer and returns the data layer's Boolean.
    ''' For Insert, it first rebuilds rsMain from a lookup keyed on branch 0, TrnDate and batch 0,
    ''' then appends a new row. For any other mode it reuses rsMain from the last fetch on this
    ''' instance, which must hold at least one row for FillRs to write.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objDeposit As Solroza.Banking.CBS.CBSData.dDepositTransactions
        Try
            objDeposit = New Solroza.Banking.CBS.CBSData.dDepositTransactions
            ' Or evaluates both operands, and neither has side effects, so it acts like OrElse
            ' here. The table is rebuilt either for an insert or when rsMain is Nothing, which can
            ' happen after a fetch that returned Nothing.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' This empty table is immediately replaced by GetRecord. It remains in rsMain only
                ' if GetRecord throws, and in that case the exception leaves this method.
                rsMain = New DataTable
                ' The return value of GetRecord is ignored. If this lookup does find a row,
                ' FillProperties copies that row over the properties set by the caller before
                ' FillRs runs, so the values saved come from that row.
                GetRecord(0, TrnDate, 0, Nothing)
            End If
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' NewRow creates a row with the table's columns, and Add appends it at the end.
                ' FillRs then writes Rows(0), which is this new row only when the lookup above
                ' returned no rows.
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            ' FillRs needs rsMain to have at least one row and every named column. An Update call
            ' made after a fetch that found nothing fails here, and the error is rethrown.
            FillRs()
            ' The Boolean comes straight from the data layer, and this method adds no check of its
            ' own. rsMain keeps the written row afterwards, so a second Update call on the same
            ' instance reuses it.
            Return objDeposit.InsertUpdateRecord(rsMain)

        Catch excp As Exception
            ' Failures are rethrown through LANVOVEXError, tagged with the method name and g_modName,
            ' so a caller sees them as exceptions, not as a False return.
            Throw LANVOVEXError(excp, "InsertUpdateRecord", g_modName)
        Finally
            ' Finally clears only the local data-layer reference. rsMain and the properties keep
            ' their state for any later call on this instance.
            objDeposit = Nothing
        End Try
    End Function

End Class
