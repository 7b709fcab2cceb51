' Copies the deposit master values held by bDepositMaster onto the first row of the rsMain table,
' one column per value. Along the way it converts "not set" markers into database nulls or
' defaults: zero numbers, empty strings and Nothing dates become DBNull.Value, while several
' custody and rate values held as DBNull become 0, "" or False. Before FillRs is called, rsMain
' must already hold at least one row that has every column named here. The method only writes
' cells; it neither adds rows nor saves them. Any failure is wrapped and rethrown, so callers see
' one error tagged with the method name.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports iCBSBusiness.BusinessUtilities
Imports iCBSCustomerData
Imports iCBSDeposit.DepositCommon
Imports iCBSEnums.DefaultEnums
Imports iCBSSystemData.DataFilters
Imports VB = Microsoft.VisualBasic


Partial Public Class bDepositMaster
	Inherits BusinessCommon
	Implements IDisposable

#Region "Private Functions"
       ''' <summary>
       ''' Works on rsMain.Rows(0) only, so any other rows in the table are left as they are. The
       ''' result depends on how each member's empty state is detected: a zero test, an empty-string
       ''' test, IsNothing, IsDate or IsDBNull.
       ''' </summary>
       Private Sub FillRs()
           Try
               With rsMain
                   ' Zero is treated as "no value" for numeric codes. For example, BranchCode = 0
                   ' stores DBNull and BranchCode = 12 stores 12, so a real zero cannot be kept in
                   ' these columns.
                   .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                   .Rows(0)("Status") = Status
                   .Rows(0)("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                   ' DepositNumber and DepositAmount are copied as they are, so a zero here is
                   ' stored as 0 rather than null.
                   .Rows(0)("DepositNumber") = DepositNumber
                   .Rows(0)("Scheme") = IIf(Scheme = 0, DBNull.Value, Scheme)
                   ' An empty receipt number becomes DBNull rather than an empty string, so the
                   ' column distinguishes "no receipt" only by null.
                   .Rows(0)("ReceiptNumber") = IIf(ReceiptNumber = "", DBNull.Value, ReceiptNumber)
                   .Rows(0)("DepositAmount") = DepositAmount
                   ' Dates use IsNothing rather than a zero test. Whether an unset date reaches
                   ' DBNull depends on how the member is declared and left unset.
                   .Rows(0)("DepositDate") = IIf(IsNothing(DepositDate), DBNull.Value, DepositDate)
                   .Rows(0)("DepositSource") = IIf(DepositSource = 0, DBNull.Value, DepositSource)
                   .Rows(0)("PeriodMonth") = IIf(PeriodMonth = 0, DBNull.Value, PeriodMonth)
                   .Rows(0)("PeriodDays") = IIf(PeriodDays = 0, DBNull.Value, PeriodDays)
                   .Rows(0)("Dicgcfees") = IIf(Dicgcfees = 0, DBNull.Value, Dicgcfees)
                   .Rows(0)("ITCode") = IIf(ITCode = 0, DBNull.Value, ITCode)
                   .Rows(0)("Country") = IIf(Country = 0, DBNull.Value, Country)
                   .Rows(0)("FEAmount") = IIf(FEAmount = 0, DBNull.Value, FEAmount)
                   .Rows(0)("FERate") = IIf(FERate = 0, DBNull.Value, FERate)
                   .Rows(0)("FECurrency") = IIf(FECurrency = 0, DBNull.Value, FECurrency)
                   .Rows(0)("PartWithdrawalTotal") = IIf(PartWithdrawalTotal = 0, DBNull.Value, PartWithdrawalTotal)
                   .Rows(0)("PartWithdrawal") = IIf(PartWithdrawal = 0, DBNull.Value, PartWithdrawal)
                   .Rows(0)("PartWithdrawalDue") = IIf(PartWithdrawalDue = 0, DBNull.Value, PartWithdrawalDue)
                   .Rows(0)("PartWithdrawalPaid") = IIf(PartWithdrawalPaid = 0, DBNull.Value, PartWithdrawalPaid)
                   .Rows(0)("PartWithdrawalTax") = IIf(PartWithdrawalTax = 0, DBNull.Value, PartWithdrawalTax)
                   .Rows(0)("PartWithdrawalDate") = IIf(IsNothing(PartWithdrawalDate), DBNull.Value, PartWithdrawalDate)
                   .Rows(0)("PartWithrawalMaturity") = IIf(PartWithrawalMaturity = 0, DBNull.Value, PartWithrawalMaturity)
                   .Rows(0)("InterestIndicator") = IIf(InterestIndicator = 0, DBNull.Value, InterestIndicator)
                   .Rows(0)("InterestPattern") = IIf(InterestPattern = 0, DBNull.Value, InterestPattern)
                   ' The interest rate and the interest amount, provision and paid columns are
                   ' copied without conversion, so a zero rate is stored as 0.
                   .Rows(0)("InterestRate") = InterestRate
                   .Rows(0)("InterestFrequency") = IIf(InterestFrequency = 0, DBNull.Value, InterestFrequency)
                   .Rows(0)("InterestAmount") = InterestAmount
                   .Rows(0)("InterestProvision") = InterestProvision
                   .Rows(0)("InterestPaid") = InterestPaid
                   .Rows(0)("ProvisionDate") = IIf(IsNothing(ProvisionDate), DBNull.Value, ProvisionDate)
                   .Rows(0)("ProvisionDueDate") = IIf(IsNothing(ProvisionDueDate), DBNull.Value, ProvisionDueDate)
                   ' A value that is not a date stores DBNull through the outer test. A date value
                   ' then passes the inner IsNothing test. IIf evaluates both nested branches
                   ' before choosing, which is harmless here because each branch is a plain value.
                   .Rows(0)("InterestPaidDate") = IIf(IsDate(InterestPaidDate), IIf(IsNothing(InterestPaidDate), DBNull.Value, InterestPaidDate), DBNull.Value)
                   ' InterestReference is copied as it is, whether empty or not.
                   .Rows(0)("InterestReference") = InterestReference
                   .Rows(0)("MaturityAmount") = IIf(MaturityAmount = 0, DBNull.Value, MaturityAmount)
                   .Rows(0)("MaturityDate") = IIf(IsNothing(MaturityDate), DBNull.Value, MaturityDate)
                   .Rows(0)("InstallmentFrequency") = IIf(InstallmentFrequency = 0, DBNull.Value, InstallmentFrequency)
                   .Rows(0)("InstallmentAmount") = IIf(InstallmentAmount = 0, DBNull.Value, InstallmentAmount)
                   .Rows(0)("DueInstallament") = IIf(DueInstallament = 0, DBNull.Value, DueInstallament)
                   .Rows(0)("PaidInstallment") = IIf(PaidInstallment = 0, DBNull.Value, PaidInstallment)
                   .Rows(0)("InstallmentPaidDate") = IIf(IsNothing(InstallmentPaidDate), DBNull.Value, InstallmentPaidDate)
                   .Rows(0)("InstallmentDueDate") = IIf(IsNothing(InstallmentDueDate), DBNull.Value, InstallmentDueDate)
                   .Rows(0)("PenalPattern") = IIf(PenalPattern = 0, DBNull.Value, PenalPattern)
                   .Rows(0)("PenalAmount") = IIf(PenalAmount = 0, DBNull.Value, PenalAmount)
                   ' The member name is written in lower case; Visual Basic resolves it without
                   ' regard to case, so it refers to the same member as OverDueDate.
                   .Rows(0)("OverDueDate") = IIf(IsNothing(overduedate), DBNull.Value, overduedate)
                   .Rows(0)("ClosingAmount") = IIf(ClosingAmount = 0, DBNull.Value, ClosingAmount)
                   .Rows(0)("ClosingDate") = IIf(IsNothing(ClosingDate), DBNull.Value, ClosingDate)
                   .Rows(0)("ClosingSource") = IIf(ClosingSource = 0, DBNull.Value, ClosingSource)
                   .Rows(0)("FERateClosing") = IIf(FERateClosing = 0, DBNull.Value, FERateClosing)
                   .Rows(0)("PaymentMode") = IIf(PaymentMode = 0, DBNull.Value, PaymentMode)
                   .Rows(0)("Agent") = IIf(Agent = 0, DBNull.Value, Agent)
                   .Rows(0)("TDS") = IIf(TDS = 0, DBNull.Value, TDS)
                   ' Tax, fiscal and excess interest figures are copied as they are, so zeros stay
                   ' 0 in the row.
                   .Rows(0)("CummulativeTax") = CummulativeTax
                   .Rows(0)("YearlyTax") = YearlyTax
                   .Rows(0)("FiscalAmount") = FiscalAmount
                   .Rows(0)("ExcessInterest") = ExcessInterest
                   .Rows(0)("MaturityProvision") = IIf(MaturityProvision = 0, DBNull.Value, MaturityProvision)
                   .Rows(0)("Product") = IIf(Product = 0, DBNull.Value, Product)
                   ' AccumulateInterest is copied without conversion, unlike the zero-to-null
                   ' handling of TdsMaturity that follows.
                   .Rows(0)("AccumulateInterest") = AccumulateInterest
                   .Rows(0)("TdsMaturity") = IIf(TdsMaturity = 0, DBNull.Value, TdsMaturity)
                   .Rows(0)("MaturityProvDate") = IIf(IsNothing(MaturityProvDate), DBNull.Value, MaturityProvDate)
                   .Rows(0)("OriginalDepoDate") = IIf(IsNothing(OriginalDepoDate), DBNull.Value, OriginalDepoDate)
                   .Rows(0)("OriginalReceiptNo") = IIf(OriginalReceiptNo = "", DBNull.Value, OriginalReceiptNo)
                   .Rows(0)("DateOfDeposit") = IIf(IsNothing(DateOfDeposit), DBNull.Value, DateOfDeposit)
                   .Rows(0)("RenewalDate") = IIf(IsNothing(RenewalDate), DBNull.Value, RenewalDate)
                   .Rows(0)("NoOfRenewal") = IIf(NoOfRenewal = 0, DBNull.Value, NoOfRenewal)
                   .Rows(0)("TotalRenewal") = IIf(TotalRenewal = 0, DBNull.Value, TotalRenewal)
                   .Rows(0)("SBLinkBranchCode") = IIf(SBLinkBranchCode = 0, DBNull.Value, SBLinkBranchCode)
                   .Rows(0)("SBLinkAccount") = IIf(SBLinkAccount = 0, DBNull.Value, SBLinkAccount)

                   ' Link and flag values follow the same rule: 0 means unset and is stored as
                   ' DBNull.
                   .Rows(0)("FirstDeposit") = IIf(FirstDeposit = 0, DBNull.Value, FirstDeposit)
                   .Rows(0)("RDtoFDLinkBranchCode") = IIf(RDtoFDLinkBranchCode = 0, DBNull.Value, RDtoFDLinkBranchCode)
                   .Rows(0)("RDtoFDLinkAccount") = IIf(RDtoFDLinkAccount = 0, DBNull.Value, RDtoFDLinkAccount)
                   .Rows(0)("ByOldRate") = IIf(ByOldRate = 0, DBNull.Value, ByOldRate)

                   .Rows(0)("IntFrequency") = IIf(IntFrequency = 0, DBNull.Value, IntFrequency)
                   .Rows(0)("FDRprinted") = IIf(FDRprinted = 0, DBNull.Value, FDRprinted)
                   .Rows(0)("FDRinCostody") = IIf(FDRinCostody = 0, DBNull.Value, FDRinCostody)
                   .Rows(0)("Lien") = IIf(Lien = 0, DBNull.Value, Lien)
                   .Rows(0)("LienReference") = IIf(LienReference = 0, DBNull.Value, LienReference)
                   .Rows(0)("InterestPayment") = IIf(InterestPayment = 0, DBNull.Value, InterestPayment)
                   ' Writes the Status column again with the same member value, so the cell ends
                   ' up holding Status whichever write is counted.
                   .Rows(0)("Status") = Status
                   .Rows(0)("ReceiptPrintCnt") = IIf(ReceiptPrintCnt = 0, DBNull.Value, ReceiptPrintCnt)
                   ' LastPrintDate is tested with IsDate, not IsNothing, so any value that does
                   ' not convert to a date is stored as null.
                   .Rows(0)("LastPrintDate") = IIf(Not IsDate(LastPrintDate), DBNull.Value, LastPrintDate)
                   .Rows(0)("IsFwdChqIssued") = IIf(IsFwdChqIssued = 0, DBNull.Value, IsFwdChqIssued)

                   .Rows(0)("InterestCreditToAccount") = IIf(InterestCreditToAccount = 0, DBNull.Value, InterestCreditToAccount)
                   .Rows(0)("MaturityCrAcNo") = IIf(MaturityCrAcNo = 0, DBNull.Value, MaturityCrAcNo)
                   .Rows(0)("TDSFromAcNo") = IIf(TDSFromAcNo = 0, DBNull.Value, TDSFromAcNo)

                   ' Renewal instructions and periods are copied as they are, so 0 days or months
                   ' is stored as 0.
                   .Rows(0)("RenewInstruction") = RenewInstruction
                   .Rows(0)("RenewalPeriodDays") = RenewalPeriodDays
                   .Rows(0)("RenewalPeriodMonth") = RenewalPeriodMonth
                   .Rows(0)("RenewWithInterest") = RenewWithInterest
                   ' This test is for DBNull itself, not zero. EnticipatedInterest = 0 is stored
                   ' as 0, while EnticipatedTDS = 0 on the next line is stored as null.
                   .Rows(0)("EnticipatedInterest") = IIf(IsDBNull(EnticipatedInterest), DBNull.Value, EnticipatedInterest)
                   .Rows(0)("EnticipatedTDS") = IIf(EnticipatedTDS = 0, DBNull.Value, EnticipatedTDS)

                   ' For the custody block the substitution runs the other way: a member holding
                   ' DBNull is written as 0, "" or False, so these columns receive a default
                   ' rather than a null. Custody dates are the exception and still map non-dates
                   ' to DBNull.
                   .Rows(0)("ReceiptInCustody") = IIf(IsDBNull(ReceiptInCustody), 0, ReceiptInCustody)
                   .Rows(0)("CustodyDate") = IIf(Not IsDate(CustodyDate), DBNull.Value, CustodyDate)
                   .Rows(0)("CustodyRemarks") = IIf(IsDBNull(CustodyRemarks), "", CustodyRemarks)
                   .Rows(0)("CustodyOperator") = IIf(IsDBNull(CustodyOperator), 0, CustodyOperator)
                   .Rows(0)("CustodySupervisor") = IIf(IsDBNull(CustodySupervisor), 0, CustodySupervisor)
                   .Rows(0)("IsCustodyAuthorised") = IIf(IsDBNull(IsCustodyAuthorised), 0, IsCustodyAuthorised)
                   ' A revoke date that is not a date is stored as null, in the same way as
                   ' CustodyDate.
                   .Rows(0)("CustodyRevokeDate") = IIf(Not IsDate(CustodyRevokeDate), DBNull.Value, CustodyRevokeDate)
                   .Rows(0)("CustodyRevokeOperator") = IIf(IsDBNull(CustodyRevokeOperator), 0, CustodyRevokeOperator)
                   .Rows(0)("CustodyRevokeSupervisor") = IIf(IsDBNull(CustodyRevokeSupervisor), 0, CustodyRevokeSupervisor)
                   .Rows(0)("IsCustodyRevokeAuthorised") = IIf(IsDBNull(IsCustodyRevokeAuthorised), 0, IsCustodyRevokeAuthorised)
                   .Rows(0)("RevokeNode") = IIf(IsDBNull(RevokeNode), 0, RevokeNode)
                   .Rows(0)("CustodyNode") = IIf(IsDBNull(CustodyNode), 0, CustodyNode)
                   ' Old account and deposit numbers default to 0 when the member holds DBNull,
                   ' keeping the link columns non-null.
                   .Rows(0)("OldAcNo") = IIf(IsDBNull(OldAcNo), 0, OldAcNo)
                   .Rows(0)("OldDepositNumber") = IIf(IsDBNull(OldDepositNumber), 0, OldDepositNumber)
                   .Rows(0)("ExtConvRenInd") = IIf(IsDBNull(ExtConvRenInd), 0, ExtConvRenInd)
                   .Rows(0)("TDSReceived") = IIf(IsDBNull(TDSReceived), 0, TDSReceived)

                   ' A premature rate or amount held as DBNull is stored as 0, not null.
                   .Rows(0)("PrematureRate") = IIf(IsDBNull(PrematureRate), 0, PrematureRate)
                   .Rows(0)("PrematureAmount") = IIf(IsDBNull(PrematureAmount), 0, PrematureAmount)
                   ' IntThroughECS is a flag, so its DBNull default is False rather than 0.
                   .Rows(0)("IntThroughECS") = IIf(IsDBNull(IntThroughECS), False, IntThroughECS)
                   .Rows(0)("ECSRefAuto") = IIf(IsDBNull(ECSRefAuto), 0, ECSRefAuto)

                   ' These flags are copied without any null handling.
                   .Rows(0)("FDODActivated") = FDODActivated
                   .Rows(0)("TDSRecoverable") = TDSRecoverable

                   ' Every repo and spread rate field is copied as it is, with no zero or null
                   ' conversion. Whatever the members hold, including 0, goes straight into the
                   ' row.
                   .Rows(0)("RepoRateReq") = RepoRateReq
                   .Rows(0)("RepoPattern") = RepoPattern
                   .Rows(0)("RepoRate") = RepoRate
                   .Rows(0)("ToSpreadRate") = ToSpreadRate
                   .Rows(0)("Margin") = Margin
                   .Rows(0)("MinRate") = MinRate
                   .Rows(0)("MaxRate") = MaxRate

                   ' Appending "" turns Nothing into an empty string before Trim. So Nothing, ""
                   ' and "   " all store DBNull, while " ABC " is stored untrimmed as " ABC ".
                   .Rows(0)("TenderDepositName") = IIf(Trim(TenderDepositName & "") = "", DBNull.Value, TenderDepositName)
               End With
           Catch ex As Exception
               ' Wraps the original exception with the method name and the module name from
               ' g_modName, then throws the wrapped error. The row may be left partly filled up to
               ' the failing column.
               Throw LANVOVEXError(ex, "FillRs", g_modName)
           End Try
       End Sub

#End Region

End Class
