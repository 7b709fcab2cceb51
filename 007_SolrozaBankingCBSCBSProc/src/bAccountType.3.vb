' Copies the account type's in-memory settings into the first row of rsMain, so that the row holds
' the object's current values. FillRs is the only method here. It does nothing when rsMain is
' missing or has no rows. Otherwise it writes each column by name. Most values go through IIf,
' which turns a value treated as empty into DBNull.Value. Some values are assigned directly, so a
' zero, False or empty string is stored as that value. The method only changes the in-memory row
' and never touches the database itself.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.DAO


Partial Public Class bAccountType
    Inherits BusinessCommon
    Implements IDisposable
    '================================================================================
    'User Defined Sub and Functions                                                
    '================================================================================

    Private Sub FillRs()
        ' When rsMain is Nothing the method returns silently. The caller gets no error and no sign
        ' that nothing was copied.
        If Not IsNothing(rsMain) Then
            ' Rows.Count cannot be negative, so this exits only when the table is empty. Row 0 is
            ' the only row this method ever writes, and any further rows keep their values.
            If rsMain.Rows.Count <= 0 Then Exit Sub
            ' Each assignment inside this block goes through DataRow.Item by column name. An
            ' Unchanged row becomes Modified on the first write. If a column name is not in the
            ' table, an ArgumentException stops the method partway, and the columns already
            ' written keep their new values.
            With rsMain.Rows(0)
                ' Under Option Strict Off, comparing with Nothing compares against the type's
                ' default value. For example, if BaseType is numeric and 0, the test is True and
                ' the column gets DBNull.Value, while 3 is written as 3. So a real zero cannot be
                ' stored through this mapping.
                .Item("BaseType") = IIf(BaseType = Nothing, DBNull.Value, BaseType)
                ' VB treats a Nothing string as equal to "". Both cases therefore become DBNull,
                ' while a string of spaces is stored as it is.
                .Item("AccountName") = IIf(AccountName = "", DBNull.Value, AccountName)
                .Item("AlphaCode") = IIf(AlphaCode = "", DBNull.Value, AlphaCode)
                ' The GL account columns use the same rule. An account number of 0 is treated as
                ' no account and stored as DBNull, so reading the row back cannot tell "0" from
                ' "not set".
                .Item("InterestPaidAccount") = IIf(InterestPaidAccount = Nothing, DBNull.Value, InterestPaidAccount)
                .Item("InterestReceivedAccount") = IIf(InterestReceivedAccount = Nothing, DBNull.Value, InterestReceivedAccount)
                .Item("AgainstClgInterestAccount") = IIf(AgainstClgInterestAccount = Nothing, DBNull.Value, AgainstClgInterestAccount)
                .Item("PenalInterestAccount") = IIf(PenalInterestAccount = Nothing, DBNull.Value, PenalInterestAccount)
                ' The period columns follow the same pattern. A period of 0 is indistinguishable
                ' from an unset period once written, because both become DBNull.
                .Item("NewAccountPeriod") = IIf(NewAccountPeriod = Nothing, DBNull.Value, NewAccountPeriod)
                .Item("InoperativePeriod") = IIf(InoperativePeriod = Nothing, DBNull.Value, InoperativePeriod)
                .Item("DormentPeriod") = IIf(DormentPeriod = Nothing, DBNull.Value, DormentPeriod)
                ' Column names must match the table as written, including spellings such as
                ' AcountClosingPeriod. Renaming either the property or the column without the
                ' other makes this line throw.
                .Item("AcountClosingPeriod") = IIf(AcountClosingPeriod = Nothing, DBNull.Value, AcountClosingPeriod)
                .Item("AccountClosingChargesAccount") = IIf(AccountClosingChargesAccount = Nothing, DBNull.Value, AccountClosingChargesAccount)
                ' The column name differs from the property only in letter case. DataRow lookup by
                ' name falls back to a case-insensitive match when there is no exact one, so this
                ' resolves as long as the table has no two columns differing only in case.
                .Item("GLaccountnumber") = IIf(GLAccountNumber = Nothing, DBNull.Value, GLAccountNumber)
                .Item("InterestPayableAccount") = IIf(InterestPayableAccount = Nothing, DBNull.Value, InterestPayableAccount)
                .Item("ChargeReceivedAccount") = IIf(ChargeReceivedAccount = Nothing, DBNull.Value, ChargeReceivedAccount)
                .Item("StoppayChargesAccount") = IIf(StoppayChargesAccount = Nothing, DBNull.Value, StoppayChargesAccount)
                .Item("ChequeIssuedChargesAccount") = IIf(ChequeIssuedChargesAccount = Nothing, DBNull.Value, ChequeIssuedChargesAccount)
                .Item("StatementChargeAccount") = IIf(StatementChargeAccount = Nothing, DBNull.Value, StatementChargeAccount)
                .Item("SchemeNature") = IIf(SchemeNature = "", DBNull.Value, SchemeNature)
                ' This value is assigned without IIf. Its default value is stored as-is rather
                ' than converted to DBNull, unlike its neighbours.
                .Item("CummulativeNoncummulative") = CummulativeNoncummulative
                .Item("InterestRest") = IIf(InterestRest = Nothing, DBNull.Value, InterestRest)
                .Item("InterestApplicationProvision") = IIf(InterestApplicationProvision = Nothing, DBNull.Value, InterestApplicationProvision)
                .Item("CalculateTDS") = IIf(CalculateTDS = Nothing, DBNull.Value, CalculateTDS)
                .Item("TDSPayableGLAccount") = IIf(TDSPayableGLAccount = Nothing, DBNull.Value, TDSPayableGLAccount)
                .Item("TDSMaturityCalculation") = IIf(TDSMaturityCalculation = Nothing, DBNull.Value, TDSMaturityCalculation)
                ' DepositPeriodUnit is tested against "" like the other text columns. An empty or
                ' Nothing unit becomes DBNull.
                .Item("DepositPeriodUnit") = IIf(DepositPeriodUnit = "", DBNull.Value, DepositPeriodUnit)
                .Item("MinimumPeriod") = IIf(MinimumPeriod = Nothing, DBNull.Value, MinimumPeriod)
                .Item("MaximumPeriod") = IIf(MaximumPeriod = Nothing, DBNull.Value, MaximumPeriod)
                .Item("InStepOfPeriod") = IIf(InStepOfPeriod = Nothing, DBNull.Value, InStepOfPeriod)
                .Item("MinimumAmount") = IIf(MinimumAmount = Nothing, DBNull.Value, MinimumAmount)
                .Item("MaximumAmount") = IIf(MaximumAmount = Nothing, DBNull.Value, MaximumAmount)
                .Item("MultipleOfAmount") = IIf(MultipleOfAmount = Nothing, DBNull.Value, MultipleOfAmount)
                .Item("CalculateMaturityAmount") = IIf(CalculateMaturityAmount = Nothing, DBNull.Value, CalculateMaturityAmount)
                ' This is assigned directly, so a zero or False round-off setting reaches the
                ' column unchanged instead of becoming DBNull.
                .Item("MaturityAmountRoundOff") = MaturityAmountRoundOff
                .Item("OverdueDays") = IIf(OverdueDays = Nothing, DBNull.Value, OverdueDays)
                .Item("OverdueGLAccount") = IIf(OverdueGLAccount = Nothing, DBNull.Value, OverdueGLAccount)
                .Item("OverdueIntGLAccount") = IIf(OverdueIntGLAccount = Nothing, DBNull.Value, OverdueIntGLAccount)
                .Item("ProvisionOfIntOnOverdue") = IIf(ProvisionOfIntOnOverdue = Nothing, DBNull.Value, ProvisionOfIntOnOverdue)
                .Item("IntProvisionRateOldNew") = IIf(IntProvisionRateOldNew = Nothing, DBNull.Value, IntProvisionRateOldNew)
                .Item("OverdueIntGLProvision") = IIf(OverdueIntGLProvision = Nothing, DBNull.Value, OverdueIntGLProvision)
                .Item("NoticeToBeSent") = IIf(NoticeToBeSent = Nothing, DBNull.Value, NoticeToBeSent)
                ' The five FD withdrawal slots are mapped one by one. A zero in slot 3 becomes
                ' DBNull without affecting slots 1, 2, 4 or 5. The mixed capitalisation of the
                ' column names is resolved by the row's name lookup.
                .Item("FDwithdrawalAfterThisMonth1") = IIf(FDwithdrawalAfterThisMonth1 = Nothing, DBNull.Value, FDwithdrawalAfterThisMonth1)
                .Item("FDwithdrawalAfterThisMonth2") = IIf(FDwithdrawalAfterThisMonth2 = Nothing, DBNull.Value, FDwithdrawalAfterThisMonth2)
                .Item("FDWithdrawalAfterThisMonth3") = IIf(FDWithdrawalAfterThisMonth3 = Nothing, DBNull.Value, FDWithdrawalAfterThisMonth3)
                .Item("FDwithdrawalAfterThisMonth4") = IIf(FDwithdrawalAfterThisMonth4 = Nothing, DBNull.Value, FDwithdrawalAfterThisMonth4)
                .Item("FDWithdrawalAfterThisMonth5") = IIf(FDWithdrawalAfterThisMonth5 = Nothing, DBNull.Value, FDWithdrawalAfterThisMonth5)
                ' The maximum withdrawal amounts pair with the month slots above by number. Each
                ' amount of 0 is written as DBNull on its own.
                .Item("MaxWithdrawalAmount1") = IIf(MaxWithdrawalAmount1 = Nothing, DBNull.Value, MaxWithdrawalAmount1)
                .Item("MaxWithdrawalAmount2") = IIf(MaxWithdrawalAmount2 = Nothing, DBNull.Value, MaxWithdrawalAmount2)
                .Item("MaxWithdrawalAmount3") = IIf(MaxWithdrawalAmount3 = Nothing, DBNull.Value, MaxWithdrawalAmount3)
                .Item("MaxWithdrawalAmount4") = IIf(MaxWithdrawalAmount4 = Nothing, DBNull.Value, MaxWithdrawalAmount4)
                .Item("MaxWithdrawalAmount5") = IIf(MaxWithdrawalAmount5 = Nothing, DBNull.Value, MaxWithdrawalAmount5)
                .Item("WithdrawalWithInterest") = IIf(WithdrawalWithInterest = Nothing, DBNull.Value, WithdrawalWithInterest)
                .Item("ExtensionAllows") = IIf(ExtensionAllows = Nothing, DBNull.Value, ExtensionAllows)
                .Item("ConversionAllows") = IIf(ConversionAllows = Nothing, DBNull.Value, ConversionAllows)
                .Item("AutoPaymentofLien") = IIf(AutoPaymentofLien = Nothing, DBNull.Value, AutoPaymentofLien)
                .Item("RenewDepositAfterMaturity") = IIf(RenewDepositAfterMaturity = Nothing, DBNull.Value, RenewDepositAfterMaturity)
                .Item("MinDaysAfterRenewal") = IIf(MinDaysAfterRenewal = Nothing, DBNull.Value, MinDaysAfterRenewal)
                .Item("MinDaysPrematuredWithdrawl") = IIf(MinDaysPrematuredWithdrawl = Nothing, DBNull.Value, MinDaysPrematuredWithdrawl)
                .Item("NoofAutomaticRenewal") = IIf(NoofAutomaticRenewal = Nothing, DBNull.Value, NoofAutomaticRenewal)
                .Item("TotalRenewalPeriodNotMoreThan") = IIf(TotalRenewalPeriodNotMoreThan = Nothing, DBNull.Value, TotalRenewalPeriodNotMoreThan)
                .Item("AutoTransferFromSBToFD") = IIf(AutoTransferFromSBToFD = Nothing, DBNull.Value, AutoTransferFromSBToFD)
                .Item("AutoOpeningFromFDToOD") = IIf(AutoOpeningFromFDToOD = Nothing, DBNull.Value, AutoOpeningFromFDToOD)
                .Item("AutoTransferFromRDToFd") = IIf(AutoTransferFromRDToFd = Nothing, DBNull.Value, AutoTransferFromRDToFd)
                .Item("ReceiptIssue") = IIf(ReceiptIssue = Nothing, DBNull.Value, ReceiptIssue)
                .Item("ReceiptPrinting") = IIf(ReceiptPrinting = Nothing, DBNull.Value, ReceiptPrinting)
                .Item("ReceiptAlphaCode") = IIf(ReceiptAlphaCode = "", DBNull.Value, ReceiptAlphaCode)
                .Item("ReceiptGLAccountNo") = IIf(ReceiptGLAccountNo = Nothing, DBNull.Value, ReceiptGLAccountNo)
                .Item("LateInstallmentCutOffDays") = IIf(LateInstallmentCutOffDays = Nothing, DBNull.Value, LateInstallmentCutOffDays)
                .Item("LateInstallmentPenalPattern") = IIf(LateInstallmentPenalPattern = Nothing, DBNull.Value, LateInstallmentPenalPattern)
                ' The column is MatDaysAfterLastInst, but the value comes from
                ' MaturityDaysAfterLastInstallment. The two names must be kept in step by hand.
                .Item("MatDaysAfterLastInst") = IIf(MaturityDaysAfterLastInstallment = Nothing, DBNull.Value, MaturityDaysAfterLastInstallment)
                .Item("MaxInstallmentForInterest") = IIf(MaxInstallmentForInterest = Nothing, DBNull.Value, MaxInstallmentForInterest)
                .Item("MaxAmountForInterest") = IIf(MaxAmountForInterest = Nothing, DBNull.Value, MaxAmountForInterest)
                .Item("InstallmentChangePeriod1") = IIf(InstallmentChangePeriod1 = Nothing, DBNull.Value, InstallmentChangePeriod1)
                .Item("InstallmentChangePeriod2") = IIf(InstallmentChangePeriod2 = Nothing, DBNull.Value, InstallmentChangePeriod2)
                .Item("InstallmentChangePeriod3") = IIf(InstallmentChangePeriod3 = Nothing, DBNull.Value, InstallmentChangePeriod3)
                .Item("InstallmentChangePeriod4") = IIf(InstallmentChangePeriod4 = Nothing, DBNull.Value, InstallmentChangePeriod4)
                .Item("InstallmentChangePeriod5") = IIf(InstallmentChangePeriod5 = Nothing, DBNull.Value, InstallmentChangePeriod5)
                .Item("InstallmentIncreaseDescrese") = IIf(InstallmentIncreaseDescrese = Nothing, DBNull.Value, InstallmentIncreaseDescrese)
                .Item("YearCompleteAmount") = IIf(YearCompleteAmount = Nothing, DBNull.Value, YearCompleteAmount)
                .Item("TruncateMaturityPeriod") = IIf(TruncateMaturityPeriod = Nothing, DBNull.Value, TruncateMaturityPeriod)
                .Item("TreatFDAfterRD") = IIf(TreatFDAfterRD = Nothing, DBNull.Value, TreatFDAfterRD)
                .Item("InterestTypeCumNcm") = IIf(InterestTypeCumNcm = Nothing, DBNull.Value, InterestTypeCumNcm)
                .Item("ChangeComputerValue") = IIf(ChangeComputerValue = Nothing, DBNull.Value, ChangeComputerValue)
                .Item("ChangeDepositPeriod") = IIf(ChangeDepositPeriod = Nothing, DBNull.Value, ChangeDepositPeriod)
                .Item("ChangeInterestDetail") = IIf(ChangeInterestDetail = Nothing, DBNull.Value, ChangeInterestDetail)
                ' Dates use IsDateNull instead of a comparison with Nothing. Whatever that helper
                ' reports as empty is written as DBNull, and any other date is stored as given.
                ' The same test guards NpaCalculationDate and LastFwdIntChqDate below.
                .Item("StartingFromDate") = IIf(IsDateNull(StartingFromDate), DBNull.Value, StartingFromDate)
                .Item("EndingDate") = IIf(IsDateNull(EndingDate), DBNull.Value, EndingDate)
                .Item("MinOfInstallmentWithdrawal") = IIf(MinOfInstallmentWithdrawal = Nothing, DBNull.Value, MinOfInstallmentWithdrawal)
                .Item("MultipleOfInstallment") = IIf(MultipleOfInstallment = Nothing, DBNull.Value, MultipleOfInstallment)
                .Item("MaxOfInstallmentWithdrawal") = IIf(MaxOfInstallmentWithdrawal = Nothing, DBNull.Value, MaxOfInstallmentWithdrawal)
                ' The RD withdrawal month slots mirror the FD slots. Each is mapped separately, so
                ' gaps become DBNull.
                .Item("RDwithdrawalAfterThisMonth1") = IIf(RDwithdrawalAfterThisMonth1 = Nothing, DBNull.Value, RDwithdrawalAfterThisMonth1)
                .Item("RDwithdrawalAfterThisMonth2") = IIf(RDwithdrawalAfterThisMonth2 = Nothing, DBNull.Value, RDwithdrawalAfterThisMonth2)
                .Item("RDwithdrawalAfterThisMonth3") = IIf(RDwithdrawalAfterThisMonth3 = Nothing, DBNull.Value, RDwithdrawalAfterThisMonth3)
                .Item("RDwithdrawalAfterThisMonth4") = IIf(RDwithdrawalAfterThisMonth4 = Nothing, DBNull.Value, RDwithdrawalAfterThisMonth4)
                .Item("RDwithdrawalAfterThisMonth5") = IIf(RDwithdrawalAfterThisMonth5 = Nothing, DBNull.Value, RDwithdrawalAfterThisMonth5)
                ' Installment limits pair with the RD month slots by number, each zero mapped to
                ' DBNull on its own.
                .Item("MaxWithdrawalInstallment1") = IIf(MaxWithdrawalInstallment1 = Nothing, DBNull.Value, MaxWithdrawalInstallment1)
                .Item("MaxWithdrawalInstallment2") = IIf(MaxWithdrawalInstallment2 = Nothing, DBNull.Value, MaxWithdrawalInstallment2)
                .Item("MaxWithdrawalInstallment3") = IIf(MaxWithdrawalInstallment3 = Nothing, DBNull.Value, MaxWithdrawalInstallment3)
                .Item("MaxWithdrawalInstallment4") = IIf(MaxWithdrawalInstallment4 = Nothing, DBNull.Value, MaxWithdrawalInstallment4)
                .Item("MaxWithdrawalInstallment5") = IIf(MaxWithdrawalInstallment5 = Nothing, DBNull.Value, MaxWithdrawalInstallment5)
                .Item("ContraGLAccount") = IIf(ContraGLAccount = Nothing, DBNull.Value, ContraGLAccount)
                .Item("ChargesCalculationAtAcClosing") = IIf(ChargesCalculationAtAcClosing = Nothing, DBNull.Value, ChargesCalculationAtAcClosing)
                .Item("CustodyCharges") = IIf(CustodyCharges = Nothing, DBNull.Value, CustodyCharges)
                .Item("AgClgOverDrawnChargesAccount") = IIf(AgClgOverDrawnChargesAccount = Nothing, DBNull.Value, AgClgOverDrawnChargesAccount)
                .Item("ChargesAmount") = IIf(ChargesAmount = Nothing, DBNull.Value, ChargesAmount)
                .Item("SilentIntGLPLVoucher") = IIf(SilentIntGLPLVoucher = Nothing, DBNull.Value, SilentIntGLPLVoucher)
                .Item("SilentIntGLAccount") = IIf(SilentIntGLAccount = Nothing, DBNull.Value, SilentIntGLAccount)
                .Item("SilentIntPLAccount") = IIf(SilentIntPLAccount = Nothing, DBNull.Value, SilentIntPLAccount)
                .Item("SilentIntPartyVchr") = IIf(SilentIntPartyVchr = Nothing, DBNull.Value, SilentIntPartyVchr)
                ' NoOfJointNames is written directly. A count of 0 is stored as 0, not DBNull.
                .Item("NoOfJointNames") = NoOfJointNames
                .Item("DrNPAInterest") = IIf(DrNPAInterest = Nothing, DBNull.Value, DrNPAInterest)
                .Item("CrNPAInterest") = IIf(CrNPAInterest = Nothing, DBNull.Value, CrNPAInterest)
                .Item("IsITaxInDrRate") = IIf(IsITaxInDrRate = Nothing, DBNull.Value, IsITaxInDrRate)
                .Item("IsITOnDrIntCombOrSep") = IIf(IsITOnDrIntCombOrSep = Nothing, DBNull.Value, IsITOnDrIntCombOrSep)
                .Item("TaxOnDrIntGLAc") = IIf(TaxOnDrIntGLAc = Nothing, DBNull.Value, TaxOnDrIntGLAc)
                '===========================================================
                .Item("DefStmtType") = IIf(DefStmtType = Nothing, DBNull.Value, DefStmtType)
                ' The statement settings continue the mapping by comparison with Nothing. If
                ' StatementAllowed or PassbookAllowed are Boolean, a False value is stored as
                ' DBNull rather than False.
                .Item("DefStmtFreq") = IIf(DefStmtFreq = Nothing, DBNull.Value, DefStmtFreq)
                .Item("StatementAllowed") = IIf(StatementAllowed = Nothing, DBNull.Value, StatementAllowed)
                .Item("PassbookAllowed") = IIf(PassbookAllowed = Nothing, DBNull.Value, PassbookAllowed)
                ' LoanRepPattern is checked against "", so it is handled as text. An empty pattern
                ' becomes DBNull.
                .Item("LoanRepPattern") = IIf(LoanRepPattern = "", DBNull.Value, LoanRepPattern)
                ' These two flags skip IIf. Unlike the flags above, their False or zero values are
                ' stored exactly.
                .Item("PatternMandatory") = PatternMandatory
                .Item("DrAllowedAfterInsExpired") = DrAllowedAfterInsExpired
                .Item("TurnNpaInterestProvisionCr") = IIf(TurnNpaInterestProvisionCr = Nothing, DBNull.Value, TurnNpaInterestProvisionCr)
                .Item("TurnNpaInterestProvisionDr") = IIf(TurnNpaInterestProvisionDr = Nothing, DBNull.Value, TurnNpaInterestProvisionDr)
                .Item("NpaPrincipalProvisionCr") = IIf(NpaPrincipalProvisionCr = Nothing, DBNull.Value, NpaPrincipalProvisionCr)
                .Item("NpaPrincipalProvisionDr") = IIf(NpaPrincipalProvisionDr = Nothing, DBNull.Value, NpaPrincipalProvisionDr)
                .Item("NpaInterestProvisionCr") = IIf(NpaInterestProvisionCr = Nothing, DBNull.Value, NpaInterestProvisionCr)
                .Item("NpaInterestProvisionDr") = IIf(NpaInterestProvisionDr = Nothing, DBNull.Value, NpaInterestProvisionDr)
                ' The NPA calculation date goes through IsDateNull, matching the start and end
                ' dates earlier.
                .Item("NpaCalculationDate") = IIf(IsDateNull(NpaCalculationDate), DBNull.Value, NpaCalculationDate)
                .Item("CrCashTrnsLimit") = IIf(CrCashTrnsLimit = Nothing, DBNull.Value, CrCashTrnsLimit)
                .Item("CrOtherLimit") = IIf(CrOtherLimit = Nothing, DBNull.Value, CrOtherLimit)
                .Item("DrCashTrnsLimit") = IIf(DrCashTrnsLimit = Nothing, DBNull.Value, DrCashTrnsLimit)
                .Item("DrOtherLimit") = IIf(DrOtherLimit = Nothing, DBNull.Value, DrOtherLimit)
                ' The three first-entry flags are written directly. If Boolean, they store False,
                ' while the matching minimum amounts below turn 0 into DBNull.
                .Item("FirstEntryCashAllowed") = FirstEntryCashAllowed
                .Item("FirstEntryClgAllowed") = FirstEntryClgAllowed
                .Item("FirstEntryTrfAllowed") = FirstEntryTrfAllowed
                .Item("MinFirstEntryCashAmt") = IIf(MinFirstEntryCashAmt = Nothing, DBNull.Value, MinFirstEntryCashAmt)
                .Item("MinFirstEntryClgAmt") = IIf(MinFirstEntryClgAmt = Nothing, DBNull.Value, MinFirstEntryClgAmt)
                .Item("MinFirstEntryTrfAmt") = IIf(MinFirstEntryTrfAmt = Nothing, DBNull.Value, MinFirstEntryTrfAmt)
                .Item("FirstTimeMinBalForFd") = IIf(FirstTimeMinBalForFd = Nothing, DBNull.Value, FirstTimeMinBalForFd)
                .Item("RegMinBalForFlexi") = IIf(RegMinBalForFlexi = Nothing, DBNull.Value, RegMinBalForFlexi)
                .Item("MinBalForRevFD") = IIf(MinBalForRevFD = Nothing, DBNull.Value, MinBalForRevFD)
                .Item("MultipleOfRevFD") = IIf(MultipleOfRevFD = Nothing, DBNull.Value, MultipleOfRevFD)
                .Item("RevSweepType") = IIf(RevSweepType = Nothing, DBNull.Value, RevSweepType)
                .Item("RevSweepCharges") = IIf(RevSweepCharges = Nothing, DBNull.Value, RevSweepCharges)
                .Item("SweepCharges") = IIf(SweepCharges = Nothing, DBNull.Value, SweepCharges)
                .Item("SweepAdvPrn") = IIf(SweepAdvPrn = Nothing, DBNull.Value, SweepAdvPrn)
                .Item("RevSweepAdvPrn") = IIf(RevSweepAdvPrn = Nothing, DBNull.Value, RevSweepAdvPrn)
                .Item("SweepPatNo") = IIf(SweepPatNo = Nothing, DBNull.Value, SweepPatNo)
                .Item("RenewFDAdvicePrint") = IIf(RenewFDAdvicePrint = Nothing, DBNull.Value, RenewFDAdvicePrint)
                .Item("RenewFDReceiptPrint") = IIf(RenewFDReceiptPrint = Nothing, DBNull.Value, RenewFDReceiptPrint)
                .Item("PrematureAllow") = IIf(PrematureAllow = Nothing, DBNull.Value, PrematureAllow)
                .Item("ForwardIntCheque") = IIf(ForwardIntCheque = Nothing, DBNull.Value, ForwardIntCheque)
                ' FDODDiffIntRate is assigned without mapping, so its default value is persisted
                ' into the row as-is.
                .Item("FDODDiffIntRate") = FDODDiffIntRate
                .Item("DayEndMinBal") = IIf(DayEndMinBal = Nothing, DBNull.Value, DayEndMinBal)
                .Item("DayEndMaxBal") = IIf(DayEndMaxBal = Nothing, DBNull.Value, DayEndMaxBal)
                ' YearDaysForIntCal is written directly. For example, 365 is stored as 365, and 0
                ' would be stored as 0 rather than DBNull.
                .Item("YearDaysForIntCal") = YearDaysForIntCal
                .Item("LastFwdIntChqDate") = IIf(IsDateNull(LastFwdIntChqDate), DBNull.Value, LastFwdIntChqDate)
                ' This line uses IsDBNull instead of a comparison with Nothing. Only a DBNull
                ' value is replaced, and it becomes 0, so this column never receives DBNull from
                ' here. A cheque number of 0 is written as 0.
                .Item("LastFwdIntChqNo") = IIf(IsDBNull(LastFwdIntChqNo), 0, LastFwdIntChqNo)
                ' A DBNull value is written as DBNull and anything else as itself. Unlike the
                ' lines using Nothing, a zero or False reaches these three columns unchanged.
                .Item("FwdIntChequeGLAC") = IIf(IsDBNull(FwdIntChequeGLAC), DBNull.Value, FwdIntChequeGLAC)
                .Item("IsFloatingFD") = IIf(IsDBNull(IsFloatingFD), DBNull.Value, IsFloatingFD)
                .Item("IsOpenEndedFD") = IIf(IsDBNull(IsOpenEndedFD), DBNull.Value, IsOpenEndedFD)
                ' From here most values are read from the class's own m and mvar fields rather
                ' than properties. The DBNull mapping is still applied to these limits.
                .Item("OffLineBankLimit") = IIf(mvarOffLineBankLimit = Nothing, DBNull.Value, mvarOffLineBankLimit)
                .Item("OffLineBranchLimit") = IIf(mvarOffLineBranchLimit = Nothing, DBNull.Value, mvarOffLineBranchLimit)
                .Item("ArbitrationCode") = IIf(mvarArbitrationCode = Nothing, DBNull.Value, mvarArbitrationCode)
                .Item("ArbitrationGLAcno") = IIf(mvarArbitrationGLAcno = Nothing, DBNull.Value, mvarArbitrationGLAcno)
                ' These two exchange-rate pattern values are assigned directly, so zeros are kept.
                .Item("ExRatePtnForRenew") = mvarExRatePtnForRenew
                .Item("DaysAllowedForExRatePtn") = mvarDaysAllowedForExRatePtn
                ' Both currency code columns use the "" test. A Nothing or empty code is stored as
                ' DBNull.
                .Item("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
                .Item("NostroGLAcno") = IIf(mvarNostroGLAcno = Nothing, DBNull.Value, mvarNostroGLAcno)
                ' SubTypeIND comes from mSubTypeIND, which uses the m prefix rather than mvar. It
                ' still maps a default value to DBNull.
                .Item("SubTypeIND") = IIf(mSubTypeIND = Nothing, DBNull.Value, mSubTypeIND)
                .Item("IBBeneficiaryAllowed") = IIf(mvarIBBeneficiaryAllowed = Nothing, DBNull.Value, mvarIBBeneficiaryAllowed)
                .Item("NetPinMinimumAmt") = IIf(mvarNetPinMinimumAmt = Nothing, DBNull.Value, mvarNetPinMinimumAmt)
                .Item("UnitsApplicable") = IIf(mvarUnitsApplicable = Nothing, DBNull.Value, mvarUnitsApplicable)
                .Item("AmountPerUnit") = IIf(mvarAmountPerUnit = Nothing, DBNull.Value, mvarAmountPerUnit)
                .Item("CurrencyForAmtPerUnit") = IIf(mvarCurrencyForAmtPerUnit = "", DBNull.Value, mvarCurrencyForAmtPerUnit)
                .Item("InterestReceivableGLAcno") = IIf(InterestReceivableGLAcno = Nothing, DBNull.Value, InterestReceivableGLAcno)
                ' The cheque book flag keeps the mapping, so an unset or False value lands as
                ' DBNull.
                .Item("CheqBkFacilityApplicable") = IIf(mvarCheqBkFacilityApplicable = Nothing, DBNull.Value, mvarCheqBkFacilityApplicable)

                .Item("CustEmailIDReqd") = IIf(mvarCustEmailIDReqd = Nothing, DBNull.Value, mvarCustEmailIDReqd)
                .Item("CustMobileNoReqd") = IIf(mvarCustMobileNoReqd = Nothing, DBNull.Value, mvarCustMobileNoReqd)
                ' A run of direct assignments starts here. Zeros, False and empty strings are
                ' stored as those values, and each column's DataType must accept the value or the
                ' assignment throws.
                .Item("NPAAcType") = mvarNPAAcType
                .Item("TaxRateOnDrInt") = mvarTaxRateOnDrInt
                .Item("ThirdPartyCrTrfAllow") = mvarThirdPartyCrTrfAllow
                .Item("ThirdPartyDrTrfAllow") = mvarThirdPartyDrTrfAllow
                .Item("OnLineAcOpenInd") = mvarOnLineAcOpenInd
                .Item("WrittenOfGLAcno") = mvarWrittenOfGLAcno
                ' The column MaxLimitAmount takes mvarMaxLimitAllowedPerAc. The names differ, so
                ' renaming either needs this line updated.
                .Item("MaxLimitAmount") = mvarMaxLimitAllowedPerAc
                .Item("AllowPartWithdrawal") = mvarAllowPartWithdrawal
                .Item("AllowFlexi") = mvarAllowFlexi
                ' The DBNull mapping resumes for the doubling, tripling, premature and loan
                ' classification settings. A default value in any of them becomes DBNull.
                .Item("SchemeIsOfDoublingNature") = IIf(mvarSchemeIsOfDoublingNature = Nothing, DBNull.Value, mvarSchemeIsOfDoublingNature)
                .Item("SchemeIsOfTriplingNature") = IIf(mvarSchemeIsOfTriplingNature = Nothing, DBNull.Value, mvarSchemeIsOfTriplingNature)
                .Item("PrematureCompounded") = IIf(mvarPrematureCompounded = Nothing, DBNull.Value, mvarPrematureCompounded)
                .Item("CalIntOnIntRest") = IIf(mvarCalIntOnIntRest = Nothing, DBNull.Value, mvarCalIntOnIntRest)
                .Item("LoanType") = IIf(mvarLoanType = Nothing, DBNull.Value, mvarLoanType)
                .Item("SocOrMemType") = IIf(mvarSocOrMemType = Nothing, DBNull.Value, mvarSocOrMemType)
                .Item("Loannature") = IIf(mvarLoannature = Nothing, DBNull.Value, mvarLoannature)
                .Item("Loansector") = IIf(mvarLoansector = Nothing, DBNull.Value, mvarLoansector)
                .Item("LoanTerm") = IIf(mvarLoanTerm = Nothing, DBNull.Value, mvarLoanTerm)
                .Item("LoanScheme") = IIf(mvarLoanScheme = Nothing, DBNull.Value, mvarLoanScheme)
                .Item("LoanCategory") = IIf(mvarLoanCategory = Nothing, DBNull.Value, mvarLoanCategory)
                .Item("LoanClassification") = IIf(mvarLoanClassification = Nothing, DBNull.Value, mvarLoanClassification)
                .Item("BondCode") = IIf(mvarBondCode = Nothing, DBNull.Value, mvarBondCode)
                .Item("SubsidyApplicable") = IIf(mvarSubsidyApplicable = Nothing, DBNull.Value, mvarSubsidyApplicable)
                .Item("CheckSubsidyInIntCalc") = IIf(mvarCheckSubsidyInIntCalc = Nothing, DBNull.Value, mvarCheckSubsidyInIntCalc)
                ' SecurityType breaks the mapped run and is stored directly, default value
                ' included.
                .Item("SecurityType") = mvarSecurityType
                .Item("CollateralReq") = IIf(mvarCollateralReq = Nothing, DBNull.Value, mvarCollateralReq)
                .Item("CalcIntOnLimit") = IIf(mvarCalcIntOnLimit = Nothing, DBNull.Value, mvarCalcIntOnLimit)
                .Item("LmtAmtForInt") = IIf(mvarLmtAmtForInt = Nothing, DBNull.Value, mvarLmtAmtForInt)
                .Item("PerForLimitIntCalc") = IIf(mvarPerForLimitIntCalc = Nothing, DBNull.Value, mvarPerForLimitIntCalc)
                .Item("IntOnPartyQtr") = IIf(mvarIntOnPartyQtr = Nothing, DBNull.Value, mvarIntOnPartyQtr)
                .Item("CalIntAtMonthEnd") = IIf(mvarCalIntAtMonthEnd = Nothing, DBNull.Value, mvarCalIntAtMonthEnd)
                ' BankingMethod is stored directly between mapped columns.
                .Item("BankingMethod") = mvarBankingMethod
                .Item("Creditline") = IIf(mvarCreditline = Nothing, DBNull.Value, mvarCreditline)
                .Item("LoanRefNoAllow") = IIf(mvarLoanRefNoAllow = Nothing, DBNull.Value, mvarLoanRefNoAllow)
                .Item("intgracePeriod") = IIf(mvarintgracePeriod = Nothing, DBNull.Value, mvarintgracePeriod)
                .Item("ODIntOnDeposit") = IIf(mvarODIntOnDeposit = Nothing, DBNull.Value, mvarODIntOnDeposit)
                .Item("DailyWithLimit") = IIf(mvarDailyWithLimit = Nothing, DBNull.Value, mvarDailyWithLimit)
                .Item("WeeklyWithLimit") = IIf(mvarWeeklyWithLimit = Nothing, DBNull.Value, mvarWeeklyWithLimit)
                .Item("PrematureRateForRD") = IIf(mvarPrematureRateForRD = Nothing, DBNull.Value, mvarPrematureRateForRD)
                .Item("RDIntOnEntirePeriod") = IIf(mvarRDIntOnEntirePeriod = Nothing, DBNull.Value, mvarRDIntOnEntirePeriod)
                .Item("FDODAcWithoutLimit") = IIf(mvarFDODAcWithoutLimit = Nothing, DBNull.Value, mvarFDODAcWithoutLimit)
                ' The column is named Margin, but the value is the OD margin field mVarODMargin. A
                ' margin of 0 becomes DBNull.
                .Item("Margin") = IIf(mVarODMargin = Nothing, DBNull.Value, mVarODMargin)
                ' This and the account opening, borrower and installment-count fields below are
                ' written without mapping. Zero minimum or maximum installment counts are stored
                ' as 0.
                .Item("DoNotCalcPenalOnOverdrawn") = mVarDoNotCalcPenalOnOverdrawn
                .Item("AcOpenType") = mvarAcOpenType
                .Item("IsBorrowerType") = mvarIsBorrowerType
                .Item("BorrowerAcType") = mvarBorrowerAcType
                .Item("RBIGLAcNo") = mvarRBIGLAcNo
                .Item("LimitGracePeriod") = mvarLimitGracePeriod
                .Item("MaxNoofInst") = mvarMaxNoofInst
                .Item("MinNoofInst") = mvarMinNoofInst

                ' The voucher flag and the charge and NPA receivable and payable accounts are
                ' direct. Here an account number of 0 stays 0, unlike the earlier GL account
                ' columns.
                .Item("GenerateInt7RecPayVch") = mvarGenerateInt7RecPayVch
                .Item("ChargesReceivableAcno") = ChargesReceivableAcno
                .Item("ChargesPayableAcno") = ChargesPayableAcno
                .Item("NPAReceivable") = mvarNPAReceivable
                .Item("NPAPayable") = mvarNPAPayable
                .Item("IsDirectSociety") = mvarIsDirectSociety
                .Item("MemberDividendGLAcNo") = mvarMemberDividendGLAcNo

                ' The column is AppIntAtTran, but the field is mvarApplyIntAtTran.
                .Item("AppIntAtTran") = mvarApplyIntAtTran

                ' The insurance charge accounts, the NPA exemption and the loan purpose are direct
                ' assignments.
                .Item("InsuranceChgReceivableAcno") = mvarInsuranceChgReceivableAcno
                .Item("InsuranceChgPaybleAcno") = mvarInsuranceChgPaybleAcno
                .Item("IsNPAExempted") = mvarIsNPAExempted
                .Item("LoanPurpose") = mvarLoanPurpose

                ' The penal interest accounts are written directly. A 0 is stored rather than
                ' DBNull, which differs from PenalInterestAccount near the top.
                .Item("PenalIntPayableAccount") = mvarPenalIntPayableAccount
                .Item("PenalIntReceivableGLAcno") = mvarPenalIntReceivableGLAcno

                ' The mobile alert thresholds for debit and credit are stored directly. A
                ' threshold of 0 stays 0.
                .Item("TrnAmtForMobileAlert") = mvarTrnAmtForMobileAlert
                .Item("TrnAmtForMobileAlertCr") = mvarTrnAmtForMobileAlertCr

                ' The unclaimed period, KYC flag and balance limits are all direct, so their
                ' default values are persisted.
                .Item("UnClaimedPeriod") = mvarUnClaimedPeriod
                .Item("AcOpenWithoutKYC") = mvarAcOpenWithoutKYC
                .Item("MaxBalanceLmt") = mvarMaxBalanceLmt
                .Item("MaxCrLimitPerMonth") = mvarMaxCrLimitPerMonth
                .Item("MinBalForMobileAlert") = mvarMinBalForMobileAlert
                .Item("CheckTurnOverForDrIntCalc") = mvarCheckTurnOverForDrIntCalc
                .Item("InterestAfterPeriodMonth") = mvarInterestAfterPeriodMonth

                ' OtherPrimarySecReq is direct, with no DBNull conversion.
                .Item("OtherPrimarySecReq") = mvarOtherPrimarySecReq

                .Item("PanLimitForDay") = mvarPanLimitForDay

                ' The EMI, auction GL and surety settings are direct assignments.
                .Item("IntOnEMIBasis") = mvarIntOnEMIBasis
                .Item("SecurityAuctionGL") = mvarSecurityAuctionGL
                .Item("SuretyDetailRequire") = mvarSuretyDetailRequire

                ' The column drops the Is prefix that the property carries, so the two names do
                ' not match textually.
                .Item("UnAuthoTrnAmtchecknotReqInBal") = IsUnAuthoTrnAmtchecknotReqInBal

                ' From here the values come from properties again, still assigned without IIf.
                ' Zeros and False are stored as-is.
                .Item("CalcIntOnValDate") = CalcIntOnValDate
                .Item("AllowATM") = AllowATM
                .Item("tdspaybleglreverse") = tdspaybleglreverse
                .Item("PANNoRequired") = PANNoRequired

                .Item("calculatedailyproduct") = calculatedailyproduct
                .Item("ThanksLetterAckReq") = ThanksLetterAckReq
                .Item("MaxDepLimitForMinor") = MaxDepLimitForMinor

                ' AllowedCustomerType is the only value in this tail that maps "" or Nothing to
                ' DBNull.
                .Item("AllowedCustomerType") = IIf(AllowedCustomerType = "", DBNull.Value, AllowedCustomerType)
                .Item("AcOpeningThroughCAMS") = AcOpeningThroughCAMS
                .Item("NoOfWithPerMonth") = NoOfWithPerMonth
                .Item("DisAcNoByUser") = DisAcNoByUser

                ' The IB limit settings are stored directly, so a 0 period or limit is written as
                ' 0.
                .Item("CheckIBLimit") = CheckIBLimit
                .Item("IBPeriod") = IBPeriod
                .Item("IBCashRec") = IBCashRec
                .Item("IBCashLimit") = IBCashLimit
                .Item("IBClgRec") = IBClgRec
                .Item("IBClgLimit") = IBClgLimit
                .Item("IBTrfRec") = IBTrfRec
                .Item("IBTrfLimit") = IBTrfLimit
                .Item("PreRateSelNotReq") = PreRateSelNotReq
                ' These two request flags are direct assignments.
                .Item("AllowedToOpenOnlyOneAc") = AllowedToOpenOnlyOneAc
                .Item("FDRenewalRequestAllowed") = FDRenewalRequestAllowed
                ' Appending "" turns a Nothing field into "", and Trim then strips leading and
                ' trailing pipe characters. For example, "|12|15|" becomes "12|15", inner
                ' separators stay, and Nothing becomes "" rather than DBNull.
                .Item("ChqpgList") = CStr(mvarChqpgList & "").Trim("|"c)

                ' The last two settings are written directly, so their default values reach the
                ' row unchanged.
                .Item("InMultipleOfInstAmt") = InMultipleOfInstAmt
                .Item("IslamicBankingSubType") = IslamicBankingSubType

            End With
        End If
    End Sub

End Class
