' Copies the bank's parameter settings from the first row of the shared rsMain table into this
' class's properties and backing fields. FillProperties reads each column by name and replaces
' database nulls with a default: 0 for numeric and flag values, an empty string for text values,
' and DBNull.Value for most date values. Only row 0 is read, so rsMain must already hold the
' loaded parameter row before this runs. If rsMain is Nothing or empty, every member keeps
' whatever value it had. With Option Strict Off, each Object returned by IIf or Item is converted
' to the target member's type at run time.
Option Strict Off
Imports System.Transactions
Imports System.Linq
Imports System.Data.SqlClient
Imports System
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums

Partial Public Class bBankParameters
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Maps the parameter row onto members and returns nothing, so a caller can tell a skipped fill
    ''' from a completed one only by inspecting the values. Each column named below must exist in
    ''' rsMain, because DataRow.Item throws ArgumentException for an unknown column name. That
    ''' exception stops the fill partway, with the earlier members already set.
    ''' </summary>
    Private Sub FillProperties()

        If Not IsNothing(rsMain) Then
            ' An empty table exits here and leaves all members at their prior values; they are not
            ' reset to the null defaults used below.
            If rsMain.Rows.Count = 0 Then Exit Sub

            ' Only the first row is used and any further rows in rsMain are ignored, so the table
            ' is expected to hold the single parameter record.
            With rsMain.Rows(0)
                ' Date columns fall back to DBNull.Value rather than 0, so a missing date stays
                ' distinct from any real date for code that later tests these members with
                ' IsDBNull. IIf is an ordinary function, so both branches are evaluated and the
                ' column is read twice. That is harmless, because reading a null cell just returns
                ' DBNull.
                YearEndDate = IIf(IsDBNull(.Item("YearEndDate")), DBNull.Value, .Item("YearEndDate"))
                QuarterEndingDate = IIf(IsDBNull(.Item("QuarterEndingDate")), DBNull.Value, .Item("QuarterEndingDate"))
                HalfYearEndingDate = IIf(IsDBNull(.Item("HalfYearEndingDate")), DBNull.Value, .Item("HalfYearEndingDate"))
                ' Numeric and flag columns default to 0 on null. For example, a null Chqpg1 yields
                ' 0 and a stored 25 yields 25. Under Option Strict Off, a value too large for the
                ' target type raises OverflowException at run time; it is not truncated.
                SIChgRecAcno = IIf(IsDBNull(.Item("SIChgRecAcno")), 0, .Item("SIChgRecAcno"))
                Chqpg1 = IIf(IsDBNull(.Item("Chqpg1")), 0, .Item("Chqpg1"))
                Chqpg2 = IIf(IsDBNull(.Item("Chqpg2")), 0, .Item("Chqpg2"))
                Chqpg3 = IIf(IsDBNull(.Item("Chqpg3")), 0, .Item("Chqpg3"))
                Chqpg4 = IIf(IsDBNull(.Item("Chqpg4")), 0, .Item("Chqpg4"))
                Chqpg5 = IIf(IsDBNull(.Item("Chqpg5")), 0, .Item("Chqpg5"))
                DrBalanceTransferToGL = IIf(IsDBNull(.Item("DrBalanceTransferToGL")), 0, .Item("DrBalanceTransferToGL"))
                LapseBCTransferToHO = IIf(IsDBNull(.Item("LapseBCTransferToHO")), 0, .Item("LapseBCTransferToHO"))
                NoOfDayForFdToSbTransfer = IIf(IsDBNull(.Item("NoOfDayForFdToSbTransfer")), 0, .Item("NoOfDayForFdToSbTransfer"))
                LastBalTransferDate = IIf(IsDBNull(.Item("LastBalTransferDate")), DBNull.Value, .Item("LastBalTransferDate"))
                NextBalTransferDate = IIf(IsDBNull(.Item("NextBalTransferDate")), DBNull.Value, .Item("NextBalTransferDate"))
                IBRPrinting = IIf(IsDBNull(.Item("IBRPrinting")), 0, .Item("IBRPrinting"))
                ScheduleAsperTable = IIf(IsDBNull(.Item("ScheduleAsperTable")), 0, .Item("ScheduleAsperTable"))
                IBITAsperTable = IIf(IsDBNull(.Item("IBITAsperTable")), 0, .Item("IBITAsperTable"))
                GenerateCOTTrn = IIf(IsDBNull(.Item("GenerateCOTTrn")), 0, .Item("GenerateCOTTrn"))
                SIMinimumCharges = IIf(IsDBNull(.Item("SIMinimumCharges")), 0, .Item("SIMinimumCharges"))
                inwardclgretglac = IIf(IsDBNull(.Item("InwardClgRetGLAc")), 0, .Item("InwardClgRetGLAc"))
                billsrecvglac = IIf(IsDBNull(.Item("BillsRecvGLAc")), 0, .Item("BillsRecvGLAc"))
                ' Some member names differ from their columns, as here, where ClearingType1GLAc
                ' fills clearingtype1glaccount. When a column is renamed, search by the quoted
                ' column name, not the member name.
                clearingtype1glaccount = IIf(IsDBNull(.Item("ClearingType1GLAc")), 0, .Item("ClearingType1GLAc"))
                clearingtype2glaccount = IIf(IsDBNull(.Item("ClearingType2GLAc")), 0, .Item("ClearingType2GLAc"))
                clearingtype3glaccount = IIf(IsDBNull(.Item("ClearingType3GLAc")), 0, .Item("ClearingType3GLAc"))
                clearingtype4glaccount = IIf(IsDBNull(.Item("ClearingType4GLAc")), 0, .Item("ClearingType4GLAc"))
                clearingtype5glaccount = IIf(IsDBNull(.Item("ClearingType5GLAc")), 0, .Item("ClearingType5GLAc"))
                clearingtype6glaccount = IIf(IsDBNull(.Item("ClearingType6GLAc")), 0, .Item("ClearingType6GLAc"))
                homeclgglaccount = IIf(IsDBNull(.Item("HomeClgGLAc")), 0, .Item("HomeClgGLAc"))
                ReturnChgPLAccount = IIf(IsDBNull(.Item("ReturnChgPLAc")), 0, .Item("ReturnChgPLAc"))
                HOGLAc = IIf(IsDBNull(.Item("HOGLAc")), 0, .Item("HOGLAc"))
                TDCashLimit = IIf(IsDBNull(.Item("TDCashLimit")), 0, .Item("TDCashLimit"))
                ' Text columns default to an empty string instead of 0, so string comparisons on
                ' LoanRepPattern need no null check.
                LoanRepPattern = IIf(IsDBNull(.Item("LoanRepPattern")), "", .Item("LoanRepPattern"))
                ' WorkingDate is copied with no null substitution, so whatever the cell holds,
                ' including DBNull, is passed straight to the member.
                WorkingDate = .Item("WorkingDate")
                TotalLimitForSanction = IIf(IsDBNull(.Item("TotalLimitForSanction")), 0, .Item("TotalLimitForSanction"))
                PenalCapRate = IIf(IsDBNull(.Item("PenalCapRate")), 0, .Item("PenalCapRate"))
                ' Most targets from here on carry the mvar prefix and are written directly.
                ' Others, such as IsTransactionImageRequired and AllowTrnWithoutChqNo below, are
                ' assigned by a name without the prefix. A new column should use the same kind of
                ' target as its neighbours, so the value lands in the member that readers of it
                ' consult.
                mvarSystemLock = IIf(IsDBNull(.Item("SystemLock")), 0, .Item("SystemLock"))
                mvarMutipleCreditGLAcForClg = IIf(IsDBNull(.Item("MutipleCreditGLAcForClg")), 0, .Item("MutipleCreditGLAcForClg"))
                mvarFDStockInventoryInd = IIf(IsDBNull(.Item("FDStockInventoryInd")), 0, .Item("FDStockInventoryInd"))
                mvarPANCashAmount = IIf(IsDBNull(.Item("PANCashAmount")), 0, .Item("PANCashAmount"))
                mvarPANNoRequired = IIf(IsDBNull(.Item("PANNoRequired")), 0, .Item("PANNoRequired"))
                mvarSeniorCitizenAge = IIf(IsDBNull(.Item("SeniorCitizenAge")), 0, .Item("SeniorCitizenAge"))
                mvarPLRAutoPick = IIf(IsDBNull(.Item("PLRAutoPick")), 0, .Item("PLRAutoPick"))
                ' The column name abbglaccount is lower case and the field is named
                ' ABBGLAccountNumber. Column lookup through Item falls back to a case-insensitive
                ' match when there is no exact match, so the casing of these literal names does
                ' not have to match the query.
                mvarABBGLAccountNumber = IIf(IsDBNull(.Item("abbglaccount")), 0, .Item("abbglaccount"))
                mvarDBBackupPath = IIf(IsDBNull(.Item("DBBackupPath")), "", .Item("DBBackupPath"))
                'Initial GL A/C for P&L
                mvarPLInitYearEndGLAcno = IIf(IsDBNull(.Item("PLInitYearEndGLAcno")), 0, .Item("PLInitYearEndGLAcno"))
                mvarDraftInitYearEndGLAcno = IIf(IsDBNull(.Item("DraftInitYearEndGLAcno")), 0, .Item("DraftInitYearEndGLAcno"))
                'Base Currency Parameter added
                mvarBaseCurrency = IIf(IsDBNull(.Item("BaseCurrency")), "", .Item("BaseCurrency"))
                mvarTellerGLAcEntryReqd = IIf(IsDBNull(.Item("TellerGLAcEntryReqd")), 0, .Item("TellerGLAcEntryReqd"))
                mvarCustGuaranteeLineReqd = IIf(IsDBNull(.Item("CustGuaranteeLineReqd")), 0, .Item("CustGuaranteeLineReqd"))
                mvarEbankingPinDuration = IIf(IsDBNull(.Item("EbankingPinDuration")), 0, .Item("EbankingPinDuration"))
                mvarSIPriority = IIf(IsDBNull(.Item("SIPriority")), "", .Item("SIPriority"))
                mvarCustomerKYC = IIf(IsDBNull(.Item("CustomerKYC")), 0, .Item("CustomerKYC"))
                mvarShowSecondDate = IIf(IsDBNull(.Item("ShowSecondDate")), 0, .Item("ShowSecondDate"))
                IsTransactionImageRequired = IIf(IsDBNull(.Item("IsTransactionImageRequired")), 0, .Item("IsTransactionImageRequired"))
                mvarCustAditionalInfo = IIf(IsDBNull(.Item("CustAditionalInfo")), 0, .Item("CustAditionalInfo"))
                mvarBrReqdForHOChqStkIssue = IIf(IsDBNull(.Item("BrReqdForHOChqStkIssue")), 0, .Item("BrReqdForHOChqStkIssue"))

                mvarBankNature = IIf(IsDBNull(.Item("BankNature")), 0, .Item("BankNature"))

                mvarCustAuthoNotReq = IIf(IsDBNull(.Item("CustAuthoNotReq")), 0, .Item("CustAuthoNotReq"))

                mvarCustCrLine = IIf(IsDBNull(.Item("CustCrLine")), 0, .Item("CustCrLine"))
                mvarOnlineVoucherPrint = IIf(IsDBNull(.Item("OnlineVoucherPrint")), 0, .Item("OnlineVoucherPrint"))
                mvarDPChkRenewal = IIf(IsDBNull(.Item("DPChkRenewal")), 0, .Item("DPChkRenewal"))
                mvarECSMandateReq = IIf(IsDBNull(.Item("ECSMandateReq")), 0, .Item("ECSMandateReq"))
                AllowTrnWithoutChqNo = IIf(IsDBNull(.Item("AllowTrnWithoutChqNo")), 0, .Item("AllowTrnWithoutChqNo"))
                TellerLimitmaintenance = IIf(IsDBNull(.Item("TellerLimitmaintenance")), 0, .Item("TellerLimitmaintenance"))

                'EmptyCashier as TellerLimitmaintenance Update
                EmptyCashier = IIf(IsDBNull(.Item("EmptyCashier")), 0, .Item("EmptyCashier"))
                ' DataRow.IsNull gives the same result as the IsDBNull pattern above: 0 when the
                ' cell is null, otherwise the stored value.
                If .IsNull("VaultMaintenanceReqd") Then
                    VaultMaintenanceReqd = 0
                Else
                    VaultMaintenanceReqd = .Item("VaultMaintenanceReqd")
                End If
                ' A null UserMaxLoginAttempts becomes 0. No lower or upper bound is applied here,
                ' so a stored negative number passes through unchanged.
                If .IsNull("UserMaxLoginAttempts") Then
                    UserMaxLoginAttempts = 0
                Else
                    UserMaxLoginAttempts = .Item("UserMaxLoginAttempts")
                End If
                mvarOtherDepInTDCashLimit = IIf(IsDBNull(.Item("OtherDepInTDCashLimit")), 0, .Item("OtherDepInTDCashLimit"))

                mvarShowPLInTrialbalance = IIf(IsDBNull(.Item("showplintrialbalance")), 0, .Item("showplintrialbalance"))
                mvarNPAOnline = IIf(IsDBNull(.Item("npaonline")), 0, .Item("npaonline"))
                mvarInwClgMultipleAcInvalid = IIf(IsDBNull(.Item("InwClgMultipleAcInvalid")), 0, .Item("InwClgMultipleAcInvalid"))

                ''IBTT
                mvarAllowCashDepCharge = IIf(IsDBNull(.Item("AllowCashDepCharge")), 0, .Item("AllowCashDepCharge"))

                mvarExcludeChgVchForMinBalChg = IIf(IsDBNull(.Item("ExcludeChgVchForMinBalChg")), 0, .Item("ExcludeChgVchForMinBalChg"))

                mvarMinBalChgOnDebitOnly = IIf(IsDBNull(.Item("MinBalChgOnDebitOnly")), 0, .Item("MinBalChgOnDebitOnly"))
                mvarMinBalOnDayBegin = IIf(IsDBNull(.Item("MinBalOnDayBegin")), 0, .Item("MinBalOnDayBegin"))
                mvarSIExecuteOn = IIf(IsDBNull(.Item("SIExecuteOn")), 0, .Item("SIExecuteOn"))
                mvarLimitGracePeriod = IIf(IsDBNull(.Item("LimitGracePeriod")), 0, .Item("LimitGracePeriod"))
                mvarUseReportServer = IIf(IsDBNull(.Item("UseReportServer")), 0, .Item("UseReportServer"))
                mvarNotDispIntProVch = IIf(IsDBNull(.Item("NotDispIntProVch")), 0, .Item("NotDispIntProVch"))
                mvarUseMobileServer = IIf(IsDBNull(.Item("UseMobileServer")), 0, .Item("UseMobileServer"))
                mvarAllowInCompleteTrfBatch = IIf(IsDBNull(.Item("AllowInCompleteTrfBatch")), 0, .Item("AllowInCompleteTrfBatch"))
                If .IsNull("CalcNPAAcTypeWise") Then
                    CalcNPAAcTypeWise = 0
                Else
                    CalcNPAAcTypeWise = .Item("CalcNPAAcTypeWise")
                End If
                If .IsNull("DoNotReverseDeletedChqBook") Then
                    mvarDoNotReverseDeletedChqBook = 0
                Else
                    mvarDoNotReverseDeletedChqBook = .Item("DoNotReverseDeletedChqBook")
                End If
                mvarCrPatternCompWithCust = IIf(IsDBNull(.Item("CrPatternCompWithCust")), 0, .Item("CrPatternCompWithCust"))
                mvarRTGSInterfaceBranch = IIf(IsDBNull(.Item("RTGSInterfaceBranch")), 0, .Item("RTGSInterfaceBranch"))
                mvarNPAIntvoucherNotReq = IIf(IsDBNull(.Item("NPAIntvoucherNotReq")), 0, .Item("NPAIntvoucherNotReq"))
                ' Column and field names diverge here: CustLimit fills mvarMaxLimite, and
                ' SecurePer and UnSecurePer fill the share-percentage fields. A change to any of
                ' these columns must be matched in this mapping.
                mvarMaxLimite = IIf(IsDBNull(.Item("CustLimit")), 0, .Item("CustLimit"))
                mvarPerShareSecure = IIf(IsDBNull(.Item("SecurePer")), 0, .Item("SecurePer"))
                mvarPerShareUnSecure = IIf(IsDBNull(.Item("UnSecurePer")), 0, .Item("UnSecurePer"))
                'Acno Shif wise Chg Entry Restriction
                mvarAcTypeWisechg = IIf(IsDBNull(.Item("AcTypeWisechg")), 0, .Item("AcTypeWisechg"))
                'ChqNo alphanumeric
                mvarChequeAlphaRequired = IIf(IsDBNull(.Item("ChequeAlphaRequired")), 0, .Item("ChequeAlphaRequired"))
                mvarDormantNotAllowed = IIf(IsDBNull(.Item("DormantNotAllowed")), 0, .Item("DormantNotAllowed"))
                mvarCustDocumentCheck = IIf(IsDBNull(.Item("CustDocumentCheck")), 0, .Item("CustDocumentCheck"))
                mvarNotDispLimitExp = IIf(IsDBNull(.Item("NotDispLimitExp")), 0, .Item("NotDispLimitExp"))
                ' Each module's day-end flag and system-lock flag are read from two separate
                ' columns, and each defaults to 0 independently. A row can therefore hold a lock
                ' value without its matching applicable flag.
                mvarTreasuryDayEndApplicable = IIf(IsDBNull(.Item("TreasuryDayEndApplicable")), 0, .Item("TreasuryDayEndApplicable"))
                mvarTreasurySystemLock = IIf(IsDBNull(.Item("TreasurySystemLock")), 0, .Item("TreasurySystemLock"))
                mvarForexDayEndApplicable = IIf(IsDBNull(.Item("ForexDayEndApplicable")), 0, .Item("ForexDayEndApplicable"))
                mvarForexSystemLock = IIf(IsDBNull(.Item("ForexSystemLock")), 0, .Item("ForexSystemLock"))
                mvarCAMSDayEndApplicable = IIf(IsDBNull(.Item("CAMSDayEndApplicable")), 0, .Item("CAMSDayEndApplicable"))
                mvarCAMSSystemLock = IIf(IsDBNull(.Item("CAMSSystemLock")), 0, .Item("CAMSSystemLock"))
                mvarInsuranceDayEndApplicable = IIf(IsDBNull(.Item("InsuranceDayEndApplicable")), 0, .Item("InsuranceDayEndApplicable"))
                mvarInsuranceSystemLock = IIf(IsDBNull(.Item("InsuranceSystemLock")), 0, .Item("InsuranceSystemLock"))
                mvarECSFromServiceBr = IIf(IsDBNull(.Item("ECSFromServiceBr")), 0, .Item("ECSFromServiceBr"))
                mvarISMASLive = IIf(IsDBNull(.Item("ISMASLive")), 0, .Item("ISMASLive"))
                mvarSigWithCust = IIf(IsDBNull(.Item("SigWithCust")), 0, .Item("SigWithCust"))

                ' photosignsizelmt defaults to 0 on null like the other numeric limits, and
                ' nothing here checks the range of the stored size.
                mvarphotosignsizelmt = IIf(IsDBNull(.Item("photosignsizelmt")), 0, .Item("photosignsizelmt"))

                'validate blacklisted customer
                ValidateBlackListedCust = IIf(IsDBNull(.Item("ValidateBlackListedCust")), 0, .Item("ValidateBlackListedCust"))

                GLPLCashTranDivertReq = IIf(IsDBNull(.Item("GLPLCashTranDivertReq")), 0, .Item("GLPLCashTranDivertReq"))

                ScheduleNoAsPerMaster = IIf(IsDBNull(.Item("ScheduleNoAsPerMaster")), 0, .Item("ScheduleNoAsPerMaster"))

                directAcOpen = IIf(IsDBNull(.Item("directAcOpen")), 0, .Item("directAcOpen"))

                NotUpdMinBalOnChqIss = IIf(IsDBNull(.Item("NotUpdMinBalOnChqIss")), 0, .Item("NotUpdMinBalOnChqIss"))

                ' CheckBalanceForPendingChrg is filled from the shorter column name
                ' CheckBalForPendChrg.
                CheckBalanceForPendingChrg = IIf(IsDBNull(.Item("CheckBalForPendChrg")), 0, .Item("CheckBalForPendChrg"))

                AckForTelToTelTrf = IIf(IsDBNull(.Item("AckForTelToTelTrf")), 0, .Item("AckForTelToTelTrf"))
                DualAuthoReq = IIf(IsDBNull(.Item("DualAuthoReq")), 0, .Item("DualAuthoReq"))
                DualAuthoReqFORGLPLTRF = IIf(IsDBNull(.Item("DualAuthoReqFORGLPLTRF")), 0, .Item("DualAuthoReqFORGLPLTRF"))
                StaticTerminals = IIf(IsDBNull(.Item("StaticTerminals")), 0, .Item("StaticTerminals"))
                ALLOWSBForRDPost = IIf(IsDBNull(.Item("ALLOWSBForRDPost")), 0, .Item("ALLOWSBForRDPost"))
                mvarchqValidPeriod = IIf(IsDBNull(.Item("chqValidPeriod")), 0, .Item("chqValidPeriod"))
                mvarUserDisabPeriod = IIf(IsDBNull(.Item("UserDisabPeriod")), 0, .Item("UserDisabPeriod"))
                AMLOnline = IIf(IsDBNull(.Item("AMLOnline")), 0, .Item("AMLOnline"))
                DualauthoReqForSuspTrn = IIf(IsDBNull(.Item("DualauthoReqForSuspTrn")), 0, .Item("DualauthoReqForSuspTrn"))
                ChangeRiskCategory = IIf(IsDBNull(.Item("ChangeRiskCategory")), 0, .Item("ChangeRiskCategory"))
                ' ChqpgList is the last value mapped and defaults to an empty string like the
                ' other text columns. It is stored separately from Chqpg1 to Chqpg5, and nothing
                ' here relates the list to those five values.
                ChqpgList = IIf(IsDBNull(.Item("ChqpgList")), "", .Item("ChqpgList"))

            End With
        End If
    End Sub

End Class
