' Copies one database row of branch, product, currency, interest-rate, charge, limit and
' withdrawal settings from the shared table rsMain into this object's properties and private
' fields. FillProperties reads only the first row of rsMain, so another member of the class must
' fill rsMain before it is called. With no table or an empty one, the method returns and leaves
' every value as it was. Each column passes through IIf with a default for DBNull, and Option
' Strict Off lets the Object results convert implicitly to each target's type.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Web
Imports iCBSData.iCBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bAccountTypeBr
	Inherits BusinessCommon
    Implements IDisposable

	''' <summary>
	''' Replaces the held settings with the values of rsMain's first row; any further rows are
	''' ignored, so callers that want a specific record must load rsMain with that record first.
	''' </summary>
	Private Sub FillProperties()

' The Try covers every assignment below, so a missing column or a failed conversion on any one
' field ends the load at that field, with earlier fields already overwritten and later ones
' untouched.
Try
		' A Nothing table is not an error here; the object simply keeps its previous values, which
		' may come from an earlier load.
		If IsNothing(rsMain) = False Then
			' The row count check guards the Rows(0) access below, which would otherwise throw for
			' an empty result.
			If rsMain.Rows.Count > 0 Then
                ' The With block lets every .Item call below read row 0 without repeating
                ' rsMain.Rows(0).
                With rsMain.Rows(0)
                    ' IIf is a function, so both branches are evaluated before the choice. Item is
                    ' therefore read even when the value is DBNull, and a column missing from the
                    ' row throws whatever the value would be. For example, a DBNull BranchCode
                    ' yields 0, and a stored 12 yields 12, converted to the property's type.
                    BranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                    Code = IIf(IsDBNull(.Item("Code")), 0, .Item("Code"))
                    ' Text columns such as CurrencyCode default to an empty string rather than 0,
                    ' so a null currency reaches the property as "".
                    CurrencyCode = IIf(IsDBNull(.Item("CurrencyCode")), "", .Item("CurrencyCode"))
                    ProductCode = IIf(IsDBNull(.Item("ProductCode")), 0, .Item("ProductCode"))
                    MinimumProductDay = IIf(IsDBNull(.Item("MinimumProductDay")), 0, .Item("MinimumProductDay"))
                    ClearNetBalance = IIf(IsDBNull(.Item("ClearNetBalance")), 0, .Item("ClearNetBalance"))
                    AgainstClearing = IIf(IsDBNull(.Item("AgainstClearing")), 0, .Item("AgainstClearing"))
                    ' The column name differs from the field name here: the Roundoff column fills
                    ' mvarProductRoundOff.
                    mvarProductRoundOff = IIf(IsDBNull(.Item("Roundoff")), 0, .Item("Roundoff"))
                    LastAccountNumber = IIf(IsDBNull(.Item("LastAccountNumber")), 0, .Item("LastAccountNumber"))
                    TODoption = IIf(IsDBNull(.Item("TODoption")), 0, .Item("TODoption"))
                    ClearingOption = IIf(IsDBNull(.Item("ClearingOption")), 0, .Item("ClearingOption"))
                    WithdrawalPassing = IIf(IsDBNull(.Item("WithdrawalPassing")), 0, .Item("WithdrawalPassing"))
                    CreditInterestRate = IIf(IsDBNull(.Item("CreditInterestRate")), 0, .Item("CreditInterestRate"))
                    MinCreditInterestRate = IIf(IsDBNull(.Item("MinCreditInterestRate")), 0, .Item("MinCreditInterestRate"))
                    MaxCreditInterestRate = IIf(IsDBNull(.Item("MaxCreditInterestRate")), 0, .Item("MaxCreditInterestRate"))
                    CreditInterestRoundOff = IIf(IsDBNull(.Item("CreditInterestRoundOff")), 0, .Item("CreditInterestRoundOff"))
                    MinInterestTopay = IIf(IsDBNull(.Item("MinInterestTopay")), 0, .Item("MinInterestTopay"))
                    DebitInterestRate = IIf(IsDBNull(.Item("DebitInterestRate")), 0, .Item("DebitInterestRate"))
                    MinDebitInterestRate = IIf(IsDBNull(.Item("MinDebitInterestRate")), 0, .Item("MinDebitInterestRate"))
                    MaxDebitInterestRate = IIf(IsDBNull(.Item("MaxDebitInterestRate")), 0, .Item("MaxDebitInterestRate"))
                    DebitInterestRoundOff = IIf(IsDBNull(.Item("DebitInterestRoundOff")), 0, .Item("DebitInterestRoundOff"))
                    DebitInterestTocharge = IIf(IsDBNull(.Item("DebitInterestTocharge")), 0, .Item("DebitInterestTocharge"))
                    MinDebitInterestTocharge = IIf(IsDBNull(.Item("MinDebitInterestTocharge")), 0, .Item("MinDebitInterestTocharge"))
                    AgainstClgInterestRate = IIf(IsDBNull(.Item("AgainstClgInterestRate")), 0, .Item("AgainstClgInterestRate"))
                    minAgainstClgRate = IIf(IsDBNull(.Item("minAgainstClgRate")), 0, .Item("minAgainstClgRate"))
                    maxAgainstClgRate = IIf(IsDBNull(.Item("maxAgainstClgRate")), 0, .Item("maxAgainstClgRate"))
                    AgainstClgInterestTocharge = IIf(IsDBNull(.Item("AgainstClgInterestTocharge")), 0, .Item("AgainstClgInterestTocharge"))
                    MinAgainstClgInterestTocharge = IIf(IsDBNull(.Item("MinAgainstClgInterestTocharge")), 0, .Item("MinAgainstClgInterestTocharge"))
                    PenalInterestRate = IIf(IsDBNull(.Item("PenalInterestRate")), 0, .Item("PenalInterestRate"))
                    minPenalRate = IIf(IsDBNull(.Item("minPenalRate")), 0, .Item("minPenalRate"))
                    maxPenalRate = IIf(IsDBNull(.Item("maxPenalRate")), 0, .Item("maxPenalRate"))
                    PenalInterestTocharge = IIf(IsDBNull(.Item("PenalInterestTocharge")), 0, .Item("PenalInterestTocharge"))
                    MinPenalInterestTocharge = IIf(IsDBNull(.Item("MinPenalInterestTocharge")), 0, .Item("MinPenalInterestTocharge"))
                    InterestApplyDays = IIf(IsDBNull(.Item("InterestApplyDays")), 0, .Item("InterestApplyDays"))
                    ' Date columns default to DBNull.Value rather than 0, so a null due date stays
                    ' null in the target instead of becoming a zero or minimum date.
                    NextInterestDueDate = IIf(IsDBNull(.Item("NextInterestDueDate")), DBNull.Value, .Item("NextInterestDueDate"))
                    TaxRateOnInterestRate = IIf(IsDBNull(.Item("TaxRateOnInterestRate")), 0, .Item("TaxRateOnInterestRate"))
                    TaxRateOnInterestAmount = IIf(IsDBNull(.Item("TaxRateOnInterestAmount")), 0, .Item("TaxRateOnInterestAmount"))
                    AcountClosingCharges = IIf(IsDBNull(.Item("AcountClosingCharges")), 0, .Item("AcountClosingCharges"))
                    MinimumBalance = IIf(IsDBNull(.Item("MinimumBalance")), 0, .Item("MinimumBalance"))
                    ChargesAppliedDate = IIf(IsDBNull(.Item("ChargesAppliedDate")), DBNull.Value, .Item("ChargesAppliedDate"))
                    Int7Cumm = IIf(IsDBNull(.Item("Int7Cumm")), 0, .Item("Int7Cumm"))
                    Live = IIf(IsDBNull(.Item("Live")), 0, .Item("Live"))
                    ChargesType = IIf(IsDBNull(.Item("ChargesType")), "", .Item("ChargesType"))
                    FreeLeafs = IIf(IsDBNull(.Item("FreeLeafs")), 0, .Item("FreeLeafs"))
                    ChargePerLeafs = IIf(IsDBNull(.Item("ChargePerLeafs")), 0, .Item("ChargePerLeafs"))
                    ' ChargeMinBalance defaults to an empty string, unlike the numeric charge
                    ' columns around it, so a null value reaches the target as "" and is converted
                    ' from there.
                    ChargeMinBalance = IIf(IsDBNull(.Item("ChargeMinBalance")), "", .Item("ChargeMinBalance"))
                    NoofMonthForCharges = IIf(IsDBNull(.Item("NoofMonthForCharges")), 0, .Item("NoofMonthForCharges"))
                    ChargesCutOffDate = IIf(IsDBNull(.Item("ChargesCutOffDate")), DBNull.Value, .Item("ChargesCutOffDate"))
                    InterestRatePattern = IIf(IsDBNull(.Item("InterestRatePattern")), 0, .Item("InterestRatePattern"))
                    HolidayInterest = IIf(IsDBNull(.Item("HolidayInterest")), 0, .Item("HolidayInterest"))
                    InterestAfterMaturity = IIf(IsDBNull(.Item("InterestAfterMaturity")), 0, .Item("InterestAfterMaturity"))
                    NoOfPartWithdrawal = IIf(IsDBNull(.Item("NoOfPartWithdrawal")), 0, .Item("NoOfPartWithdrawal"))
                    MinAmountWithdrawal = IIf(IsDBNull(.Item("MinAmountWithdrawal")), 0, .Item("MinAmountWithdrawal"))
                    InMultipleOfAmount = IIf(IsDBNull(.Item("InMultipleOfAmount")), 0, .Item("InMultipleOfAmount"))
                    MaxAmountPartWithdrawal = IIf(IsDBNull(.Item("MaxAmountPartWithdrawal")), 0, .Item("MaxAmountPartWithdrawal"))
                    ReceiptNumber = IIf(IsDBNull(.Item("ReceiptNumber")), 0, .Item("ReceiptNumber"))
                    ReceiptAlpha = IIf(IsDBNull(.Item("ReceiptAlpha")), "", .Item("ReceiptAlpha"))
                    PassBookCharges = IIf(IsDBNull(.Item("PassBookCharges")), 0, .Item("PassBookCharges"))
                    GLAcForPBCharges = IIf(IsDBNull(.Item("GLAcForPBCharges")), 0, .Item("GLAcForPBCharges"))
                    PBChargesAmt = IIf(IsDBNull(.Item("PBChargesAmt")), 0, .Item("PBChargesAmt"))
                    CrCashTrnsLimit = IIf(IsDBNull(.Item("CrCashTrnsLimit")), 0, .Item("CrCashTrnsLimit"))
                    CrOtherLimit = IIf(IsDBNull(.Item("CrOtherLimit")), 0, .Item("CrOtherLimit"))
                    DrCashTrnsLimit = IIf(IsDBNull(.Item("DrCashTrnsLimit")), 0, .Item("DrCashTrnsLimit"))
                    DrOtherLimit = IIf(IsDBNull(.Item("DrOtherLimit")), 0, .Item("DrOtherLimit"))
                    TaxRateOnDrInterest = IIf(IsDBNull(.Item("TaxRateOnDrInterest")), 0, .Item("TaxRateOnDrInterest"))
                    TDSRateOnCrInterest = IIf(IsDBNull(.Item("TDSRateOnCrInterest")), 0, .Item("TDSRateOnCrInterest"))
                    FirstEntryCashAllowed = IIf(IsDBNull(.Item("FirstEntryCashAllowed")), 0, .Item("FirstEntryCashAllowed"))
                    FirstEntryClgAllowed = IIf(IsDBNull(.Item("FirstEntryClgAllowed")), 0, .Item("FirstEntryClgAllowed"))
                    FirstEntryTrfAllowed = IIf(IsDBNull(.Item("FirstEntryTrfAllowed")), 0, .Item("FirstEntryTrfAllowed"))
                    MinFirstEntryCashAmt = IIf(IsDBNull(.Item("MinFirstEntryCashAmt")), 0, .Item("MinFirstEntryCashAmt"))
                    MinFirstEntryClgAmt = IIf(IsDBNull(.Item("MinFirstEntryClgAmt")), 0, .Item("MinFirstEntryClgAmt"))
                    MinFirstEntryTrfAmt = IIf(IsDBNull(.Item("MinFirstEntryTrfAmt")), 0, .Item("MinFirstEntryTrfAmt"))
                    AllowIntOnPartMth = IIf(IsDBNull(.Item("AllowIntOnPartMth")), 0, .Item("AllowIntOnPartMth"))
                    ' StartingDate and EndingDate are copied with no DBNull default, so whatever
                    ' the row holds, null included, is handed directly to the assignment and its
                    ' implicit conversion.
                    StartingDate = .Item("StartingDate")
                    EndingDate = .Item("EndingDate")
                    ' From here on, several values go straight into mvar fields, presumably the
                    ' backing stores of properties, so no property setter code runs for them.
                    mvarMaximumProductDay = IIf(IsDBNull(.Item("MaximumProductDay")), 0, .Item("MaximumProductDay"))
                    mvarIntroducerReqd = IIf(IsDBNull(.Item("IntroducerReqd")), 0, .Item("IntroducerReqd"))
                    ' MaxLimitAmount and MinLimitAmount feed the per-account limit properties.
                    ' They are separate columns from MaxLimitAmt and MinLimitAmt, which fill
                    ' mvarMaxLimitAmt and mvarMinLimitAmt below.
                    MaxLimitAllowedPerAc = IIf(IsDBNull(.Item("MaxLimitAmount")), 0, .Item("MaxLimitAmount"))
                    MinLimitAllowedPerAc = IIf(IsDBNull(.Item("MinLimitAmount")), 0, .Item("MinLimitAmount"))
                    mvarTODAllowed = IIf(IsDBNull(.Item("TODAllowed")), 0, .Item("TODAllowed"))
                    mvarMaxLimitPeriodDays = IIf(IsDBNull(.Item("MaxLimitPeriodDays")), 0, .Item("MaxLimitPeriodDays"))
                    mvarMinLimitAmt = IIf(IsDBNull(.Item("MinLimitAmt")), 0, .Item("MinLimitAmt"))
                    ' The MinLimitAmt and MaxLimitAmt columns feed their own fields, distinct from
                    ' the per-account limits loaded from MinLimitAmount and MaxLimitAmount above.
                    mvarMaxLimitAmt = IIf(IsDBNull(.Item("MaxLimitAmt")), 0, .Item("MaxLimitAmt"))
                    mvarMinBalanceWithChqBook = IIf(IsDBNull(.Item("MinBalanceWithChqBook")), 0, .Item("MinBalanceWithChqBook"))
                    ' Flag columns from here on default to False rather than 0, so a null
                    ' LateIntApplicable yields False.
                    mvarLateIntApplicable = IIf(IsDBNull(.Item("LateIntApplicable")), False, .Item("LateIntApplicable"))
                    mvarLateIntRoundOff = IIf(IsDBNull(.Item("LateIntRoundOff")), 0, .Item("LateIntRoundOff"))
                    mvarMinLateInterest = IIf(IsDBNull(.Item("MinLateInterest")), 0, .Item("MinLateInterest"))
                    mvarApplyLateIntOn = IIf(IsDBNull(.Item("ApplyLateIntOn")), 0, .Item("ApplyLateIntOn"))
                    mvarLateIntAcno = IIf(IsDBNull(.Item("LateIntAcno")), 0, .Item("LateIntAcno"))
                    ' The ReceivableAccounting, CreatePartyVoucher, ReceivableEntry, ReceivedCPI
                    ' and CheckTDBalForChg flags share the False default. The account numbers
                    ' between them default to 0.
                    mvarReceivableAccounting = IIf(IsDBNull(.Item("ReceivableAccounting")), False, .Item("ReceivableAccounting"))
                    mvarChargesPayableAccount = IIf(IsDBNull(.Item("ChargesPayableAccount")), 0, .Item("ChargesPayableAccount"))
                    mvarPenalPayableAccount = IIf(IsDBNull(.Item("PenalPayableAccount")), 0, .Item("PenalPayableAccount"))
                    mvarCreatePartyVoucher = IIf(IsDBNull(.Item("CreatePartyVoucher")), False, .Item("CreatePartyVoucher"))
                    mvarReceivableEntry = IIf(IsDBNull(.Item("ReceivableEntry")), False, .Item("ReceivableEntry"))
                    mvarReceivedCPI = IIf(IsDBNull(.Item("ReceivedCPI")), False, .Item("ReceivedCPI"))
                    mvarCheckTDBalForChg = IIf(IsDBNull(.Item("CheckTDBalForChg")), False, .Item("CheckTDBalForChg"))
                    mvarTDBalanceForMinBal = IIf(IsDBNull(.Item("TDBalanceForMinBal")), 0, .Item("TDBalanceForMinBal"))
                    mvarPassUnderDisWithLimit = IIf(IsDBNull(.Item("PassUnderDisWithLimit")), 0, .Item("PassUnderDisWithLimit"))
                    ' Flag-like columns in this group default to numeric 0; if a target is
                    ' Boolean, implicit conversion turns 0 into False and any nonzero value into
                    ' True.
                    PassbookPrintingAllow = IIf(IsDBNull(.Item("PassbookPrintingAllow")), 0, .Item("PassbookPrintingAllow"))
                    MinBalForIntCal = IIf(IsDBNull(.Item("MinBalForIntCal")), 0, .Item("MinBalForIntCal"))

                    ' Mobile use and the account-closing charge options default to 0 when null,
                    ' which after conversion is the same as switched off for a Boolean target.
                    IsForMobile = IIf(IsDBNull(.Item("IsForMobile")), 0, .Item("IsForMobile"))
                    CalcMinBalChgAcClose = IIf(IsDBNull(.Item("CalcMinBalChgAcClose")), 0, .Item("CalcMinBalChgAcClose"))
                    CalcAvgBalChgAcClose = IIf(IsDBNull(.Item("CalcAvgBalChgAcClose")), 0, .Item("CalcAvgBalChgAcClose"))
                    NominalMemberLoanLimit = IIf(IsDBNull(.Item("NominalMemberLoanLimit")), 0, .Item("NominalMemberLoanLimit"))
                    minbalchgtype = IIf(IsDBNull(.Item("minbalchgtype")), 0, .Item("minbalchgtype"))
                    ' MinDueInstalmentPartWithdrawal is written to its private field directly,
                    ' bypassing any property setter.
                    mvarMinDueInstalmentPartWithdrawal = IIf(IsDBNull(.Item("MinDueInstalmentPartWithdrawal")), 0, .Item("MinDueInstalmentPartWithdrawal"))

                    ' The last provision date follows the same DBNull pass-through as the other
                    ' date columns, while the provision amount beside it defaults to 0.
                    SBCAIntLastProvisionDate = IIf(IsDBNull(.Item("SBCAIntLastProvisionDate")), DBNull.Value, .Item("SBCAIntLastProvisionDate"))
                    SBCAIntProvisionAmt = IIf(IsDBNull(.Item("SBCAIntProvisionAmt")), 0, .Item("SBCAIntProvisionAmt"))
                    IntAsPerRepaySch = IIf(IsDBNull(.Item("IntAsPerRepaySch")), 0, .Item("IntAsPerRepaySch"))

                    ' The remaining cheque-number, periodic-charge, folio and introducer columns
                    ' use 0 defaults. A row from a query that does not select one of them fails
                    ' here with a missing-column error, after all earlier fields are loaded.
                    AllowTrnWithoutChqNo = IIf(IsDBNull(.Item("AllowTrnWithoutChqNo")), 0, .Item("AllowTrnWithoutChqNo"))
                    CalcPeriodicChargeAcClose = IIf(IsDBNull(.Item("CalcPeriodicChargeAcClose")), 0, .Item("CalcPeriodicChargeAcClose"))
                    ChkFolioForSBInt = IIf(IsDBNull(.Item("ChkFolioForSBInt")), 0, .Item("ChkFolioForSBInt"))
                    MaxFolioForSBInt = IIf(IsDBNull(.Item("MaxFolioForSBInt")), 0, .Item("MaxFolioForSBInt"))
                    ' IntroEligiblePeriod is the last column read; a new column must be added
                    ' inside this With block so that it shares the same row and error handling.
                    IntroEligiblePeriod = IIf(IsDBNull(.Item("IntroEligiblePeriod")), 0, .Item("IntroEligiblePeriod"))
                End With
            End If
        End If
		' Leaves before the Catch on the normal path, including when rsMain was Nothing or had no
		' rows.
		Exit Sub
Catch ex As Exception
' Any failure, including a type conversion from the assignments above, is rethrown through
' LANVOVEXError, tagged with this method's name and gModuleName.
Throw LANVOVEXError(ex, "FillProperties", gModuleName)
End Try
	End Sub
End Class
