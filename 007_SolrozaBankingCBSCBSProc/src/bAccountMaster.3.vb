' Copies the account's in-memory property values into the first row of the shared rsMain table,
' turning zero, empty or non-date values into DBNull for most nullable columns. Before writing, it
' derives several flags from pattern codes (the penalty renewal indicators and QIS applicability
' and frequency), so those properties change as a side effect. rsMain must already hold at least
' one row before FillRs runs. Any failure is passed to LANVOVEXError with the method and module
' names, and the result is thrown.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Security.Cryptography
Partial Public Class bAccountMaster
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Writes every column through Rows(0) only, so rsMain must already hold a row; an empty table
    ''' raises an index error, which the Catch below wraps. Other rows in the table are never
    ''' touched.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' Key and interest indicator fields are written as they are, with no null mapping,
                ' so a zero here is stored as 0 rather than NULL.
                .Rows(0)("BranchCode") = BranchCode
                .Rows(0)("Acno") = Acno
                .Rows(0)("InterestIndCr") = InterestIndCr
                .Rows(0)("InterestIndDr") = InterestIndDr
                .Rows(0)("InterestIndPenal") = InterestIndPenal
                .Rows(0)("CrInterest") = CrInterest
                ' Date fields pass through IsDate. Anything that cannot be read as a date, such as
                ' an empty string, is stored as NULL instead of raising a conversion error on the
                ' typed column.
                .Rows(0)("CrInterestApplDate") = IIf(IsDate(CrInterestApplDate), CrInterestApplDate, DBNull.Value)
                .Rows(0)("DrInterest") = DrInterest
                .Rows(0)("DrInterestApplDate") = IIf(IsDate(DrInterestApplDate), DrInterestApplDate, DBNull.Value)
                .Rows(0)("PenalInterest") = PenalInterest
                .Rows(0)("PenalAccumulatedInt") = PenalAccumulatedInt
                .Rows(0)("AgClgInterest") = AgClgInterest
                .Rows(0)("AgClgInterestApplDate") = IIf(IsDate(AgClgInterestApplDate), AgClgInterestApplDate, DBNull.Value)
                .Rows(0)("AccumulatedInt") = AccumulatedInt
                ' From here on, most numeric fields use the rule "zero means not set". A
                ' legitimate value of 0 (for example NPAInterest = 0) is written as NULL, so
                ' readers of the column must treat NULL and 0 the same.
                .Rows(0)("InterestInd7") = IIf(InterestInd7 = 0, DBNull.Value, InterestInd7)
                .Rows(0)("NPAInterest") = IIf(NPAInterest = 0, DBNull.Value, NPAInterest)
                ' Clearing balances and FreezingAmount keep zero as 0 rather than NULL, unlike the
                ' fields around them.
                .Rows(0)("PendingClg") = PendingClg
                .Rows(0)("DraftClg") = DraftClg
                .Rows(0)("ClearBalance") = ClearBalance
                .Rows(0)("LastOperationDate") = IIf(IsDate(LastOperationDate), LastOperationDate, DBNull.Value)
                .Rows(0)("MonthMinBal") = IIf(MonthMinBal = 0, DBNull.Value, MonthMinBal)
                .Rows(0)("FreezingAmount") = FreezingAmount
                .Rows(0)("FiscalAmount") = IIf(FiscalAmount = 0, DBNull.Value, FiscalAmount)
                .Rows(0)("PenalForcible") = IIf(PenalForcible = 0, DBNull.Value, PenalForcible)
                .Rows(0)("PenalOnNPA") = IIf(PenalOnNPA = 0, DBNull.Value, PenalOnNPA)
                .Rows(0)("PenalApply") = IIf(PenalApply = 0, DBNull.Value, PenalApply)
                ' Charge fields are strings, and an empty string is treated as not set. A single
                ' space is not equal to "" and would be stored as is.
                .Rows(0)("ClosingCharges") = IIf(ClosingCharges = "", DBNull.Value, ClosingCharges)
                .Rows(0)("ChequeBookIssueCharges") = IIf(ChequeBookIssueCharges = "", DBNull.Value, ChequeBookIssueCharges)
                .Rows(0)("StopPaymentCharges") = IIf(StopPaymentCharges = "", DBNull.Value, StopPaymentCharges)
                .Rows(0)("StatementCharges") = IIf(StatementCharges = "", DBNull.Value, StatementCharges)
                .Rows(0)("ClgReturnCharges") = IIf(ClgReturnCharges = "", DBNull.Value, ClgReturnCharges)
                .Rows(0)("DDIssueCharges") = IIf(DDIssueCharges = "", DBNull.Value, DDIssueCharges)
                .Rows(0)("BCIssueCharges") = IIf(BCIssueCharges = "", DBNull.Value, BCIssueCharges)
                .Rows(0)("OCCCharges") = IIf(OCCCharges = "", DBNull.Value, OCCCharges)
                .Rows(0)("OBCCharges") = IIf(OBCCharges = "", DBNull.Value, OBCCharges)
                .Rows(0)("FolioCharges") = IIf(FolioCharges = "", DBNull.Value, FolioCharges)
                .Rows(0)("CrTurnOver") = IIf(CrTurnOver = 0, DBNull.Value, CrTurnOver)
                .Rows(0)("DrTurnOver") = IIf(DrTurnOver = 0, DBNull.Value, DrTurnOver)
                .Rows(0)("MaxCr") = IIf(MaxCr = 0, DBNull.Value, MaxCr)
                .Rows(0)("MaxDr") = IIf(MaxDr = 0, DBNull.Value, MaxDr)
                .Rows(0)("MinCr") = IIf(MinCr = 0, DBNull.Value, MinCr)
                .Rows(0)("MinDr") = IIf(MinDr = 0, DBNull.Value, MinDr)
                .Rows(0)("Average") = IIf(Average = 0, DBNull.Value, Average)
                .Rows(0)("WithBalLimit") = IIf(WithBalLimit = 0, DBNull.Value, WithBalLimit)
                .Rows(0)("Premium") = IIf(Premium = 0, DBNull.Value, Premium)
                .Rows(0)("PLR") = IIf(PLR = 0, DBNull.Value, PLR)
                .Rows(0)("NPAAmount") = IIf(NPAAmount = 0, DBNull.Value, NPAAmount)
                .Rows(0)("NPACode") = IIf(NPACode = 0, DBNull.Value, NPACode)
                ' NPADate is tested with IsNothing rather than IsDate, so any non-Nothing value
                ' goes straight to the column.
                .Rows(0)("NPADate") = IIf(IsNothing(NpaDate), DBNull.Value, NpaDate)
                .Rows(0)("Charges") = IIf(Charges = 0, DBNull.Value, Charges)
                .Rows(0)("Joint") = IIf(Joint = 0, DBNull.Value, Joint)
                .Rows(0)("UnrecoverCharg") = IIf(UnrecoverCharg = 0, DBNull.Value, UnrecoverCharg)
                .Rows(0)("SilentInterest") = IIf(SilentInterest = 0, DBNull.Value, SilentInterest)
                .Rows(0)("SignatoriesMemo") = IIf(SignatoriesMemo = "", DBNull.Value, SignatoriesMemo)
                .Rows(0)("IntGracePrd") = InterestGracePrd
                .Rows(0)("DrServiceChgAcno") = IIf(DrServiceChgAcno = 0, DBNull.Value, DrServiceChgAcno)
                ' Reassigns the IntCalcStDate property itself to DBNull.Value, not just the cell.
                ' After FillRs the object holds DBNull there instead of Nothing.
                If IsNothing(IntCalcStDate) Then IntCalcStDate = DBNull.Value
                .Rows(0)("IntCalcStDate") = IntCalcStDate
                .Rows(0)("IntCrToOwnAc") = IntCrToOwnAc
                .Rows(0)("IntDrToOwnAc") = IntDrToOwnAc
                .Rows(0)("TrnThruABB") = TrnThruABB
                .Rows(0)("TrnThruNet") = TrnThruNet
                .Rows(0)("IntroducerAcno") = IIf(IntroducerAcno = 0, DBNull.Value, IntroducerAcno)
                .Rows(0)("IntroducerName") = IIf(IntroducerName = "", DBNull.Value, IntroducerName)
                .Rows(0)("IntCrToOtherAc") = IntCrToOtherAc
                .Rows(0)("IntDrToOtherAc") = IntDrToOtherAc
                .Rows(0)("Death") = Death
                .Rows(0)("Insolvent") = InSolvent
                .Rows(0)("CrPattern") = CrPattern
                .Rows(0)("LimitPenalPattern") = LimitPenalPattern
                .Rows(0)("DocPenalPattern") = DocPenalPattern
                .Rows(0)("StockPenalPattern") = StockPenalPattern
                .Rows(0)("InsPenalPattern") = InsPenalPattern
                .Rows(0)("QISPenalPattern") = QISPenalPattern
                ' Each penalty pattern code above zero forces its matching PenalOn...Ren flag to 1
                ' before the flags are written. A pattern of 0 does not reset a flag, so a flag
                ' already set stays 1.
                If DocPenalPattern > 0 Then PenalOnDocRen = 1
                If LimitPenalPattern > 0 Then PenalOnLimitRen = 1
                If StockPenalPattern > 0 Then PenalOnStockRen = 1
                If InsPenalPattern > 0 Then PenalOnInsuranceRen = 1
                ' A QIS pattern also turns on QISApplicable, and that in turn fixes QISFrequency
                ' to 90 further down.
                If QISPenalPattern > 0 Then
                    PenalOnQISRen = 1
                    QISApplicable = 1
                End If
                .Rows(0)("PenalOnLimitRen") = IIf(PenalOnLimitRen = 0, DBNull.Value, PenalOnLimitRen)
                .Rows(0)("PenalOnDocRen") = IIf(PenalOnDocRen = 0, DBNull.Value, PenalOnDocRen)
                .Rows(0)("PenalOnStockRen") = IIf(PenalOnStockRen = 0, DBNull.Value, PenalOnStockRen)
                .Rows(0)("PenalOnQISRen") = IIf(PenalOnQISRen = 0, DBNull.Value, PenalOnQISRen)
                .Rows(0)("PenalOnInsuranceRen") = IIf(PenalOnInsuranceRen = 0, DBNull.Value, PenalOnInsuranceRen)
                ' Any non-zero QISApplicable is normalised to 1 in the row. For example, if
                ' QISApplicable is 2, the column gets 1, but the check below (QISApplicable = 1)
                ' fails, so QISFrequency is not forced to 90.
                .Rows(0)("QISApplicable") = IIf(QISApplicable = 0, DBNull.Value, 1)
                ' This must run after QISApplicable is settled above and before QISFrequency is
                ' written. Otherwise the 90-day value would not reach the row.
                If QISApplicable = 1 Then QISFrequency = 90 '' Extract of QIS is fixed to qtr basis in Credit cards 
                .Rows(0)("QISFrequency") = IIf(QISFrequency = 0, DBNull.Value, QISFrequency)
                .Rows(0)("FLDSIQAccumulatedInt") = IIf(FLDSIQAccumulatedInt = 0, DBNull.Value, FLDSIQAccumulatedInt)
                .Rows(0)("InterestIndFLDSIQ") = IIf(InterestIndFLDSIQ = 0, DBNull.Value, InterestIndFLDSIQ)
                .Rows(0)("FLDSIQInterest") = IIf(FLDSIQInterest = 0, DBNull.Value, FLDSIQInterest)
                .Rows(0)("TaxOnCrInt") = IIf(TaxOnCrInt = 0, DBNull.Value, TaxOnCrInt)
                .Rows(0)("TaxOnDrInt") = IIf(TaxOnDrInt = 0, DBNull.Value, TaxOnDrInt)
                .Rows(0)("IntFromDate") = IIf(IsNothing(IntFromDate), DBNull.Value, IntFromDate)
                .Rows(0)("IntToDate") = IIf(IsNothing(IntToDate), DBNull.Value, IntToDate)
                .Rows(0)("IsOverDrawnAfterIntAppl") = IIf(IsOverDrawnAfterIntAppl = 0, DBNull.Value, IsOverDrawnAfterIntAppl)
                .Rows(0)("IsOverDrawnBeforeIntAppl") = IIf(IsOverDrawnBeforeIntAppl = 0, DBNull.Value, IsOverDrawnBeforeIntAppl)
                ' The floating-rate settings (PLR pattern, rates, spreads, tenure) are copied
                ' without null mapping, so zero rates are stored as 0.
                .Rows(0)("PLRPattern") = PLRPattern
                .Rows(0)("PLRRate") = PLRRate ' PLR 
                .Rows(0)("PLRMarginRate") = PLRMarginRate
                .Rows(0)("minSpreadRate") = minSpreadRate
                .Rows(0)("maxSpreadRate") = maxSpreadRate
                .Rows(0)("MonthForFixedRate") = MonthForFixedRate
                .Rows(0)("ratetype") = RateType
                .Rows(0)("loantenure") = loantenure
                .Rows(0)("FixedFlaotPatterncode") = FixedFlaotPatterncode
                .Rows(0)("ClosingPeriodChg") = IIf(ClosingPeriodChg = 0, DBNull.Value, ClosingPeriodChg)

                ' These fields are read from their m-prefixed backing variables directly, not
                ' through properties.
                .Rows(0)("CallBackStatus") = mvarCallBackStatus
                .Rows(0)("LastChgApplDate") = IIf(IsDate(mvarLastChgApplDate), mvarLastChgApplDate, DBNull.Value)

                .Rows(0)("NPA") = IIf(mvarNPA = 0, DBNull.Value, mvarNPA)
                ' Comparing with Nothing tests for the type's default value. For a Date backing
                ' field that is the minimum date, which is stored as NULL.
                .Rows(0)("LastNPACalDate") = IIf(mvarLastNPACalDate = Nothing, DBNull.Value, mvarLastNPACalDate)
                .Rows(0)("TODDate") = IIf(mvarTODDate = Nothing, DBNull.Value, mvarTODDate)
                .Rows(0)("LastNPAProvRevDate") = IIf(mvarLastNPAProvRevDate = Nothing, DBNull.Value, mvarLastNPAProvRevDate)
                .Rows(0)("NoOfUnitsEarned") = mvarNoOfUnitsEarned

                ' Here the test is <= 0, so negative amounts and limits are stored as NULL as
                ' well. For example, DailyWithLimit = -1 becomes NULL.
                .Rows(0)("PPFAgentCode") = IIf(PPFAgentCode <= 0, DBNull.Value, PPFAgentCode)
                .Rows(0)("CrCashTurnOver") = IIf(CrCashTurnOver <= 0, DBNull.Value, CrCashTurnOver)
                .Rows(0)("DrCashTurnOver") = IIf(DrCashTurnOver <= 0, DBNull.Value, DrCashTurnOver)
                .Rows(0)("AgainstClgLimit") = IIf(AgainstClgLimit <= 0, DBNull.Value, AgainstClgLimit)
                .Rows(0)("DailyWithLimit") = IIf(DailyWithLimit <= 0, DBNull.Value, DailyWithLimit)
                .Rows(0)("WeeklyWithLimit") = IIf(WeeklyWithLimit <= 0, DBNull.Value, WeeklyWithLimit)
                .Rows(0)("WeeklyDrTurnOver") = WeeklyDrTurnOver
                .Rows(0)("PenalInterestInd7") = PenalInterestInd7
                .Rows(0)("PenalOnPrn") = PenalOnPrn
                .Rows(0)("PenalOnInt") = PenalOnInt
                .Rows(0)("InsuranceChg") = InsuranceChg
                .Rows(0)("NPAProjectedCode") = NPAProjectedCode
                .Rows(0)("SourceOfFund") = IIf(SourceOfFund = 0, DBNull.Value, SourceOfFund)
                .Rows(0)("OtherSource") = IIf(OtherSource = "", DBNull.Value, OtherSource)
                .Rows(0)("PurposeOfAc") = IIf(PurposeOfAc = "", DBNull.Value, PurposeOfAc)
                .Rows(0)("Riskcategory") = IIf(Riskcategory = 0, DBNull.Value, Riskcategory)
                .Rows(0)("openby") = IIf(openby = "", DBNull.Value, openby)
                .Rows(0)("LetterReceived") = IIf(LetterReceived = 0, DBNull.Value, LetterReceived)

                .Rows(0)("NPASubCode") = IIf(NPASubCode = 0, DBNull.Value, NPASubCode)
                .Rows(0)("DrQtrCashTurnOver") = IIf(DrQtrCashTurnOver = 0, DBNull.Value, DrQtrCashTurnOver)
                .Rows(0)("CrQtrCashTurnOver") = IIf(CrQtrCashTurnOver = 0, DBNull.Value, CrQtrCashTurnOver)

                ' These IIf calls return the value unchanged in both branches. Zero is written as
                ' 0, not NULL, for the three risk category columns.
                .Rows(0)("RiskcategoryType") = IIf(RiskcategoryType = 0, 0, RiskcategoryType)
                .Rows(0)("RiskCategoryTypeTran") = IIf(RiskCategoryTypeTran = 0, 0, RiskCategoryTypeTran)
                .Rows(0)("RiskCategoryTran") = IIf(RiskCategoryTran = 0, 0, RiskCategoryTran)
                ' Review and renewal dates go through GetDateForDB rather than IsDate, so
                ' empty-date handling for these columns depends on that helper.
                .Rows(0)("AgainstClgLmtRenewDate") = GetDateForDB(AgainstClgLmtRenewDate)


                ' The monthly turnover, risk and pending-charge fields are written as they are; a
                ' zero stays 0 in the row.
                .Rows(0)("revInterestInd7") = RevInterestInd7
                .Rows(0)("CrMonthlyTurnOver") = CrMonthlyTurnOver
                .Rows(0)("DrMonthlyTurnOver") = DrMonthlyTurnOver
                .Rows(0)("RiskCategoryCr") = RiskCategoryCr
                .Rows(0)("RiskLastReviewDate") = GetDateForDB(RiskLastReviewDate)
                .Rows(0)("RiskNextReviewDate") = GetDateForDB(RiskNextReviewDate)
                .Rows(0)("PendingCharges") = PendingCharges
                .Rows(0)("MoratoriumDrIntRate") = MoratoriumDrIntRate
                .Rows(0)("LogNumber") = IIf(LogNumber = 0, DBNull.Value, LogNumber)
                ' String.Concat with "" turns a Nothing ApplicationNumber into "" so Trim cannot
                ' fail. A blank or whitespace-only value becomes NULL; otherwise the trimmed text
                ' is stored. For example, " A12 " is stored as "A12".
                .Rows(0)("ApplicationNumber") = IIf(String.Concat(ApplicationNumber, "").Trim() = "", DBNull.Value, String.Concat(ApplicationNumber, "").Trim())

            End With
        Catch ex As Exception
            ' Any exception, including a missing Rows(0) or a value the column type rejects, is
            ' wrapped with the method name and gModuleName and rethrown. This means no
            ' partial-success result comes back, even though columns written before the failure
            ' stay changed in rsMain.
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
End Class
