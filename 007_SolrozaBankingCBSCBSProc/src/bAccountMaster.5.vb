' Compares one account's stored master values with the values now held in this object's
' properties, and queues a change-history entry for each checked field that differs. RecordChanges
' takes the first row of rsMain as the old values, replacing nulls with 0, an empty string or
' DBNull depending on the local's type, then tests each field independently. Each difference sets
' bDataChanged and calls objHist.AddChanges with the column name, the raw old and new values,
' readable old and new descriptions, the account number, the branch working date, the user ID and
' ProcessModified. All entries share iCorrectionBatchID, which is allocated only when it is still
' zero. Option Strict Off lets the Object results of IIf and Item convert implicitly into the
' typed locals and lets mixed numeric types be compared directly.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Windows.Forms
Imports System.Transactions
Imports Microsoft.VisualBasic.Compatibility
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData


Partial Public Class bAccountMaster

    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Needs rsMain to hold at least one row; with none, the first Rows(0) access throws and the
    ''' error leaves through LANVOVEXError. Its effects are: possibly allocating iCorrectionBatchID,
    ''' possibly creating objHist, setting bDataChanged and calling AddChanges. bDataChanged is only
    ''' ever set to True here, never reset, so a True left by an earlier call survives a call that
    ''' finds no differences. The comparisons do not depend on each other, so their order only fixes
    ''' the order in which entries are handed to objHist.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            ' Holds whatever FetchWorkingDate returns for the branch. It is passed unchanged to
            ' every AddChanges call, so all entries from one call carry the same working date.
            Dim varCurrWD As Object

            ' These locals hold the old values taken from rsMain. Their prefixes do not always
            ' match their types: the lng ones are Short, and bytOldMinSpreadRate,
            ' bytOldMaxSpreadRate and bytOldMonthForFixedRate are Decimal. Go by the Dim type when
            ' reasoning about conversions and overflow.
            Dim lngOldIndicator As Short
            Dim lngOldDrInd As Short
            Dim lngOldPenalInd As Short
            Dim decOldCrInterestCurYear As Decimal
            Dim varOldCrInterestApplDate As Object
            Dim decOldDrInterestCurYear As Decimal
            Dim varOldDrInterestApplDate As Object
            Dim decOldPenalInterest As Decimal
            Dim decOldPenalAccIntCurYear As Decimal
            Dim decOldAgClgIntCurYear As Decimal
            Dim varOldAgClgIntApplDate As Object
            Dim decOldAccIntCurYear As Decimal
            Dim decOldIntCurYear7 As Decimal
            Dim decOldNPAInterest As Decimal
            Dim decOldPendingClgCurYear As Decimal
            Dim decOldDraftClgCurYear As Decimal
            Dim decOldClrBal As Decimal
            Dim decOldMonthMinBal As Decimal
            Dim decOldFreezingAmt As Decimal
            Dim decOldFiscalAmt As Decimal
            Dim intOldPnlForcApp As Short
            Dim intOldPnlOnLmtRenApp As Short
            Dim intOldPnlOnDocRenApp As Short
            Dim intOldPnlOnStockRenApp As Short
            Dim intOldPnlOnQISRenApp As Short
            Dim intOldPnlOnInsuRenApp As Short
            Dim intOldPnlOnNPA As Short
            Dim intOldPnlApply As Short
            Dim decOldWithBalLmt As Decimal
            Dim decOldInsuDetPremium As Decimal
            Dim intOldPLRApp As Short
            Dim decOldNPAAmt As Decimal
            Dim intOldNPACode As Short
            Dim varOldNPADate As Object
            Dim intOldJointApp As Short
            Dim strOldSignatoriesMemo As String
            Dim intOldIntGrPrd As Short
            Dim dblOldDrSerChrAcNo As Double
            Dim varOldIntCalcStDate As Object
            Dim intOldIntCrOwnAc As Short
            Dim intOldIntDrOwnAc As Short
            Dim dblOldIntroducerNo As Double
            Dim strOldIntroducerName As String
            Dim intOldIntCrOtherAc As Short
            Dim intOldIntDrOtherAc As Short
            Dim intOldCrPattern As Short
            Dim intOldLimitPenalPattern As Short
            Dim intOldDocPenalPattern As Short
            Dim intOldStockPenalPattern As Short
            Dim intOldInsurancePenalPattern As Short
            Dim intOldQISPenalPattern As Short
            Dim intOldQISApplicable As Short
            Dim intOldQISFrequency As Short
            Dim intOldInterestIndFLDSIQ As Short
            Dim intOldPLRPattern As Short
            Dim dblOldPLRRate As Double
            ' A Byte, so a stored ratetype outside 0 to 255 overflows on assignment and the whole
            ' method fails through the Catch before any comparison runs.
            Dim bytOldratetype As Byte
            Dim intOldloantenure As Integer
            Dim intOldFlatFloatPattern As Integer
            ' Assigning the PLRMarginRate column to an Integer under Option Strict Off rounds half
            ' to even: a stored 2.5 becomes 2 and 3.5 becomes 4. The rounded value is what gets
            ' compared and recorded.
            Dim intOldPLRMargin As Integer
            Dim bytOldMinSpreadRate As Decimal
            Dim bytOldMaxSpreadRate As Decimal
            Dim bytOldMonthForFixedRate As Decimal
            Dim strOldClosingCharges As String
            Dim strOldChequeBookIssueCharges As String
            Dim strOldStopPaymentCharges As String
            Dim strOldStatementCharges As String
            Dim strOldClgReturnCharges As String
            Dim strOldDDIssueCharges As String
            Dim strOldBCIssueCharges As String
            Dim strOldOCCCharges As String
            Dim strOldOBCCharges As String
            Dim strOldFolioCharges As String
            ' Despite lacking the Old prefix, this is the stored PPF agent code, compared later
            ' with the PPFAgentCode property.
            Dim intPPFAgentCode As Integer
            Dim decOldCrCashTurnOver As Decimal
            Dim decOldDrCashTurnOver As Decimal
            Dim decOldAgainstClgLmt As Decimal
            ' Four risk-category values. RiskCategory and RiskCategoryTran get Low/Medium/High
            ' text in their descriptions; the two Type columns are recorded as raw codes only.
            Dim intRiskcategoryCode As Short
            Dim intRiskcategoryCodeTran As Short
            Dim intRiskcategoryTran As Short
            Dim intRiskcategory As Short
            ' The stored renewal date is kept as a DateTime from GetDateFromDB, unlike the other
            ' dates held as Object. That is why its comparison uses <> and its null case is
            ' detected with IsDateNull rather than DBNull.
            Dim NewDate2 As DateTime

            ' Helper objects created on each call. objrunningNumbers supplies the batch ID; the
            ' other two only turn pattern numbers into descriptions.
            Dim objrunningNumbers As bRunningNumbers
            Dim objCreditRatesPattern As bCreditRatePattern
            Dim objPLRRate As bPLRRate

            ' Formatted old and new renewal dates, assigned only inside the renewal-date block
            ' near the end.
            Dim strAgfromdate As String
            Dim strAgfromdateNew As String

            ' All three helpers are created before any check, even though the pattern helpers are
            ' used only when CrPattern or PLRPattern differs.
            objrunningNumbers = New bRunningNumbers
            objCreditRatesPattern = New bCreditRatePattern
            objPLRRate = New bPLRRate

            ' Zero means no batch has been allocated yet. Once set, later calls keep using the
            ' same ID because nothing in this method resets it, so several RecordChanges calls can
            ' feed one correction batch.
            If iCorrectionBatchID = 0 Then
                ' Draws the next number from the ChangeHistoryBatchID series of running numbers;
                ' that number then tags every entry added below.
                iCorrectionBatchID = objrunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            End If


            ' Created lazily. An objHist that already exists is reused, so entries from earlier
            ' calls and from this one go to the same instance.
            If objHist Is Nothing Then
                objHist = New bChangeHistory
            End If

            ' Fetched once before the comparisons instead of per entry, so even many changed
            ' fields share one date value.
            varCurrWD = FetchWorkingDate(BranchCode)

            ' Only Rows(0) is read; any further rows in rsMain play no part in the comparison.
            With rsMain
                ' IIf evaluates both of its arguments, so each Item lookup runs even when the
                ' value is null; a column name missing from rsMain throws whether or not the data
                ' is null. Nulls become 0, so a NULL InterestIndCr against a property value of 0
                ' counts as unchanged and is not recorded, while a property value of 1 is recorded
                ' with an old raw value of 0.
                lngOldIndicator = IIf(IsDBNull(.Rows(0).Item("InterestIndCr")) = True, 0, .Rows(0).Item("InterestIndCr"))
                lngOldDrInd = IIf(IsDBNull(.Rows(0).Item("InterestIndDr")) = True, 0, .Rows(0).Item("InterestIndDr"))
                lngOldPenalInd = IIf(IsDBNull(.Rows(0).Item("InterestIndPenal")) = True, 0, .Rows(0).Item("InterestIndPenal"))
                decOldCrInterestCurYear = IIf(IsDBNull(.Rows(0).Item("CrInterest")) = True, 0, .Rows(0).Item("CrInterest"))
                ' Date columns keep DBNull.Value instead of a default. That makes a null old date
                ' unequal to any real new date in the Equals checks further down.
                varOldCrInterestApplDate = IIf(IsDBNull(.Rows(0).Item("CrInterestApplDate")) = True, DBNull.Value, .Rows(0).Item("CrInterestApplDate"))
                decOldDrInterestCurYear = IIf(IsDBNull(.Rows(0).Item("DrInterest")) = True, 0, .Rows(0).Item("DrInterest"))
                varOldDrInterestApplDate = IIf(IsDBNull(.Rows(0).Item("DrInterestApplDate")) = True, DBNull.Value, .Rows(0).Item("DrInterestApplDate"))
                decOldPenalInterest = IIf(IsDBNull(.Rows(0).Item("PenalInterest")) = True, 0, .Rows(0).Item("PenalInterest"))
                decOldPenalAccIntCurYear = IIf(IsDBNull(.Rows(0).Item("PenalAccumulatedInt")) = True, 0, .Rows(0).Item("PenalAccumulatedInt"))
                decOldAgClgIntCurYear = IIf(IsDBNull(.Rows(0).Item("AgClgInterest")) = True, 0, .Rows(0).Item("AgClgInterest"))
                varOldAgClgIntApplDate = IIf(IsDBNull(.Rows(0).Item("AgClgInterestApplDate")) = True, DBNull.Value, .Rows(0).Item("AgClgInterestApplDate"))
                decOldAccIntCurYear = IIf(IsDBNull(.Rows(0).Item("AccumulatedInt")) = True, 0, .Rows(0).Item("AccumulatedInt"))
                ' The InterestInd7 column is read into a Decimal, so the comparison with the
                ' InterestInd7 property is numeric, not textual.
                decOldIntCurYear7 = IIf(IsDBNull(.Rows(0).Item("InterestInd7")) = True, 0, .Rows(0).Item("InterestInd7"))
                decOldNPAInterest = IIf(IsDBNull(.Rows(0).Item("NPAInterest")) = True, 0, .Rows(0).Item("NPAInterest"))
                decOldPendingClgCurYear = IIf(IsDBNull(.Rows(0).Item("PendingClg")) = True, 0, .Rows(0).Item("PendingClg"))
                decOldDraftClgCurYear = IIf(IsDBNull(.Rows(0).Item("DraftClg")) = True, 0, .Rows(0).Item("DraftClg"))
                decOldClrBal = IIf(IsDBNull(.Rows(0).Item("ClearBalance")) = True, 0, .Rows(0).Item("ClearBalance"))
                decOldMonthMinBal = IIf(IsDBNull(.Rows(0).Item("MonthMinBal")) = True, 0, .Rows(0).Item("MonthMinBal"))
                decOldFreezingAmt = IIf(IsDBNull(.Rows(0).Item("FreezingAmount")) = True, 0, .Rows(0).Item("FreezingAmount"))
                decOldFiscalAmt = IIf(IsDBNull(.Rows(0).Item("FiscalAmount")) = True, 0, .Rows(0).Item("FiscalAmount"))
                intOldPnlForcApp = IIf(IsDBNull(.Rows(0).Item("PenalForcible")) = True, 0, .Rows(0).Item("PenalForcible"))
                intOldPnlOnLmtRenApp = IIf(IsDBNull(.Rows(0).Item("PenalOnLimitRen")) = True, 0, .Rows(0).Item("PenalOnLimitRen"))
                intOldPnlOnDocRenApp = IIf(IsDBNull(.Rows(0).Item("PenalOnDocRen")) = True, 0, .Rows(0).Item("PenalOnDocRen"))
                intOldPnlOnStockRenApp = IIf(IsDBNull(.Rows(0).Item("PenalOnStockRen")) = True, 0, .Rows(0).Item("PenalOnStockRen"))
                intOldPnlOnQISRenApp = IIf(IsDBNull(.Rows(0).Item("PenalOnQISRen")) = True, 0, .Rows(0).Item("PenalOnQISRen"))
                intOldPnlOnInsuRenApp = IIf(IsDBNull(.Rows(0).Item("PenalOnInsuranceRen")) = True, 0, .Rows(0).Item("PenalOnInsuranceRen"))
                intOldPnlOnNPA = IIf(IsDBNull(.Rows(0).Item("PenalOnNPA")) = True, 0, .Rows(0).Item("PenalOnNPA"))
                intOldPnlApply = IIf(IsDBNull(.Rows(0).Item("PenalApply")) = True, 0, .Rows(0).Item("PenalApply"))
                decOldWithBalLmt = IIf(IsDBNull(.Rows(0).Item("WithBalLimit")) = True, 0, .Rows(0).Item("WithBalLimit"))
                decOldInsuDetPremium = IIf(IsDBNull(.Rows(0).Item("Premium")) = True, 0, .Rows(0).Item("Premium"))
                intOldPLRApp = IIf(IsDBNull(.Rows(0).Item("PLR")) = True, 0, .Rows(0).Item("PLR"))
                decOldNPAAmt = IIf(IsDBNull(.Rows(0).Item("NPAAmount")) = True, 0, .Rows(0).Item("NPAAmount"))
                intOldNPACode = IIf(IsDBNull(.Rows(0).Item("NPACode")) = True, 0, .Rows(0).Item("NPACode"))
                varOldNPADate = IIf(IsDBNull(.Rows(0).Item("NPADate")) = True, DBNull.Value, .Rows(0).Item("NPADate"))
                intOldJointApp = IIf(IsDBNull(.Rows(0).Item("Joint")) = True, 0, .Rows(0).Item("Joint"))
                ' Null strings become "". VB string comparison treats Nothing as "", so a NULL
                ' memo against a property that is Nothing or "" counts as unchanged.
                strOldSignatoriesMemo = IIf(IsDBNull(.Rows(0).Item("SignatoriesMemo")) = True, "", .Rows(0).Item("SignatoriesMemo"))
                intOldIntGrPrd = IIf(IsDBNull(.Rows(0).Item("IntGracePrd")) = True, 0, .Rows(0).Item("IntGracePrd"))
                ' The debit service-charge account number is read into a Double; a null becomes 0.
                dblOldDrSerChrAcNo = IIf(IsDBNull(.Rows(0).Item("DrServiceChgAcno")) = True, 0, .Rows(0).Item("DrServiceChgAcno"))
                ' Kept as an Object so a null stays DBNull.Value. The later entry turns it into
                ' text with ToString rather than with a date format.
                varOldIntCalcStDate = IIf(IsDBNull(.Rows(0).Item("IntCalcStDate")) = True, DBNull.Value, .Rows(0).Item("IntCalcStDate"))
                intOldIntCrOwnAc = IIf(IsDBNull(.Rows(0).Item("IntCrToOwnAc")) = True, 0, .Rows(0).Item("IntCrToOwnAc"))
                intOldIntDrOwnAc = IIf(IsDBNull(.Rows(0).Item("IntDrToOwnAc")) = True, 0, .Rows(0).Item("IntDrToOwnAc"))
                dblOldIntroducerNo = IIf(IsDBNull(.Rows(0).Item("IntroducerAcno")) = True, 0, .Rows(0).Item("IntroducerAcno"))
                strOldIntroducerName = IIf(IsDBNull(.Rows(0).Item("IntroducerName")) = True, "", .Rows(0).Item("IntroducerName"))
                intOldIntCrOtherAc = IIf(IsDBNull(.Rows(0).Item("IntCrToOtherAc")) = True, 0, .Rows(0).Item("IntCrToOtherAc"))
                intOldIntDrOtherAc = IIf(IsDBNull(.Rows(0).Item("IntDrToOtherAc")) = True, 0, .Rows(0).Item("IntDrToOtherAc"))
                intOldCrPattern = IIf(IsDBNull(.Rows(0).Item("CrPattern")) = True, 0, .Rows(0).Item("CrPattern"))
                intOldLimitPenalPattern = IIf(IsDBNull(.Rows(0).Item("LimitPenalPattern")) = True, 0, .Rows(0).Item("LimitPenalPattern"))
                intOldDocPenalPattern = IIf(IsDBNull(.Rows(0).Item("DocPenalPattern")) = True, 0, .Rows(0).Item("DocPenalPattern"))
                intOldStockPenalPattern = IIf(IsDBNull(.Rows(0).Item("StockPenalPattern")) = True, 0, .Rows(0).Item("StockPenalPattern"))
                intOldInsurancePenalPattern = IIf(IsDBNull(.Rows(0).Item("InsPenalPattern")) = True, 0, .Rows(0).Item("InsPenalPattern"))
                intOldQISPenalPattern = IIf(IsDBNull(.Rows(0).Item("QISPenalPattern")) = True, 0, .Rows(0).Item("QISPenalPattern"))
                intOldQISApplicable = IIf(IsDBNull(.Rows(0).Item("QISApplicable")) = True, 0, .Rows(0).Item("QISApplicable"))
                intOldQISFrequency = IIf(IsDBNull(.Rows(0).Item("QISFrequency")) = True, 0, .Rows(0).Item("QISFrequency"))
                intOldInterestIndFLDSIQ = IIf(IsDBNull(.Rows(0).Item("InterestIndFLDSIQ")) = True, 0, .Rows(0).Item("InterestIndFLDSIQ"))
                intOldPLRPattern = IIf(IsDBNull(.Rows(0).Item("PLRPattern")) = True, 0, .Rows(0).Item("PLRPattern"))
                ' PLRRate is held as a Double and compared later with no tolerance.
                dblOldPLRRate = IIf(IsDBNull(.Rows(0).Item("PLRRate")) = True, 0, .Rows(0).Item("PLRRate"))
                bytOldratetype = IIf(IsDBNull(.Rows(0).Item("ratetype")) = True, 0, .Rows(0).Item("ratetype"))
                intOldloantenure = IIf(IsDBNull(.Rows(0).Item("loantenure")) = True, 0, .Rows(0).Item("loantenure"))
                ' The column and the property are both spelled FixedFlaotPatterncode. Renaming one
                ' without the other breaks either this lookup or the later comparison.
                intOldFlatFloatPattern = IIf(IsDBNull(.Rows(0).Item("FixedFlaotPatterncode")) = True, 0, .Rows(0).Item("FixedFlaotPatterncode"))
                ' The Integer rounding described for intOldPLRMargin happens at this assignment.
                intOldPLRMargin = IIf(IsDBNull(.Rows(0).Item("PLRMarginRate")) = True, 0, .Rows(0).Item("PLRMarginRate"))
                ' The spread and fixed-rate month values are Decimals, so the later comparisons
                ' are exact decimal comparisons.
                bytOldMinSpreadRate = IIf(IsDBNull(.Rows(0).Item("minSpreadRate")) = True, 0, .Rows(0).Item("minSpreadRate"))
                bytOldMaxSpreadRate = IIf(IsDBNull(.Rows(0).Item("maxSpreadRate")) = True, 0, .Rows(0).Item("maxSpreadRate"))
                bytOldMonthForFixedRate = IIf(IsDBNull(.Rows(0).Item("MonthForFixedRate")) = True, 0, .Rows(0).Item("MonthForFixedRate"))
                ' Each charge column is read as text, with "" for null, and compared as a whole
                ' string rather than parsed.
                strOldClosingCharges = IIf(IsDBNull(.Rows(0).Item("ClosingCharges")) = True, "", .Rows(0).Item("ClosingCharges"))
                strOldChequeBookIssueCharges = IIf(IsDBNull(.Rows(0).Item("ChequeBookIssueCharges")) = True, "", .Rows(0).Item("ChequeBookIssueCharges"))
                strOldStopPaymentCharges = IIf(IsDBNull(.Rows(0).Item("StopPaymentCharges")) = True, "", .Rows(0).Item("StopPaymentCharges"))
                strOldStatementCharges = IIf(IsDBNull(.Rows(0).Item("StatementCharges")) = True, "", .Rows(0).Item("StatementCharges"))
                strOldClgReturnCharges = IIf(IsDBNull(.Rows(0).Item("ClgReturnCharges")) = True, "", .Rows(0).Item("ClgReturnCharges"))
                strOldDDIssueCharges = IIf(IsDBNull(.Rows(0).Item("DDIssueCharges")) = True, "", .Rows(0).Item("DDIssueCharges"))
                strOldBCIssueCharges = IIf(IsDBNull(.Rows(0).Item("BCIssueCharges")) = True, "", .Rows(0).Item("BCIssueCharges"))
                strOldOCCCharges = IIf(IsDBNull(.Rows(0).Item("OCCCharges")) = True, "", .Rows(0).Item("OCCCharges"))
                strOldOBCCharges = IIf(IsDBNull(.Rows(0).Item("OBCCharges")) = True, "", .Rows(0).Item("OBCCharges"))
                strOldFolioCharges = IIf(IsDBNull(.Rows(0).Item("FolioCharges")) = True, "", .Rows(0).Item("FolioCharges"))
                ' A null agent code becomes 0, so clearing the column and setting the property to
                ' 0 look the same and produce no entry.
                intPPFAgentCode = IIf(IsDBNull(.Rows(0).Item("PPFAgentCode")) = True, 0, .Rows(0).Item("PPFAgentCode"))

                ' The cash turnover limits and the against-clearing limit are read as Decimals;
                ' null becomes 0.
                decOldCrCashTurnOver = IIf(IsDBNull(.Rows(0).Item("CrCashTurnOver")) = True, 0, .Rows(0).Item("CrCashTurnOver"))
                decOldDrCashTurnOver = IIf(IsDBNull(.Rows(0).Item("DrCashTurnOver")) = True, 0, .Rows(0).Item("DrCashTurnOver"))
                decOldAgainstClgLmt = IIf(IsDBNull(.Rows(0).Item("AgainstClgLimit")) = True, 0, .Rows(0).Item("AgainstClgLimit"))

                ' The risk columns are read into Shorts; the values must fit in a Short or the
                ' assignment overflows.
                intRiskcategoryCode = IIf(IsDBNull(.Rows(0).Item("RiskcategoryType")) = True, 0, .Rows(0).Item("RiskcategoryType"))
                intRiskcategoryCodeTran = IIf(IsDBNull(.Rows(0).Item("RiskCategoryTypeTran")) = True, 0, .Rows(0).Item("RiskCategoryTypeTran"))
                intRiskcategoryTran = IIf(IsDBNull(.Rows(0).Item("RiskCategoryTran")) = True, 0, .Rows(0).Item("RiskCategoryTran"))
                intRiskcategory = IIf(IsDBNull(.Rows(0).Item("RiskCategory")) = True, 0, .Rows(0).Item("RiskCategory"))

                ' GetDateFromDB turns the column value, null included, into the DateTime that the
                ' renewal-date comparison at the end relies on.
                NewDate2 = GetDateFromDB(.Rows(0).Item("AgainstClgLmtRenewDate"))
            End With


            ' Charge strings are compared with <>, which with the default binary comparison is
            ' case-sensitive: "abc" against "ABC" is recorded as a change. Every charge entry's
            ' descriptions carry the "Old Cr" and "New Cr" labels.
            If strOldClosingCharges <> ClosingCharges Then
                bDataChanged = True
                ' AddChanges takes, in order: branch, batch ID, table name "AccountMaster", column
                ' name, old raw value, old description, new raw value, new description, then Acno,
                ' the working date and the user ID. Acno appears twice. The remaining zeros,
                ' DBNull.Value, ProcessModified and Nothing are the same in every call in this
                ' method.
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "ClosingCharges", strOldClosingCharges, "Old Cr ClosingCharges: " & strOldClosingCharges, Me.ClosingCharges, "New Cr ClosingCharges: " & Me.ClosingCharges, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If strOldChequeBookIssueCharges <> ChequeBookIssueCharges Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "ChequeBookIssueCharges", strOldChequeBookIssueCharges, "Old Cr ChequeBookIssueCharges: " & strOldChequeBookIssueCharges, Me.ChequeBookIssueCharges, "New Cr ChequeBookIssueCharges: " & Me.ChequeBookIssueCharges, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If strOldStopPaymentCharges <> StopPaymentCharges Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "StopPaymentCharges", strOldStopPaymentCharges, "Old Cr StopPaymentCharges: " & strOldStopPaymentCharges, Me.StopPaymentCharges, "New Cr StopPaymentCharges: " & Me.StopPaymentCharges, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If strOldStatementCharges <> StatementCharges Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "StatementCharges", strOldStatementCharges, "Old Cr StatementCharges: " & strOldStatementCharges, Me.StatementCharges, "New Cr StatementCharges: " & Me.StatementCharges, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If strOldClgReturnCharges <> ClgReturnCharges Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "ClgReturnCharges", strOldClgReturnCharges, "Old Cr ClgReturnCharges: " & strOldClgReturnCharges, Me.ClgReturnCharges, "New Cr ClgReturnCharges: " & Me.ClgReturnCharges, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If strOldDDIssueCharges <> DDIssueCharges Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "DDIssueCharges", strOldDDIssueCharges, "Old Cr DDIssueCharges: " & strOldDDIssueCharges, Me.DDIssueCharges, "New Cr DDIssueCharges: " & Me.DDIssueCharges, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If strOldBCIssueCharges <> BCIssueCharges Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "BCIssueCharges", strOldBCIssueCharges, "Old Cr BCIssueCharges: " & strOldBCIssueCharges, Me.BCIssueCharges, "New Cr BCIssueCharges: " & Me.BCIssueCharges, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If strOldOCCCharges <> OCCCharges Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "OCCCharges", strOldOCCCharges, "Old Cr OCCCharges: " & strOldOCCCharges, Me.OCCCharges, "New Cr OCCCharges: " & Me.OCCCharges, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If strOldOBCCharges <> OBCCharges Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "OBCCharges", strOldOBCCharges, "Old Cr OBCCharges: " & strOldOBCCharges, Me.OBCCharges, "New Cr OBCCharges: " & Me.OBCCharges, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If strOldFolioCharges <> FolioCharges Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "FolioCharges", strOldFolioCharges, "Old Cr FolioCharges: " & strOldFolioCharges, Me.FolioCharges, "New Cr FolioCharges: " & Me.FolioCharges, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' Indicator codes are stored raw, and their descriptions come from gStatisticsDescr
            ' using the CrIntIndicator statistic type for both the old and the new code. The
            ' parentheses around the old value only group an expression.
            If lngOldIndicator <> Me.InterestIndCr Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "InterestIndCr", (lngOldIndicator), "Old Cr Indicator: " & gStatisticsDescr(iEnumClass.spStatictics.CrIntIndicator, lngOldIndicator), Me.InterestIndCr, "New Cr Indicator: " & gStatisticsDescr(iEnumClass.spStatictics.CrIntIndicator, Me.InterestIndCr), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' Same pattern as the credit indicator, except that the descriptions are looked up
            ' under the DrIntIndicator statistic type.
            If lngOldDrInd <> Me.InterestIndDr Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "InterestIndDr", (lngOldDrInd), "Old Dr Indicator : " & gStatisticsDescr(iEnumClass.spStatictics.DrIntIndicator, lngOldDrInd), Me.InterestIndDr, "New Dr Indicator: " & gStatisticsDescr(iEnumClass.spStatictics.DrIntIndicator, Me.InterestIndDr), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' The penal indicator's descriptions are looked up under the PenalIntIndicator
            ' statistic type.
            If lngOldPenalInd <> Me.InterestIndPenal Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "InterestIndPenal", (lngOldPenalInd), "Old Pnl Indicator: " & gStatisticsDescr(iEnumClass.spStatictics.PenalIntIndicator, lngOldPenalInd), Me.InterestIndPenal, "New Pnl Indicator : " & gStatisticsDescr(iEnumClass.spStatictics.PenalIntIndicator, Me.InterestIndPenal), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' Decimal equality ignores trailing zeros: 12.50 and 12.5 compare equal, so no entry
            ' is made. A difference of 0.01 is recorded.
            If decOldCrInterestCurYear <> Me.CrInterest Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "CrInterest", decOldCrInterestCurYear, "Old Credit Interest : " & decOldCrInterestCurYear, Me.CrInterest, "New Credit Interest : " & Me.CrInterest, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' Both the old and the new pattern numbers are turned into text through
            ' objCreditRatesPattern.GetDescForPatternNo. That lookup runs only when the pattern
            ' actually differs.
            If intOldCrPattern <> Me.CrPattern Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "CrPattern", (intOldCrPattern), "Old Cr. Rate Pattern : " & objCreditRatesPattern.GetDescForPatternNo(intOldCrPattern), Me.CrPattern, "New Cr. Rate Pattern :" & objCreditRatesPattern.GetDescForPatternNo(Me.CrPattern), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' Object.Equals is false whenever the two sides differ in kind, such as DBNull against
            ' a date, or Nothing against anything. Two boxed dates are equal only if their full
            ' values match, including any time of day.
            If Not varOldCrInterestApplDate.Equals(Me.CrInterestApplDate) Then
                ' Only a new value that is not Nothing is recorded. If the property is Nothing the
                ' difference is skipped entirely and bDataChanged is left as it was.
                If Not Me.CrInterestApplDate Is Nothing Then
                    bDataChanged = True
                    ' The raw values go through VB6.Format with dd-MMM-yyyy, while the
                    ' descriptions concatenate the values with default string conversion. The two
                    ' texts in one entry can therefore show the same date in different formats.
                    objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "CrInterestApplDate", VB6.Format((varOldCrInterestApplDate), "dd-MMM-yyyy"), "Old Cr Int Appl Date : " & varOldCrInterestApplDate, VB6.Format((Me.CrInterestApplDate), "dd-MMM-yyyy"), "New Cr Int Appl Date : " & Me.CrInterestApplDate, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
                End If

            End If
            ' Debit interest is compared as a Decimal, exactly as for credit interest above.
            If decOldDrInterestCurYear <> Me.DrInterest Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "DrInterest", decOldDrInterestCurYear, "Old Dr Interest : " & decOldDrInterestCurYear, Me.DrInterest, "New Dr Interest : " & Me.DrInterest, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' Unlike the credit date, there is no Nothing guard here. Clearing the debit
            ' application date is recorded as a change, with the new value formatted from Nothing.
            If Not varOldDrInterestApplDate.Equals(Me.DrInterestApplDate) Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "DrInterestApplDate", VB6.Format((varOldDrInterestApplDate), "dd-MMM-yyyy"), "Old Dr Int Appl Date : " & varOldDrInterestApplDate, VB6.Format((Me.DrInterestApplDate), "dd-MMM-yyyy"), "New Dr Int Appl Date : " & Me.DrInterestApplDate, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)

            End If
            If decOldPenalInterest <> Me.PenalInterest Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PenalInterest", decOldPenalInterest, "Old Penal Int : " & decOldPenalInterest, Me.PenalInterest, "New Penal Int : " & Me.PenalInterest, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If decOldPenalAccIntCurYear <> Me.PenalAccumulatedInt Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PenalAccumulatedInt", decOldPenalAccIntCurYear, "Old Penal Accumulated Int : " & decOldPenalAccIntCurYear, Me.PenalAccumulatedInt, "New Penal Accumulated Int : " & Me.PenalAccumulatedInt, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If decOldAgClgIntCurYear <> Me.AgClgInterest Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "AgClgInterest", decOldAgClgIntCurYear, "Old Ag Clg Int : " & decOldAgClgIntCurYear, Me.AgClgInterest, "New Ag Clg Int : " & Me.AgClgInterest, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' The against-clearing interest date also has no Nothing guard, so both setting and
            ' clearing it are recorded.
            If Not varOldAgClgIntApplDate.Equals(Me.AgClgInterestApplDate) Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "AgClgInterestApplDate", VB6.Format((varOldAgClgIntApplDate), "dd-MMM-yyyy"), "Old Ag Clg Int Appl Date : " & varOldAgClgIntApplDate, VB6.Format((Me.AgClgInterestApplDate), "dd-MMM-yyyy"), "New Ag Clg Int Appl Date : " & Me.AgClgInterestApplDate, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)

            End If
            ' Accumulated, NPA and clearing amounts that follow use the same exact Decimal
            ' comparison, each with its own entry.
            If decOldAccIntCurYear <> Me.AccumulatedInt Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "AccumulatedInt", decOldAccIntCurYear, "Old Accumulated Int : " & decOldAccIntCurYear, Me.AccumulatedInt, "New Accumulated Int : " & Me.AccumulatedInt, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If decOldIntCurYear7 <> Me.InterestInd7 Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "InterestInd7", decOldIntCurYear7, "Old Int Ind 7 : " & decOldIntCurYear7, Me.InterestInd7, "New Int Ind 7 : " & Me.InterestInd7, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If decOldNPAInterest <> Me.NPAInterest Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "NPAInterest", decOldNPAInterest, "Old NPA Int : " & decOldNPAInterest, Me.NPAInterest, "New NPA Int : " & Me.NPAInterest, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If decOldPendingClgCurYear <> Me.PendingClg Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PendingClg", decOldPendingClgCurYear, "Old Pending Clg : " & decOldPendingClgCurYear, Me.PendingClg, "New Pending Clg : " & Me.PendingClg, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If decOldDraftClgCurYear <> Me.DraftClg Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "DraftClg", decOldDraftClgCurYear, "Old Draft Clg : " & decOldDraftClgCurYear, Me.DraftClg, "New Draft Clg : " & Me.DraftClg, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' The clear balance is compared with the property as it stands, so any adjustment to
            ' ClearBalance made before this call shows up as a history entry.
            If decOldClrBal <> Me.ClearBalance Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "ClearBalance", decOldClrBal, "Old Clear Bal : " & decOldClrBal, Me.ClearBalance, "New Clear Bal : " & Me.ClearBalance, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If decOldMonthMinBal <> Me.MonthMinBal Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "MonthMinBal", decOldMonthMinBal, "Old Month Min Bal : " & decOldMonthMinBal, Me.MonthMinBal, "New Month Min Bal : " & Me.MonthMinBal, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If decOldFreezingAmt <> Me.FreezingAmount Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "FreezingAmount", decOldFreezingAmt, "Old Freezing Amt : " & decOldFreezingAmt, Me.FreezingAmount, "New Freezing Amt : " & Me.FreezingAmount, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If decOldFiscalAmt <> Me.FiscalAmount Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "FiscalAmount", decOldFiscalAmt, "Old Fiscal Amt : " & decOldFiscalAmt, Me.FiscalAmount, "New Fiscal Amt : " & Me.FiscalAmount, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' Flag descriptions treat any nonzero value as Yes. A change from 1 to -1 is still
            ' recorded, because the raw values differ, yet both descriptions read Yes.
            If intOldPnlForcApp <> Me.PenalForcible Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PenalForcible", (intOldPnlForcApp), "Penal Forcible Applicable (Old) : " & IIf(intOldPnlForcApp <> 0, "Yes", "No"), Me.PenalForcible, "Penal Forcible Applicable (New): " & IIf(Me.PenalForcible <> 0, "Yes", "No"), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If intOldPnlOnLmtRenApp <> Me.PenalOnLimitRen Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PenalOnLimitRen", (intOldPnlOnLmtRenApp), "Penal on Lmt Ren Applicable (Old) : " & IIf(intOldPnlOnLmtRenApp <> 0, "Yes", "No"), Me.PenalOnLimitRen, "Penal on Lmt Ren Applicable (New): " & IIf(Me.PenalOnLimitRen <> 0, "Yes", "No"), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If intOldPnlOnDocRenApp <> Me.PenalOnDocRen Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PenalOnDocRen", (intOldPnlOnDocRenApp), "Penal on Doc Ren Applicable (Old) : " & IIf(intOldPnlOnDocRenApp <> 0, "Yes", "No"), Me.PenalOnDocRen, "Penal on Doc Ren Applicable (New): " & IIf(Me.PenalOnDocRen <> 0, "Yes", "No"), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If intOldPnlOnStockRenApp <> Me.PenalOnStockRen Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PenalOnStockRen", (intOldPnlOnStockRenApp), "Penal on Stock Ren Applicable (Old) : " & IIf(intOldPnlOnStockRenApp <> 0, "Yes", "No"), Me.PenalOnStockRen, "Penal on Stock Ren Applicable (New): " & IIf(Me.PenalOnStockRen <> 0, "Yes", "No"), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If intOldPnlOnQISRenApp <> Me.PenalOnQISRen Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PenalOnQISRen", (intOldPnlOnQISRenApp), "Penal on QIS Ren Applicable (Old) : " & IIf(intOldPnlOnQISRenApp <> 0, "Yes", "No"), Me.PenalOnQISRen, "Penal on QIS Ren Applicable (New): " & IIf(Me.PenalOnQISRen <> 0, "Yes", "No"), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If intOldPnlOnInsuRenApp <> Me.PenalOnInsuranceRen Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PenalOnInsuranceRen", (intOldPnlOnInsuRenApp), "Penal on Insu Ren Applicable (Old) : " & IIf(intOldPnlOnInsuRenApp <> 0, "Yes", "No"), Me.PenalOnInsuranceRen, "Penal on Insu Ren Applicable (New): " & IIf(Me.PenalOnInsuranceRen <> 0, "Yes", "No"), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If intOldPnlOnNPA <> Me.PenalOnNPA Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PenalOnNPA", (intOldPnlOnNPA), "Penal on NPA Applicable (Old) : " & IIf(intOldPnlOnNPA <> 0, "Yes", "No"), Me.PenalOnNPA, "Penal on NPA Applicable (New): " & IIf(Me.PenalOnNPA <> 0, "Yes", "No"), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' PenalApply is not mapped to Yes/No; its descriptions show the raw numbers.
            If intOldPnlApply <> Me.PenalApply Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PenalApply", (intOldPnlApply), "Old Penal Apply Ind : " & (intOldPnlApply), Me.PenalApply, "Penal Apply (New): " & Me.PenalApply, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If decOldWithBalLmt <> Me.WithBalLimit Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "WithBalLimit", decOldWithBalLmt, "Old With Bal Lmt : " & decOldWithBalLmt, Me.WithBalLimit, "New With Bal Lmt : " & Me.WithBalLimit, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' The old insurance premium comes from the Premium column of the same row and is
            ' compared with the Premium property.
            If decOldInsuDetPremium <> Me.Premium Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "Premium", decOldInsuDetPremium, "Old Insu Premium : " & decOldInsuDetPremium, Me.Premium, "New Insu Premium : " & Me.Premium, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' PLR is described as Yes or No by the same nonzero rule as the penal flags.
            If intOldPLRApp <> Me.PLR Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PLR", (intOldPLRApp), "PLR Applicable (Old) : " & IIf(intOldPLRApp <> 0, "Yes", "No"), Me.PLR, "PLR Applicable (New): " & IIf(Me.PLR <> 0, "Yes", "No"), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' PLR pattern descriptions come from objPLRRate.GetDescForPatternNo, not from the
            ' credit-pattern helper.
            If intOldPLRPattern <> Me.PLRPattern Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PLRPattern", (intOldPLRPattern), "PLR Pattern (Old) : " & objPLRRate.GetDescForPatternNo(intOldPLRPattern), Me.PLRPattern, "PLR Pattern (New): " & objPLRRate.GetDescForPatternNo(Me.PLRPattern), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' The Doubles are compared with <> and no tolerance, so even the smallest
            ' representational difference between the stored and current rate is recorded.
            If dblOldPLRRate <> Me.PLRRate Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PLRRate", dblOldPLRRate, "PLR Rate (Old) : " & dblOldPLRRate, Me.PLRRate, "PLR Rate (New): " & Me.PLRRate, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' The column name is written in lower case as "ratetype", matching the column read
            ' from rsMain, while the property is RateType.
            If bytOldratetype <> RateType Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "ratetype", bytOldratetype, "Rate Type (Old) : " & bytOldratetype, Me.RateType, "Rate Type (New): " & Me.RateType, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' The spread rates and MonthForFixedRate are compared as Decimals, and the raw values
            ' are recorded unchanged.
            If bytOldMinSpreadRate <> minSpreadRate Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "minSpreadRate", bytOldMinSpreadRate, "Rate Type (Old) : " & bytOldMinSpreadRate, Me.minSpreadRate, "Rate Type (New): " & Me.minSpreadRate, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If bytOldMaxSpreadRate <> maxSpreadRate Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "maxSpreadRate", bytOldMaxSpreadRate, "Rate Type (Old) : " & bytOldMaxSpreadRate, Me.maxSpreadRate, "Rate Type (New): " & Me.maxSpreadRate, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If bytOldMonthForFixedRate <> MonthForFixedRate Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "MonthForFixedRate", bytOldMonthForFixedRate, "Rate Type (Old) : " & bytOldMonthForFixedRate, Me.MonthForFixedRate, "Rate Type (New): " & Me.MonthForFixedRate, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' The comparison uses the old margin after its rounding to Integer, so a stored 2.5
            ' compared with a property value of 2 is seen as unchanged.
            If intOldPLRMargin <> PLRMarginRate Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PLRMarginRate", intOldPLRMargin, "PLR Margin (Old) : " & intOldPLRMargin, Me.PLRMarginRate, "PLR Margin (New): " & Me.PLRMarginRate, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' The loan tenure is read as an Integer and recorded raw, with no description lookup.
            If intOldloantenure <> loantenure Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "loantenure", intOldloantenure, "Loan Tenure (Old) : " & intOldloantenure, Me.loantenure, "Loan Tenure (New): " & Me.loantenure, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' The fixed/float pattern code is recorded as a raw number, without a description
            ' lookup.
            If intOldFlatFloatPattern <> FixedFlaotPatterncode Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "FixedFlaotPatterncode", intOldFlatFloatPattern, "Fixe Float Rate Pattern (Old) : " & intOldFlatFloatPattern, Me.FixedFlaotPatterncode, "Fixed Float Pattern (New): " & Me.FixedFlaotPatterncode, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' The NPA amount uses an exact Decimal comparison; the NPA code follows as a raw
            ' Short.
            If decOldNPAAmt <> NPAAmount Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "NPAAmount", decOldNPAAmt, "Old NPA Amt : " & decOldNPAAmt, Me.NPAAmount, "New NPA Amt : " & Me.NPAAmount, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If intOldNPACode <> NPACode Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "NPACode", (intOldNPACode), "Old NPA Code : " & (intOldNPACode), Me.NPACode, "New NPA Code : " & Me.NPACode, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' The NPA date has no Nothing guard, so both setting and clearing it are recorded,
            ' with the raw values formatted as dd-MMM-yyyy.
            If Not varOldNPADate.Equals(Me.NpaDate) Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "NPADate", VB6.Format((varOldNPADate), "dd-MMM-yyyy"), "Old NPA Date : " & varOldNPADate, VB6.Format((Me.NpaDate), "dd-MMM-yyyy"), "New NPA Date : " & Me.NpaDate, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' Joint uses the same nonzero-is-Yes rule as the other flags.
            If intOldJointApp <> Me.Joint Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "Joint", (intOldJointApp), "Joint Applicable (Old) : " & IIf(intOldJointApp <> 0, "Yes", "No"), Me.Joint, "Joint Applicable (New): " & IIf(Me.Joint <> 0, "Yes", "No"), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' The whole memo text appears in both the raw value and the description, so a long
            ' memo is stored twice per side.
            If strOldSignatoriesMemo <> SignatoriesMemo Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "SignatoriesMemo", strOldSignatoriesMemo, "Old Signatories Memo : " & strOldSignatoriesMemo, Me.SignatoriesMemo, "New Signatories Memo : " & Me.SignatoriesMemo, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' The stored column is IntGracePrd while the property is InterestGracePrd. The entry
            ' uses the column name.
            If intOldIntGrPrd <> Me.InterestGracePrd Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "IntGracePrd", (intOldIntGrPrd), "Old Int Grace Period : " & (intOldIntGrPrd), Me.InterestGracePrd, "New Int Grace Period : " & Me.InterestGracePrd, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' Compared as a Double, with null already turned into 0 when the row was read.
            If dblOldDrSerChrAcNo <> Me.DrServiceChgAcno Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "DrServiceChgAcno", (IIf(IsDBNull(dblOldDrSerChrAcNo), 0, dblOldDrSerChrAcNo)), "Old Dr Service Chrg Ac no : " & (IIf(IsDBNull(dblOldDrSerChrAcNo), 0, dblOldDrSerChrAcNo)), Me.DrServiceChgAcno, "New Dr Service Chrg Ac no : " & Me.DrServiceChgAcno, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' Same Equals rule as the other dates, and like the credit date, a new value of
            ' Nothing is not recorded.
            If Not varOldIntCalcStDate.Equals(Me.IntCalcStDate) Then
                If Not Me.IntCalcStDate Is Nothing Then
                    bDataChanged = True
                    ' ToString is used instead of a fixed format. A DBNull old value gives an
                    ' empty string, and a date gives the current culture's default text, not
                    ' dd-MMM-yyyy. Me.IntCalcStDate.ToString cannot see Nothing here because of
                    ' the guard above.
                    objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "IntCalcStDate", varOldIntCalcStDate.ToString, "Old Int Calc Start Dt : " & varOldIntCalcStDate, Me.IntCalcStDate.ToString, "New Int Calc Start Dt : " & Me.IntCalcStDate.ToString, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
                End If

            End If
            If intOldIntCrOwnAc <> Me.IntCrToOwnAc Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "IntCrToOwnAc", (intOldIntCrOwnAc), "Int Cr To Own Ac Applicable (Old) : " & IIf(intOldIntCrOwnAc <> 0, "Yes", "No"), Me.IntCrToOwnAc, "Int Cr To Own Ac Applicable (New): " & IIf(Me.IntCrToOwnAc <> 0, "Yes", "No"), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If intOldIntDrOwnAc <> Me.IntDrToOwnAc Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "IntDrToOwnAc", (intOldIntDrOwnAc), "Int Dr To Own Ac Applicable (Old) : " & IIf(intOldIntDrOwnAc <> 0, "Yes", "No"), Me.IntDrToOwnAc, "Int Dr To Own Ac Applicable (New): " & IIf(Me.IntDrToOwnAc <> 0, "Yes", "No"), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' Introducer number and name are checked separately, so changing both produces two
            ' entries.
            If dblOldIntroducerNo <> Me.IntroducerAcno Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "IntroducerAcno", dblOldIntroducerNo, "Old Introducer Ac No : " & dblOldIntroducerNo, Me.IntroducerAcno, "New Introducer Ac No  : " & Me.IntroducerAcno, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If strOldIntroducerName <> Me.IntroducerName Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "IntroducerName", strOldIntroducerName, "Old Introducer Name : " & strOldIntroducerName, Me.IntroducerName, "New Introducer Name  : " & Me.IntroducerName, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            ' The penal pattern codes are recorded raw, without the description lookup used for
            ' credit and PLR patterns.
            If intOldLimitPenalPattern <> Me.LimitPenalPattern Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "LimitPenalPattern", (intOldLimitPenalPattern), "Old Limit Penal Pattern : " & (intOldLimitPenalPattern), Me.LimitPenalPattern, "New Limit Penal Pattern : " & Me.LimitPenalPattern, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If intOldDocPenalPattern <> Me.DocPenalPattern Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "DOCPenalPattern", (intOldDocPenalPattern), "DOC Penal Pattern: " & (intOldDocPenalPattern), Me.DocPenalPattern, "New DOC.Penal Pattern : " & Me.DocPenalPattern, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If intOldStockPenalPattern <> Me.StockPenalPattern Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "StockPenalPattern", (intOldStockPenalPattern), "Stock Penal Pattern: " & (intOldStockPenalPattern), Me.StockPenalPattern, "New Stock Penal Pattern: " & Me.StockPenalPattern, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If intOldInsurancePenalPattern <> Me.InsPenalPattern Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "InsPenalPattern", (intOldInsurancePenalPattern), "Ins.Penal Pattern: " & (intOldInsurancePenalPattern), Me.InsPenalPattern, "New Ins.Penal Pattern: " & Me.InsPenalPattern, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If
            If intOldQISPenalPattern <> Me.QISPenalPattern Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "QISPenalPattern", (intOldQISPenalPattern), "QIS.Penal Pattern: " & (intOldQISPenalPattern), Me.QISPenalPattern, "New QIS.Penal Pattern: " & Me.QISPenalPattern, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If


            ' Both descriptions use the same "Interest Ind FLDSIQ" label and differ only in the
            ' number shown.
            If intOldInterestIndFLDSIQ <> Me.InterestIndFLDSIQ Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "InterestIndFLDSIQ", (intOldInterestIndFLDSIQ), "Interest Ind FLDSIQ: " & (intOldInterestIndFLDSIQ), Me.InterestIndFLDSIQ, "Interest Ind FLDSIQ: " & Me.InterestIndFLDSIQ, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' Compared against the PPFAgentCode property; a null stored code and a property of 0
            ' are treated as equal.
            If intPPFAgentCode <> PPFAgentCode Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "PPFAgentCode", (intPPFAgentCode), "PPF Agent Code : " & intPPFAgentCode, Me.PPFAgentCode, "PPF Agent Code: " & Me.PPFAgentCode, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' The credit and debit cash turnover limits are separate entries, each recorded only
            ' if its own value differs.
            If decOldCrCashTurnOver <> Me.CrCashTurnOver Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "CrCashTurnOver", decOldCrCashTurnOver, "Old CrCash TurnOver : " & decOldCrCashTurnOver, Me.CrCashTurnOver, "New CrCash TurnOver : " & Me.CrCashTurnOver, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            If decOldDrCashTurnOver <> Me.DrCashTurnOver Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "DrCashTurnOver", decOldDrCashTurnOver, "Old DrCash TurnOver : " & decOldDrCashTurnOver, Me.DrCashTurnOver, "New DrCash TurnOver : " & Me.DrCashTurnOver, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' The against-clearing limit amount is recorded here; its renewal date is handled
            ' separately at the end.
            If decOldAgainstClgLmt <> Me.AgainstClgLimit Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "AgainstClgLimit", decOldAgainstClgLmt, "Old Against ClgLimit : " & decOldAgainstClgLmt, Me.AgainstClgLimit, "New Against ClgLimit : " & Me.AgainstClgLimit, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' Codes map as 1 to Low, 2 to Medium and 3 to High; anything else, such as 0 or 5,
            ' reads None. The raw code is recorded next to the text, so 0 to 5 is still a change
            ' even though both sides read None.
            If intRiskcategory <> Me.Riskcategory Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "Riskcategory", intRiskcategory, "Old Risk Category Doc : " & IIf(intRiskcategory = 1, "Low", IIf(intRiskcategory = 2, "Medium", IIf(intRiskcategory = 3, "High", "None"))), Me.Riskcategory, "New Risk Category Doc : " & IIf(Me.Riskcategory = 1, "Low", IIf(Me.Riskcategory = 2, "Medium", IIf(Me.Riskcategory = 3, "High", "None"))), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' The risk category type is recorded as a raw code on both sides.
            If intRiskcategoryCode <> Me.RiskcategoryType Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "RiskcategoryType", intRiskcategoryCode, "Old Risk Category Doc Type : " & intRiskcategoryCode, Me.RiskcategoryType, "New Risk Category Doc Type : " & Me.RiskcategoryType, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' The transaction risk category type is recorded as raw codes, like the document type
            ' above.
            If intRiskcategoryCodeTran <> Me.RiskCategoryTypeTran Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "RiskCategoryTypeTran", intRiskcategoryCodeTran, "Old Risk Category Tran Type  : " & intRiskcategoryCodeTran, Me.RiskCategoryTypeTran, "New Risk Category Tran Type : " & Me.RiskCategoryTypeTran, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' Uses the same 1/2/3 to Low/Medium/High mapping, with None for any other code.
            If intRiskcategoryTran <> Me.RiskCategoryTran Then
                bDataChanged = True
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "RiskCategoryTran", intRiskcategoryTran, "Old Risk Category Tran : " & IIf(intRiskcategoryTran = 1, "Low", IIf(intRiskcategoryTran = 2, "Medium", IIf(intRiskcategoryTran = 3, "High", "None"))), Me.RiskCategoryTran, "New Risk Category Tran : " & IIf(Me.RiskCategoryTran = 1, "Low", IIf(Me.RiskCategoryTran = 2, "Medium", IIf(Me.RiskCategoryTran = 3, "High", "None"))), Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' A plain DateTime comparison, so a difference in the time of day alone counts as a
            ' change.
            If NewDate2 <> Me.AgainstClgLmtRenewDate Then
                ' IsDateNull decides whether the date stands for no value. Such a date is shown as
                ' an empty string in both the raw value and the description.
                If IsDateNull(NewDate2) Then
                    strAgfromdate = ""
                Else
                    ' Fixing the en-US culture keeps the month abbreviation in English whatever
                    ' the server culture is. The pattern uses slashes, unlike the hyphenated
                    ' dd-MMM-yyyy used for the other dates.
                    strAgfromdate = NewDate2.ToString("dd/MMM/yyyy", New CultureInfo("en-US"))
                End If
                If IsDateNull(Me.AgainstClgLmtRenewDate) Then
                    strAgfromdateNew = ""
                Else
                    strAgfromdateNew = Me.AgainstClgLmtRenewDate.ToString("dd/MMM/yyyy", New CultureInfo("en-US"))
                End If
                ' bDataChanged is set only after both dates are formatted, so a formatting failure
                ' leaves it unchanged for this field.
                bDataChanged = True
                ' Unlike the other date entries, the raw old and new values here are the already
                ' formatted strings, identical to the text in the descriptions.
                objHist.AddChanges(BranchCode, iCorrectionBatchID, "AccountMaster", "AgainstClgLmtRenewDate", strAgfromdate, "Old Against Clg Limit Renew Date : " & strAgfromdate, strAgfromdateNew, "New Against Clg Limit Renew Date : " & strAgfromdateNew, Acno, 0, varCurrWD, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, ProcessModified, Nothing)
            End If

            ' The helpers are released only on the success path; on an exception they simply go
            ' out of scope.
            objrunningNumbers = Nothing
            objCreditRatesPattern = Nothing
            objPLRRate = Nothing

        Catch ex As Exception
            ' Wraps the exception through LANVOVEXError with the method name and gModuleName, then
            ' throws the result. Entries added before the failure stay in objHist, and
            ' bDataChanged may already be True.
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub


End Class
