' Loads one account row from rsMain into this bAccountMaster's properties and private fields,
' putting 0, an empty string or a null marker in place of database nulls. After the row is copied,
' unless blnNotReqLimitAndFlexi is set, it calls GetFlexiDetails and asks a new bLimitAccount for
' a caret-delimited limit summary, which it parses into limit amounts and dates. rsMain must be
' filled before FillProperties runs, and the Acno and BranchCode taken from that row drive both
' later lookups. Option Strict Off lets the Object that IIf returns be assigned to typed members,
' with the conversion done at runtime.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSProc.basGen

Partial Public Class bAccountMaster
    Inherits BusinessCommon

    Implements System.IDisposable

    ''' <summary>
    ''' Copies the first row of rsMain into this object's fields, then optionally loads flexi and
    ''' limit details. rsMain must hold at least one row and every column named below; otherwise the
    ''' lookup throws and the error is rethrown through LANVOVEXError. Any extra rows are ignored.
    ''' </summary>
    Private Sub FillProperties()
        ' Every read below indexes Rows(0) directly, so the row count is never checked; the Catch
        ' wraps any indexing or conversion failure in one error.
        Try
            ' Each assignment follows the same pattern: IIf(IsDBNull(x), default, x). IIf
            ' evaluates both branches, so the column is read twice, and a missing column throws
            ' either way. Numeric columns default to 0, text columns to "", and most date columns
            ' to DBNull.Value.
            With rsMain
                ' BranchCode and Acno are set first because they are the keys passed to
                ' GetFlexiDetails and GetLimitDetailsList further down; moving the limit block
                ' above them would send stale or zero keys.
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                InterestIndCr = IIf(IsDBNull(.Rows(0)("InterestIndCr")), 0, .Rows(0)("InterestIndCr"))
                InterestIndDr = IIf(IsDBNull(.Rows(0)("InterestIndDr")), 0, .Rows(0)("InterestIndDr"))
                InterestIndPenal = IIf(IsDBNull(.Rows(0)("InterestIndPenal")), 0, .Rows(0)("InterestIndPenal"))
                CrInterest = IIf(IsDBNull(.Rows(0)("CrInterest")), 0, .Rows(0)("CrInterest"))
                ' Date columns keep DBNull.Value rather than a sentinel date, so callers can still
                ' tell "never applied" apart from a real date with IsDBNull.
                CrInterestApplDate = IIf(IsDBNull(.Rows(0)("CrInterestApplDate")), System.DBNull.Value, .Rows(0)("CrInterestApplDate"))
                DrInterest = IIf(IsDBNull(.Rows(0)("DrInterest")), 0, .Rows(0)("DrInterest"))
                DrInterestApplDate = IIf(IsDBNull(.Rows(0)("DrInterestApplDate")), System.DBNull.Value, .Rows(0)("DrInterestApplDate"))
                PenalInterest = IIf(IsDBNull(.Rows(0)("PenalInterest")), 0, .Rows(0)("PenalInterest"))
                PenalAccumulatedInt = IIf(IsDBNull(.Rows(0)("PenalAccumulatedInt")), 0, .Rows(0)("PenalAccumulatedInt"))
                AgClgInterest = IIf(IsDBNull(.Rows(0)("AgClgInterest")), 0, .Rows(0)("AgClgInterest"))
                AgClgInterestApplDate = IIf(IsDBNull(.Rows(0)("AgClgInterestApplDate")), System.DBNull.Value, .Rows(0)("AgClgInterestApplDate"))
                AccumulatedInt = IIf(IsDBNull(.Rows(0)("AccumulatedInt")), 0, .Rows(0)("AccumulatedInt"))
                InterestInd7 = IIf(IsDBNull(.Rows(0)("InterestInd7")), 0, .Rows(0)("InterestInd7"))
                NPAInterest = IIf(IsDBNull(.Rows(0)("NPAInterest")), 0, .Rows(0)("NPAInterest"))
                PendingClg = IIf(IsDBNull(.Rows(0)("PendingClg")), 0, .Rows(0)("PendingClg"))
                DraftClg = IIf(IsDBNull(.Rows(0)("DraftClg")), 0, .Rows(0)("DraftClg"))
                ClearBalance = IIf(IsDBNull(.Rows(0)("ClearBalance")), 0, .Rows(0)("ClearBalance"))
                LastOperationDate = IIf(IsDBNull(.Rows(0)("LastOperationDate")), System.DBNull.Value, .Rows(0)("LastOperationDate"))
                MonthMinBal = IIf(IsDBNull(.Rows(0)("MonthMinBal")), 0, .Rows(0)("MonthMinBal"))
                FreezingAmount = IIf(IsDBNull(.Rows(0)("FreezingAmount")), 0, .Rows(0)("FreezingAmount"))
                FiscalAmount = IIf(IsDBNull(.Rows(0)("FiscalAmount")), 0, .Rows(0)("FiscalAmount"))
                PenalForcible = IIf(IsDBNull(.Rows(0)("PenalForcible")), 0, .Rows(0)("PenalForcible"))
                PenalOnLimitRen = IIf(IsDBNull(.Rows(0)("PenalOnLimitRen")), 0, .Rows(0)("PenalOnLimitRen"))
                PenalOnDocRen = IIf(IsDBNull(.Rows(0)("PenalOnDocRen")), 0, .Rows(0)("PenalOnDocRen"))
                PenalOnStockRen = IIf(IsDBNull(.Rows(0)("PenalOnStockRen")), 0, .Rows(0)("PenalOnStockRen"))
                PenalOnQISRen = IIf(IsDBNull(.Rows(0)("PenalOnQISRen")), 0, .Rows(0)("PenalOnQISRen"))
                PenalOnInsuranceRen = IIf(IsDBNull(.Rows(0)("PenalOnInsuranceRen")), 0, .Rows(0)("PenalOnInsuranceRen"))
                PenalOnNPA = IIf(IsDBNull(.Rows(0)("PenalOnNPA")), 0, .Rows(0)("PenalOnNPA"))
                PenalApply = IIf(IsDBNull(.Rows(0)("PenalApply")), 0, .Rows(0)("PenalApply"))
                ' Charge columns from here to FolioCharges default to an empty string, not 0, so
                ' their members are treated as text codes or strings.
                ClosingCharges = IIf(IsDBNull(.Rows(0)("ClosingCharges")), "", .Rows(0)("ClosingCharges"))
                ChequeBookIssueCharges = IIf(IsDBNull(.Rows(0)("ChequeBookIssueCharges")), "", .Rows(0)("ChequeBookIssueCharges"))
                StopPaymentCharges = IIf(IsDBNull(.Rows(0)("StopPaymentCharges")), "", .Rows(0)("StopPaymentCharges"))
                StatementCharges = IIf(IsDBNull(.Rows(0)("StatementCharges")), "", .Rows(0)("StatementCharges"))
                ClgReturnCharges = IIf(IsDBNull(.Rows(0)("ClgReturnCharges")), "", .Rows(0)("ClgReturnCharges"))
                DDIssueCharges = IIf(IsDBNull(.Rows(0)("DDIssueCharges")), "", .Rows(0)("DDIssueCharges"))
                BCIssueCharges = IIf(IsDBNull(.Rows(0)("BCIssueCharges")), "", .Rows(0)("BCIssueCharges"))
                OCCCharges = IIf(IsDBNull(.Rows(0)("OCCCharges")), "", .Rows(0)("OCCCharges"))
                OBCCharges = IIf(IsDBNull(.Rows(0)("OBCCharges")), "", .Rows(0)("OBCCharges"))
                FolioCharges = IIf(IsDBNull(.Rows(0)("FolioCharges")), "", .Rows(0)("FolioCharges"))
                CrTurnOver = IIf(IsDBNull(.Rows(0)("CrTurnOver")), 0, .Rows(0)("CrTurnOver"))
                DrTurnOver = IIf(IsDBNull(.Rows(0)("DrTurnOver")), 0, .Rows(0)("DrTurnOver"))
                MaxCr = IIf(IsDBNull(.Rows(0)("MaxCr")), 0, .Rows(0)("MaxCr"))
                MaxDr = IIf(IsDBNull(.Rows(0)("MaxDr")), 0, .Rows(0)("MaxDr"))
                MinCr = IIf(IsDBNull(.Rows(0)("MinCr")), 0, .Rows(0)("MinCr"))
                MinDr = IIf(IsDBNull(.Rows(0)("MinDr")), 0, .Rows(0)("MinDr"))
                Average = IIf(IsDBNull(.Rows(0)("Average")), 0, .Rows(0)("Average"))
                WithBalLimit = IIf(IsDBNull(.Rows(0)("WithBalLimit")), 0, .Rows(0)("WithBalLimit"))
                Premium = IIf(IsDBNull(.Rows(0)("Premium")), 0, .Rows(0)("Premium"))
                PLR = IIf(IsDBNull(.Rows(0)("PLR")), 0, .Rows(0)("PLR"))
                NPAAmount = IIf(IsDBNull(.Rows(0)("NPAAmount")), 0, .Rows(0)("NPAAmount"))
                NPACode = IIf(IsDBNull(.Rows(0)("NPACode")), 0, .Rows(0)("NPACode"))
                ' The column here is "NPADate" while the property is NpaDate. Column lookup goes
                ' by the quoted string, so renaming the property does not affect the read.
                NpaDate = IIf(IsDBNull(.Rows(0)("NPADate")), System.DBNull.Value, .Rows(0)("NPADate"))
                Charges = IIf(IsDBNull(.Rows(0)("Charges")), 0, .Rows(0)("Charges"))
                Joint = IIf(IsDBNull(.Rows(0)("Joint")), 0, .Rows(0)("Joint"))
                UnrecoverCharg = IIf(IsDBNull(.Rows(0)("UnrecoverCharg")), 0, .Rows(0)("UnrecoverCharg"))
                SilentInterest = IIf(IsDBNull(.Rows(0)("SilentInterest")), 0, .Rows(0)("SilentInterest"))
                SignatoriesMemo = IIf(IsDBNull(.Rows(0)("SignatoriesMemo")), "", .Rows(0)("SignatoriesMemo"))
                ' The column name "IntGracePrd" differs from the property InterestGracePrd, and
                ' the mapping lives only in this line, so a rename on either side must update it.
                InterestGracePrd = IIf(IsDBNull(.Rows(0)("IntGracePrd")), 0, .Rows(0)("IntGracePrd"))
                DrServiceChgAcno = IIf(IsDBNull(.Rows(0)("DrServiceChgAcno")), 0, .Rows(0)("DrServiceChgAcno"))
                IntCalcStDate = IIf(IsDBNull(.Rows(0)("IntCalcStDate")), System.DBNull.Value, .Rows(0)("IntCalcStDate"))
                IntCrToOwnAc = IIf(IsDBNull(.Rows(0)("IntCrToOwnAc")), 0, .Rows(0)("IntCrToOwnAc"))
                IntDrToOwnAc = IIf(IsDBNull(.Rows(0)("IntDrToOwnAc")), 0, .Rows(0)("IntDrToOwnAc"))
                TrnThruABB = IIf(IsDBNull(.Rows(0)("TrnThruABB")), 0, .Rows(0)("TrnThruABB"))
                TrnThruNet = IIf(IsDBNull(.Rows(0)("TrnThruNet")), 0, .Rows(0)("TrnThruNet"))
                IntroducerAcno = IIf(IsDBNull(.Rows(0)("IntroducerAcno")), 0, .Rows(0)("IntroducerAcno"))
                IntroducerName = IIf(IsDBNull(.Rows(0)("IntroducerName")), "", .Rows(0)("IntroducerName"))
                IntCrToOtherAc = IIf(IsDBNull(.Rows(0)("IntCrToOtherAc")), 0, .Rows(0)("IntCrToOtherAc"))
                IntDrToOtherAc = IIf(IsDBNull(.Rows(0)("IntDrToOtherAc")), 0, .Rows(0)("IntDrToOtherAc"))
                CrPattern = IIf(IsDBNull(.Rows(0)("CrPattern")), 0, .Rows(0)("CrPattern"))
                LimitPenalPattern = IIf(IsDBNull(.Rows(0)("LimitPenalPattern")), 0, .Rows(0)("LimitPenalPattern"))
                DocPenalPattern = IIf(IsDBNull(.Rows(0)("DocPenalPattern")), 0, .Rows(0)("DocPenalPattern"))
                StockPenalPattern = IIf(IsDBNull(.Rows(0)("StockPenalPattern")), 0, .Rows(0)("StockPenalPattern"))
                InsPenalPattern = IIf(IsDBNull(.Rows(0)("InsPenalPattern")), 0, .Rows(0)("InsPenalPattern"))
                QISPenalPattern = IIf(IsDBNull(.Rows(0)("QISPenalPattern")), 0, .Rows(0)("QISPenalPattern"))
                QISApplicable = IIf(IsDBNull(.Rows(0)("QISApplicable")), 0, .Rows(0)("QISApplicable"))
                QISFrequency = IIf(IsDBNull(.Rows(0)("QISFrequency")), 0, .Rows(0)("QISFrequency"))
                FLDSIQAccumulatedInt = IIf(IsDBNull(.Rows(0)("FLDSIQAccumulatedInt")), 0, .Rows(0)("FLDSIQAccumulatedInt"))
                InterestIndFLDSIQ = IIf(IsDBNull(.Rows(0)("InterestIndFLDSIQ")), 0, .Rows(0)("InterestIndFLDSIQ"))
                FLDSIQInterest = IIf(IsDBNull(.Rows(0)("FLDSIQInterest")), 0, .Rows(0)("FLDSIQInterest"))
                TaxOnDrInt = IIf(IsDBNull(.Rows(0)("TaxOnDrInt")), 0, .Rows(0)("TaxOnDrInt"))
                TaxOnCrInt = IIf(IsDBNull(.Rows(0)("TaxOnCrInt")), 0, .Rows(0)("TaxOnCrInt"))
                IntFromDate = IIf(IsDBNull(.Rows(0)("IntFromDate")), System.DBNull.Value, .Rows(0)("IntFromDate"))
                IntToDate = IIf(IsDBNull(.Rows(0)("IntToDate")), System.DBNull.Value, .Rows(0)("IntToDate"))
                IsOverDrawnAfterIntAppl = IIf(IsDBNull(.Rows(0)("IsOverDrawnAfterIntAppl")), 0, .Rows(0)("IsOverDrawnAfterIntAppl"))
                IsOverDrawnBeforeIntAppl = IIf(IsDBNull(.Rows(0)("IsOverDrawnBeforeIntAppl")), 0, .Rows(0)("IsOverDrawnBeforeIntAppl"))
                PLRPattern = IIf(IsDBNull(.Rows(0)("PLRPattern")), 0, .Rows(0)("PLRPattern"))
                PLRRate = IIf(IsDBNull(.Rows(0)("PLRRate")), 0, .Rows(0)("PLRRate"))
                PLRMarginRate = IIf(IsDBNull(.Rows(0)("PLRMarginRate")), 0, .Rows(0)("PLRMarginRate"))
                ' The column is read as "ratetype" in lower case and stored in RateType. DataRow
                ' name lookup falls back to a case-insensitive match, so differences in case still
                ' resolve.
                RateType = IIf(IsDBNull(.Rows(0)("ratetype")), 0, .Rows(0)("ratetype"))
                loantenure = IIf(IsDBNull(.Rows(0)("loantenure")), 0, .Rows(0)("loantenure"))
                FixedFlaotPatterncode = IIf(IsDBNull(.Rows(0)("FixedFlaotPatterncode")), 0, .Rows(0)("FixedFlaotPatterncode"))
                minSpreadRate = IIf(IsDBNull(.Rows(0)("minSpreadRate")), 0, .Rows(0)("minSpreadRate"))
                maxSpreadRate = IIf(IsDBNull(.Rows(0)("maxSpreadRate")), 0, .Rows(0)("maxSpreadRate"))
                MonthForFixedRate = IIf(IsDBNull(.Rows(0)("MonthForFixedRate")), 0, .Rows(0)("MonthForFixedRate"))
                ClosingPeriodChg = IIf(IsDBNull(.Rows(0)("ClosingPeriodChg")), 0, .Rows(0)("ClosingPeriodChg"))
                CallBackStatus = IIf(IsDBNull(.Rows(0)("CallBackStatus")), 0, .Rows(0)("CallBackStatus"))

                ' From here on some values go straight into mvar backing fields instead of through
                ' properties, so any logic in the matching property setters does not run for these
                ' columns.
                mvarLastChgApplDate = IIf(IsDBNull(.Rows(0)("LastChgApplDate")), System.DBNull.Value, .Rows(0)("LastChgApplDate"))

                mvarNPA = IIf(IsDBNull(.Rows(0)("NPA")), 0, .Rows(0)("NPA"))
                ' These three date fields default to Nothing, not DBNull.Value as the earlier date
                ' columns do. A caller that tests them for a missing value has to allow for
                ' Nothing, or for the type's default if the field is typed.
                mvarLastNPACalDate = IIf(IsDBNull(.Rows(0)("LastNPACalDate")), Nothing, .Rows(0)("LastNPACalDate"))
                mvarTODDate = IIf(IsDBNull(.Rows(0)("TODDate")), Nothing, .Rows(0)("TODDate"))
                mvarLastNPAProvRevDate = IIf(IsDBNull(.Rows(0)("LastNPAProvRevDate")), Nothing, .Rows(0)("LastNPAProvRevDate"))
                mvarNoOfUnitsEarned = IIf(IsDBNull(.Rows(0)("NoOfUnitsEarned")), 0, .Rows(0)("NoOfUnitsEarned"))
                PPFAgentCode = IIf(IsDBNull(.Rows(0)("PPFAgentCode")), 0, .Rows(0)("PPFAgentCode"))
                CrCashTurnOver = IIf(IsDBNull(.Rows(0)("CrCashTurnOver")), 0, .Rows(0)("CrCashTurnOver"))
                DrCashTurnOver = IIf(IsDBNull(.Rows(0)("DrCashTurnOver")), 0, .Rows(0)("DrCashTurnOver"))
                AgainstClgLimit = IIf(IsDBNull(.Rows(0)("AgainstClgLimit")), 0, .Rows(0)("AgainstClgLimit"))
                DailyWithLimit = IIf(IsDBNull(.Rows(0)("DailyWithLimit")), 0, .Rows(0)("DailyWithLimit"))
                WeeklyWithLimit = IIf(IsDBNull(.Rows(0)("WeeklyWithLimit")), 0, .Rows(0)("WeeklyWithLimit"))
                WeeklyDrTurnOver = IIf(IsDBNull(.Rows(0)("WeeklyDrTurnOver")), 0, .Rows(0)("WeeklyDrTurnOver"))
                PenalInterestInd7 = IIf(IsDBNull(.Rows(0)("PenalInterestInd7")), 0, .Rows(0)("PenalInterestInd7"))
                PenalOnPrn = IIf(IsDBNull(.Rows(0)("PenalOnPrn")), 0, .Rows(0)("PenalOnPrn"))
                PenalOnInt = IIf(IsDBNull(.Rows(0)("PenalOnInt")), 0, .Rows(0)("PenalOnInt"))
                InsuranceChg = IIf(IsDBNull(.Rows(0)("InsuranceChg")), 0, .Rows(0)("InsuranceChg"))
                NPAProjectedCode = IIf(IsDBNull(.Rows(0)("NPAProjectedCode")), 0, .Rows(0)("NPAProjectedCode"))
                mvarSourceOfFund = IIf(IsDBNull(.Rows(0)("SourceOfFund")), 0, .Rows(0)("SourceOfFund"))
                mvarOtherSource = IIf(IsDBNull(.Rows(0)("OtherSource")), "", .Rows(0)("OtherSource"))
                mvarPurposeOfAc = IIf(IsDBNull(.Rows(0)("PurposeOfAc")), "", .Rows(0)("PurposeOfAc"))
                mvarRiskcategory = IIf(IsDBNull(.Rows(0)("Riskcategory")), 0, .Rows(0)("Riskcategory"))
                mvaropenby = IIf(IsDBNull(.Rows(0)("openby")), "", .Rows(0)("openby"))
                LetterReceived = IIf(IsDBNull(.Rows(0)("LetterReceived")), 0, .Rows(0)("LetterReceived"))
                NPASubCode = IIf(IsDBNull(.Rows(0)("NPASubCode")), 0, .Rows(0)("NPASubCode"))
                CrQtrCashTurnOver = IIf(IsDBNull(.Rows(0)("CrQtrCashTurnOver")), 0, .Rows(0)("CrQtrCashTurnOver"))
                DrQtrCashTurnOver = IIf(IsDBNull(.Rows(0)("DrQtrCashTurnOver")), 0, .Rows(0)("DrQtrCashTurnOver"))
                RiskcategoryType = IIf(IsDBNull(.Rows(0)("RiskcategoryType")), 0, .Rows(0)("RiskcategoryType"))
                RiskCategoryTypeTran = IIf(IsDBNull(.Rows(0)("RiskCategoryTypeTran")), 0, .Rows(0)("RiskCategoryTypeTran"))
                RiskCategoryTran = IIf(IsDBNull(.Rows(0)("RiskCategoryTran")), 0, .Rows(0)("RiskCategoryTran"))
                ' AgainstClgLmtRenewDate and the two risk review dates go through GetDateFromDB
                ' rather than the inline IIf test, so their null handling is whatever that helper
                ' returns.
                AgainstClgLmtRenewDate = GetDateFromDB(.Rows(0)("AgainstClgLmtRenewDate"))
                RevInterestInd7 = IIf(IsDBNull(.Rows(0)("revInterestInd7")), 0, .Rows(0)("revInterestInd7"))
                CrMonthlyTurnOver = IIf(IsDBNull(.Rows(0)("CrMonthlyTurnOver")), 0, .Rows(0)("CrMonthlyTurnOver"))
                DrMonthlyTurnOver = IIf(IsDBNull(.Rows(0)("DrMonthlyTurnOver")), 0, .Rows(0)("DrMonthlyTurnOver"))
                RiskCategoryCr = IIf(IsDBNull(.Rows(0)("RiskCategoryCr")), 0, .Rows(0)("RiskCategoryCr"))
                RiskLastReviewDate = GetDateFromDB(.Rows(0)("RiskLastReviewDate"))
                RiskNextReviewDate = GetDateFromDB(.Rows(0)("RiskNextReviewDate"))
                PendingCharges = IIf(IsDBNull(.Rows(0)("PendingCharges")), 0, .Rows(0)("PendingCharges"))
                MoratoriumDrIntRate = IIf(IsDBNull(.Rows(0)("MoratoriumDrIntRate")), 0, .Rows(0)("MoratoriumDrIntRate"))
                LogNumber = IIf(IsDBNull(.Rows(0)("LogNumber")), 0, .Rows(0)("LogNumber"))
                ApplicationNumber = IIf(IsDBNull(.Rows(0)("ApplicationNumber")), "", .Rows(0)("ApplicationNumber"))
            End With

            ' When blnNotReqLimitAndFlexi is True, both the flexi lookup and the limit lookup are
            ' skipped. The limit fields then keep whatever values they held before this call.
            If Not blnNotReqLimitAndFlexi Then
                ' Uses the Acno just read from rsMain, so the flexi details always belong to the
                ' same account as the row.
                GetFlexiDetails(Acno)
                ' A fresh bLimitAccount is created for each call and used only inside this With
                ' block, for the single GetLimitDetailsList request.
                With New bLimitAccount
                    Dim strDetails As String
                    Dim a

                    ' Passes the account's Acno and BranchCode, Nothing, two False flags and the
                    ' CheckRenewals setting, and gets back one caret-separated string, or "" when
                    ' there is nothing to parse.
                    strDetails = .GetLimitDetailsList(Acno, BranchCode, Nothing, False, False, CheckRenewals)

                    ' An empty result leaves every mvarLimit, drawing power, stock and date field
                    ' untouched instead of resetting it, so values from an earlier fill can
                    ' survive.
                    If strDetails <> "" Then
                        ' Split must give at least ten elements; a shorter string makes a(9) or an
                        ' earlier index throw, and the error comes back through LANVOVEXError.
                        a = Split(strDetails, "^")
                        ' Val reads the leading numeric part of a field and gives 0 for text that
                        ' is not numeric. For example, "50000^40000^60000^..." gives 50000 for the
                        ' limit, 40000 for the drawing power and 60000 for the stock value, and a
                        ' field such as "abc" gives 0.
                        mvarLimit = Val(a(0))
                        mvarDrawingPower = Val(a(1))
                        mvarStockValue = Val(a(2))

                        ' Element 3 is never read. Elements 4 to 9 are date slots: if IsDate
                        ' accepts the text, the string itself is stored and converted to the
                        ' field's type at runtime under Option Strict Off; if not, for example an
                        ' empty slot, the field gets DBNull.Value.
                        mvarLimitRenewalDate = IIf(IsDate((a(4))), (a(4)), DBNull.Value)
                        mvarDocumentRenewalDate = IIf(IsDate((a(5))), (a(5)), DBNull.Value)
                        mvarLimitSanctionedDate = IIf(IsDate((a(6))), (a(6)), DBNull.Value)
                        ' The order of the slots after the limit renewal date is fixed: document
                        ' renewal, sanction, stock due, document date and insurance due. A change
                        ' to the layout of GetLimitDetailsList's output must be matched here.
                        mvarStockDueDate = IIf(IsDate((a(7))), (a(7)), DBNull.Value)
                        mvarDocumentDate = IIf(IsDate((a(8))), (a(8)), DBNull.Value)
                        ' a(9) is the highest index read, which is why the string needs at least
                        ' ten caret-separated parts. Any extra parts after it are ignored.
                        mvarInsuranceDueDate = IIf(IsDate((a(9))), (a(9)), DBNull.Value)
                    End If
                End With
            End If
        Catch exp As Exception
            ' Any failure in this method, including a short row set or a short limit string, is
            ' rethrown as a LANVOVEXError tagged with "FillProperties" and gModuleName.
            Throw LANVOVEXError(exp, "FillProperties", gModuleName)
        End Try
    End Sub
End Class
