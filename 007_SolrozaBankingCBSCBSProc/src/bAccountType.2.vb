' Loads the settings of one account type from the first row of the in-memory table rsMain into the
' members of bAccountType, a partial class that derives from BusinessCommon and implements
' IDisposable. FillProperties is the only routine here. It reads each column by name and turns a
' database null into a neutral default: 0 for numbers, an empty string for text and DBNull.Value
' for dates. Every other value is converted with a VB conversion function to the member's type.
' rsMain must already hold the account-type row before the call, because the routine does not load
' it. Only the cheque-book page list looks beyond that row, falling back to a bank-wide list when
' its column is null.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.DBConfig
Partial Public Class bAccountType
    Inherits BusinessCommon
    Implements IDisposable


#Region " Deposit Rate Parameters "

    ''' <summary>
    ''' Takes no arguments and returns nothing; its only effect is to overwrite the account-type
    ''' members from row 0 of rsMain, so it has to be called again after rsMain is reloaded if the
    ''' members must follow the new data.
    ''' </summary>
    Private Sub FillProperties()
        ' A Nothing table counts as no data: the routine ends without touching any member, so
        ' earlier values stay in place rather than being reset to defaults.
        If Not IsNothing(rsMain) Then
            ' An empty table exits the same way; when there are two or more rows, only the first
            ' is read and the rest are ignored.
            If rsMain.Rows.Count <= 0 Then Return
            ' Each .Item(name) lookup below needs the column to exist in rsMain; a missing column
            ' raises an exception part way through, leaving the members before it updated and
            ' those after it unchanged.
            With rsMain.Rows(0)
                ' Every line follows one pattern: IIf picks 0 when the cell is DBNull and the raw
                ' value otherwise, and the outer CShort converts the result. For example, a NULL
                ' Code gives 0, a stored 12 gives 12, and a value outside -32768 to 32767 throws
                ' an overflow error. IIf evaluates both of its branches, which does no harm here
                ' because each branch only reads the cell.
                Me.Code = CShort(IIf(IsDBNull(.Item("Code")), 0, .Item("Code")))
                Me.BaseType = CShort(IIf(IsDBNull(.Item("BaseType")), 0, .Item("BaseType")))
                ' Text columns default to an empty string, so after this call a NULL name cannot
                ' be told apart from a blank one.
                Me.AccountName = CStr(IIf(IsDBNull(.Item("AccountName")), "", .Item("AccountName")))
                Me.AlphaCode = CStr(IIf(IsDBNull(.Item("AlphaCode")), "", .Item("AlphaCode")))

                ' Ledger account numbers are carried as Double; a NULL column yields 0, which
                ' looks the same as a stored 0.
                Me.InterestPaidAccount = CDbl(IIf(IsDBNull(.Item("InterestPaidAccount")), 0, .Item("InterestPaidAccount")))
                Me.InterestReceivedAccount = CDbl(IIf(IsDBNull(.Item("InterestReceivedAccount")), 0, .Item("InterestReceivedAccount")))
                Me.AgainstClgInterestAccount = CDbl(IIf(IsDBNull(.Item("AgainstClgInterestAccount")), 0, .Item("AgainstClgInterestAccount")))
                Me.PenalInterestAccount = CDbl(IIf(IsDBNull(.Item("PenalInterestAccount")), 0, .Item("PenalInterestAccount")))
                ' Period and day counts are mostly narrowed to Short. CShort rounds a fractional
                ' stored value to the nearest whole number, with halves going to the even
                ' neighbour, so 2.5 becomes 2 and 3.5 becomes 4.
                Me.NewAccountPeriod = CShort(IIf(IsDBNull(.Item("NewAccountPeriod")), 0, .Item("NewAccountPeriod")))
                Me.InoperativePeriod = CShort(IIf(IsDBNull(.Item("InoperativePeriod")), 0, .Item("InoperativePeriod")))
                ' DormentPeriod alone in this group goes through CInt, so it accepts values beyond
                ' the Short range that the neighbouring periods would reject with an overflow.
                Me.DormentPeriod = CInt(IIf(IsDBNull(.Item("DormentPeriod")), 0, .Item("DormentPeriod")))
                Me.AcountClosingPeriod = CShort(IIf(IsDBNull(.Item("AcountClosingPeriod")), 0, .Item("AcountClosingPeriod")))
                Me.AccountClosingChargesAccount = CDbl(IIf(IsDBNull(.Item("AccountClosingChargesAccount")), 0, .Item("AccountClosingChargesAccount")))
                ' The column is spelled GLaccountnumber here; DataRow lookups by column name
                ' ignore case, so this also matches a column named GLAccountNumber.
                Me.GLAccountNumber = CDbl(IIf(IsDBNull(.Item("GLaccountnumber")), 0, .Item("GLaccountnumber")))
                Me.InterestPayableAccount = CDbl(IIf(IsDBNull(.Item("InterestPayableAccount")), 0, .Item("InterestPayableAccount")))
                Me.ChargeReceivedAccount = CDbl(IIf(IsDBNull(.Item("ChargeReceivedAccount")), 0, .Item("ChargeReceivedAccount")))
                Me.StoppayChargesAccount = CDbl(IIf(IsDBNull(.Item("StoppayChargesAccount")), 0, .Item("StoppayChargesAccount")))
                Me.ChequeIssuedChargesAccount = CDbl(IIf(IsDBNull(.Item("ChequeIssuedChargesAccount")), 0, .Item("ChequeIssuedChargesAccount")))
                Me.StatementChargeAccount = CDbl(IIf(IsDBNull(.Item("StatementChargeAccount")), 0, .Item("StatementChargeAccount")))
                ' SchemeNature is kept as raw text, with NULL becoming an empty string.
                Me.SchemeNature = CStr(IIf(IsDBNull(.Item("SchemeNature")), "", .Item("SchemeNature")))
                Me.CummulativeNoncummulative = CShort(IIf(IsDBNull(.Item("CummulativeNoncummulative")), 0, .Item("CummulativeNoncummulative")))

                ' The interest and TDS settings that follow are numeric codes held as Short,
                ' except TDSPayableGLAccount, which is a Double ledger number.
                Me.InterestRest = CShort(IIf(IsDBNull(.Item("InterestRest")), 0, .Item("InterestRest")))
                Me.InterestApplicationProvision = CShort(IIf(IsDBNull(.Item("InterestApplicationProvision")), 0, .Item("InterestApplicationProvision")))
                Me.CalculateTDS = CShort(IIf(IsDBNull(.Item("CalculateTDS")), 0, .Item("CalculateTDS")))
                Me.TDSPayableGLAccount = CDbl(IIf(IsDBNull(.Item("TDSPayableGLAccount")), 0, .Item("TDSPayableGLAccount")))
                Me.TDSMaturityCalculation = CShort(IIf(IsDBNull(.Item("TDSMaturityCalculation")), 0, .Item("TDSMaturityCalculation")))
                ' DepositPeriodUnit is the only text member of the deposit-period group; the three
                ' period bounds after it are converted to whole Integers.
                Me.DepositPeriodUnit = CStr(IIf(IsDBNull(.Item("DepositPeriodUnit")), "", .Item("DepositPeriodUnit")))
                Me.MinimumPeriod = CInt(IIf(IsDBNull(.Item("MinimumPeriod")), 0, .Item("MinimumPeriod")))
                Me.MaximumPeriod = CInt(IIf(IsDBNull(.Item("MaximumPeriod")), 0, .Item("MaximumPeriod")))
                Me.InStepOfPeriod = CInt(IIf(IsDBNull(.Item("InStepOfPeriod")), 0, .Item("InStepOfPeriod")))
                ' Amount limits use CDec, so currency values keep their exact decimal fraction:
                ' 1000.50 stays 1000.50 rather than becoming the binary approximation a Double
                ' would hold.
                Me.MinimumAmount = CDec(IIf(IsDBNull(.Item("MinimumAmount")), 0, .Item("MinimumAmount")))
                Me.MaximumAmount = CDec(IIf(IsDBNull(.Item("MaximumAmount")), 0, .Item("MaximumAmount")))
                Me.MultipleOfAmount = CDec(IIf(IsDBNull(.Item("MultipleOfAmount")), 0, .Item("MultipleOfAmount")))
                Me.CalculateMaturityAmount = CShort(IIf(IsDBNull(.Item("CalculateMaturityAmount")), 0, .Item("CalculateMaturityAmount")))
                ' MaturityAmountRoundOff is also Decimal, so a fractional round-off step such as
                ' 0.05 survives the conversion unchanged.
                Me.MaturityAmountRoundOff = CDec(IIf(IsDBNull(.Item("MaturityAmountRoundOff")), 0, .Item("MaturityAmountRoundOff")))

                ' The overdue settings mix Short codes and Double ledger numbers; each NULL
                ' becomes 0 on its own.
                Me.OverdueDays = CShort(IIf(IsDBNull(.Item("OverdueDays")), 0, .Item("OverdueDays")))
                Me.OverdueGLAccount = CDbl(IIf(IsDBNull(.Item("OverdueGLAccount")), 0, .Item("OverdueGLAccount")))
                Me.OverdueIntGLAccount = CDbl(IIf(IsDBNull(.Item("OverdueIntGLAccount")), 0, .Item("OverdueIntGLAccount")))
                Me.ProvisionOfIntOnOverdue = CShort(IIf(IsDBNull(.Item("ProvisionOfIntOnOverdue")), 0, .Item("ProvisionOfIntOnOverdue")))
                Me.IntProvisionRateOldNew = CShort(IIf(IsDBNull(.Item("IntProvisionRateOldNew")), 0, .Item("IntProvisionRateOldNew")))
                Me.OverdueIntGLProvision = CDbl(IIf(IsDBNull(.Item("OverdueIntGLProvision")), 0, .Item("OverdueIntGLProvision")))
                Me.NoticeToBeSent = CShort(IIf(IsDBNull(.Item("NoticeToBeSent")), 0, .Item("NoticeToBeSent")))

                ' The five withdrawal-month thresholds and the five amounts after them are
                ' parallel numbered columns, 1 to 5. Each member is converted separately, so a
                ' NULL in one slot gives 0 there without affecting the other slots.
                Me.FDwithdrawalAfterThisMonth1 = CShort(IIf(IsDBNull(.Item("FDwithdrawalAfterThisMonth1")), 0, .Item("FDwithdrawalAfterThisMonth1")))
                Me.FDwithdrawalAfterThisMonth2 = CShort(IIf(IsDBNull(.Item("FDwithdrawalAfterThisMonth2")), 0, .Item("FDwithdrawalAfterThisMonth2")))
                Me.FDWithdrawalAfterThisMonth3 = CShort(IIf(IsDBNull(.Item("FDWithdrawalAfterThisMonth3")), 0, .Item("FDWithdrawalAfterThisMonth3")))
                Me.FDwithdrawalAfterThisMonth4 = CShort(IIf(IsDBNull(.Item("FDwithdrawalAfterThisMonth4")), 0, .Item("FDwithdrawalAfterThisMonth4")))
                Me.FDWithdrawalAfterThisMonth5 = CShort(IIf(IsDBNull(.Item("FDWithdrawalAfterThisMonth5")), 0, .Item("FDWithdrawalAfterThisMonth5")))
                ' The maximum withdrawal amounts for those five slots are Decimal, so fractional
                ' currency amounts are kept exactly.
                Me.MaxWithdrawalAmount1 = CDec(IIf(IsDBNull(.Item("MaxWithdrawalAmount1")), 0, .Item("MaxWithdrawalAmount1")))
                Me.MaxWithdrawalAmount2 = CDec(IIf(IsDBNull(.Item("MaxWithdrawalAmount2")), 0, .Item("MaxWithdrawalAmount2")))
                Me.MaxWithdrawalAmount3 = CDec(IIf(IsDBNull(.Item("MaxWithdrawalAmount3")), 0, .Item("MaxWithdrawalAmount3")))
                Me.MaxWithdrawalAmount4 = CDec(IIf(IsDBNull(.Item("MaxWithdrawalAmount4")), 0, .Item("MaxWithdrawalAmount4")))
                Me.MaxWithdrawalAmount5 = CDec(IIf(IsDBNull(.Item("MaxWithdrawalAmount5")), 0, .Item("MaxWithdrawalAmount5")))
                Me.WithdrawalWithInterest = CShort(IIf(IsDBNull(.Item("WithdrawalWithInterest")), 0, .Item("WithdrawalWithInterest")))
                Me.ExtensionAllows = CShort(IIf(IsDBNull(.Item("ExtensionAllows")), 0, .Item("ExtensionAllows")))
                Me.ConversionAllows = CShort(IIf(IsDBNull(.Item("ConversionAllows")), 0, .Item("ConversionAllows")))
                Me.AutoPaymentofLien = CShort(IIf(IsDBNull(.Item("AutoPaymentofLien")), 0, .Item("AutoPaymentofLien")))

                ' In the renewal settings, the two day counts are Integer, while the renewal count
                ' and the total-period cap are Short.
                Me.RenewDepositAfterMaturity = CShort(IIf(IsDBNull(.Item("RenewDepositAfterMaturity")), 0, .Item("RenewDepositAfterMaturity")))
                Me.MinDaysAfterRenewal = CInt(IIf(IsDBNull(.Item("MinDaysAfterRenewal")), 0, .Item("MinDaysAfterRenewal")))
                Me.MinDaysPrematuredWithdrawl = CInt(IIf(IsDBNull(.Item("MinDaysPrematuredWithdrawl")), 0, .Item("MinDaysPrematuredWithdrawl")))
                Me.NoofAutomaticRenewal = CShort(IIf(IsDBNull(.Item("NoofAutomaticRenewal")), 0, .Item("NoofAutomaticRenewal")))
                Me.TotalRenewalPeriodNotMoreThan = CShort(IIf(IsDBNull(.Item("TotalRenewalPeriodNotMoreThan")), 0, .Item("TotalRenewalPeriodNotMoreThan")))

                ' The three auto-transfer settings are read as Integer codes, 0 when NULL.
                Me.AutoTransferFromSBToFD = CInt(IIf(IsDBNull(.Item("AutoTransferFromSBToFD")), 0, .Item("AutoTransferFromSBToFD")))
                Me.AutoOpeningFromFDToOD = CInt(IIf(IsDBNull(.Item("AutoOpeningFromFDToOD")), 0, .Item("AutoOpeningFromFDToOD")))
                Me.AutoTransferFromRDToFd = CInt(IIf(IsDBNull(.Item("AutoTransferFromRDToFd")), 0, .Item("AutoTransferFromRDToFd")))

                ' Among the receipt settings, the alpha code is text, the receipt GL account is a
                ' Double and the rest are Short codes.
                Me.ReceiptIssue = CShort(IIf(IsDBNull(.Item("ReceiptIssue")), 0, .Item("ReceiptIssue")))
                Me.ReceiptPrinting = CShort(IIf(IsDBNull(.Item("ReceiptPrinting")), 0, .Item("ReceiptPrinting")))
                Me.ReceiptAlphaCode = CStr(IIf(IsDBNull(.Item("ReceiptAlphaCode")), "", .Item("ReceiptAlphaCode")))
                Me.ReceiptGLAccountNo = CDbl(IIf(IsDBNull(.Item("ReceiptGLAccountNo")), 0, .Item("ReceiptGLAccountNo")))
                Me.LateInstallmentCutOffDays = CShort(IIf(IsDBNull(.Item("LateInstallmentCutOffDays")), 0, .Item("LateInstallmentCutOffDays")))
                Me.LateInstallmentPenalPattern = CShort(IIf(IsDBNull(.Item("LateInstallmentPenalPattern")), 0, .Item("LateInstallmentPenalPattern")))
                ' The member name and the column name differ here:
                ' MaturityDaysAfterLastInstallment is filled from the column MatDaysAfterLastInst,
                ' so renaming either side means changing this line.
                Me.MaturityDaysAfterLastInstallment = CShort(IIf(IsDBNull(.Item("MatDaysAfterLastInst")), 0, .Item("MatDaysAfterLastInst")))
                Me.MaxInstallmentForInterest = CShort(IIf(IsDBNull(.Item("MaxInstallmentForInterest")), 0, .Item("MaxInstallmentForInterest")))
                Me.MaxAmountForInterest = CDec(IIf(IsDBNull(.Item("MaxAmountForInterest")), 0, .Item("MaxAmountForInterest")))

                ' Installment change periods 1 to 5 form another numbered set, each read
                ' independently as Short.
                Me.InstallmentChangePeriod1 = CShort(IIf(IsDBNull(.Item("InstallmentChangePeriod1")), 0, .Item("InstallmentChangePeriod1")))
                Me.InstallmentChangePeriod2 = CShort(IIf(IsDBNull(.Item("InstallmentChangePeriod2")), 0, .Item("InstallmentChangePeriod2")))
                Me.InstallmentChangePeriod3 = CShort(IIf(IsDBNull(.Item("InstallmentChangePeriod3")), 0, .Item("InstallmentChangePeriod3")))
                Me.InstallmentChangePeriod4 = CShort(IIf(IsDBNull(.Item("InstallmentChangePeriod4")), 0, .Item("InstallmentChangePeriod4")))
                Me.InstallmentChangePeriod5 = CShort(IIf(IsDBNull(.Item("InstallmentChangePeriod5")), 0, .Item("InstallmentChangePeriod5")))
                Me.InstallmentIncreaseDescrese = CShort(IIf(IsDBNull(.Item("InstallmentIncreaseDescrese")), 0, .Item("InstallmentIncreaseDescrese")))
                Me.YearCompleteAmount = CDec(IIf(IsDBNull(.Item("YearCompleteAmount")), 0, .Item("YearCompleteAmount")))
                Me.TruncateMaturityPeriod = CShort(IIf(IsDBNull(.Item("TruncateMaturityPeriod")), 0, .Item("TruncateMaturityPeriod")))
                Me.TreatFDAfterRD = CShort(IIf(IsDBNull(.Item("TreatFDAfterRD")), 0, .Item("TreatFDAfterRD")))
                Me.InterestTypeCumNcm = CShort(IIf(IsDBNull(.Item("InterestTypeCumNcm")), 0, .Item("InterestTypeCumNcm")))
                Me.ChangeComputerValue = CShort(IIf(IsDBNull(.Item("ChangeComputerValue")), 0, .Item("ChangeComputerValue")))
                Me.ChangeDepositPeriod = CShort(IIf(IsDBNull(.Item("ChangeDepositPeriod")), 0, .Item("ChangeDepositPeriod")))
                Me.ChangeInterestDetail = CShort(IIf(IsDBNull(.Item("ChangeInterestDetail")), 0, .Item("ChangeInterestDetail")))
                ' Dates are not converted: the member receives the column value itself, or
                ' DBNull.Value when the cell is NULL, so any code that uses StartingFromDate as a
                ' date must check for DBNull first.
                Me.StartingFromDate = IIf(IsDBNull(.Item("StartingFromDate")), DBNull.Value, .Item("StartingFromDate"))
                ' EndingDate follows the same rule and holds either the stored date or
                ' DBNull.Value, never a substituted default date.
                Me.EndingDate = IIf(IsDBNull(.Item("EndingDate")), DBNull.Value, .Item("EndingDate"))
                Me.MinOfInstallmentWithdrawal = CShort(IIf(IsDBNull(.Item("MinOfInstallmentWithdrawal")), 0, .Item("MinOfInstallmentWithdrawal")))
                Me.MultipleOfInstallment = CShort(IIf(IsDBNull(.Item("MultipleOfInstallment")), 0, .Item("MultipleOfInstallment")))
                Me.MaxOfInstallmentWithdrawal = CShort(IIf(IsDBNull(.Item("MaxOfInstallmentWithdrawal")), 0, .Item("MaxOfInstallmentWithdrawal")))
                ' The RD withdrawal thresholds and the matching maximum installment counts after
                ' them form two more sets of five parallel columns, all converted to Short.
                Me.RDwithdrawalAfterThisMonth1 = CShort(IIf(IsDBNull(.Item("RDwithdrawalAfterThisMonth1")), 0, .Item("RDwithdrawalAfterThisMonth1")))
                Me.RDwithdrawalAfterThisMonth2 = CShort(IIf(IsDBNull(.Item("RDwithdrawalAfterThisMonth2")), 0, .Item("RDwithdrawalAfterThisMonth2")))
                Me.RDwithdrawalAfterThisMonth3 = CShort(IIf(IsDBNull(.Item("RDwithdrawalAfterThisMonth3")), 0, .Item("RDwithdrawalAfterThisMonth3")))
                Me.RDwithdrawalAfterThisMonth4 = CShort(IIf(IsDBNull(.Item("RDwithdrawalAfterThisMonth4")), 0, .Item("RDwithdrawalAfterThisMonth4")))
                Me.RDwithdrawalAfterThisMonth5 = CShort(IIf(IsDBNull(.Item("RDwithdrawalAfterThisMonth5")), 0, .Item("RDwithdrawalAfterThisMonth5")))
                Me.MaxWithdrawalInstallment1 = CShort(IIf(IsDBNull(.Item("MaxWithdrawalInstallment1")), 0, .Item("MaxWithdrawalInstallment1")))
                Me.MaxWithdrawalInstallment2 = CShort(IIf(IsDBNull(.Item("MaxWithdrawalInstallment2")), 0, .Item("MaxWithdrawalInstallment2")))
                Me.MaxWithdrawalInstallment3 = CShort(IIf(IsDBNull(.Item("MaxWithdrawalInstallment3")), 0, .Item("MaxWithdrawalInstallment3")))
                Me.MaxWithdrawalInstallment4 = CShort(IIf(IsDBNull(.Item("MaxWithdrawalInstallment4")), 0, .Item("MaxWithdrawalInstallment4")))
                Me.MaxWithdrawalInstallment5 = CShort(IIf(IsDBNull(.Item("MaxWithdrawalInstallment5")), 0, .Item("MaxWithdrawalInstallment5")))
                ' ContraGLAccount, like the other ledger numbers, is kept as Double; the two
                ' charge settings after it are Short codes.
                Me.ContraGLAccount = CDbl(IIf(IsDBNull(.Item("ContraGLAccount")), 0, .Item("ContraGLAccount")))
                Me.ChargesCalculationAtAcClosing = CShort(IIf(IsDBNull(.Item("ChargesCalculationAtAcClosing")), 0, .Item("ChargesCalculationAtAcClosing")))
                Me.CustodyCharges = CShort(IIf(IsDBNull(.Item("CustodyCharges")), 0, .Item("CustodyCharges")))


                ' The account number here is a Double and ChargesAmount a Decimal, and both become
                ' 0 when NULL.
                Me.AgClgOverDrawnChargesAccount = CDbl(IIf(IsDBNull(.Item("AgClgOverDrawnChargesAccount")), 0, .Item("AgClgOverDrawnChargesAccount")))
                Me.ChargesAmount = CDec(IIf(IsDBNull(.Item("ChargesAmount")), 0, .Item("ChargesAmount")))
                Me.SilentIntGLPLVoucher = CShort(IIf(IsDBNull(.Item("SilentIntGLPLVoucher")), 0, .Item("SilentIntGLPLVoucher")))
                Me.SilentIntGLAccount = CDbl(IIf(IsDBNull(.Item("SilentIntGLAccount")), 0, .Item("SilentIntGLAccount")))
                Me.SilentIntPLAccount = CDbl(IIf(IsDBNull(.Item("SilentIntPLAccount")), 0, .Item("SilentIntPLAccount")))
                Me.SilentIntPartyVchr = CShort(IIf(IsDBNull(.Item("SilentIntPartyVchr")), 0, .Item("SilentIntPartyVchr")))
                Me.NoOfJointNames = CShort(IIf(IsDBNull(.Item("NoOfJointNames")), 0, .Item("NoOfJointNames")))


                ' The NPA interest ledger numbers are Double. The two IsIT columns after them go
                ' through CDec, so a stored fractional value is kept rather than rounded.
                Me.DrNPAInterest = CDbl(IIf(IsDBNull(.Item("DrNPAInterest")), 0, .Item("DrNPAInterest")))
                Me.CrNPAInterest = CDbl(IIf(IsDBNull(.Item("CrNPAInterest")), 0, .Item("CrNPAInterest")))
                Me.IsITaxInDrRate = CDec(IIf(IsDBNull(.Item("IsITaxInDrRate")), 0, .Item("IsITaxInDrRate")))
                Me.IsITOnDrIntCombOrSep = CDec(IIf(IsDBNull(.Item("IsITOnDrIntCombOrSep")), 0, .Item("IsITOnDrIntCombOrSep")))
                Me.TaxOnDrIntGLAc = CDbl(IIf(IsDBNull(.Item("TaxOnDrIntGLAc")), 0, .Item("TaxOnDrIntGLAc")))
                ' The stored number is first converted to Integer and then cast to eStmtFormat.
                ' The cast does not check that the number is a defined member, so an unknown code
                ' is stored as it is, and a NULL becomes the enum value 0.
                Me.DefStmtType = CType(CInt(IIf(IsDBNull(.Item("DefStmtType")), 0, .Item("DefStmtType"))), eStmtFormat)
                ' DefStmtFreq is handled the same way with eStmtFreq: CInt first, then an
                ' unchecked enum cast.
                Me.DefStmtFreq = CType(CInt(IIf(IsDBNull(.Item("DefStmtFreq")), 0, .Item("DefStmtFreq"))), eStmtFreq)

                ' StatementAllowed and PassbookAllowed are Short flags, while LoanRepPattern below
                ' is kept as text with an empty-string default.
                Me.StatementAllowed = CShort(IIf(IsDBNull(.Item("StatementAllowed")), 0, .Item("StatementAllowed")))
                Me.PassbookAllowed = CShort(IIf(IsDBNull(.Item("PassbookAllowed")), 0, .Item("PassbookAllowed")))
                Me.LoanRepPattern = CStr(IIf(IsDBNull(.Item("LoanRepPattern")), "", .Item("LoanRepPattern")))

                ' DrAllowedAfterInsExpired and PatternMandatory are Short codes, 0 when NULL.
                Me.DrAllowedAfterInsExpired = CShort(IIf(IsDBNull(.Item("DrAllowedAfterInsExpired")), 0, .Item("DrAllowedAfterInsExpired")))
                Me.PatternMandatory = CShort(IIf(IsDBNull(.Item("PatternMandatory")), 0, .Item("PatternMandatory")))

                ' The NPA provision ledger numbers come in Cr and Dr pairs, all Double and 0 when
                ' NULL.
                Me.TurnNpaInterestProvisionCr = CDbl(IIf(IsDBNull(.Item("TurnNpaInterestProvisionCr")), 0, .Item("TurnNpaInterestProvisionCr")))
                Me.TurnNpaInterestProvisionDr = CDbl(IIf(IsDBNull(.Item("TurnNpaInterestProvisionDr")), 0, .Item("TurnNpaInterestProvisionDr")))
                Me.NpaPrincipalProvisionCr = CDbl(IIf(IsDBNull(.Item("NpaPrincipalProvisionCr")), 0, .Item("NpaPrincipalProvisionCr")))
                Me.NpaPrincipalProvisionDr = CDbl(IIf(IsDBNull(.Item("NpaPrincipalProvisionDr")), 0, .Item("NpaPrincipalProvisionDr")))
                Me.NpaInterestProvisionCr = CDbl(IIf(IsDBNull(.Item("NpaInterestProvisionCr")), 0, .Item("NpaInterestProvisionCr")))
                Me.NpaInterestProvisionDr = CDbl(IIf(IsDBNull(.Item("NpaInterestProvisionDr")), 0, .Item("NpaInterestProvisionDr")))
                ' NpaCalculationDate passes through like the other dates and holds DBNull.Value
                ' when the cell is NULL.
                Me.NpaCalculationDate = IIf(IsDBNull(.Item("NpaCalculationDate")), DBNull.Value, .Item("NpaCalculationDate"))

                ' The Cr and Dr limits for cash and other transactions are Decimal amounts; a NULL
                ' produces 0, which cannot be told apart from a stored zero limit.
                Me.CrCashTrnsLimit = CDec(IIf(IsDBNull(.Item("CrCashTrnsLimit")), 0, .Item("CrCashTrnsLimit")))
                Me.CrOtherLimit = CDec(IIf(IsDBNull(.Item("CrOtherLimit")), 0, .Item("CrOtherLimit")))
                Me.DrCashTrnsLimit = CDec(IIf(IsDBNull(.Item("DrCashTrnsLimit")), 0, .Item("DrCashTrnsLimit")))
                Me.DrOtherLimit = CDec(IIf(IsDBNull(.Item("DrOtherLimit")), 0, .Item("DrOtherLimit")))

                ' The three FirstEntry...Allowed columns are Short codes, and the three minimum
                ' first-entry amounts after them are Decimal.
                Me.FirstEntryCashAllowed = CShort(IIf(IsDBNull(.Item("FirstEntryCashAllowed")), 0, .Item("FirstEntryCashAllowed")))
                Me.FirstEntryClgAllowed = CShort(IIf(IsDBNull(.Item("FirstEntryClgAllowed")), 0, .Item("FirstEntryClgAllowed")))
                Me.FirstEntryTrfAllowed = CShort(IIf(IsDBNull(.Item("FirstEntryTrfAllowed")), 0, .Item("FirstEntryTrfAllowed")))

                Me.MinFirstEntryCashAmt = CDec(IIf(IsDBNull(.Item("MinFirstEntryCashAmt")), 0, .Item("MinFirstEntryCashAmt")))
                Me.MinFirstEntryClgAmt = CDec(IIf(IsDBNull(.Item("MinFirstEntryClgAmt")), 0, .Item("MinFirstEntryClgAmt")))
                Me.MinFirstEntryTrfAmt = CDec(IIf(IsDBNull(.Item("MinFirstEntryTrfAmt")), 0, .Item("MinFirstEntryTrfAmt")))

                ' The minimum balances in this group are Decimal; MultipleOfRevFD is the only Long
                ' here, read with CLng, and the sweep and print settings after it are Short codes.
                Me.FirstTimeMinBalForFd = CDec(IIf(IsDBNull(.Item("FirstTimeMinBalForFd")), 0, .Item("FirstTimeMinBalForFd")))
                Me.RegMinBalForFlexi = CDec(IIf(IsDBNull(.Item("RegMinBalForFlexi")), 0, .Item("RegMinBalForFlexi")))
                Me.MinBalForRevFD = CDec(IIf(IsDBNull(.Item("MinBalForRevFD")), 0, .Item("MinBalForRevFD")))
                Me.MultipleOfRevFD = CLng(IIf(IsDBNull(.Item("MultipleOfRevFD")), 0, .Item("MultipleOfRevFD")))
                Me.RevSweepType = CShort(IIf(IsDBNull(.Item("RevSweepType")), 0, .Item("RevSweepType")))
                Me.RevSweepCharges = CShort(IIf(IsDBNull(.Item("RevSweepCharges")), 0, .Item("RevSweepCharges")))
                Me.SweepCharges = CShort(IIf(IsDBNull(.Item("SweepCharges")), 0, .Item("SweepCharges")))
                Me.SweepAdvPrn = CShort(IIf(IsDBNull(.Item("SweepAdvPrn")), 0, .Item("SweepAdvPrn")))
                Me.RevSweepAdvPrn = CShort(IIf(IsDBNull(.Item("RevSweepAdvPrn")), 0, .Item("RevSweepAdvPrn")))
                Me.SweepPatNo = CShort(IIf(IsDBNull(.Item("SweepPatNo")), 0, .Item("SweepPatNo")))
                Me.RenewFDAdvicePrint = CShort(IIf(IsDBNull(.Item("RenewFDAdvicePrint")), 0, .Item("RenewFDAdvicePrint")))
                Me.RenewFDReceiptPrint = CShort(IIf(IsDBNull(.Item("RenewFDReceiptPrint")), 0, .Item("RenewFDReceiptPrint")))
                Me.PrematureAllow = CShort(IIf(IsDBNull(.Item("PrematureAllow")), 0, .Item("PrematureAllow")))
                Me.ForwardIntCheque = CShort(IIf(IsDBNull(.Item("ForwardIntCheque")), 0, .Item("ForwardIntCheque")))
                ' FDODDiffIntRate goes through CDec, so a rate difference such as 0.75 keeps its
                ' fraction.
                Me.FDODDiffIntRate = CDec(IIf(IsDBNull(.Item("FDODDiffIntRate")), 0, .Item("FDODDiffIntRate")))

                ' DayEndMinBal and DayEndMaxBal are Decimal amounts, and YearDaysForIntCal is a
                ' Short day count that is 0 when NULL.
                Me.DayEndMinBal = CDec(IIf(IsDBNull(.Item("DayEndMinBal")), 0, .Item("DayEndMinBal")))
                Me.DayEndMaxBal = CDec(IIf(IsDBNull(.Item("DayEndMaxBal")), 0, .Item("DayEndMaxBal")))
                Me.YearDaysForIntCal = CShort(IIf(IsDBNull(.Item("YearDaysForIntCal")), 0, .Item("YearDaysForIntCal")))
                ' LastFwdIntChqDate keeps either the stored date or DBNull.Value, like the other
                ' date members, while the cheque number and GL account after it are Double.
                Me.LastFwdIntChqDate = IIf(IsDBNull(.Item("LastFwdIntChqDate")), DBNull.Value, .Item("LastFwdIntChqDate"))
                Me.LastFwdIntChqNo = CDbl(IIf(IsDBNull(.Item("LastFwdIntChqNo")), 0, .Item("LastFwdIntChqNo")))
                Me.FwdIntChequeGLAC = CDbl(IIf(IsDBNull(.Item("FwdIntChequeGLAC")), 0, .Item("FwdIntChequeGLAC")))

                ' These two flags go through CByte, whose range is 0 to 255; a stored value
                ' outside it, such as -1 or 256, raises an overflow error.
                Me.IsFloatingFD = CByte(IIf(IsDBNull(.Item("IsFloatingFD")), 0, .Item("IsFloatingFD")))
                Me.IsOpenEndedFD = CByte(IIf(IsDBNull(.Item("IsOpenEndedFD")), 0, .Item("IsOpenEndedFD")))

                ' From here on, many lines assign to mvar-prefixed members instead of the property
                ' names used above; the conversion pattern stays the same.
                Me.mvarOffLineBankLimit = CDec(IIf(IsDBNull(.Item("OffLineBankLimit")), 0, .Item("OffLineBankLimit")))
                Me.mvarOffLineBranchLimit = CDec(IIf(IsDBNull(.Item("OffLineBranchLimit")), 0, .Item("OffLineBranchLimit")))

                ' ArbitrationCode is a Short and ArbitrationGLAcno a Double ledger number.
                Me.mvarArbitrationCode = CShort(IIf(IsDBNull(.Item("ArbitrationCode")), 0, .Item("ArbitrationCode")))
                Me.mvarArbitrationGLAcno = CDbl(IIf(IsDBNull(.Item("ArbitrationGLAcno")), 0, .Item("ArbitrationGLAcno")))

                Me.mvarExRatePtnForRenew = CShort(IIf(IsDBNull(.Item("ExRatePtnForRenew")), 0, .Item("ExRatePtnForRenew")))
                Me.mvarDaysAllowedForExRatePtn = CShort(IIf(IsDBNull(.Item("DaysAllowedForExRatePtn")), 0, .Item("DaysAllowedForExRatePtn")))
                ' CurrencyCode is text; a NULL becomes an empty string rather than any default
                ' currency.
                Me.mvarCurrencyCode = CStr(IIf(IsDBNull(.Item("CurrencyCode")), "", .Item("CurrencyCode")))
                Me.mvarNostroGLAcno = CDbl(IIf(IsDBNull(.Item("NostroGLAcno")), 0, .Item("NostroGLAcno")))

                ' mSubTypeIND is cast to EnumClass.SubAcTypeIND through CInt in the same unchecked
                ' way as the statement enums, so NULL gives the enum value 0.
                mSubTypeIND = CType(CInt(IIf(IsDBNull(.Item("SubTypeInd")), 0, .Item("SubTypeInd"))), EnumClass.SubAcTypeIND)

                Me.mvarNetPinMinimumAmt = CDec(IIf(IsDBNull(.Item("NetPinMinimumAmt")), 0, .Item("NetPinMinimumAmt")))

                ' IBBeneficiaryAllowed is read as an Integer, so it accepts a wider range than the
                ' Short flags.
                mvarIBBeneficiaryAllowed = CInt(IIf(IsDBNull(.Item("IBBeneficiaryAllowed")), 0, .Item("IBBeneficiaryAllowed")))

                'Added on 26Sep2008
                mvarUnitsApplicable = CInt(IIf(IsDBNull(.Item("UnitsApplicable")), 0, .Item("UnitsApplicable")))
                ' AmountPerUnit is Decimal, and its currency is kept separately as text in the
                ' next line, with an empty-string default.
                mvarAmountPerUnit = CDec(IIf(IsDBNull(.Item("AmountPerUnit")), 0, .Item("AmountPerUnit")))
                mvarCurrencyForAmtPerUnit = CStr(IIf(IsDBNull(.Item("CurrencyForAmtPerUnit")), "", .Item("CurrencyForAmtPerUnit")))
                mvarInterestReceivableGLAcno = CDbl(IIf(IsDBNull(.Item("InterestReceivableGLAcno")), 0, .Item("InterestReceivableGLAcno")))
                ' CheqBkFacilityApplicable is an Integer code, 0 when NULL.
                mvarCheqBkFacilityApplicable = CInt(IIf(IsDBNull(.Item("CheqBkFacilityApplicable")), 0, .Item("CheqBkFacilityApplicable")))
                'End here
                'Added on 02Dec2008
                mvarCustEmailIDReqd = CInt(IIf(IsDBNull(.Item("CustEmailIDReqd")), 0, .Item("CustEmailIDReqd")))
                mvarCustMobileNoReqd = CDec(IIf(IsDBNull(.Item("CustMobileNoReqd")), 0, .Item("CustMobileNoReqd")))
                'End here
                'Added on 10Jan2009
                mvarNPAAcType = CShort(IIf(IsDBNull(.Item("NPAAcType")), 0, .Item("NPAAcType")))
                'End here

                'Added on 30Apr2010
                mvarTaxRateOnDrInt = CDbl(IIf(IsDBNull(.Item("TaxRateOnDrInt")), 0, .Item("TaxRateOnDrInt")))
                'End here
                'Added on 26Aug2010
                mvarThirdPartyCrTrfAllow = CInt(IIf(IsDBNull(.Item("ThirdPartyCrTrfAllow")), 0, .Item("ThirdPartyCrTrfAllow")))
                ' The third-party Cr and Dr transfer permissions and the online-opening indicator
                ' are three separate Integer codes.
                mvarThirdPartyDrTrfAllow = CInt(IIf(IsDBNull(.Item("ThirdPartyDrTrfAllow")), 0, .Item("ThirdPartyDrTrfAllow")))
                mvarOnLineAcOpenInd = CInt(IIf(IsDBNull(.Item("OnLineAcOpenInd")), 0, .Item("OnLineAcOpenInd")))
                'End here
                'Added on 23Sep2010
                WrittenOfGLAcno = CDbl(IIf(IsDBNull(.Item("WrittenOfGLAcno")), 0, .Item("WrittenOfGLAcno")))
                'End here
                'Added on 09Dec2010
                MaxLimitAllowedPerAc = CDec(IIf(IsDBNull(.Item("MaxLimitAmount")), 0, .Item("MaxLimitAmount")))
                ' The part-withdrawal, flexi, doubling, tripling and premature-compounding
                ' settings are each a Short, 0 when NULL.
                mvarAllowPartWithdrawal = CShort(IIf(IsDBNull(.Item("AllowPartWithdrawal")), 0, .Item("AllowPartWithdrawal")))
                mvarAllowFlexi = CShort(IIf(IsDBNull(.Item("AllowFlexi")), 0, .Item("AllowFlexi")))
                mvarSchemeIsOfDoublingNature = CShort(IIf(IsDBNull(.Item("SchemeIsOfDoublingNature")), 0, .Item("SchemeIsOfDoublingNature")))
                mvarSchemeIsOfTriplingNature = CShort(IIf(IsDBNull(.Item("SchemeIsOfTriplingNature")), 0, .Item("SchemeIsOfTriplingNature")))
                mvarPrematureCompounded = CShort(IIf(IsDBNull(.Item("PrematureCompounded")), 0, .Item("PrematureCompounded")))
                'End here
                'added on 30Jun2011
                mvarCalIntOnIntRest = CShort(IIf(IsDBNull(.Item("CalIntOnIntRest")), 0, .Item("CalIntOnIntRest")))
                'End here
                'Added on 10Nov2008
                mvarLoanType = CShort(IIf(IsDBNull(.Item("LoanType")), 0, .Item("LoanType")))
                ' The loan codes from SocOrMemType through LoanClassification are all Short
                ' values, 0 when NULL.
                mvarSocOrMemType = CShort(IIf(IsDBNull(.Item("SocOrMemType")), 0, .Item("SocOrMemType")))
                mvarLoannature = CShort(IIf(IsDBNull(.Item("Loannature")), 0, .Item("Loannature"))) 'Added on 26Jun2009
                mvarLoansector = CShort(IIf(IsDBNull(.Item("Loansector")), 0, .Item("Loansector"))) 'Added on 06Sep2009
                mvarLoanTerm = CShort(IIf(IsDBNull(.Item("LoanTerm")), 0, .Item("LoanTerm"))) 'Added on 19Aug2009
                mvarLoanScheme = CShort(IIf(IsDBNull(.Item("LoanScheme")), 0, .Item("LoanScheme"))) 'Added on 27Oct2009
                mvarLoanCategory = CShort(IIf(IsDBNull(.Item("LoanCategory")), 0, .Item("LoanCategory")))
                mvarLoanClassification = CShort(IIf(IsDBNull(.Item("LoanClassification")), 0, .Item("LoanClassification")))
                'End here
                'Added on 16Jan2009
                mvarBondCode = CInt(IIf(IsDBNull(.Item("BondCode")), 0, .Item("BondCode")))
                'End here
                'Added on 08Oct2009
                mvarSubsidyApplicable = CShort(IIf(IsDBNull(.Item("SubsidyApplicable")), 0, .Item("SubsidyApplicable")))
                ' CheckSubsidyInIntCalc is a Short code read alongside SubsidyApplicable.
                mvarCheckSubsidyInIntCalc = CShort(IIf(IsDBNull(.Item("CheckSubsidyInIntCalc")), 0, .Item("CheckSubsidyInIntCalc")))
                'End here
                'Added on 27Oct2009
                mvarSecurityType = CShort(IIf(IsDBNull(.Item("SecurityType")), 0, .Item("SecurityType")))
                ' In this group, LmtAmtForInt and PerForLimitIntCalc keep their decimals through
                ' CDec, Creditline is an Integer, DailyWithLimit and WeeklyWithLimit are Decimal,
                ' and the rest are Short codes.
                mvarCollateralReq = CShort(IIf(IsDBNull(.Item("CollateralReq")), 0, .Item("CollateralReq")))
                mvarCalcIntOnLimit = CShort(IIf(IsDBNull(.Item("CalcIntOnLimit")), 0, .Item("CalcIntOnLimit")))
                mvarLmtAmtForInt = CDec(IIf(IsDBNull(.Item("LmtAmtForInt")), 0, .Item("LmtAmtForInt")))
                mvarPerForLimitIntCalc = CDec(IIf(IsDBNull(.Item("PerForLimitIntCalc")), 0, .Item("PerForLimitIntCalc")))
                mvarIntOnPartyQtr = CShort(IIf(IsDBNull(.Item("IntOnPartyQtr")), 0, .Item("IntOnPartyQtr")))
                mvarCalIntAtMonthEnd = CShort(IIf(IsDBNull(.Item("CalIntAtMonthEnd")), 0, .Item("CalIntAtMonthEnd")))
                mvarBankingMethod = CShort(IIf(IsDBNull(.Item("BankingMethod")), 0, .Item("BankingMethod")))
                mvarCreditline = CInt(IIf(IsDBNull(.Item("Creditline")), 0, .Item("Creditline")))
                mvarLoanRefNoAllow = CShort(IIf(IsDBNull(.Item("LoanRefNoAllow")), 0, .Item("LoanRefNoAllow")))
                mvarintgracePeriod = CShort(IIf(IsDBNull(.Item("intgracePeriod")), 0, .Item("intgracePeriod")))
                mvarODIntOnDeposit = CShort(IIf(IsDBNull(.Item("ODIntOnDeposit")), 0, .Item("ODIntOnDeposit")))
                mvarDailyWithLimit = CDec(IIf(IsDBNull(.Item("DailyWithLimit")), 0, .Item("DailyWithLimit")))
                mvarWeeklyWithLimit = CDec(IIf(IsDBNull(.Item("WeeklyWithLimit")), 0, .Item("WeeklyWithLimit")))
                mvarPrematureRateForRD = CShort(IIf(IsDBNull(.Item("PrematureRateForRD")), 0, .Item("PrematureRateForRD")))
                mvarRDIntOnEntirePeriod = CShort(IIf(IsDBNull(.Item("RDIntOnEntirePeriod")), 0, .Item("RDIntOnEntirePeriod")))
                mvarFDODAcWithoutLimit = CShort(IIf(IsDBNull(.Item("FDODAcWithoutLimit")), 0, .Item("FDODAcWithoutLimit")))
                ' The member mVarODMargin is filled from the column MARGIN, whose name does not
                ' follow the member name; because matching ignores case, the column may also be
                ' spelled Margin.
                mVarODMargin = CDec(IIf(IsDBNull(.Item("MARGIN")), 0, .Item("MARGIN")))
                mVarDoNotCalcPenalOnOverdrawn = CShort(IIf(IsDBNull(.Item("DoNotCalcPenalOnOverdrawn")), 0, .Item("DoNotCalcPenalOnOverdrawn")))

                ' AcOpenType and IsBorrowerType are Short, BorrowerAcType an Integer and RBIGLAcNo
                ' a Double ledger number.
                mvarAcOpenType = CShort(IIf(IsDBNull(.Item("AcOpenType")), 0, .Item("AcOpenType")))
                mvarIsBorrowerType = CShort(IIf(IsDBNull(.Item("IsBorrowerType")), 0, .Item("IsBorrowerType")))
                mvarBorrowerAcType = CInt(IIf(IsDBNull(.Item("BorrowerAcType")), 0, .Item("BorrowerAcType")))
                mvarRBIGLAcNo = CDbl(IIf(IsDBNull(.Item("RBIGLAcNo")), 0, .Item("RBIGLAcNo")))

                'End here
                'Added on 24Nov2010
                mvarLimitGracePeriod = CShort(IIf(IsDBNull(.Item("LimitGracePeriod")), 0, .Item("LimitGracePeriod")))
                'end of code added on 24Nov2010

                'Added on 16Dec2010
                mvarMaxNoofInst = CInt(IIf(IsDBNull(.Item("MaxNoofInst")), 0, .Item("MaxNoofInst")))
                ' MinNoofInst and MaxNoofInst are both read as Integer, so installment counts
                ' above the Short range are accepted.
                mvarMinNoofInst = CInt(IIf(IsDBNull(.Item("MinNoofInst")), 0, .Item("MinNoofInst")))
                'End of code added on 16Dec2010

                'Added on 04Jan2011
                mvarGenerateInt7RecPayVch = CByte(IIf(IsDBNull(.Item("GenerateInt7RecPayVch")), 0, .Item("GenerateInt7RecPayVch")))
                'End here
                'Added on 06Jan2011
                mvarChargesReceivableAcno = CDbl(IIf(IsDBNull(.Item("ChargesReceivableAcno")), 0, .Item("ChargesReceivableAcno")))
                ' The charges-payable, NPA-receivable and NPA-payable ledger numbers are Double, 0
                ' when NULL.
                mvarChargesPayableAcno = CDbl(IIf(IsDBNull(.Item("ChargesPayableAcno")), 0, .Item("ChargesPayableAcno")))
                mvarNPAReceivable = CDbl(IIf(IsDBNull(.Item("NPAReceivable")), 0, .Item("NPAReceivable")))
                mvarNPAPayable = CDbl(IIf(IsDBNull(.Item("NPAPayable")), 0, .Item("NPAPayable")))
                'End here

                Me.mvarIsDirectSociety = CShort(IIf(IsDBNull(.Item("IsDirectSociety")), 0, .Item("IsDirectSociety")))

                ' MemberDividendGLAcNo is a Double ledger number, 0 when NULL.
                mvarMemberDividendGLAcNo = CDbl(IIf(IsDBNull(.Item("MemberDividendGLAcNo")), 0, .Item("MemberDividendGLAcNo"))) 'Added on 18Aug2011

                ' mvarApplyIntAtTran is filled from the column AppIntAtTran; the two names differ,
                ' so a rename must change this line.
                mvarApplyIntAtTran = CShort(IIf(IsDBNull(.Item("AppIntAtTran")), 0, .Item("AppIntAtTran"))) 'Added on 31Dec2012

                mvarInsuranceChgReceivableAcno = CDbl(IIf(IsDBNull(.Item("InsuranceChgReceivableAcno")), 0, .Item("InsuranceChgReceivableAcno"))) 'Added on 31Dec2012
                mvarInsuranceChgPaybleAcno = CDbl(IIf(IsDBNull(.Item("InsuranceChgPaybleAcno")), 0, .Item("InsuranceChgPaybleAcno"))) 'Added on 14May2013

                ' IsNPAExempted and NPAExumptedPeriod are plain numbers, while LoanPurpose between
                ' them is cast to an enum.
                IsNPAExempted = CShort(IIf(IsDBNull(.Item("IsNPAExempted")), 0, .Item("IsNPAExempted")))
                ' LoanPurpose passes through CShort before the cast to EnumClass.LoanPurpose. A
                ' stored value outside the Short range fails with an overflow before the cast is
                ' reached, and an undefined code is kept without any check.
                LoanPurpose = CType(CShort(IIf(IsDBNull(.Item("LoanPurpose")), 0, .Item("LoanPurpose"))), EnumClass.LoanPurpose)
                NPAExumptedPeriod = CInt(IIf(IsDBNull(.Item("NPAExumptedPeriod")), 0, .Item("NPAExumptedPeriod")))


                ' PenalIntPayableAccount and PenalIntReceivableGLAcno are Double ledger numbers,
                ' and the two mobile-alert amounts after them are Decimal.
                Me.PenalIntPayableAccount = CDbl(IIf(IsDBNull(.Item("PenalIntPayableAccount")), 0, .Item("PenalIntPayableAccount")))
                Me.PenalIntReceivableGLAcno = CDbl(IIf(IsDBNull(.Item("PenalIntReceivableGLAcno")), 0, .Item("PenalIntReceivableGLAcno")))
                Me.TrnAmtForMobileAlert = CDec(IIf(IsDBNull(.Item("TrnAmtForMobileAlert")), 0, .Item("TrnAmtForMobileAlert")))
                Me.TrnAmtForMobileAlertCr = CDec(IIf(IsDBNull(.Item("TrnAmtForMobileAlertCr")), 0, .Item("TrnAmtForMobileAlertCr")))

                ' UnClaimedPeriod is read with CDbl, unlike the Short and Integer periods above,
                ' so a fractional period keeps its fraction.
                Me.UnClaimedPeriod = CDbl(IIf(IsDBNull(.Item("UnClaimedPeriod")), 0, .Item("UnClaimedPeriod")))
                Me.AcOpenWithoutKYC = CShort(IIf(IsDBNull(.Item("AcOpenWithoutKYC")), 0, .Item("AcOpenWithoutKYC")))

                ' The balance cap, the monthly Cr cap and the mobile-alert minimum balance are
                ' Decimal amounts; a NULL gives 0.
                Me.MaxBalanceLmt = CDec(IIf(IsDBNull(.Item("MaxBalanceLmt")), 0, .Item("MaxBalanceLmt")))
                Me.MaxCrLimitPerMonth = CDec(IIf(IsDBNull(.Item("MaxCrLimitPerMonth")), 0, .Item("MaxCrLimitPerMonth")))
                Me.MinBalForMobileAlert = CDec(IIf(IsDBNull(.Item("MinBalForMobileAlert")), 0, .Item("MinBalForMobileAlert")))
                Me.CheckTurnOverForDrIntCalc = CInt(IIf(IsDBNull(.Item("CheckTurnOverForDrIntCalc")), 0, .Item("CheckTurnOverForDrIntCalc")))

                ' InterestAfterPeriodMonth is an Integer, OtherPrimarySecReq a Short code and
                ' PanLimitForDay a Decimal amount.
                Me.InterestAfterPeriodMonth = CInt(IIf(IsDBNull(.Item("InterestAfterPeriodMonth")), 0, .Item("InterestAfterPeriodMonth")))
                Me.OtherPrimarySecReq = CShort(IIf(IsDBNull(.Item("OtherPrimarySecReq")), 0, .Item("OtherPrimarySecReq")))
                Me.PanLimitForDay = CDec(IIf(IsDBNull(.Item("PanLimitForDay")), 0, .Item("PanLimitForDay")))
                Me.IntOnEMIBasis = CShort(IIf(IsDBNull(.Item("IntOnEMIBasis")), 0, .Item("IntOnEMIBasis")))
                ' SecurityAuctionGL is read with CLng, so, unlike the Double ledger numbers
                ' elsewhere, any fraction in the stored value is rounded away.
                Me.SecurityAuctionGL = CLng(IIf(IsDBNull(.Item("SecurityAuctionGL")), 0, .Item("SecurityAuctionGL")))
                Me.SuretyDetailRequire = CShort(IIf(IsDBNull(.Item("SuretyDetailRequire")), 0, .Item("SuretyDetailRequire")))
                ' The member IsUnAuthoTrnAmtchecknotReqInBal is filled from the column
                ' UnAuthoTrnAmtchecknotReqInBal, which lacks the Is prefix, and CByte limits the
                ' value to 0 to 255.
                Me.IsUnAuthoTrnAmtchecknotReqInBal = CByte(IIf(IsDBNull(.Item("UnAuthoTrnAmtchecknotReqInBal")), 0, .Item("UnAuthoTrnAmtchecknotReqInBal")))
                Me.CalcIntOnValDate = CShort(IIf(IsDBNull(.Item("CalcIntOnValDate")), 0, .Item("CalcIntOnValDate")))
                Me.AllowATM = CShort(IIf(IsDBNull(.Item("AllowATM")), 0, .Item("AllowATM")))
                ' tdspaybleglreverse is also read with CLng, so its stored value must fit the Long
                ' range.
                Me.tdspaybleglreverse = CLng(IIf(IsDBNull(.Item("tdspaybleglreverse")), 0, .Item("tdspaybleglreverse")))
                Me.PANNoRequired = CShort(IIf(IsDBNull(.Item("PANNoRequired")), 0, .Item("PANNoRequired")))
                Me.calculatedailyproduct = CShort(IIf(IsDBNull(.Item("calculatedailyproduct")), 0, .Item("calculatedailyproduct")))
                ' ThanksLetterAckReq uses CByte like the other byte flags, so it must lie between
                ' 0 and 255.
                Me.ThanksLetterAckReq = CByte(IIf(IsDBNull(.Item("ThanksLetterAckReq")), 0, .Item("ThanksLetterAckReq")))

                Me.MaxDepLimitForMinor = CDec(IIf(IsDBNull(.Item("MaxDepLimitForMinor")), 0, .Item("MaxDepLimitForMinor")))
                ' AllowedCustomerType is kept as text; a NULL gives an empty string, which this
                ' routine does not distinguish from a stored blank.
                Me.AllowedCustomerType = CStr(IIf(IsDBNull(.Item("AllowedCustomerType")), "", .Item("AllowedCustomerType")))

                Me.AcOpeningThroughCAMS = CShort(IIf(IsDBNull(.Item("AcOpeningThroughCAMS")), 0, .Item("AcOpeningThroughCAMS")))

                Me.NoOfWithPerMonth = CShort(IIf(IsDBNull(.Item("NoOfWithPerMonth")), 0, .Item("NoOfWithPerMonth")))

                ' DisAcNoByUser is another CByte flag, limited to 0 to 255.
                Me.DisAcNoByUser = CByte(IIf(IsDBNull(.Item("DisAcNoByUser")), 0, .Item("DisAcNoByUser")))

                ' SubsidyGLAccount is a Double ledger number, and SubsidyAcType and CheckIBLimit
                ' are Short codes.
                Me.SubsidyGLAccount = CDbl(IIf(IsDBNull(.Item("SubsidyGLAccount")), 0, .Item("SubsidyGLAccount")))
                Me.SubsidyAcType = CShort(IIf(IsDBNull(.Item("SubsidyAcType")), 0, .Item("SubsidyAcType")))
                Me.CheckIBLimit = CShort(IIf(IsDBNull(.Item("CheckIBLimit")), 0, .Item("CheckIBLimit")))

                ' The IB settings pair each Short receive code with a Decimal limit: IBCashRec
                ' with IBCashLimit, IBClgRec with IBClgLimit and IBTrfRec with IBTrfLimit;
                ' IBPeriod is a Short on its own.
                Me.IBPeriod = CShort(IIf(IsDBNull(.Item("IBPeriod")), 0, .Item("IBPeriod")))
                Me.IBCashRec = CShort(IIf(IsDBNull(.Item("IBCashRec")), 0, .Item("IBCashRec")))
                Me.IBCashLimit = CDec(IIf(IsDBNull(.Item("IBCashLimit")), 0, .Item("IBCashLimit")))
                Me.IBClgRec = CShort(IIf(IsDBNull(.Item("IBClgRec")), 0, .Item("IBClgRec")))
                Me.IBClgLimit = CDec(IIf(IsDBNull(.Item("IBClgLimit")), 0, .Item("IBClgLimit")))
                Me.IBTrfRec = CShort(IIf(IsDBNull(.Item("IBTrfRec")), 0, .Item("IBTrfRec")))
                Me.IBTrfLimit = CDec(IIf(IsDBNull(.Item("IBTrfLimit")), 0, .Item("IBTrfLimit")))

                ' PreRateSelNotReq and AllowedToOpenOnlyOneAc are Short flags, 0 when NULL.
                Me.PreRateSelNotReq = CShort(IIf(IsDBNull(.Item("PreRateSelNotReq")), 0, .Item("PreRateSelNotReq")))
                Me.AllowedToOpenOnlyOneAc = CShort(IIf(IsDBNull(.Item("AllowedToOpenOnlyOneAc")), 0, .Item("AllowedToOpenOnlyOneAc")))

                ' FDRenewalRequestAllowed and InMultipleOfInstAmt are also Short codes.
                Me.FDRenewalRequestAllowed = CShort(IIf(IsDBNull(.Item("FDRenewalRequestAllowed")), 0, .Item("FDRenewalRequestAllowed")))
                Me.InMultipleOfInstAmt = CShort(IIf(IsDBNull(.Item("InMultipleOfInstAmt")), 0, .Item("InMultipleOfInstAmt")))


                ' ChqpgList is the one value with a fallback instead of a fixed default: when the
                ' account-type cell is NULL, the list is taken from the bank parameters.
                If IsDBNull(.Item("ChqpgList")) Then

                    ' A new bBankParameters object is created on each call here. Concatenating
                    ' with an empty string turns a Nothing result into an empty string, so Trim
                    ' never runs on Nothing. Trim then removes pipe characters only at the two
                    ' ends: |10|25| becomes 10|25, and the inner separator stays.
                    Me.ChqpgList = (New bBankParameters().GetChequeBookPagesList() & "").Trim(CChar("|"))

                Else

                    ' The stored list is trimmed the same way, so 20|50| is kept as 20|50;
                    ' ToString already yields a String, which CStr leaves unchanged.
                    Me.ChqpgList = CStr(.Item("ChqpgList").ToString).Trim(CChar("|"))

                End If

                ' IslamicBankingSubType is the last member filled and gets 0 when NULL; every
                ' member above has already been set by the time this line runs.
                Me.IslamicBankingSubType = CShort(IIf(IsDBNull(.Item("IslamicBankingSubType")), 0, .Item("IslamicBankingSubType")))


            End With
        End If
    End Sub

#End Region


   End Class
