' Records the change history for a correction to an account type's branch parameters.
' RecordChanges reads the stored values from the first row of rsMain into typed locals. It then
' compares each one with the matching property, which already holds the corrected value, and
' passes one AddChanges call per differing compared field to a single bChangeHistory instance.
' Before any comparison it fetches the working date and a correction batch ID, and it looks up the
' currency number from the new CurrencyCode; all three are repeated unchanged in every entry. The
' state it shares with the rest of the object is rsMain, the properties, iBatchID and
' bDataChanged. The stored row and the corrected properties must both be in place before the call,
' and the method writes only history entries, never the parameter row itself.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports Microsoft.VisualBasic.Compatibility
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Data
Partial Public Class bAccountTypeBr

    Inherits BusinessCommon : Implements IDisposable

    ''' <summary>
    ''' Compares the stored settings in the first row of rsMain with the corrected values now held
    ''' in the object's properties, one field at a time, and adds one change-history entry for every
    ''' field that differs. All entries share one correction batch. The product row itself is not
    ''' written here; only the history is. rsMain must already hold the stored row at index 0, and
    ''' the properties must already carry the new values. With an empty table, Rows(0) throws, the
    ''' Catch below rethrows, and nothing is recorded. When no field differs, no entry is added and
    ''' bDataChanged is left as it was. bDataChanged is only ever set to True in this method and
    ''' never cleared, so a caller that reuses the flag across corrections has to reset it before
    ''' calling.
    ''' </summary>
    Private Sub RecordChanges()
        ' One Try covers the whole method. A throw at any stage (the batch ID request, the
        ' currency lookup, a column read or an AddChanges call) skips every comparison after it
        ' and goes straight to the wrapper at the end.
        Try

            ' Held as Object so that whatever FetchWorkingDate returns is passed to AddChanges
            ' without conversion.
            Dim dWorkingDate As Object
            ' Stays 0 unless the currency lookup below succeeds, and 0 is then the currency number
            ' written into every entry.
            Dim iCurrnumcode As Short
            ' Created fresh on each call and dropped right after NumCode is read, so no currency
            ' state carries over from one correction to the next on the same object.
            Dim oCurrency As bCurrency
            ' Declared as Integer while the value it is compared against is a Short, so the
            ' comparison widens the Short and any stored branch code in Integer range is read
            ' without overflow.
            Dim oldBranchCode As Integer
            ' Receives the stored Code. If the row holds 12 and the Code property holds 15, the
            ' first entry's texts read "Old Code: 12" and "New Code: 15". These use no space
            ' before the colon, unlike the " : " form of every other field, so a text search for
            ' "Code : " will not find this entry.
            Dim oldCode As Short
            ' Stored currency code. It plays no part in the currency-number lookup, which uses the
            ' new CurrencyCode, so this value appears only as the old side of the CurrencyCode
            ' entry.
            Dim oldCurrencyCode As String
            ' Stored product code, compared numerically with ProductCode. A stored 4 against a new
            ' 6 writes one entry whose raw values are 4 and 6.
            Dim oldProductCode As Short
            ' Lower product-day bound. It is compared independently of the upper bound in
            ' oldMaximumProductDay, so changing both writes two entries, and this one comes
            ' earlier in the batch because its check runs first.
            Dim oldMinimumProductDay As Short
            ' Read from ClearNetBalance and compared as a number. A stored 0 against a new 1 gives
            ' the texts "Old ClearNetBalance : 0" and "New ClearNetBalance : 1".
            Dim oldClearNetBalance As Short
            ' Short value for AgainstClearing. Like the other Short settings, it overflows on read
            ' if the column holds more than 32767.
            Dim oldAgainstClearing As Short
            ' Held as Decimal, so a stored 0.05 is kept exactly and the comparison with
            ' ProductRoundOff involves no binary rounding. A stored 0.05 against a new 0.10
            ' differs and is logged.
            Dim oldRoundOff As Decimal
            ' Integer rather than Short, so stored numbers up to 2147483647 read without overflow.
            ' A value such as 50000, too large for the Short locals around it, fits here.
            Dim oldLastAccountNumber As Integer
            Dim oldTODoption As Short
            ' Stored ClearingOption, read as a Short. When the column is NULL it starts as 0 and
            ' appears as 0 in the old-value text.
            Dim oldClearingOption As Short
            ' Stored WithdrawalPassing. Its check runs just before the interest-rate checks, which
            ' fixes where its entry falls in the batch.
            Dim oldWithdrawalPassing As Short
            ' Rates are held as Decimal. A stored 6.5 against a new 6.75 logs "Old
            ' CreditInterestRate : 6.5" and "New CreditInterestRate : 6.75". When & joins a
            ' Decimal to text, the decimal separator follows the current culture.
            Dim oldCreditInterestRate As Decimal
            ' Floor for the credit rate, compared on its own. A correction that changes the rate,
            ' its floor and its ceiling together writes three separate entries under the same
            ' batch ID.
            Dim oldMinCreditInterestRate As Decimal
            ' Ceiling for the credit rate, read from MaxCreditInterestRate and checked right after
            ' the floor.
            Dim oldMaxCreditInterestRate As Decimal
            ' Credit-interest round-off as Decimal. 1 against 0.5 differs and is logged; 1 against
            ' 1.00 does not.
            Dim oldCreditInterestRoundOff As Decimal
            ' Stored MinInterestTopay amount, compared exactly as a Decimal.
            Dim oldMinInterestTopay As Decimal
            ' Stored DebitInterestRate. When both change, its entry follows the MinInterestTopay
            ' entry, because the checks run in that order.
            Dim oldDebitInterestRate As Decimal
            ' Floor for the debit rate, compared with the MinDebitInterestRate property.
            Dim oldMinDebitInterestRate As Decimal
            Dim oldMaxDebitInterestRate As Decimal
            ' Debit round-off, handled like the credit round-off. A stored 0.5 against a new 1
            ' writes one entry.
            Dim oldDebitInterestRoundOff As Decimal
            ' Stored DebitInterestTocharge amount as Decimal. A NULL column reads as 0, so a new 0
            ' adds nothing.
            Dim oldDebitInterestTocharge As Decimal
            ' Minimum debit interest to charge, with its own check placed after
            ' DebitInterestTocharge.
            Dim oldMinDebitInterestTocharge As Decimal
            ' Stored AgainstClgInterestRate. It is checked before its floor, so its entry comes
            ' before the MinAgainstClgRate entry.
            Dim oldAgainstClgInterestRate As Decimal
            ' Floor for the against-clearing rate. The entry is logged under the field name
            ' MinAgainstClgRate, and the column is read as minAgainstClgRate.
            Dim oldMinAgainstClgRate As Decimal
            Dim oldMaxAgainstClgRate As Decimal
            ' Stored AgainstClgInterestTocharge amount as Decimal.
            Dim oldAgainstClgInterestTocharge As Decimal
            ' Minimum against-clearing interest to charge, compared exactly as a Decimal.
            Dim oldMinAgainstClgInterestTocharge As Decimal
            ' Stored PenalInterestRate. With 2 stored and 2.5 new, the entry carries 2 and 2.5 as
            ' its raw values.
            Dim oldPenalInterestRate As Decimal
            ' Floor for the penal rate, logged under the field name minPenalRate exactly as
            ' spelled there.
            Dim oldMinPenalRate As Decimal
            ' Ceiling for the penal rate, logged under maxPenalRate.
            Dim oldMaxPenalRate As Decimal
            ' Stored PenalInterestTocharge amount as Decimal.
            Dim oldPenalInterestTocharge As Decimal
            ' Minimum penal interest to charge, checked right after PenalInterestTocharge.
            Dim oldMinPenalInterestTocharge As Decimal
            ' Stored InterestApplyDays as a Short. 30 against 31 writes an entry.
            Dim oldInterestApplyDays As Short
            ' Date fields are declared as Object so they can carry DBNull.Value through to
            ' IsDateNull instead of collapsing to a default date.
            Dim oldNextInterestDueDate As Object
            ' Tax rate on interest as Decimal. A stored 10 against a new 10.0 compares equal and
            ' adds nothing.
            Dim oldTaxRateOnInterestRate As Decimal
            ' Tax-rate amount on interest, with its own check right after the rate's.
            Dim oldTaxRateOnInterestAmount As Decimal
            ' Stored account-closing charge, read from the column spelled AcountClosingCharges and
            ' logged under the same spelling.
            Dim oldAcountClosingCharges As Decimal
            ' Stored MinimumBalance as Decimal.
            Dim oldMinimumBalance As Decimal
            ' Declared as Object so it can hold either a Date or DBNull.Value. When both sides are
            ' dates, the later comparison is late-bound under Option Strict Off and compares the
            ' full date and time.
            Dim oldChargesAppliedDate As Object
            ' Stored Int7Cumm as a Short. 0 against 1 writes one entry.
            Dim oldInt7Cumm As Short
            ' Stored Live value as a Short. 0 against 1 writes "Old Live : 0" and "New Live : 1".
            Dim oldLive As Short
            ' Stored ChargesType text. A NULL column reads as "".
            Dim oldChargesType As String
            ' Integer count of free leafs, so stored values above 32767 read without overflow.
            Dim oldFreeLeafs As Integer
            ' Per-leaf charge as Decimal. 1.5 against 2 writes one entry.
            Dim oldChargePerLeafs As Decimal
            ' Under Option Strict Off, a stored non-text value such as a number is turned into its
            ' string form on assignment, so the comparison further down always compares text.
            Dim oldChargeMinBalance As String
            ' A month count held as Decimal, so a stored 3 and a new 3.0 compare equal and write
            ' nothing.
            Dim oldNoofMonthForCharges As Decimal
            ' Declared as Object for the same DBNull-or-Date reason as the other date settings.
            Dim oldChargesCutOffDate As Object
            ' Stored InterestRatePattern as a Short. Any change in its number adds an entry.
            Dim oldInterestRatePattern As Short
            ' Stored HolidayInterest as a Short.
            Dim oldHolidayInterest As Short
            ' Stored InterestAfterMaturity as a Short.
            Dim oldInterestAfterMaturity As Short
            ' Number of part withdrawals as a Short. 2 against 4 writes one entry.
            Dim oldNoOfPartWithdrawal As Short
            ' Minimum part-withdrawal amount as Decimal.
            Dim oldMinAmountWithdrawal As Decimal
            ' Multiple-of amount as Decimal. 100 against 100.00 compares equal.
            Dim oldInMultipleOfAmount As Decimal
            ' Maximum part-withdrawal amount as Decimal, with its own check after
            ' InMultipleOfAmount.
            Dim oldMaxAmountPartWithdrawal As Decimal
            ' Integer receipt number. A stored 1200 against a new 1250 gives the texts "Old
            ' ReceiptNumber : 1200" and "New ReceiptNumber : 1250".
            Dim oldReceiptNumber As Integer
            ' Receipt prefix text. A NULL column becomes "", so a new "" writes no entry.
            Dim oldReceiptAlpha As String
            ' Stored PassBookCharges setting as a Short.
            Dim oldPassBookCharges As Short
            ' Account-number settings such as this one are held as Double and compared for exact
            ' equality. The message text shows the Double's string form.
            Dim oldGLAcForPBCharges As Double
            ' Passbook charge amount as Decimal. It is compared separately from the
            ' PassBookCharges setting above.
            Dim oldPBChargesAmt As Decimal
            ' Four transaction limits follow, each compared on its own. Raising only the credit
            ' cash limit from 50000 to 75000 adds exactly one entry.
            Dim oldCrCashTrnsLimit As Decimal
            ' Stored credit limit for other transactions, as Decimal.
            Dim oldCrOtherLimit As Decimal
            ' Stored debit cash limit, as Decimal.
            Dim oldDrCashTrnsLimit As Decimal
            ' Stored debit limit for other transactions, as Decimal.
            Dim oldDrOtherLimit As Decimal
            ' Tax rate on debit interest as Decimal.
            Dim oldTaxRateOnDrInterest As Decimal
            ' TDS rate on credit interest as Decimal. 10 against 7.5 writes one entry.
            Dim oldTDSRateOnCrInterest As Decimal
            ' The first-entry settings for cash, clearing and transfer are three Short values,
            ' each with its own check and its own entry.
            Dim oldFirstEntryCashAllowed As Short
            Dim oldFirstEntryClgAllowed As Short
            Dim oldFirstEntryTrfAllowed As Short
            ' Minimum first-entry amounts, one per channel, as Decimal. Their checks run right
            ' after the three Short settings.
            Dim oldMinFirstEntryCashAmt As Decimal
            Dim oldMinFirstEntryClgAmt As Decimal
            Dim oldMinFirstEntryTrfAmt As Decimal
            ' Stored AllowIntOnPartMth as a Short.
            Dim oldAllowIntOnPartMth As Short
            ' Declared as Object so the value taken directly from the row, DBNull included, is
            ' held without conversion.
            Dim oldStartingDate As Object
            ' Declared as Object for the same reason as oldStartingDate.
            Dim oldEndingDate As Object
            Dim oldHOStartingDate As Object
            Dim oldHOEndingDate As Object
            ' Upper product-day bound. Its check runs much later in the batch than the lower
            ' bound's, even though both are read near each other.
            Dim oldMaximumProductDay As Short
            ' Stored IntroducerReqd as a Short.
            Dim oldIntroducerReqd As Short
            ' Decimal read from the MaxLimitAmount column. It is separate from oldMaxLimitAmt
            ' further down, which reads a different column and has its own check.
            Dim oldMaxLimitAmount As Decimal
            ' Decimal read from the MinLimitAmount column, separate from oldMinLimitAmt.
            Dim oldMinLimitAmount As Decimal
            ' Stored TODAllowed as a Short.
            Dim oldTODAllowed As Short
            ' Maximum limit period in days, as a Short.
            Dim oldMaxLimitPeriodDays As Short
            ' Decimal read from the MinLimitAmt column.
            Dim oldMinLimitAmt As Decimal
            ' Decimal read from the MaxLimitAmt column.
            Dim oldMaxLimitAmt As Decimal
            ' Minimum balance with a cheque book, as Decimal.
            Dim oldMinBalanceWithChqBook As Decimal
            ' Boolean settings read a stored NULL as False. Under Option Strict Off, a numeric
            ' column value converts with zero as False and any other number as True.
            Dim oldLateIntApplicable As Boolean
            ' Double, unlike the Decimal round-off values above, so its check is a floating-point
            ' comparison.
            Dim oldLateIntRoundOff As Double
            ' Minimum late interest as Decimal.
            Dim oldMinLateInterest As Decimal
            ' Integer read from ApplyLateIntOn. Values above 32767 fit here.
            Dim oldApplyLateIntOn As Integer
            ' Account number for late interest, held as a Double.
            Dim oldLateIntAcno As Double
            ' From here on, the Boolean settings compare as True or False only. A stored True
            ' against a new False writes one entry.
            Dim oldReceivableAccounting As Boolean
            ' Charges-payable account held as a Double.
            Dim oldChargesPayableAccount As Double
            ' Penal-payable account held as a Double.
            Dim oldPenalPayableAccount As Double
            ' Boolean CreatePartyVoucher setting. A stored NULL reads as False.
            Dim oldCreatePartyVoucher As Boolean
            ' Boolean ReceivableEntry setting.
            Dim oldReceivableEntry As Boolean
            ' Boolean ReceivedCPI setting.
            Dim oldReceivedCPI As Boolean
            ' Boolean CheckTDBalForChg setting.
            Dim oldCheckTDBalForChg As Boolean
            ' Decimal TDBalanceForMinBal amount.
            Dim oldTDBalanceForMinBal As Decimal
            ' Byte settings hold 0 to 255. A stored value outside that range throws when the row
            ' is read.
            Dim oldPassUnderDisWithLimit As Byte
            ' Stored PassbookPrintingAllow as a Short.
            Dim oldPassbookPrintingAllow As Short
            ' Minimum balance for interest calculation as Decimal.
            Dim oldMinBalForIntCal As Decimal
            ' Stored IsForMobile as a Short. 0 against 1 writes one entry.
            Dim oldIsForMobile As Short
            ' Stored CalcMinBalChgAcClose as a Short.
            Dim oldCalcMinBalChgAcClose As Short
            ' Stored CalcAvgBalChgAcClose as a Short.
            Dim oldCalcAvgBalChgAcClose As Short
            ' Nominal member loan limit as Decimal.
            Dim oldNominalMemberLoanLimit As Decimal
            ' Byte, so a stored value must be 0 to 255. It is read from the lower-case
            ' minbalchgtype column.
            Dim oldMinBalChgType As Byte
            ' Stored MinDueInstalmentPartWithdrawal as a Short.
            Dim oldMinDueInstalmentPartWithdrawal As Short
            ' Stored AllowTrnWithoutChqNo as a Short.
            Dim oldAllowTrnWithoutChqNo As Short
            Dim oldCalcPeriodicChargeAcClose As Short
            ' Declared as Object and taken directly from the row, so it may hold DBNull.Value.
            Dim oldSBCAIntLastProvisionDate As Object
            ' Provision amount as Decimal.
            Dim oldSBCAIntProvisionAmt As Decimal
            ' Byte, so the stored value must be 0 to 255.
            Dim oldIntAsPerRepaySch As Byte
            ' Stored IntroEligiblePeriod as a Short. 6 against 12 writes one entry.
            Dim oldIntroEligiblePeriod As Short
            ' The fixed value 9999 is used as the branch for the whole method. It selects the
            ' working date, it is the first argument of every AddChanges call, and it is the new
            ' side of the BranchCode comparison. As a result, a BranchCode entry is written
            ' whenever the stored branch code is anything other than 9999, and that entry always
            ' records 9999 as the new value, whatever branch the object itself carries. 9999 fits
            ' in a Short, the type the calls receive.
            Dim iBranchCodeU As Short = 9999
            ' The working date is fetched for the fixed branch 9999, not for the branch stored in
            ' the row. That same date goes unchanged into every entry of the batch.
            dWorkingDate = FetchWorkingDate(iBranchCodeU)
            ' Every entry of this call carries the same batch ID, so all the field changes of a
            ' single correction can be read back together. iBatchID is not a local, so it stays
            ' set on the object after the method returns. It is taken before the row is read,
            ' which means a failure on an empty rsMain still happens after the batch ID has been
            ' requested.
            iBatchID = GetCorrectionBatchID()
            ' A new currency object for each call. GetRecord is asked for the corrected
            ' CurrencyCode on the next line, before any row value is read.
            oCurrency = New bCurrency
            ' The lookup uses the new CurrencyCode, not the stored one. A correction that also
            ' changes the currency therefore logs every entry, including the CurrencyCode entry,
            ' under the new currency's number. When GetRecord returns False, iCurrnumcode keeps
            ' its default of 0 and every entry carries currency number 0.
            If oCurrency.GetRecord(CurrencyCode) Then iCurrnumcode = oCurrency.NumCode
            ' Only NumCode is needed from the currency object, so the reference is dropped once it
            ' has been read.
            oCurrency = Nothing
            ' Only the first row of rsMain is read; any further rows are ignored.
            With rsMain
                ' Each column is read through IIf, which always evaluates both branches. Reading a
                ' DBNull column does not throw, so the extra evaluation does no harm. The result
                ' is an Object, and with Option Strict Off it is narrowed to the variable's type
                ' on assignment. A stored value outside the target range throws OverflowException
                ' here, for example 40000 into a Short or 300 into a Byte. That happens before any
                ' entry reaches bChangeHistory, and the exception goes to the Catch below.
                oldBranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                ' A NULL column becomes 0, "" or False rather than staying empty. The new value is
                ' then compared against that default, so a stored NULL and a new 0, "" or False
                ' compare equal and no entry is written. When a NULL is changed to something else,
                ' the history shows the default as the old value, for example "Old Code: 0".
                oldCode = IIf(IsDBNull(.Rows(0)("Code")), 0, .Rows(0)("Code"))
                ' Read as text. Under Option Strict Off, a stored non-text value would be turned
                ' into its string form on assignment.
                oldCurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
                ' The column value arrives as an Object holding the column's own type and is
                ' narrowed to Short here. A stored 5 stays 5.
                oldProductCode = IIf(IsDBNull(.Rows(0)("ProductCode")), 0, .Rows(0)("ProductCode"))
                ' A stored NULL reads as 0, so a new MinimumProductDay of 0 writes no entry.
                oldMinimumProductDay = IIf(IsDBNull(.Rows(0)("MinimumProductDay")), 0, .Rows(0)("MinimumProductDay"))
                ' Narrowed to Short on assignment, like the reads around it.
                oldClearNetBalance = IIf(IsDBNull(.Rows(0)("ClearNetBalance")), 0, .Rows(0)("ClearNetBalance"))
                oldAgainstClearing = IIf(IsDBNull(.Rows(0)("AgainstClearing")), 0, .Rows(0)("AgainstClearing"))
                ' The column is Roundoff, but the property it is compared with is ProductRoundOff,
                ' and the history entry is logged under the field name ProductRoundOff.
                oldRoundOff = IIf(IsDBNull(.Rows(0)("Roundoff")), 0, .Rows(0)("Roundoff"))
                ' A NULL LastAccountNumber reads as 0, so a correction that sets it to 0 logs
                ' nothing.
                oldLastAccountNumber = IIf(IsDBNull(.Rows(0)("LastAccountNumber")), 0, .Rows(0)("LastAccountNumber"))
                oldTODoption = IIf(IsDBNull(.Rows(0)("TODoption")), 0, .Rows(0)("TODoption"))
                oldClearingOption = IIf(IsDBNull(.Rows(0)("ClearingOption")), 0, .Rows(0)("ClearingOption"))
                oldWithdrawalPassing = IIf(IsDBNull(.Rows(0)("WithdrawalPassing")), 0, .Rows(0)("WithdrawalPassing"))
                ' The Decimal keeps the stored scale, so a stored 6.50 appears as 6.50 in the
                ' old-value text.
                oldCreditInterestRate = IIf(IsDBNull(.Rows(0)("CreditInterestRate")), 0, .Rows(0)("CreditInterestRate"))
                oldMinCreditInterestRate = IIf(IsDBNull(.Rows(0)("MinCreditInterestRate")), 0, .Rows(0)("MinCreditInterestRate"))
                oldMaxCreditInterestRate = IIf(IsDBNull(.Rows(0)("MaxCreditInterestRate")), 0, .Rows(0)("MaxCreditInterestRate"))
                oldCreditInterestRoundOff = IIf(IsDBNull(.Rows(0)("CreditInterestRoundOff")), 0, .Rows(0)("CreditInterestRoundOff"))
                oldMinInterestTopay = IIf(IsDBNull(.Rows(0)("MinInterestTopay")), 0, .Rows(0)("MinInterestTopay"))
                ' Read like the credit rate above. A NULL column becomes 0.
                oldDebitInterestRate = IIf(IsDBNull(.Rows(0)("DebitInterestRate")), 0, .Rows(0)("DebitInterestRate"))
                oldMinDebitInterestRate = IIf(IsDBNull(.Rows(0)("MinDebitInterestRate")), 0, .Rows(0)("MinDebitInterestRate"))
                oldMaxDebitInterestRate = IIf(IsDBNull(.Rows(0)("MaxDebitInterestRate")), 0, .Rows(0)("MaxDebitInterestRate"))
                oldDebitInterestRoundOff = IIf(IsDBNull(.Rows(0)("DebitInterestRoundOff")), 0, .Rows(0)("DebitInterestRoundOff"))
                oldDebitInterestTocharge = IIf(IsDBNull(.Rows(0)("DebitInterestTocharge")), 0, .Rows(0)("DebitInterestTocharge"))
                oldMinDebitInterestTocharge = IIf(IsDBNull(.Rows(0)("MinDebitInterestTocharge")), 0, .Rows(0)("MinDebitInterestTocharge"))
                oldAgainstClgInterestRate = IIf(IsDBNull(.Rows(0)("AgainstClgInterestRate")), 0, .Rows(0)("AgainstClgInterestRate"))
                ' The column names here are written in lower case. Looking up a DataTable column
                ' by name falls back to a case-insensitive match when no exact-case name exists,
                ' so these reads find the column as long as only one column matches when case is
                ' ignored.
                oldMinAgainstClgRate = IIf(IsDBNull(.Rows(0)("minAgainstClgRate")), 0, .Rows(0)("minAgainstClgRate"))
                oldMaxAgainstClgRate = IIf(IsDBNull(.Rows(0)("maxAgainstClgRate")), 0, .Rows(0)("maxAgainstClgRate"))
                oldAgainstClgInterestTocharge = IIf(IsDBNull(.Rows(0)("AgainstClgInterestTocharge")), 0, .Rows(0)("AgainstClgInterestTocharge"))
                oldMinAgainstClgInterestTocharge = IIf(IsDBNull(.Rows(0)("MinAgainstClgInterestTocharge")), 0, .Rows(0)("MinAgainstClgInterestTocharge"))
                oldPenalInterestRate = IIf(IsDBNull(.Rows(0)("PenalInterestRate")), 0, .Rows(0)("PenalInterestRate"))
                oldMinPenalRate = IIf(IsDBNull(.Rows(0)("minPenalRate")), 0, .Rows(0)("minPenalRate"))
                oldMaxPenalRate = IIf(IsDBNull(.Rows(0)("maxPenalRate")), 0, .Rows(0)("maxPenalRate"))
                oldPenalInterestTocharge = IIf(IsDBNull(.Rows(0)("PenalInterestTocharge")), 0, .Rows(0)("PenalInterestTocharge"))
                oldMinPenalInterestTocharge = IIf(IsDBNull(.Rows(0)("MinPenalInterestTocharge")), 0, .Rows(0)("MinPenalInterestTocharge"))
                ' Narrowed to Short on assignment. A stored 30 arrives as 30.
                oldInterestApplyDays = IIf(IsDBNull(.Rows(0)("InterestApplyDays")), 0, .Rows(0)("InterestApplyDays"))
                ' Date columns keep DBNull.Value instead of a default value, so the date
                ' comparisons further down pass an empty stored date to IsDateNull unchanged.
                oldNextInterestDueDate = IIf(IsDBNull(.Rows(0)("NextInterestDueDate")), DBNull.Value, .Rows(0)("NextInterestDueDate"))
                ' A NULL tax rate reads as 0 and is compared as 0.
                oldTaxRateOnInterestRate = IIf(IsDBNull(.Rows(0)("TaxRateOnInterestRate")), 0, .Rows(0)("TaxRateOnInterestRate"))
                oldTaxRateOnInterestAmount = IIf(IsDBNull(.Rows(0)("TaxRateOnInterestAmount")), 0, .Rows(0)("TaxRateOnInterestAmount"))
                oldAcountClosingCharges = IIf(IsDBNull(.Rows(0)("AcountClosingCharges")), 0, .Rows(0)("AcountClosingCharges"))
                oldMinimumBalance = IIf(IsDBNull(.Rows(0)("MinimumBalance")), 0, .Rows(0)("MinimumBalance"))
                oldChargesAppliedDate = IIf(IsDBNull(.Rows(0)("ChargesAppliedDate")), DBNull.Value, .Rows(0)("ChargesAppliedDate"))
                oldInt7Cumm = IIf(IsDBNull(.Rows(0)("Int7Cumm")), 0, .Rows(0)("Int7Cumm"))
                ' A stored NULL in Live reads as 0, so a new 0 leaves no trace in the history.
                oldLive = IIf(IsDBNull(.Rows(0)("Live")), 0, .Rows(0)("Live"))
                oldChargesType = IIf(IsDBNull(.Rows(0)("ChargesType")), "", .Rows(0)("ChargesType"))
                ' Read into an Integer, so values up to 2147483647 fit.
                oldFreeLeafs = IIf(IsDBNull(.Rows(0)("FreeLeafs")), 0, .Rows(0)("FreeLeafs"))
                oldChargePerLeafs = IIf(IsDBNull(.Rows(0)("ChargePerLeafs")), 0, .Rows(0)("ChargePerLeafs"))
                oldChargeMinBalance = IIf(IsDBNull(.Rows(0)("ChargeMinBalance")), "", .Rows(0)("ChargeMinBalance"))
                ' A stored whole number of months becomes a Decimal, for example 3 becomes 3.
                oldNoofMonthForCharges = IIf(IsDBNull(.Rows(0)("NoofMonthForCharges")), 0, .Rows(0)("NoofMonthForCharges"))
                oldChargesCutOffDate = IIf(IsDBNull(.Rows(0)("ChargesCutOffDate")), DBNull.Value, .Rows(0)("ChargesCutOffDate"))
                oldInterestRatePattern = IIf(IsDBNull(.Rows(0)("InterestRatePattern")), 0, .Rows(0)("InterestRatePattern"))
                oldHolidayInterest = IIf(IsDBNull(.Rows(0)("HolidayInterest")), 0, .Rows(0)("HolidayInterest"))
                oldInterestAfterMaturity = IIf(IsDBNull(.Rows(0)("InterestAfterMaturity")), 0, .Rows(0)("InterestAfterMaturity"))
                oldNoOfPartWithdrawal = IIf(IsDBNull(.Rows(0)("NoOfPartWithdrawal")), 0, .Rows(0)("NoOfPartWithdrawal"))
                oldMinAmountWithdrawal = IIf(IsDBNull(.Rows(0)("MinAmountWithdrawal")), 0, .Rows(0)("MinAmountWithdrawal"))
                oldInMultipleOfAmount = IIf(IsDBNull(.Rows(0)("InMultipleOfAmount")), 0, .Rows(0)("InMultipleOfAmount"))
                oldMaxAmountPartWithdrawal = IIf(IsDBNull(.Rows(0)("MaxAmountPartWithdrawal")), 0, .Rows(0)("MaxAmountPartWithdrawal"))
                ' Read into an Integer. A NULL receipt number becomes 0.
                oldReceiptNumber = IIf(IsDBNull(.Rows(0)("ReceiptNumber")), 0, .Rows(0)("ReceiptNumber"))
                oldReceiptAlpha = IIf(IsDBNull(.Rows(0)("ReceiptAlpha")), "", .Rows(0)("ReceiptAlpha"))
                oldPassBookCharges = IIf(IsDBNull(.Rows(0)("PassBookCharges")), 0, .Rows(0)("PassBookCharges"))
                ' A stored numeric value converts to Double here. Whole numbers up to
                ' 9007199254740992 (2^53) convert exactly, so account numbers in that range keep
                ' every digit for the later equality check.
                oldGLAcForPBCharges = IIf(IsDBNull(.Rows(0)("GLAcForPBCharges")), 0, .Rows(0)("GLAcForPBCharges"))
                oldPBChargesAmt = IIf(IsDBNull(.Rows(0)("PBChargesAmt")), 0, .Rows(0)("PBChargesAmt"))
                oldCrCashTrnsLimit = IIf(IsDBNull(.Rows(0)("CrCashTrnsLimit")), 0, .Rows(0)("CrCashTrnsLimit"))
                oldCrOtherLimit = IIf(IsDBNull(.Rows(0)("CrOtherLimit")), 0, .Rows(0)("CrOtherLimit"))
                oldDrCashTrnsLimit = IIf(IsDBNull(.Rows(0)("DrCashTrnsLimit")), 0, .Rows(0)("DrCashTrnsLimit"))
                oldDrOtherLimit = IIf(IsDBNull(.Rows(0)("DrOtherLimit")), 0, .Rows(0)("DrOtherLimit"))
                oldTaxRateOnDrInterest = IIf(IsDBNull(.Rows(0)("TaxRateOnDrInterest")), 0, .Rows(0)("TaxRateOnDrInterest"))
                oldTDSRateOnCrInterest = IIf(IsDBNull(.Rows(0)("TDSRateOnCrInterest")), 0, .Rows(0)("TDSRateOnCrInterest"))
                oldFirstEntryCashAllowed = IIf(IsDBNull(.Rows(0)("FirstEntryCashAllowed")), 0, .Rows(0)("FirstEntryCashAllowed"))
                oldFirstEntryClgAllowed = IIf(IsDBNull(.Rows(0)("FirstEntryClgAllowed")), 0, .Rows(0)("FirstEntryClgAllowed"))
                oldFirstEntryTrfAllowed = IIf(IsDBNull(.Rows(0)("FirstEntryTrfAllowed")), 0, .Rows(0)("FirstEntryTrfAllowed"))
                oldMinFirstEntryCashAmt = IIf(IsDBNull(.Rows(0)("MinFirstEntryCashAmt")), 0, .Rows(0)("MinFirstEntryCashAmt"))
                oldMinFirstEntryClgAmt = IIf(IsDBNull(.Rows(0)("MinFirstEntryClgAmt")), 0, .Rows(0)("MinFirstEntryClgAmt"))
                oldMinFirstEntryTrfAmt = IIf(IsDBNull(.Rows(0)("MinFirstEntryTrfAmt")), 0, .Rows(0)("MinFirstEntryTrfAmt"))
                oldAllowIntOnPartMth = IIf(IsDBNull(.Rows(0)("AllowIntOnPartMth")), 0, .Rows(0)("AllowIntOnPartMth"))
                ' StartingDate and EndingDate are taken as they stand, DBNull included. For the
                ' comparisons below this has the same effect as the IIf form used for the other
                ' date columns.
                oldStartingDate = .Rows(0)("StartingDate")
                oldEndingDate = .Rows(0)("EndingDate")
                oldMaximumProductDay = IIf(IsDBNull(.Rows(0)("MaximumProductDay")), 0, .Rows(0)("MaximumProductDay"))
                oldIntroducerReqd = IIf(IsDBNull(.Rows(0)("IntroducerReqd")), 0, .Rows(0)("IntroducerReqd"))
                oldMaxLimitAmount = IIf(IsDBNull(.Rows(0)("MaxLimitAmount")), 0, .Rows(0)("MaxLimitAmount"))
                oldMinLimitAmount = IIf(IsDBNull(.Rows(0)("MinLimitAmount")), 0, .Rows(0)("MinLimitAmount"))
                oldTODAllowed = IIf(IsDBNull(.Rows(0)("TODAllowed")), 0, .Rows(0)("TODAllowed"))
                oldMaxLimitPeriodDays = IIf(IsDBNull(.Rows(0)("MaxLimitPeriodDays")), 0, .Rows(0)("MaxLimitPeriodDays"))
                oldMinLimitAmt = IIf(IsDBNull(.Rows(0)("MinLimitAmt")), 0, .Rows(0)("MinLimitAmt"))
                oldMaxLimitAmt = IIf(IsDBNull(.Rows(0)("MaxLimitAmt")), 0, .Rows(0)("MaxLimitAmt"))
                oldMinBalanceWithChqBook = IIf(IsDBNull(.Rows(0)("MinBalanceWithChqBook")), 0, .Rows(0)("MinBalanceWithChqBook"))
                ' A stored NULL becomes False, so a new value of False compares equal to it and
                ' writes no entry.
                oldLateIntApplicable = IIf(IsDBNull(.Rows(0)("LateIntApplicable")), False, .Rows(0)("LateIntApplicable"))
                oldLateIntRoundOff = IIf(IsDBNull(.Rows(0)("LateIntRoundOff")), 0, .Rows(0)("LateIntRoundOff"))
                oldMinLateInterest = IIf(IsDBNull(.Rows(0)("MinLateInterest")), 0, .Rows(0)("MinLateInterest"))
                ' Read into an Integer, unlike the Short reads around it.
                oldApplyLateIntOn = IIf(IsDBNull(.Rows(0)("ApplyLateIntOn")), 0, .Rows(0)("ApplyLateIntOn"))
                ' Account number converted to Double, subject to the same 2^53 exact-integer range
                ' as GLAcForPBCharges.
                oldLateIntAcno = IIf(IsDBNull(.Rows(0)("LateIntAcno")), 0, .Rows(0)("LateIntAcno"))
                oldReceivableAccounting = IIf(IsDBNull(.Rows(0)("ReceivableAccounting")), False, .Rows(0)("ReceivableAccounting"))
                ' Double read for the charges-payable account. A NULL becomes 0.
                oldChargesPayableAccount = IIf(IsDBNull(.Rows(0)("ChargesPayableAccount")), 0, .Rows(0)("ChargesPayableAccount"))
                ' Double read for the penal-payable account.
                oldPenalPayableAccount = IIf(IsDBNull(.Rows(0)("PenalPayableAccount")), 0, .Rows(0)("PenalPayableAccount"))
                oldCreatePartyVoucher = IIf(IsDBNull(.Rows(0)("CreatePartyVoucher")), False, .Rows(0)("CreatePartyVoucher"))
                oldReceivableEntry = IIf(IsDBNull(.Rows(0)("ReceivableEntry")), False, .Rows(0)("ReceivableEntry"))
                oldReceivedCPI = IIf(IsDBNull(.Rows(0)("ReceivedCPI")), False, .Rows(0)("ReceivedCPI"))
                oldCheckTDBalForChg = IIf(IsDBNull(.Rows(0)("CheckTDBalForChg")), False, .Rows(0)("CheckTDBalForChg"))
                oldTDBalanceForMinBal = IIf(IsDBNull(.Rows(0)("TDBalanceForMinBal")), 0, .Rows(0)("TDBalanceForMinBal"))
                ' The column value must fit in a Byte, 0 to 255, or this assignment throws.
                oldPassUnderDisWithLimit = IIf(IsDBNull(.Rows(0)("PassUnderDisWithLimit")), 0, .Rows(0)("PassUnderDisWithLimit"))
                ' Narrowed to Short. A NULL becomes 0.
                oldPassbookPrintingAllow = IIf(IsDBNull(.Rows(0)("PassbookPrintingAllow")), 0, .Rows(0)("PassbookPrintingAllow"))
                oldMinBalForIntCal = IIf(IsDBNull(.Rows(0)("MinBalForIntCal")), 0, .Rows(0)("MinBalForIntCal"))
                oldIsForMobile = IIf(IsDBNull(.Rows(0)("IsForMobile")), 0, .Rows(0)("IsForMobile"))
                oldCalcMinBalChgAcClose = IIf(IsDBNull(.Rows(0)("CalcMinBalChgAcClose")), 0, .Rows(0)("CalcMinBalChgAcClose"))
                oldCalcAvgBalChgAcClose = IIf(IsDBNull(.Rows(0)("CalcAvgBalChgAcClose")), 0, .Rows(0)("CalcAvgBalChgAcClose"))
                ' Decimal read. A stored 25000 stays 25000.
                oldNominalMemberLoanLimit = IIf(IsDBNull(.Rows(0)("NominalMemberLoanLimit")), 0, .Rows(0)("NominalMemberLoanLimit"))
                ' The lower-case column name minbalchgtype relies on the same by-name lookup rule
                ' as the other lower-case reads. The value must fit in a Byte.
                oldMinBalChgType = IIf(IsDBNull(.Rows(0)("minbalchgtype")), 0, .Rows(0)("minbalchgtype"))
                ' Narrowed to Short. A NULL becomes 0.
                oldMinDueInstalmentPartWithdrawal = IIf(IsDBNull(.Rows(0)("MinDueInstalmentPartWithdrawal")), 0, .Rows(0)("MinDueInstalmentPartWithdrawal"))
                oldAllowTrnWithoutChqNo = IIf(IsDBNull(.Rows(0)("AllowTrnWithoutChqNo")), 0, .Rows(0)("AllowTrnWithoutChqNo"))
                oldCalcPeriodicChargeAcClose = IIf(IsDBNull(.Rows(0)("CalcPeriodicChargeAcClose")), 0, .Rows(0)("CalcPeriodicChargeAcClose"))
                ' Taken as it stands, DBNull included, so the date gate further down can see an
                ' empty stored date.
                oldSBCAIntLastProvisionDate = .Rows(0)("SBCAIntLastProvisionDate")
                ' Decimal read of the provision amount. A NULL becomes 0.
                oldSBCAIntProvisionAmt = IIf(IsDBNull(.Rows(0)("SBCAIntProvisionAmt")), 0, .Rows(0)("SBCAIntProvisionAmt"))
                ' Byte read, so only 0 to 255 is accepted.
                oldIntAsPerRepaySch = IIf(IsDBNull(.Rows(0)("IntAsPerRepaySch")), 0, .Rows(0)("IntAsPerRepaySch"))
                ' Last column read. After it come only the comparisons, so any overflow on read
                ' has already surfaced by this point.
                oldIntroEligiblePeriod = IIf(IsDBNull(.Rows(0)("IntroEligiblePeriod")), 0, .Rows(0)("IntroEligiblePeriod"))

                ' One bChangeHistory instance receives every entry of this correction, in the
                ' order of the comparisons below, so entry order follows the order of these If
                ' blocks. Any change to the fixed trailing arguments has to be repeated in every
                ' call, or the entries of one batch stop matching each other.
                With New bChangeHistory
                    ' Code is compared here and is also passed as the record key of every entry
                    ' below. When Code itself changes, this entry and every other entry of the
                    ' batch are keyed by the new Code, and the old Code survives only as this
                    ' entry's old value.
                    If oldCode <> Code Then
                        ' The flag is set before AddChanges runs. If AddChanges throws, the flag
                        ' already reads True although that entry may not have been added.
                        bDataChanged = True
                        ' The argument order is the same in every call. It runs: branch, batch,
                        ' table name, field name, old value raw, old value as "Old ... : " text,
                        ' new value raw, new value as text, record key Code, 0, working date,
                        ' LastCorrectionOpr twice, 1, CorrectedNode, DBNull.Value, currency
                        ' number, 0, Nothing, Nothing. Only the field name and the four value
                        ' arguments change from one call to the next.
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "Code", oldCode, "Old Code: " & oldCode, Code, "New Code: " & Code, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The new side of this comparison is the fixed 9999, not a property of the
                    ' object, so the result depends only on the stored branch code.
                    If oldBranchCode <> iBranchCodeU Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "BranchCode", oldBranchCode, "Old BranchCode : " & oldBranchCode, iBranchCodeU, "New BranchCode : " & iBranchCodeU, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' With a stored ProductCode of 4 and a new one of 6, this adds an entry with
                    ' raw values 4 and 6 and the texts "Old ProductCode : 4" and "New ProductCode
                    ' : 6", keyed by the current Code.
                    If oldProductCode <> ProductCode Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ProductCode", oldProductCode, "Old ProductCode : " & oldProductCode, ProductCode, "New ProductCode : " & ProductCode, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared independently of MaximumProductDay, so narrowing the range from
                    ' both ends writes this entry and a separate one later in the batch.
                    If oldMinimumProductDay <> MinimumProductDay Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinimumProductDay", oldMinimumProductDay, "Old MinimumProductDay : " & oldMinimumProductDay, MinimumProductDay, "New MinimumProductDay : " & MinimumProductDay, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' A stored 0 and a new 1 differ, so one entry is added. A stored NULL and a
                    ' new 0 do not differ.
                    If oldClearNetBalance <> ClearNetBalance Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ClearNetBalance", oldClearNetBalance, "Old ClearNetBalance : " & oldClearNetBalance, ClearNetBalance, "New ClearNetBalance : " & ClearNetBalance, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The new value is passed both raw and inside the text, so a reader of the
                    ' history gets the number twice in different forms.
                    If oldAgainstClearing <> AgainstClearing Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "AgainstClearing", oldAgainstClearing, "Old AgainstClearing : " & oldAgainstClearing, AgainstClearing, "New AgainstClearing : " & AgainstClearing, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The field is logged under the property name ProductRoundOff, while the
                    ' stored column is named Roundoff. A search of the history by field name has
                    ' to use ProductRoundOff.
                    If oldRoundOff <> ProductRoundOff Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ProductRoundOff", oldRoundOff, "Old ProductRoundOff : " & oldRoundOff, ProductRoundOff, "New ProductRoundOff : " & ProductRoundOff, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as whole numbers. A stored 1050 against a new 1051 writes one
                    ' entry, so even a change of one shows up in the history.
                    If oldLastAccountNumber <> LastAccountNumber Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "LastAccountNumber", oldLastAccountNumber, "Old LastAccountNumber : " & oldLastAccountNumber, LastAccountNumber, "New LastAccountNumber : " & LastAccountNumber, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    If oldTODoption <> TODoption Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "TODoption", oldTODoption, "Old TODoption : " & oldTODoption, TODoption, "New TODoption : " & TODoption, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    If oldClearingOption <> ClearingOption Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ClearingOption", oldClearingOption, "Old ClearingOption : " & oldClearingOption, ClearingOption, "New ClearingOption : " & ClearingOption, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The last of the Short settings before the rate checks.
                    If oldWithdrawalPassing <> WithdrawalPassing Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "WithdrawalPassing", oldWithdrawalPassing, "Old WithdrawalPassing : " & oldWithdrawalPassing, WithdrawalPassing, "New WithdrawalPassing : " & WithdrawalPassing, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison. 6.5 and 6.50 compare equal, while 6.5 and 6.51
                    ' differ and are logged.
                    If oldCreditInterestRate <> CreditInterestRate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "CreditInterestRate", oldCreditInterestRate, "Old CreditInterestRate : " & oldCreditInterestRate, CreditInterestRate, "New CreditInterestRate : " & CreditInterestRate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The floor is checked separately from the rate, so moving only the floor
                    ' writes just this entry.
                    If oldMinCreditInterestRate <> MinCreditInterestRate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinCreditInterestRate", oldMinCreditInterestRate, "Old MinCreditInterestRate : " & oldMinCreditInterestRate, MinCreditInterestRate, "New MinCreditInterestRate : " & MinCreditInterestRate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The ceiling's entry, when present, follows the floor's.
                    If oldMaxCreditInterestRate <> MaxCreditInterestRate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MaxCreditInterestRate", oldMaxCreditInterestRate, "Old MaxCreditInterestRate : " & oldMaxCreditInterestRate, MaxCreditInterestRate, "New MaxCreditInterestRate : " & MaxCreditInterestRate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' A stored 1 against a new 0.5 writes one entry showing both values.
                    If oldCreditInterestRoundOff <> CreditInterestRoundOff Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "CreditInterestRoundOff", oldCreditInterestRoundOff, "Old CreditInterestRoundOff : " & oldCreditInterestRoundOff, CreditInterestRoundOff, "New CreditInterestRoundOff : " & CreditInterestRoundOff, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the minimum interest to pay.
                    If oldMinInterestTopay <> MinInterestTopay Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinInterestTopay", oldMinInterestTopay, "Old MinInterestTopay : " & oldMinInterestTopay, MinInterestTopay, "New MinInterestTopay : " & MinInterestTopay, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' A stored 12 against a new 11.5 writes one entry.
                    If oldDebitInterestRate <> DebitInterestRate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "DebitInterestRate", oldDebitInterestRate, "Old DebitInterestRate : " & oldDebitInterestRate, DebitInterestRate, "New DebitInterestRate : " & DebitInterestRate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Checked after DebitInterestRate, so its entry follows the rate's in the
                    ' batch.
                    If oldMinDebitInterestRate <> MinDebitInterestRate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinDebitInterestRate", oldMinDebitInterestRate, "Old MinDebitInterestRate : " & oldMinDebitInterestRate, MinDebitInterestRate, "New MinDebitInterestRate : " & MinDebitInterestRate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the debit round-off.
                    If oldDebitInterestRoundOff <> DebitInterestRoundOff Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "DebitInterestRoundOff", oldDebitInterestRoundOff, "Old DebitInterestRoundOff : " & oldDebitInterestRoundOff, DebitInterestRoundOff, "New DebitInterestRoundOff : " & DebitInterestRoundOff, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' A NULL stored amount read as 0 and a new 0 compare equal and write nothing.
                    If oldDebitInterestTocharge <> DebitInterestTocharge Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "DebitInterestTocharge", oldDebitInterestTocharge, "Old DebitInterestTocharge : " & oldDebitInterestTocharge, DebitInterestTocharge, "New DebitInterestTocharge : " & DebitInterestTocharge, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the minimum debit interest to charge.
                    If oldMinDebitInterestTocharge <> MinDebitInterestTocharge Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinDebitInterestTocharge", oldMinDebitInterestTocharge, "Old MinDebitInterestTocharge : " & oldMinDebitInterestTocharge, MinDebitInterestTocharge, "New MinDebitInterestTocharge : " & MinDebitInterestTocharge, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' A stored 14 against a new 15 writes one entry.
                    If oldAgainstClgInterestRate <> AgainstClgInterestRate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "AgainstClgInterestRate", oldAgainstClgInterestRate, "Old AgainstClgInterestRate : " & oldAgainstClgInterestRate, AgainstClgInterestRate, "New AgainstClgInterestRate : " & AgainstClgInterestRate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The field name passed here is MinAgainstClgRate, so history searches must
                    ' use that spelling.
                    If oldMinAgainstClgRate <> minAgainstClgRate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinAgainstClgRate", oldMinAgainstClgRate, "Old MinAgainstClgRate : " & oldMinAgainstClgRate, minAgainstClgRate, "New MinAgainstClgRate : " & minAgainstClgRate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the against-clearing interest to charge.
                    If oldAgainstClgInterestTocharge <> AgainstClgInterestTocharge Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "AgainstClgInterestTocharge", oldAgainstClgInterestTocharge, "Old AgainstClgInterestTocharge : " & oldAgainstClgInterestTocharge, AgainstClgInterestTocharge, "New AgainstClgInterestTocharge : " & AgainstClgInterestTocharge, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of its minimum.
                    If oldMinAgainstClgInterestTocharge <> MinAgainstClgInterestTocharge Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinAgainstClgInterestTocharge", oldMinAgainstClgInterestTocharge, "Old MinAgainstClgInterestTocharge : " & oldMinAgainstClgInterestTocharge, MinAgainstClgInterestTocharge, "New MinAgainstClgInterestTocharge : " & MinAgainstClgInterestTocharge, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' A stored 2 against a new 2.5 writes one entry with raw values 2 and 2.5.
                    If oldPenalInterestRate <> PenalInterestRate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "PenalInterestRate", oldPenalInterestRate, "Old PenalInterestRate : " & oldPenalInterestRate, PenalInterestRate, "New PenalInterestRate : " & PenalInterestRate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The field name is logged as minPenalRate, with a lower-case first letter.
                    If oldMinPenalRate <> minPenalRate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "minPenalRate", oldMinPenalRate, "Old minPenalRate : " & oldMinPenalRate, minPenalRate, "New minPenalRate : " & minPenalRate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The field name is logged as maxPenalRate, with a lower-case first letter.
                    If oldMaxPenalRate <> maxPenalRate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "maxPenalRate", oldMaxPenalRate, "Old maxPenalRate : " & oldMaxPenalRate, maxPenalRate, "New maxPenalRate : " & maxPenalRate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the penal interest to charge.
                    If oldPenalInterestTocharge <> PenalInterestTocharge Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "PenalInterestTocharge", oldPenalInterestTocharge, "Old PenalInterestTocharge : " & oldPenalInterestTocharge, PenalInterestTocharge, "New PenalInterestTocharge : " & PenalInterestTocharge, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of its minimum.
                    If oldMinPenalInterestTocharge <> MinPenalInterestTocharge Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinPenalInterestTocharge", oldMinPenalInterestTocharge, "Old MinPenalInterestTocharge : " & oldMinPenalInterestTocharge, MinPenalInterestTocharge, "New MinPenalInterestTocharge : " & MinPenalInterestTocharge, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as whole numbers. 30 against 31 writes one entry.
                    If oldInterestApplyDays <> InterestApplyDays Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "InterestApplyDays", oldInterestApplyDays, "Old InterestApplyDays : " & oldInterestApplyDays, InterestApplyDays, "New InterestApplyDays : " & InterestApplyDays, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' A date entry is written only when IsDateNull is false for both the stored
                    ' value and the new value, and the two then differ. If IsDateNull treats
                    ' either side as empty, no entry is added. That covers a date set for the
                    ' first time and a date being cleared, so neither kind of change appears in
                    ' the history. Every date comparison below uses the same gate.
                    If Not IsDateNull(oldNextInterestDueDate) AndAlso Not IsDateNull(NextInterestDueDate) AndAlso oldNextInterestDueDate <> NextInterestDueDate Then
                        bDataChanged = True
                        ' In the message text the date appears in the current culture's date
                        ' format. A date with a non-midnight time part also shows the time. The
                        ' raw value is passed separately beside the text.
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "NextInterestDueDate", oldNextInterestDueDate, "Old NextInterestDueDate : " & oldNextInterestDueDate, NextInterestDueDate, "New NextInterestDueDate : " & NextInterestDueDate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' A stored 10 against a new 12.5 writes one entry.
                    If oldTaxRateOnInterestRate <> TaxRateOnInterestRate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "TaxRateOnInterestRate", oldTaxRateOnInterestRate, "Old TaxRateOnInterestRate : " & oldTaxRateOnInterestRate, TaxRateOnInterestRate, "New TaxRateOnInterestRate : " & TaxRateOnInterestRate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the tax amount.
                    If oldTaxRateOnInterestAmount <> TaxRateOnInterestAmount Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "TaxRateOnInterestAmount", oldTaxRateOnInterestAmount, "Old TaxRateOnInterestAmount : " & oldTaxRateOnInterestAmount, TaxRateOnInterestAmount, "New TaxRateOnInterestAmount : " & TaxRateOnInterestAmount, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison. The field name keeps the AcountClosingCharges
                    ' spelling.
                    If oldAcountClosingCharges <> AcountClosingCharges Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "AcountClosingCharges", oldAcountClosingCharges, "Old AcountClosingCharges : " & oldAcountClosingCharges, AcountClosingCharges, "New AcountClosingCharges : " & AcountClosingCharges, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Decimal equality ignores scale. A stored 500.00 and a new 500 compare equal
                    ' and write no entry. When the two values do differ, the message text keeps
                    ' each side's own scale, for example "Old MinimumBalance : 500.00" next to
                    ' "New MinimumBalance : 750".
                    If oldMinimumBalance <> MinimumBalance Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinimumBalance", oldMinimumBalance, "Old MinimumBalance : " & oldMinimumBalance, MinimumBalance, "New MinimumBalance : " & MinimumBalance, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Thanks to AndAlso, the <> comparison runs only after both sides pass
                    ' IsDateNull. Two dates on the same day but with different time parts still
                    ' compare unequal and write an entry.
                    If Not IsDateNull(oldChargesAppliedDate) AndAlso Not IsDateNull(ChargesAppliedDate) AndAlso oldChargesAppliedDate <> ChargesAppliedDate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ChargesAppliedDate", oldChargesAppliedDate, "Old ChargesAppliedDate : " & oldChargesAppliedDate, ChargesAppliedDate, "New ChargesAppliedDate : " & ChargesAppliedDate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Any change of Int7Cumm, for example 0 to 1, writes one entry.
                    If oldInt7Cumm <> Int7Cumm Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "Int7Cumm", oldInt7Cumm, "Old Int7Cumm : " & oldInt7Cumm, Int7Cumm, "New Int7Cumm : " & Int7Cumm, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' A stored 1 against a new 0 writes "Old Live : 1" and "New Live : 0".
                    If oldLive <> Live Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "Live", oldLive, "Old Live : " & oldLive, Live, "New Live : " & Live, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' VB string comparison treats Nothing and "" as equal. A property left as
                    ' Nothing therefore matches a stored NULL, which is read as "", and no entry
                    ' is written.
                    If oldChargesType <> ChargesType Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ChargesType", oldChargesType, "Old ChargesType : " & oldChargesType, ChargesType, "New ChargesType : " & ChargesType, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Integer comparison. 10 free leafs against 20 writes one entry.
                    If oldFreeLeafs <> FreeLeafs Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "FreeLeafs", oldFreeLeafs, "Old FreeLeafs : " & oldFreeLeafs, FreeLeafs, "New FreeLeafs : " & FreeLeafs, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' A stored 1.5 against a new 2 writes one entry.
                    If oldChargePerLeafs <> ChargePerLeafs Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ChargePerLeafs", oldChargePerLeafs, "Old ChargePerLeafs : " & oldChargePerLeafs, ChargePerLeafs, "New ChargePerLeafs : " & ChargePerLeafs, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' ChargeMinBalance is held as a String, so the comparison is textual. "100"
                    ' and "100.00" count as different values and produce an entry, even though
                    ' they are the same amount.
                    If oldChargeMinBalance <> ChargeMinBalance Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ChargeMinBalance", oldChargeMinBalance, "Old ChargeMinBalance : " & oldChargeMinBalance, ChargeMinBalance, "New ChargeMinBalance : " & ChargeMinBalance, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Decimal comparison, so 3 months and 3.0 months count as the same value.
                    If oldNoofMonthForCharges <> NoofMonthForCharges Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "NoofMonthForCharges", oldNoofMonthForCharges, "Old NoofMonthForCharges : " & oldNoofMonthForCharges, NoofMonthForCharges, "New NoofMonthForCharges : " & NoofMonthForCharges, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Uses the same two-sided gate as the other dates. The comparison runs only
                    ' when both the stored and the new cut-off date are present.
                    If Not IsDateNull(oldChargesCutOffDate) AndAlso Not IsDateNull(ChargesCutOffDate) AndAlso oldChargesCutOffDate <> ChargesCutOffDate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ChargesCutOffDate", oldChargesCutOffDate, "Old ChargesCutOffDate : " & oldChargesCutOffDate, ChargesCutOffDate, "New ChargesCutOffDate : " & ChargesCutOffDate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Any numeric change of the rate pattern writes one entry.
                    If oldInterestRatePattern <> InterestRatePattern Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "InterestRatePattern", oldInterestRatePattern, "Old InterestRatePattern : " & oldInterestRatePattern, InterestRatePattern, "New InterestRatePattern : " & InterestRatePattern, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as whole numbers, like the Short settings before it.
                    If oldHolidayInterest <> HolidayInterest Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "HolidayInterest", oldHolidayInterest, "Old HolidayInterest : " & oldHolidayInterest, HolidayInterest, "New HolidayInterest : " & HolidayInterest, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as whole numbers.
                    If oldInterestAfterMaturity <> InterestAfterMaturity Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "InterestAfterMaturity", oldInterestAfterMaturity, "Old InterestAfterMaturity : " & oldInterestAfterMaturity, InterestAfterMaturity, "New InterestAfterMaturity : " & InterestAfterMaturity, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' 2 against 4 writes "Old NoOfPartWithdrawal : 2" and "New NoOfPartWithdrawal
                    ' : 4".
                    If oldNoOfPartWithdrawal <> NoOfPartWithdrawal Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "NoOfPartWithdrawal", oldNoOfPartWithdrawal, "Old NoOfPartWithdrawal : " & oldNoOfPartWithdrawal, NoOfPartWithdrawal, "New NoOfPartWithdrawal : " & NoOfPartWithdrawal, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the minimum withdrawal amount.
                    If oldMinAmountWithdrawal <> MinAmountWithdrawal Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinAmountWithdrawal", oldMinAmountWithdrawal, "Old MinAmountWithdrawal : " & oldMinAmountWithdrawal, MinAmountWithdrawal, "New MinAmountWithdrawal : " & MinAmountWithdrawal, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' A stored 100 against a new 500 writes one entry.
                    If oldInMultipleOfAmount <> InMultipleOfAmount Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "InMultipleOfAmount", oldInMultipleOfAmount, "Old InMultipleOfAmount : " & oldInMultipleOfAmount, InMultipleOfAmount, "New InMultipleOfAmount : " & InMultipleOfAmount, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the maximum part-withdrawal amount.
                    If oldMaxAmountPartWithdrawal <> MaxAmountPartWithdrawal Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MaxAmountPartWithdrawal", oldMaxAmountPartWithdrawal, "Old MaxAmountPartWithdrawal : " & oldMaxAmountPartWithdrawal, MaxAmountPartWithdrawal, "New MaxAmountPartWithdrawal : " & MaxAmountPartWithdrawal, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Integer comparison. A stored 1200 against a new 1250 writes one entry.
                    If oldReceiptNumber <> ReceiptNumber Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ReceiptNumber", oldReceiptNumber, "Old ReceiptNumber : " & oldReceiptNumber, ReceiptNumber, "New ReceiptNumber : " & ReceiptNumber, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Text comparison. A stored prefix and a new prefix differing in any character
                    ' write an entry.
                    If oldReceiptAlpha <> ReceiptAlpha Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ReceiptAlpha", oldReceiptAlpha, "Old ReceiptAlpha : " & oldReceiptAlpha, ReceiptAlpha, "New ReceiptAlpha : " & ReceiptAlpha, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as whole numbers.
                    If oldPassBookCharges <> PassBookCharges Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "PassBookCharges", oldPassBookCharges, "Old PassBookCharges : " & oldPassBookCharges, PassBookCharges, "New PassBookCharges : " & PassBookCharges, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The account numbers are compared as Doubles for exact equality. Any two
                    ' different whole account numbers within Double's exact integer range compare
                    ' unequal and are logged.
                    If oldGLAcForPBCharges <> GLAcForPBCharges Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "GLAcForPBCharges", oldGLAcForPBCharges, "Old GLAcForPBCharges : " & oldGLAcForPBCharges, GLAcForPBCharges, "New GLAcForPBCharges : " & GLAcForPBCharges, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison, independent of the PassBookCharges check above.
                    If oldPBChargesAmt <> PBChargesAmt Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "PBChargesAmt", oldPBChargesAmt, "Old PBChargesAmt : " & oldPBChargesAmt, PBChargesAmt, "New PBChargesAmt : " & PBChargesAmt, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' 50000 against 75000 writes one entry carrying both amounts.
                    If oldCrCashTrnsLimit <> CrCashTrnsLimit Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "CrCashTrnsLimit", oldCrCashTrnsLimit, "Old CrCashTrnsLimit : " & oldCrCashTrnsLimit, CrCashTrnsLimit, "New CrCashTrnsLimit : " & CrCashTrnsLimit, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the credit limit for other transactions.
                    If oldCrOtherLimit <> CrOtherLimit Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "CrOtherLimit", oldCrOtherLimit, "Old CrOtherLimit : " & oldCrOtherLimit, CrOtherLimit, "New CrOtherLimit : " & CrOtherLimit, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the debit cash limit.
                    If oldDrCashTrnsLimit <> DrCashTrnsLimit Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "DrCashTrnsLimit", oldDrCashTrnsLimit, "Old DrCashTrnsLimit : " & oldDrCashTrnsLimit, DrCashTrnsLimit, "New DrCashTrnsLimit : " & DrCashTrnsLimit, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the debit limit for other transactions.
                    If oldDrOtherLimit <> DrOtherLimit Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "DrOtherLimit", oldDrOtherLimit, "Old DrOtherLimit : " & oldDrOtherLimit, DrOtherLimit, "New DrOtherLimit : " & DrOtherLimit, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the tax rate on debit interest.
                    If oldTaxRateOnDrInterest <> TaxRateOnDrInterest Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "TaxRateOnDrInterest", oldTaxRateOnDrInterest, "Old TaxRateOnDrInterest : " & oldTaxRateOnDrInterest, TaxRateOnDrInterest, "New TaxRateOnDrInterest : " & TaxRateOnDrInterest, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' 10 against 7.5 writes one entry.
                    If oldTDSRateOnCrInterest <> TDSRateOnCrInterest Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "TDSRateOnCrInterest", oldTDSRateOnCrInterest, "Old TDSRateOnCrInterest : " & oldTDSRateOnCrInterest, TDSRateOnCrInterest, "New TDSRateOnCrInterest : " & TDSRateOnCrInterest, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Each first-entry setting has its own check, so changing all three writes
                    ' three entries in cash, clearing, transfer order.
                    If oldFirstEntryCashAllowed <> FirstEntryCashAllowed Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "FirstEntryCashAllowed", oldFirstEntryCashAllowed, "Old FirstEntryCashAllowed : " & oldFirstEntryCashAllowed, FirstEntryCashAllowed, "New FirstEntryCashAllowed : " & FirstEntryCashAllowed, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    If oldFirstEntryClgAllowed <> FirstEntryClgAllowed Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "FirstEntryClgAllowed", oldFirstEntryClgAllowed, "Old FirstEntryClgAllowed : " & oldFirstEntryClgAllowed, FirstEntryClgAllowed, "New FirstEntryClgAllowed : " & FirstEntryClgAllowed, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    If oldFirstEntryTrfAllowed <> FirstEntryTrfAllowed Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "FirstEntryTrfAllowed", oldFirstEntryTrfAllowed, "Old FirstEntryTrfAllowed : " & oldFirstEntryTrfAllowed, FirstEntryTrfAllowed, "New FirstEntryTrfAllowed : " & FirstEntryTrfAllowed, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The minimum amounts follow the three settings, again in cash, clearing,
                    ' transfer order.
                    If oldMinFirstEntryCashAmt <> MinFirstEntryCashAmt Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinFirstEntryCashAmt", oldMinFirstEntryCashAmt, "Old MinFirstEntryCashAmt : " & oldMinFirstEntryCashAmt, MinFirstEntryCashAmt, "New MinFirstEntryCashAmt : " & MinFirstEntryCashAmt, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    If oldMinFirstEntryClgAmt <> MinFirstEntryClgAmt Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinFirstEntryClgAmt", oldMinFirstEntryClgAmt, "Old MinFirstEntryClgAmt : " & oldMinFirstEntryClgAmt, MinFirstEntryClgAmt, "New MinFirstEntryClgAmt : " & MinFirstEntryClgAmt, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    If oldMinFirstEntryTrfAmt <> MinFirstEntryTrfAmt Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinFirstEntryTrfAmt", oldMinFirstEntryTrfAmt, "Old MinFirstEntryTrfAmt : " & oldMinFirstEntryTrfAmt, MinFirstEntryTrfAmt, "New MinFirstEntryTrfAmt : " & MinFirstEntryTrfAmt, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    If Not IsDateNull(oldHOStartingDate) AndAlso Not IsDateNull(HOStartingDate) AndAlso oldHOStartingDate <> HOStartingDate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "HOStartingDate", oldHOStartingDate, "Old HOStartingDate : " & oldHOStartingDate, HOStartingDate, "New HOStartingDate : " & HOStartingDate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    If Not IsDateNull(oldHOEndingDate) AndAlso Not IsDateNull(HOEndingDate) AndAlso oldHOEndingDate <> HOEndingDate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "HOEndingDate", oldHOEndingDate, "Old HOEndingDate : " & oldHOEndingDate, HOEndingDate, "New HOEndingDate : " & HOEndingDate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' StartingDate and EndingDate are compared independently. Moving both writes
                    ' two entries, StartingDate first.
                    If Not IsDateNull(oldStartingDate) AndAlso Not IsDateNull(StartingDate) AndAlso oldStartingDate <> StartingDate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "StartingDate", oldStartingDate, "Old StartingDate : " & oldStartingDate, StartingDate, "New StartingDate : " & StartingDate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    If Not IsDateNull(oldEndingDate) AndAlso Not IsDateNull(EndingDate) AndAlso oldEndingDate <> EndingDate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "EndingDate", oldEndingDate, "Old EndingDate : " & oldEndingDate, EndingDate, "New EndingDate : " & EndingDate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as whole numbers. 0 against 1 writes one entry.
                    If oldAllowIntOnPartMth <> AllowIntOnPartMth Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "AllowIntOnPartMth", oldAllowIntOnPartMth, "Old AllowIntOnPartMth : " & oldAllowIntOnPartMth, AllowIntOnPartMth, "New AllowIntOnPartMth : " & AllowIntOnPartMth, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Its entry comes well after the MinimumProductDay entry, because of where
                    ' this check sits.
                    If oldMaximumProductDay <> MaximumProductDay Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MaximumProductDay", oldMaximumProductDay, "Old MaximumProductDay : " & oldMaximumProductDay, MaximumProductDay, "New MaximumProductDay : " & MaximumProductDay, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Any change of IntroducerReqd, for example 0 to 1, writes one entry.
                    If oldIntroducerReqd <> IntroducerReqd Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "IntroducerReqd", oldIntroducerReqd, "Old IntroducerReqd : " & oldIntroducerReqd, IntroducerReqd, "New IntroducerReqd : " & IntroducerReqd, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The logged field name is the column name MaxLimitAmount, while the message
                    ' text uses the property name MaxLimitAllowedPerAc. A search of the history by
                    ' field name has to use MaxLimitAmount.
                    If oldMaxLimitAmount <> MaxLimitAllowedPerAc Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MaxLimitAmount", oldMaxLimitAmount, "Old MaxLimitAllowedPerAc : " & oldMaxLimitAmount, MaxLimitAllowedPerAc, "New MaxLimitAllowedPerAc : " & MaxLimitAllowedPerAc, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The logged field name is the column name MinLimitAmount, while the message
                    ' text uses the property name MinLimitAllowedPerAc. A search of the history by
                    ' field name has to use MinLimitAmount.
                    If oldMinLimitAmount <> MinLimitAllowedPerAc Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinLimitAmount", oldMinLimitAmount, "Old MinLimitAllowedPerAc : " & oldMinLimitAmount, MinLimitAllowedPerAc, "New MinLimitAllowedPerAc : " & MinLimitAllowedPerAc, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as whole numbers.
                    If oldTODAllowed <> TODAllowed Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "TODAllowed", oldTODAllowed, "Old TODAllowed : " & oldTODAllowed, TODAllowed, "New TODAllowed : " & TODAllowed, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Both sides are Byte-range values. A stored 1 against a new 0 writes one
                    ' entry.
                    If oldPassUnderDisWithLimit <> PassUnderDisWithLimit Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "PassUnderDisWithLimit", oldPassUnderDisWithLimit, "Old PassUnderDisWithLimit : " & oldPassUnderDisWithLimit, PassUnderDisWithLimit, "New PassUnderDisWithLimit : " & PassUnderDisWithLimit, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as whole numbers. 90 against 180 writes one entry.
                    If oldMaxLimitPeriodDays <> MaxLimitPeriodDays Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MaxLimitPeriodDays", oldMaxLimitPeriodDays, "Old MaxLimitPeriodDays : " & oldMaxLimitPeriodDays, MaxLimitPeriodDays, "New MaxLimitPeriodDays : " & MaxLimitPeriodDays, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Checked separately from MinLimitAmount above, because the two read different
                    ' columns.
                    If oldMinLimitAmt <> MinLimitAmt Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinLimitAmt", oldMinLimitAmt, "Old MinLimitAmt : " & oldMinLimitAmt, MinLimitAmt, "New MinLimitAmt : " & MinLimitAmt, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Checked separately from MaxLimitAmount above.
                    If oldMaxLimitAmt <> MaxLimitAmt Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MaxLimitAmt", oldMaxLimitAmt, "Old MaxLimitAmt : " & oldMaxLimitAmt, MaxLimitAmt, "New MaxLimitAmt: " & MaxLimitAmt, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the minimum balance with a cheque book.
                    If oldMinBalanceWithChqBook <> MinBalanceWithChqBook Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinBalanceWithChqBook", oldMinBalanceWithChqBook, "Old MinBalanceWithChqBook : " & oldMinBalanceWithChqBook, MinBalanceWithChqBook, "New MinBalanceWithChqBookt: " & MinBalanceWithChqBook, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The currency number for every entry was already taken from this new
                    ' CurrencyCode, so this entry also carries the new currency's number, not the
                    ' old one.
                    If oldCurrencyCode <> CurrencyCode Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "CurrencyCode", oldCurrencyCode, "Old CurrencyCode : " & oldCurrencyCode, CurrencyCode, "New CurrencyCode : " & CurrencyCode, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Boolean values appear in the message text as "True" or "False". A stored
                    ' NULL shows as "Old LateIntApplicable : False".
                    If oldLateIntApplicable <> LateIntApplicable Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "LateIntApplicable", oldLateIntApplicable, "Old LateIntApplicable : " & oldLateIntApplicable, LateIntApplicable, "New LateIntApplicable : " & LateIntApplicable, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The property is converted to Double so that both sides compare as Double,
                    ' matching how the column was read. The entry passes the property unconverted
                    ' as the new value, so the new raw value and the old raw value may differ in
                    ' type.
                    If oldLateIntRoundOff <> Convert.ToDouble(LateIntRoundOff) Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "LateIntRoundOff", oldLateIntRoundOff, "Old LateIntRoundOff : " & oldLateIntRoundOff, LateIntRoundOff, "New LateIntRoundOff : " & LateIntRoundOff, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the minimum late interest.
                    If oldMinLateInterest <> MinLateInterest Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinLateInterest", oldMinLateInterest, "Old MinLateInterest : " & oldMinLateInterest, MinLateInterest, "New MinLateInterest : " & MinLateInterest, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Integer comparison. A stored 1 against a new 2 writes one entry.
                    If oldApplyLateIntOn <> ApplyLateIntOn Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ApplyLateIntOn", oldApplyLateIntOn, "Old ApplyLateIntOn : " & oldApplyLateIntOn, ApplyLateIntOn, "New ApplyLateIntOn : " & ApplyLateIntOn, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as Doubles for exact equality, like the other account-number
                    ' settings.
                    If oldLateIntAcno <> LateIntAcno Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "LateIntAcno", oldLateIntAcno, "Old LateIntAcno : " & oldLateIntAcno, LateIntAcno, "New LateIntAcno : " & LateIntAcno, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' A stored True against a new False writes one entry.
                    If oldReceivableAccounting <> ReceivableAccounting Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ReceivableAccounting", oldReceivableAccounting, "Old ReceivableAccounting : " & oldReceivableAccounting, ReceivableAccounting, "New ReceivableAccounting : " & ReceivableAccounting, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Double comparison for exact equality, like the other account-number
                    ' settings.
                    If oldChargesPayableAccount <> ChargesPayableAccount Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ChargesPayableAccount", oldChargesPayableAccount, "Old ChargesPayableAccount : " & oldChargesPayableAccount, ChargesPayableAccount, "New ChargesPayableAccount : " & ChargesPayableAccount, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Double comparison for exact equality.
                    If oldPenalPayableAccount <> PenalPayableAccount Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "PenalPayableAccount", oldPenalPayableAccount, "Old PenalPayableAccount : " & oldPenalPayableAccount, PenalPayableAccount, "New PenalPayableAccount : " & PenalPayableAccount, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Boolean comparison. A NULL read as False against a new True writes an entry.
                    If oldCreatePartyVoucher <> CreatePartyVoucher Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "CreatePartyVoucher", oldCreatePartyVoucher, "Old CreatePartyVoucher : " & oldCreatePartyVoucher, CreatePartyVoucher, "New CreatePartyVoucher : " & CreatePartyVoucher, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Boolean comparison, one entry per flip.
                    If oldReceivableEntry <> ReceivableEntry Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ReceivableEntry", oldReceivableEntry, "Old ReceivableEntry : " & oldReceivableEntry, ReceivableEntry, "New ReceivableEntry : " & ReceivableEntry, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Boolean comparison, one entry per flip.
                    If oldReceivedCPI <> ReceivedCPI Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "ReceivedCPI", oldReceivedCPI, "Old ReceivedCPI : " & oldReceivedCPI, ReceivedCPI, "New ReceivedCPI : " & ReceivedCPI, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Boolean comparison, one entry per flip.
                    If oldCheckTDBalForChg <> CheckTDBalForChg Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "CheckTDBalForChg", oldCheckTDBalForChg, "Old CheckTDBalForChg : " & oldCheckTDBalForChg, CheckTDBalForChg, "New CheckTDBalForChg : " & CheckTDBalForChg, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of TDBalanceForMinBal.
                    If oldTDBalanceForMinBal <> TDBalanceForMinBal Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "TDBalanceForMinBal", oldTDBalanceForMinBal, "Old TDBalanceForMinBal : " & oldTDBalanceForMinBal, TDBalanceForMinBal, "New TDBalanceForMinBal : " & TDBalanceForMinBal, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as whole numbers.
                    If oldPassbookPrintingAllow <> PassbookPrintingAllow Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "PassbookPrintingAllow", oldPassbookPrintingAllow, "Old PassbookPrintingAllow : " & oldPassbookPrintingAllow, PassbookPrintingAllow, "New PassbookPrintingAllow : " & PassbookPrintingAllow, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of MinBalForIntCal.
                    If oldMinBalForIntCal <> MinBalForIntCal Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinBalForIntCal", oldMinBalForIntCal, "Old MinBalForIntCal : " & oldMinBalForIntCal, MinBalForIntCal, "New MinBalForIntCal : " & MinBalForIntCal, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' 0 against 1 writes "Old IsForMobile : 0" and "New IsForMobile : 1".
                    If oldIsForMobile <> IsForMobile Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "IsForMobile", oldIsForMobile, "Old IsForMobile : " & oldIsForMobile, IsForMobile, "New IsForMobile : " & IsForMobile, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as whole numbers.
                    If oldCalcMinBalChgAcClose <> CalcMinBalChgAcClose Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "CalcMinBalChgAcClose", oldCalcMinBalChgAcClose, "Old CalcMinBalChgAcClose : " & oldCalcMinBalChgAcClose, CalcMinBalChgAcClose, "New CalcMinBalChgAcClose : " & CalcMinBalChgAcClose, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as whole numbers.
                    If oldCalcAvgBalChgAcClose <> CalcAvgBalChgAcClose Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "CalcAvgBalChgAcClose", oldCalcAvgBalChgAcClose, "Old CalcAvgBalChgAcClose : " & oldCalcAvgBalChgAcClose, CalcAvgBalChgAcClose, "New CalcAvgBalChgAcClose : " & CalcAvgBalChgAcClose, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' A stored 25000 against a new 30000 writes one entry.
                    If oldNominalMemberLoanLimit <> NominalMemberLoanLimit Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "NominalMemberLoanLimit", oldNominalMemberLoanLimit, "Old NominalMemberLoanLimit : " & oldNominalMemberLoanLimit, NominalMemberLoanLimit, "New NominalMemberLoanLimit : " & NominalMemberLoanLimit, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Both sides are Byte-range values. The field is logged as minbalchgtype, the
                    ' lower-case column spelling, not the camel-case variable name.
                    If oldMinBalChgType <> minbalchgtype Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "minbalchgtype", oldMinBalChgType, "Old minbalchgtype : " & oldMinBalChgType, minbalchgtype, "New minbalchgtype : " & minbalchgtype, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as whole numbers.
                    If oldMinDueInstalmentPartWithdrawal <> MinDueInstalmentPartWithdrawal Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "MinDueInstalmentPartWithdrawal", oldMinDueInstalmentPartWithdrawal, "Old MinDueInstalmentPartWithdrawal : " & oldMinDueInstalmentPartWithdrawal, MinDueInstalmentPartWithdrawal, "New MinDueInstalmentPartWithdrawal : " & MinDueInstalmentPartWithdrawal, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Compared as whole numbers.
                    If oldAllowTrnWithoutChqNo <> AllowTrnWithoutChqNo Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "AllowTrnWithoutChqNo", oldAllowTrnWithoutChqNo, "Old AllowTrnWithoutChqNo : " & oldAllowTrnWithoutChqNo, AllowTrnWithoutChqNo, "New AllowTrnWithoutChqNo : " & AllowTrnWithoutChqNo, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Gated like the other dates. The check runs only when both sides are present,
                    ' and the comparison includes the time part.
                    If Not IsDateNull(oldSBCAIntLastProvisionDate) AndAlso Not IsDateNull(SBCAIntLastProvisionDate) AndAlso oldSBCAIntLastProvisionDate <> SBCAIntLastProvisionDate Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "SBCAIntLastProvisionDate", oldSBCAIntLastProvisionDate, "Old SBCAIntLastProvisionDate : " & oldSBCAIntLastProvisionDate, SBCAIntLastProvisionDate, "New SBCAIntLastProvisionDate : " & SBCAIntLastProvisionDate, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Exact Decimal comparison of the provision amount.
                    If oldSBCAIntProvisionAmt <> SBCAIntProvisionAmt Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "SBCAIntProvisionAmt", oldSBCAIntProvisionAmt, "Old SBCAIntProvisionAmt: " & oldSBCAIntProvisionAmt, SBCAIntProvisionAmt, "New oSBCAIntProvisionAmt : " & SBCAIntProvisionAmt, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' Byte-range comparison. 0 against 1 writes one entry.
                    If oldIntAsPerRepaySch <> IntAsPerRepaySch Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "IntAsPerRepaySch", oldIntAsPerRepaySch, "Old IntAsPerRepaySch : " & oldIntAsPerRepaySch, IntAsPerRepaySch, "New IntAsPerRepaySch : " & IntAsPerRepaySch, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                    ' The final check of the batch. No further call is made on the bChangeHistory
                    ' instance after it, so what each AddChanges call did with its entry is all
                    ' that happens to the entries here.
                    If oldIntroEligiblePeriod <> IntroEligiblePeriod Then
                        bDataChanged = True
                        .AddChanges(iBranchCodeU, iBatchID, "AccountTypeBranchParameters", "IntroEligiblePeriod", oldIntroEligiblePeriod, "Old IntroEligiblePeriod : " & oldIntroEligiblePeriod, IntroEligiblePeriod, "New IntroEligiblePeriod : " & IntroEligiblePeriod, Code, 0, dWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, iCurrnumcode, 0, Nothing, Nothing)
                    End If
                End With
            End With

        Catch ex As Exception
            ' Any failure, whether from reading the row, from the currency lookup or from
            ' AddChanges, is wrapped by basGen.LANVOVEXError with the method name and gModuleName and
            ' then rethrown. Nothing here takes back entries already passed to AddChanges before
            ' the failure, and nothing resets bDataChanged.
            Throw basGen.LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class
