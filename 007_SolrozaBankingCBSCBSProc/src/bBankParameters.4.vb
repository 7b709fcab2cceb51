' Records an audit trail of edits to the stored bank parameters. RecordChanges first reads every
' stored value from the first row of rsMain. It then compares each one with the matching property
' of this class and, for each difference, hands one row to a new bChangeHistory instance through
' AddChanges. Before any comparison it takes a change date from FetchWorkingDate with host id 9999
' and a batch id from GetCorrectionBatchID into the member iBatchID, and every row reuses both,
' together with LastCorrectionOpr and CorrectedNode. Any recorded difference sets the shared
' member bDataChanged to True, and nothing here resets it. Any exception is wrapped by
' LANVOVEXError and rethrown, so a caller sees a failure only as an exception.
Partial Public Class bBankParameters
    Inherits BusinessCommon


    ''' <summary>
    ''' Compares the stored bank parameters in the first row of rsMain with the values now held
    ''' in this class's properties. For every field that differs it adds one change-history row
    ''' with the old value, the new value and an "Old …" and "New …" text. All rows of one call
    ''' share one correction batch, one host id, one change date and the same LastCorrectionOpr
    ''' and CorrectedNode. rsMain must still hold the values from before the edit; if it already
    ''' holds the new values, every comparison is equal and nothing is recorded. A NULL stored
    ''' value is read as 0 or as an empty string, so a change from NULL to 0 or to an empty
    ''' string is never recorded.
    ''' </summary>
    Private Sub RecordChanges()

        ' THISPROC is passed to LANVOVEXError so that a failure is reported under this method's
        ' name.
        Const THISPROC As String = "RecordChanges"
        ' Everything from fetching the change date to the last comparison sits in this one Try. A
        ' failure at any step, including inside FetchWorkingDate or GetCorrectionBatchID,
        ' therefore reaches the single Catch at the end and leaves the method by an exception
        ' rather than by a normal return.
        Try
            ' curdate is typed Object, so it carries whatever FetchWorkingDate returns without any
            ' conversion, and that same value is passed as the change date into every AddChanges
            ' call of this run.
            Dim curdate As Object
            ' An Int16 holds -32,768 to 32,767, so the 9999 assigned below fits. Using one
            ' variable means the working-date lookup and every history row share the same host id.
            Dim hostid As Int16
            ' The date holders are Object rather than Date so that a NULL column can stay
            ' DBNull until IsDateNull looks at it.
            Dim WDate As Object
            Dim TransactingDate As Object
            Dim NextWorkingDate As Object
            ' Account numbers are held as Double and compared exactly. Whole numbers up to
            ' 2^53 are represented without loss.
            Dim OldSIChgRecAcno As Double
            Dim OldChqpg1 As Int16
            Dim OldChqpg2 As Int16
            Dim OldChqpg3 As Int16
            Dim OldChqpg4 As Int16
            Dim OldChqpg5 As Int16
            ' DrBalanceTransferToGL, LapseBCTransferToHO and NoOfDayForFdToSbTransfer are held as
            ' Int16, so their stored values must lie between -32,768 and 32,767 for the read to
            ' succeed.
            Dim OldDrBalanceTransferToGL As Int16
            Dim OldLapseBCTransferToHO As Int16
            Dim OldNoOfDayForFdToSbTransfer As Int16
            ' The two balance-transfer date holders are Object, like the period-end dates, so a
            ' NULL stored date stays DBNull and reaches IsDateNull as such instead of being turned
            ' into a default date.
            Dim OldLastBalTransferDate As Object
            Dim OldNextBalTransferDate As Object
            Dim OldIBRPrinting As Int16
            Dim OldScheduleAsperTable As Int16
            Dim OldIBITAsperTable As Int16
            Dim OldGenerateCOTTrn As Int16
            ' Decimal keeps the stored charge with its decimal digits and no binary rounding, so a
            ' stored 25.75 is held as exactly 25.75 on this side of the comparison.
            Dim OldSIMinimumCharges As Decimal
            ' The GL account holders from here to OldHOGLAc are all Double, so each stored account
            ' number is converted to a floating-point value when it is read and compared as a
            ' number, not as text.
            Dim OldInwardClgRetGLAc As Double
            Dim OldBillsRecvGLAc As Double
            Dim OldClearingType1GLAc As Double
            Dim OldClearingType2GLAc As Double
            Dim OldClearingType3GLAc As Double
            Dim OldClearingType4GLAc As Double
            Dim OldClearingType5GLAc As Double
            Dim OldClearingType6GLAc As Double
            Dim OldHomeClgGLAc As Double
            Dim OldReturnChgPLAc As Double
            Dim OldHOGLAc As Double
            ' TDCashLimit is one of the four amounts held as Decimal, together with
            ' SIMinimumCharges, TotalLimitForSanction and PANCashAmount.
            Dim OldTDCashLimit As Decimal
            ' The text holders start as Nothing and are assigned "" for a NULL column or the
            ' stored text otherwise. After the reads, none of them is Nothing.
            Dim OldLoanRepPattern As String
            ' Object, like the other date holders, so a NULL WorkingDate can be handed to
            ' IsDateNull unchanged.
            Dim OldWorkingDate As Object
            Dim OldTotalLimitForSanction As Decimal
            ' Single keeps about 7 significant digits, which limits the precision of the old
            ' rate that is compared and recorded.
            Dim OldPenalCapRate As Single
            Dim OldSystemLock As Int16
            Dim OldMutipleCreditGLAcForClg As Double
            Dim OldFDStockInventoryInd As Int16
            Dim OldPANCashAmount As Decimal
            Dim OldPANNoRequired As Int16
            Dim OldSeniorCitizenAge As Int16
            ' Byte variables accept only 0 to 255; a stored value outside that range makes the
            ' read throw.
            Dim OldPLRAutoPick As Byte
            Dim OldABBGLAccount As Double
            ' DBBackupPath, BaseCurrency, SIPriority, LoanRepPattern and ChqpgList are the text
            ' settings. Each uses its own comparison below, and only LoanRepPattern trims spaces.
            Dim OldDBBackupPath As String
            Dim OldPLInitYearEndGLAcno As Double
            Dim OldDraftInitYearEndGLAcno As Double
            Dim OldBaseCurrency As String
            Dim OldTellerGLAcEntryReqd As Int16
            Dim OldCustGuaranteeLineReqd As Int16
            Dim OldEbankingPinDuration As Integer
            Dim OldSIPriority As String
            Dim OldCustomerKYC As Int16
            Dim OldShowSecondDate As Int16
            Dim OldIsTransactionImageRequired As Int16
            Dim OldCustAditionalInfo As Int16
            Dim OldBrReqdForHOChqStkIssue As Int16
            Dim OldBankNature As Int16
            Dim OldCustAuthoNotReq As Int16
            ' From here on several flags are held as Byte rather than Int16. For those columns a
            ' stored -1 or 256 throws on read, where an Int16 flag would accept it.
            Dim OldCustCrLine As Byte
            Dim OldOnlineVoucherPrint As Byte
            Dim OldDPChkRenewal As Byte
            Dim OldECSMandateReq As Byte
            Dim OldAllowTrnWithoutChqNo As Int16
            Dim OldTellerLimitmaintenance As Byte
            Dim OldEmptyCashier As Byte
            Dim OldVaultMaintenanceReqd As Byte
            ' Declared Int16, but filled through CByte, so it only ever holds 0 to 255.
            Dim OldUserMaxLoginAttempts As Int16
            Dim OldOtherDepInTDCashLimit As Byte
            Dim OldPLInTrialBalance As Byte
            Dim OldNPAOnline As Byte
            Dim OldInwClgMultipleAcInvalid As Byte
            Dim OldAllowCashDepCharge As Byte
            Dim OldExcludeChgVchForMinBalChg As Byte
            Dim OldMinBalChgOnDebitOnly As Byte
            Dim OldMinBalOnDayBegin As Byte
            Dim OldSIExecuteOn As Byte
            ' LimitGracePeriod, RTGSInterfaceBranch, EbankingPinDuration and PhotoSignSizeLmt are
            ' the Integer holders. Stored values up to 2,147,483,647 fit in them.
            Dim OldLimitGracePeriod As Integer
            Dim OldUseReportServer As Int16
            Dim OldNotDispIntProVch As Int16
            Dim OldUseMobileServer As Int16
            Dim OldAllowInCompleteTrfBatch As Int16
            Dim OldCalcNPAAcTypeWise As Byte
            Dim OldDoNotReverseDeletedChqBook As Int16
            Dim OldCrPatternCompWithCust As Int16
            Dim OldRTGSInterfaceBranch As Integer
            ' CustLimit, SecurePer and UnSecurePer are Double. A stored 12.5 converts exactly,
            ' while a stored 0.1 is held as the nearest binary value.
            Dim OldCustLimit As Double
            Dim OldSecurePer As Double
            Dim OldUnSecurePer As Double
            Dim OldNPAIntvoucherNotReq As Byte
            Dim OldAcTypeWisechg As Int16
            Dim OldNotDispLimitExp As Byte
            Dim OldChequeAlphaRequired As Int16
            Dim OldDormantNotAllowed As Int16
            Dim OldCustDocumentCheck As Int16
            Dim OldTreasuryDayEndApplicable As Int16
            Dim OldTreasurySystemLock As Int16
            Dim OldCAMSDayEndApplicable As Int16
            Dim OldCAMSSystemLock As Int16
            Dim OldInsuranceDayEndApplicable As Int16
            Dim OldInsuranceSystemLock As Int16
            Dim OldForexDayEndApplicable As Int16
            Dim OldForexSystemLock As Int16
            Dim OldECSFromServiceBr As Int16
            ' IsMasLive is a Byte, while its neighbours SigWithCust and ECSFromServiceBr are
            ' Int16.
            Dim OldIsMasLive As Byte
            Dim OldSigWithCust As Int16
            Dim OldPhotoSignSizeLmt As Integer
            Dim OldValidateBlackListedCust As Int16
            Dim OldGLPLCashTranDivertReq As Int16
            Dim OldScheduleNoAsPerMaster As Int16
            Dim OldCheckBalForPendChrg As Int16
            Dim OldChqValidPeriod As Int16
            Dim OldUserDisabPeriod As Int16
            Dim OldDirectAcOpen As Int16
            Dim OldNotUpdMinBalOnChqIss As Int16
            Dim OldAckForTelToTelTrf As Int16
            Dim OldDualAuthoReq As Byte
            Dim OldALLOWSBForRDPost As Int16
            Dim OldDualAuthoReqFORGLPLTRF As Int16
            Dim OldStaticTerminals As Int16
            Dim OldAMLOnline As Int16
            Dim OldDualauthoReqForSuspTrn As Byte
            Dim OldChangeRiskCategory As Int16
            ' ChqpgList is the last stored value declared. Like the other text holders it gets ""
            ' for NULL, so its comparison works on text and never on Nothing from this side.
            Dim OldChqpgList As String

            ' This hostid is used both for the working-date lookup and as the first argument
            ' of every AddChanges call below. Changing it here changes both the date source
            ' and the host recorded on every row.
            hostid = 9999
            ' The change date is fetched once, so every row of the batch carries the same date
            ' no matter how many fields changed. It is looked up with the same hostid that is
            ' written into the rows.
            curdate = FetchWorkingDate(hostid)
            ' The batch id is taken once, before any comparison, so every history row added by
            ' this call carries the same batch. It is taken even when no field turns out to
            ' differ. It is kept in the class member iBatchID, so it is still there after the
            ' method returns.
            iBatchID = GetCorrectionBatchID()

            ' rsMain must hold at least one row; with none, Rows(0) throws and the call ends
            ' before anything is recorded. Every column named below must exist in it, or the
            ' lookup throws.
            With rsMain
                ' These three stay Object so that a NULL column keeps DBNull and IsDateNull
                ' can tell an absent date from a real one. WDate holds the YearEndDate column,
                ' TransactingDate the QuarterEndingDate column and NextWorkingDate the
                ' HalfYearEndingDate column. Each is compared with the property named after
                ' its column, not after the variable.
                WDate = IIf(IsDBNull(.Rows(0).Item("YearEndDate")), DBNull.Value, .Rows(0).Item("YearEndDate"))
                ' Both branches of this IIf yield the stored content, DBNull or a date.
                ' TransactingDate therefore always holds exactly what the QuarterEndingDate column
                ' holds, boxed and unconverted.
                TransactingDate = IIf(IsDBNull(.Rows(0).Item("QuarterEndingDate")), DBNull.Value, .Rows(0).Item("QuarterEndingDate"))
                ' When the column holds a date, NextWorkingDate receives it boxed as stored. No
                ' conversion to Date happens until the late-bound comparison further down.
                NextWorkingDate = IIf(IsDBNull(.Rows(0).Item("HalfYearEndingDate")), DBNull.Value, .Rows(0).Item("HalfYearEndingDate"))

                ' Every nullable column from here on follows one rule: a database NULL becomes
                ' 0, or an empty string for text columns, and any other value is converted
                ' implicitly to the variable's declared type. So NULL and 0 look the same to
                ' the comparisons below. A stored NULL with a new value of 0 records nothing;
                ' a stored NULL with a new value of 7 records "Old SIChgRecAcno : 0". IIf
                ' evaluates both branches, so each column is read twice. Reading a NULL does
                ' not throw; only converting a value that does not fit the declared type does.
                OldSIChgRecAcno = IIf(IsDBNull(.Rows(0).Item("SIChgRecAcno")), 0, .Rows(0).Item("SIChgRecAcno"))
                ' Chqpg1 to Chqpg5 are Int16. A stored value outside -32,768 to 32,767 makes
                ' the implicit conversion throw and ends the call before anything is recorded.
                OldChqpg1 = IIf(IsDBNull(.Rows(0).Item("Chqpg1")), 0, .Rows(0).Item("Chqpg1"))
                ' Chqpg2 to Chqpg5 repeat the Chqpg1 read. The Object returned by IIf is converted
                ' implicitly on assignment, so a stored 12 becomes the Int16 12.
                OldChqpg2 = IIf(IsDBNull(.Rows(0).Item("Chqpg2")), 0, .Rows(0).Item("Chqpg2"))
                OldChqpg3 = IIf(IsDBNull(.Rows(0).Item("Chqpg3")), 0, .Rows(0).Item("Chqpg3"))
                OldChqpg4 = IIf(IsDBNull(.Rows(0).Item("Chqpg4")), 0, .Rows(0).Item("Chqpg4"))
                OldChqpg5 = IIf(IsDBNull(.Rows(0).Item("Chqpg5")), 0, .Rows(0).Item("Chqpg5"))
                ' A stored 1 becomes the Int16 1. If the column held text that is not numeric,
                ' such as "Y", this implicit conversion would throw an InvalidCastException and
                ' end the call.
                OldDrBalanceTransferToGL = IIf(IsDBNull(.Rows(0).Item("DrBalanceTransferToGL")), 0, .Rows(0).Item("DrBalanceTransferToGL"))
                OldLapseBCTransferToHO = IIf(IsDBNull(.Rows(0).Item("LapseBCTransferToHO")), 0, .Rows(0).Item("LapseBCTransferToHO"))
                OldNoOfDayForFdToSbTransfer = IIf(IsDBNull(.Rows(0).Item("NoOfDayForFdToSbTransfer")), 0, .Rows(0).Item("NoOfDayForFdToSbTransfer"))
                ' The IIf leaves the value exactly as stored, DBNull included, so
                ' OldLastBalTransferDate can go to IsDateNull later without a separate NULL test.
                OldLastBalTransferDate = IIf(IsDBNull(.Rows(0).Item("LastBalTransferDate")), DBNull.Value, .Rows(0).Item("LastBalTransferDate"))
                ' The next transfer date is read the same raw way. Nothing here checks how it
                ' relates to the last transfer date.
                OldNextBalTransferDate = IIf(IsDBNull(.Rows(0).Item("NextBalTransferDate")), DBNull.Value, .Rows(0).Item("NextBalTransferDate"))
                OldIBRPrinting = IIf(IsDBNull(.Rows(0).Item("IBRPrinting")), 0, .Rows(0).Item("IBRPrinting"))
                OldScheduleAsperTable = IIf(IsDBNull(.Rows(0).Item("ScheduleAsperTable")), 0, .Rows(0).Item("ScheduleAsperTable"))
                OldIBITAsperTable = IIf(IsDBNull(.Rows(0).Item("IBITAsperTable")), 0, .Rows(0).Item("IBITAsperTable"))
                OldGenerateCOTTrn = IIf(IsDBNull(.Rows(0).Item("GenerateCOTTrn")), 0, .Rows(0).Item("GenerateCOTTrn"))
                ' Converting the stored amount to Decimal keeps its fractional digits, so a stored
                ' 25.75 stays 25.75 for the comparison and for the old-value text.
                OldSIMinimumCharges = IIf(IsDBNull(.Rows(0).Item("SIMinimumCharges")), 0, .Rows(0).Item("SIMinimumCharges"))
                ' First of the Double account reads. A stored account 110200 becomes the Double
                ' 110200, and NULL becomes 0, which the comparison cannot tell from a stored
                ' account 0.
                OldInwardClgRetGLAc = IIf(IsDBNull(.Rows(0).Item("InwardClgRetGLAc")), 0, .Rows(0).Item("InwardClgRetGLAc"))
                OldBillsRecvGLAc = IIf(IsDBNull(.Rows(0).Item("BillsRecvGLAc")), 0, .Rows(0).Item("BillsRecvGLAc"))
                ' ClearingType1GLAc to ClearingType6GLAc are six separate columns read one by one.
                ' Each must exist in rsMain, or its own lookup throws and ends the call.
                OldClearingType1GLAc = IIf(IsDBNull(.Rows(0).Item("ClearingType1GLAc")), 0, .Rows(0).Item("ClearingType1GLAc"))
                OldClearingType2GLAc = IIf(IsDBNull(.Rows(0).Item("ClearingType2GLAc")), 0, .Rows(0).Item("ClearingType2GLAc"))
                OldClearingType3GLAc = IIf(IsDBNull(.Rows(0).Item("ClearingType3GLAc")), 0, .Rows(0).Item("ClearingType3GLAc"))
                OldClearingType4GLAc = IIf(IsDBNull(.Rows(0).Item("ClearingType4GLAc")), 0, .Rows(0).Item("ClearingType4GLAc"))
                OldClearingType5GLAc = IIf(IsDBNull(.Rows(0).Item("ClearingType5GLAc")), 0, .Rows(0).Item("ClearingType5GLAc"))
                OldClearingType6GLAc = IIf(IsDBNull(.Rows(0).Item("ClearingType6GLAc")), 0, .Rows(0).Item("ClearingType6GLAc"))
                OldHomeClgGLAc = IIf(IsDBNull(.Rows(0).Item("HomeClgGLAc")), 0, .Rows(0).Item("HomeClgGLAc"))
                OldReturnChgPLAc = IIf(IsDBNull(.Rows(0).Item("ReturnChgPLAc")), 0, .Rows(0).Item("ReturnChgPLAc"))
                OldHOGLAc = IIf(IsDBNull(.Rows(0).Item("HOGLAc")), 0, .Rows(0).Item("HOGLAc"))
                OldTDCashLimit = IIf(IsDBNull(.Rows(0).Item("TDCashLimit")), 0, .Rows(0).Item("TDCashLimit"))
                ' LoanRepPattern reads as "" when NULL. Its comparison below also trims
                ' spaces, so NULL, "" and "  " all count as the same pattern.
                OldLoanRepPattern = IIf(IsDBNull(.Rows(0).Item("LoanRepPattern")), "", .Rows(0).Item("LoanRepPattern"))
                ' WorkingDate is taken as stored, DBNull included, with no substitute. The
                ' IsDateNull check before its comparison decides whether it takes part at all.
                OldWorkingDate = .Rows(0).Item("WorkingDate")
                OldTotalLimitForSanction = IIf(IsDBNull(.Rows(0).Item("TotalLimitForSanction")), 0, .Rows(0).Item("TotalLimitForSanction"))
                ' PenalCapRate is narrowed to Single here. Any digits beyond Single precision
                ' are lost before the comparison and before the old value is recorded.
                OldPenalCapRate = IIf(IsDBNull(.Rows(0).Item("PenalCapRate")), 0, .Rows(0).Item("PenalCapRate"))
                ' SystemLock is taken from the row as it sits in rsMain, not from any lock state
                ' set after rsMain was filled.
                OldSystemLock = IIf(IsDBNull(.Rows(0).Item("SystemLock")), 0, .Rows(0).Item("SystemLock"))
                OldMutipleCreditGLAcForClg = IIf(IsDBNull(.Rows(0).Item("MutipleCreditGLAcForClg")), 0, .Rows(0).Item("MutipleCreditGLAcForClg"))
                OldFDStockInventoryInd = IIf(IsDBNull(.Rows(0).Item("FDStockInventoryInd")), 0, .Rows(0).Item("FDStockInventoryInd"))
                ' PANCashAmount is converted to Decimal. A stored 50000 becomes 50000 with no
                ' fractional part, and NULL becomes 0.
                OldPANCashAmount = IIf(IsDBNull(.Rows(0).Item("PANCashAmount")), 0, .Rows(0).Item("PANCashAmount"))
                OldPANNoRequired = IIf(IsDBNull(.Rows(0).Item("PANNoRequired")), 0, .Rows(0).Item("PANNoRequired"))
                ' SeniorCitizenAge fits easily in an Int16. NULL reads as 0, the same as a stored
                ' age of zero.
                OldSeniorCitizenAge = IIf(IsDBNull(.Rows(0).Item("SeniorCitizenAge")), 0, .Rows(0).Item("SeniorCitizenAge"))
                ' PLRAutoPick is a Byte, so only 0 to 255 fit. A stored negative value or one
                ' above 255 throws on conversion and ends the call.
                OldPLRAutoPick = IIf(IsDBNull(.Rows(0).Item("PLRAutoPick")), 0, .Rows(0).Item("PLRAutoPick"))
                ' DataTable looks up a column name with an exact match first and then ignoring
                ' case. So "abbglaccount" finds the column however it is cased, as long as no
                ' two columns differ only in case. The other lower-case names read below rely
                ' on the same lookup.
                OldABBGLAccount = IIf(IsDBNull(.Rows(0).Item("abbglaccount")), 0, .Rows(0).Item("abbglaccount"))
                ' DBBackupPath reads as "" when NULL and is compared below with VB string
                ' equality, so NULL and Nothing match.
                OldDBBackupPath = IIf(IsDBNull(.Rows(0).Item("DBBackupPath")), "", .Rows(0).Item("DBBackupPath"))
                ' PLInitYearEndGLAcno and DraftInitYearEndGLAcno are Double account numbers, read
                ' with the same NULL-to-0 rule as the GL accounts above.
                OldPLInitYearEndGLAcno = IIf(IsDBNull(.Rows(0).Item("PLInitYearEndGLAcno")), 0, .Rows(0).Item("PLInitYearEndGLAcno"))
                OldDraftInitYearEndGLAcno = IIf(IsDBNull(.Rows(0).Item("DraftInitYearEndGLAcno")), 0, .Rows(0).Item("DraftInitYearEndGLAcno"))
                ' BaseCurrency reads as "" when NULL. The comparison below does not trim, so
                ' stored padding counts.
                OldBaseCurrency = IIf(IsDBNull(.Rows(0).Item("BaseCurrency")), "", .Rows(0).Item("BaseCurrency"))
                OldTellerGLAcEntryReqd = IIf(IsDBNull(.Rows(0).Item("TellerGLAcEntryReqd")), 0, .Rows(0).Item("TellerGLAcEntryReqd"))
                OldCustGuaranteeLineReqd = IIf(IsDBNull(.Rows(0).Item("CustGuaranteeLineReqd")), 0, .Rows(0).Item("CustGuaranteeLineReqd"))
                ' EbankingPinDuration is an Integer, so stored values up to 2,147,483,647 fit.
                ' NULL is read as 0.
                OldEbankingPinDuration = IIf(IsDBNull(.Rows(0).Item("EbankingPinDuration")), 0, .Rows(0).Item("EbankingPinDuration"))
                ' SIPriority is kept as text, "" when NULL, and compared whole.
                OldSIPriority = IIf(IsDBNull(.Rows(0).Item("SIPriority")), "", .Rows(0).Item("SIPriority"))

                ' From CustomerKYC to AllowTrnWithoutChqNo the holders alternate between Int16 and
                ' Byte. The storable range therefore differs by field: -32,768 to 32,767 for Int16
                ' and 0 to 255 for Byte.
                OldCustomerKYC = IIf(IsDBNull(.Rows(0).Item("CustomerKYC")), 0, .Rows(0).Item("CustomerKYC"))
                OldShowSecondDate = IIf(IsDBNull(.Rows(0).Item("ShowSecondDate")), 0, .Rows(0).Item("ShowSecondDate"))
                OldIsTransactionImageRequired = IIf(IsDBNull(.Rows(0).Item("IsTransactionImageRequired")), 0, .Rows(0).Item("IsTransactionImageRequired"))
                OldCustAditionalInfo = IIf(IsDBNull(.Rows(0).Item("CustAditionalInfo")), 0, .Rows(0).Item("CustAditionalInfo"))
                OldBrReqdForHOChqStkIssue = IIf(IsDBNull(.Rows(0).Item("BrReqdForHOChqStkIssue")), 0, .Rows(0).Item("BrReqdForHOChqStkIssue"))
                OldBankNature = IIf(IsDBNull(.Rows(0).Item("BankNature")), 0, .Rows(0).Item("BankNature"))
                OldCustAuthoNotReq = IIf(IsDBNull(.Rows(0).Item("CustAuthoNotReq")), 0, .Rows(0).Item("CustAuthoNotReq"))
                ' CustCrLine, OnlineVoucherPrint, DPChkRenewal and ECSMandateReq are Byte holders.
                ' A stored -1 in any of them throws an OverflowException here.
                OldCustCrLine = IIf(IsDBNull(.Rows(0).Item("CustCrLine")), 0, .Rows(0).Item("CustCrLine"))
                OldOnlineVoucherPrint = IIf(IsDBNull(.Rows(0).Item("OnlineVoucherPrint")), 0, .Rows(0).Item("OnlineVoucherPrint"))
                OldDPChkRenewal = IIf(IsDBNull(.Rows(0).Item("DPChkRenewal")), 0, .Rows(0).Item("DPChkRenewal"))
                OldECSMandateReq = IIf(IsDBNull(.Rows(0).Item("ECSMandateReq")), 0, .Rows(0).Item("ECSMandateReq"))
                OldAllowTrnWithoutChqNo = IIf(IsDBNull(.Rows(0).Item("AllowTrnWithoutChqNo")), 0, .Rows(0).Item("AllowTrnWithoutChqNo"))
                ' TellerLimitmaintenance is a Byte: a stored 2 fits, while a stored 256 throws.
                OldTellerLimitmaintenance = IIf(IsDBNull(.Rows(0).Item("TellerLimitmaintenance")), 0, .Rows(0).Item("TellerLimitmaintenance"))
                OldEmptyCashier = IIf(IsDBNull(.Rows(0).Item("EmptyCashier")), 0, .Rows(0).Item("EmptyCashier"))
                ' DataRow.IsNull gives the same answer as IsDBNull on the item, so these If
                ' blocks follow the NULL-to-0 rule used by the IIf lines. They read the column
                ' only once.
                If .Rows(0).IsNull("VaultMaintenanceReqd") = True Then
                    OldVaultMaintenanceReqd = 0
                Else
                    ' VaultMaintenanceReqd goes into a Byte: a stored value outside 0 to 255
                    ' throws here.
                    OldVaultMaintenanceReqd = .Rows(0).Item("VaultMaintenanceReqd")
                End If
                ' DataRow.IsNull with a column name throws an ArgumentException when there is no
                ' such column. A missing UserMaxLoginAttempts column therefore also ends the call
                ' here, before any row is recorded.
                If .Rows(0).IsNull("UserMaxLoginAttempts") = True Then
                    OldUserMaxLoginAttempts = 0
                Else
                    ' CByte narrows the stored count to 0 through 255 before it is widened
                    ' again into the Int16 variable. A stored value above 255 or below 0
                    ' raises an OverflowException here, which the Catch wraps and rethrows.
                    ' Because all reads come before the first AddChanges, the whole call then
                    ' records nothing. A stored 5 gives 5, a stored 300 ends the call.
                    OldUserMaxLoginAttempts = CByte(.Rows(0).Item("UserMaxLoginAttempts"))
                End If

                ' OtherDepInTDCashLimit is a Byte, so only stored values 0 to 255 pass this
                ' conversion.
                OldOtherDepInTDCashLimit = IIf(IsDBNull(.Rows(0).Item("OtherDepInTDCashLimit")), 0, .Rows(0).Item("OtherDepInTDCashLimit"))
                ' The column is showplintrialbalance, but the row is recorded under
                ' "ShowPLInTrialbalance". The lookup ignores case, as described for
                ' abbglaccount.
                OldPLInTrialBalance = IIf(IsDBNull(.Rows(0).Item("showplintrialbalance")), 0, .Rows(0).Item("showplintrialbalance")) 'showplintrialbalance
                ' npaonline is found through the case-ignoring column lookup, and the row is
                ' recorded as "NPAOnline".
                OldNPAOnline = IIf(IsDBNull(.Rows(0).Item("npaonline")), 0, .Rows(0).Item("npaonline")) 'npaonline
                ' InwClgMultipleAcInvalid through SIExecuteOn are all Byte holders, each read with
                ' the NULL-to-0 rule.
                OldInwClgMultipleAcInvalid = IIf(IsDBNull(.Rows(0).Item("InwClgMultipleAcInvalid")), 0, .Rows(0).Item("InwClgMultipleAcInvalid"))
                OldAllowCashDepCharge = IIf(IsDBNull(.Rows(0).Item("AllowCashDepCharge")), 0, .Rows(0).Item("AllowCashDepCharge"))
                OldExcludeChgVchForMinBalChg = IIf(IsDBNull(.Rows(0).Item("ExcludeChgVchForMinBalChg")), 0, .Rows(0).Item("ExcludeChgVchForMinBalChg"))
                OldMinBalChgOnDebitOnly = IIf(IsDBNull(.Rows(0).Item("MinBalChgOnDebitOnly")), 0, .Rows(0).Item("MinBalChgOnDebitOnly"))
                OldMinBalOnDayBegin = IIf(IsDBNull(.Rows(0).Item("MinBalOnDayBegin")), 0, .Rows(0).Item("MinBalOnDayBegin"))
                OldSIExecuteOn = IIf(IsDBNull(.Rows(0).Item("SIExecuteOn")), 0, .Rows(0).Item("SIExecuteOn"))
                ' LimitGracePeriod is an Integer. NULL is read as 0, so a first grace period
                ' of 3 records "Old LimitGracePeriod : 0".
                OldLimitGracePeriod = IIf(IsDBNull(.Rows(0).Item("LimitGracePeriod")), 0, .Rows(0).Item("LimitGracePeriod"))
                ' UseReportServer through AllowInCompleteTrfBatch are Int16 holders, so their
                ' stored values may range from -32,768 to 32,767.
                OldUseReportServer = IIf(IsDBNull(.Rows(0).Item("UseReportServer")), 0, .Rows(0).Item("UseReportServer"))
                OldNotDispIntProVch = IIf(IsDBNull(.Rows(0).Item("NotDispIntProVch")), 0, .Rows(0).Item("NotDispIntProVch"))
                OldUseMobileServer = IIf(IsDBNull(.Rows(0).Item("UseMobileServer")), 0, .Rows(0).Item("UseMobileServer"))
                OldAllowInCompleteTrfBatch = IIf(IsDBNull(.Rows(0).Item("AllowInCompleteTrfBatch")), 0, .Rows(0).Item("AllowInCompleteTrfBatch"))
                ' Four settings use an IsNull block instead of IIf: VaultMaintenanceReqd,
                ' UserMaxLoginAttempts, CalcNPAAcTypeWise and DoNotReverseDeletedChqBook. The
                ' value they produce follows the same NULL-to-0 rule.
                If .Rows(0).IsNull("CalcNPAAcTypeWise") = True Then
                    OldCalcNPAAcTypeWise = 0
                Else
                    ' CalcNPAAcTypeWise is a Byte, 0 to 255. NULL was replaced by 0 in the
                    ' branch above.
                    OldCalcNPAAcTypeWise = .Rows(0).Item("CalcNPAAcTypeWise")
                End If
                If .Rows(0).IsNull("DoNotReverseDeletedChqBook") = True Then
                    OldDoNotReverseDeletedChqBook = 0
                Else
                    ' DoNotReverseDeletedChqBook is an Int16, so the wider range -32,768 to
                    ' 32,767 fits.
                    OldDoNotReverseDeletedChqBook = .Rows(0).Item("DoNotReverseDeletedChqBook")
                End If
                OldCrPatternCompWithCust = IIf(IsDBNull(.Rows(0).Item("CrPatternCompWithCust")), 0, .Rows(0).Item("CrPatternCompWithCust"))
                ' RTGSInterfaceBranch is an Integer, so branch numbers up to 2,147,483,647
                ' fit. NULL is read as 0.
                OldRTGSInterfaceBranch = IIf(IsDBNull(.Rows(0).Item("RTGSInterfaceBranch")), 0, .Rows(0).Item("RTGSInterfaceBranch"))
                ' CustLimit, SecurePer and UnSecurePer are Double and are compared exactly
                ' against the properties paired with them below.
                OldCustLimit = IIf(IsDBNull(.Rows(0).Item("CustLimit")), 0, .Rows(0).Item("CustLimit"))
                ' A stored share of 60 converts to the Double 60. A NULL share reads as 0, so a
                ' NULL stored share and a new share of 0 compare equal.
                OldSecurePer = IIf(IsDBNull(.Rows(0).Item("SecurePer")), 0, .Rows(0).Item("SecurePer"))
                OldUnSecurePer = IIf(IsDBNull(.Rows(0).Item("UnSecurePer")), 0, .Rows(0).Item("UnSecurePer"))
                ' NPAIntvoucherNotReq is a Byte and AcTypeWisechg on the next line is an Int16, so
                ' a stored 300 would fail the first read but not the second.
                OldNPAIntvoucherNotReq = IIf(IsDBNull(.Rows(0).Item("NPAIntvoucherNotReq")), 0, .Rows(0).Item("NPAIntvoucherNotReq"))
                OldAcTypeWisechg = IIf(IsDBNull(.Rows(0).Item("AcTypeWisechg")), 0, .Rows(0).Item("AcTypeWisechg"))
                OldNotDispLimitExp = IIf(IsDBNull(.Rows(0).Item("NotDispLimitExp")), 0, .Rows(0).Item("NotDispLimitExp"))
                OldChequeAlphaRequired = IIf(IsDBNull(.Rows(0).Item("ChequeAlphaRequired")), 0, .Rows(0).Item("ChequeAlphaRequired"))
                OldDormantNotAllowed = IIf(IsDBNull(.Rows(0).Item("DormantNotAllowed")), 0, .Rows(0).Item("DormantNotAllowed"))
                OldCustDocumentCheck = IIf(IsDBNull(.Rows(0).Item("CustDocumentCheck")), 0, .Rows(0).Item("CustDocumentCheck"))
                ' The day-end and system-lock columns for Treasury, CAMS, Insurance and Forex are
                ' read here in pairs, each into its own Int16.
                OldTreasuryDayEndApplicable = IIf(IsDBNull(.Rows(0).Item("TreasuryDayEndApplicable")), 0, .Rows(0).Item("TreasuryDayEndApplicable"))
                OldTreasurySystemLock = IIf(IsDBNull(.Rows(0).Item("TreasurySystemLock")), 0, .Rows(0).Item("TreasurySystemLock"))
                OldCAMSDayEndApplicable = IIf(IsDBNull(.Rows(0).Item("CAMSDayEndApplicable")), 0, .Rows(0).Item("CAMSDayEndApplicable"))
                OldCAMSSystemLock = IIf(IsDBNull(.Rows(0).Item("CAMSSystemLock")), 0, .Rows(0).Item("CAMSSystemLock"))
                OldInsuranceDayEndApplicable = IIf(IsDBNull(.Rows(0).Item("InsuranceDayEndApplicable")), 0, .Rows(0).Item("InsuranceDayEndApplicable"))
                OldInsuranceSystemLock = IIf(IsDBNull(.Rows(0).Item("InsuranceSystemLock")), 0, .Rows(0).Item("InsuranceSystemLock"))
                OldForexDayEndApplicable = IIf(IsDBNull(.Rows(0).Item("ForexDayEndApplicable")), 0, .Rows(0).Item("ForexDayEndApplicable"))
                OldForexSystemLock = IIf(IsDBNull(.Rows(0).Item("ForexSystemLock")), 0, .Rows(0).Item("ForexSystemLock"))
                OldECSFromServiceBr = IIf(IsDBNull(.Rows(0).Item("ECSFromServiceBr")), 0, .Rows(0).Item("ECSFromServiceBr"))
                ' IsMasLive is read into a Byte, so a stored value above 255 ends the call here.
                OldIsMasLive = IIf(IsDBNull(.Rows(0).Item("IsMasLive")), 0, .Rows(0).Item("IsMasLive"))
                OldSigWithCust = IIf(IsDBNull(.Rows(0).Item("SigWithCust")), 0, .Rows(0).Item("SigWithCust"))
                ' photosignsizelmt is found by the case-ignoring lookup and goes into an
                ' Integer.
                OldPhotoSignSizeLmt = IIf(IsDBNull(.Rows(0).Item("photosignsizelmt")), 0, .Rows(0).Item("photosignsizelmt"))

                OldValidateBlackListedCust = IIf(IsDBNull(.Rows(0).Item("ValidateBlackListedCust")), 0, .Rows(0).Item("ValidateBlackListedCust"))
                OldGLPLCashTranDivertReq = IIf(IsDBNull(.Rows(0).Item("GLPLCashTranDivertReq")), 0, .Rows(0).Item("GLPLCashTranDivertReq"))
                OldScheduleNoAsPerMaster = IIf(IsDBNull(.Rows(0).Item("ScheduleNoAsPerMaster")), 0, .Rows(0).Item("ScheduleNoAsPerMaster"))
                ' CheckBalForPendChrg is read under its column name. The property it is compared
                ' with further down has a longer name.
                OldCheckBalForPendChrg = IIf(IsDBNull(.Rows(0).Item("CheckBalForPendChrg")), 0, .Rows(0).Item("CheckBalForPendChrg"))
                ' chqValidPeriod is read through the case-ignoring lookup into an Int16.
                OldChqValidPeriod = IIf(IsDBNull(.Rows(0).Item("chqValidPeriod")), 0, .Rows(0).Item("chqValidPeriod"))
                ' UserDisabPeriod is an Int16, so a stored disable period of 90 fits and NULL
                ' reads as 0.
                OldUserDisabPeriod = IIf(IsDBNull(.Rows(0).Item("UserDisabPeriod")), 0, .Rows(0).Item("UserDisabPeriod"))
                ' directAcOpen is read through the case-ignoring lookup into an Int16.
                OldDirectAcOpen = IIf(IsDBNull(.Rows(0).Item("directAcOpen")), 0, .Rows(0).Item("directAcOpen"))
                OldNotUpdMinBalOnChqIss = IIf(IsDBNull(.Rows(0).Item("NotUpdMinBalOnChqIss")), 0, .Rows(0).Item("NotUpdMinBalOnChqIss"))
                OldAckForTelToTelTrf = IIf(IsDBNull(.Rows(0).Item("AckForTelToTelTrf")), 0, .Rows(0).Item("AckForTelToTelTrf"))
                ' dualauthoReq goes into a Byte, 0 to 255. It is recorded under
                ' "DualAuthoReq".
                OldDualAuthoReq = IIf(IsDBNull(.Rows(0).Item("dualauthoReq")), 0, .Rows(0).Item("dualauthoReq"))
                OldALLOWSBForRDPost = IIf(IsDBNull(.Rows(0).Item("ALLOWSBForRDPost")), 0, .Rows(0).Item("ALLOWSBForRDPost"))
                OldDualAuthoReqFORGLPLTRF = IIf(IsDBNull(.Rows(0).Item("DualAuthoReqFORGLPLTRF")), 0, .Rows(0).Item("DualAuthoReqFORGLPLTRF"))
                ' StaticTerminals is read here and again after all comparisons. Only this first
                ' read feeds its comparison.
                OldStaticTerminals = IIf(IsDBNull(.Rows(0).Item("StaticTerminals")), 0, .Rows(0).Item("StaticTerminals"))
                OldAMLOnline = IIf(IsDBNull(.Rows(0).Item("AMLOnline")), 0, .Rows(0).Item("AMLOnline"))
                ' dualauthoReqForSuspTrn goes into a Byte, 0 to 255. It is recorded under
                ' "DualauthoReqForSuspTrn".
                OldDualauthoReqForSuspTrn = IIf(IsDBNull(.Rows(0).Item("dualauthoReqForSuspTrn")), 0, .Rows(0).Item("dualauthoReqForSuspTrn"))
                OldChangeRiskCategory = IIf(IsDBNull(.Rows(0).Item("ChangeRiskCategory")), 0, .Rows(0).Item("ChangeRiskCategory"))
                ' ChqpgList reads as "" when NULL. Its comparison adds Concat so that a new
                ' value of Nothing also counts as "".
                OldChqpgList = IIf(IsDBNull(.Rows(0).Item("ChqpgList")), "", .Rows(0).Item("ChqpgList"))


                ' Every stored value is read above this point and no history row is added
                ' until below it. So a missing column or a stored value that does not fit its
                ' variable stops the call before anything reaches the change history. One
                ' bChangeHistory instance receives every change of this call; a new one is
                ' made on each call.
                Dim BankParametersHist As New bChangeHistory


                ' A date change is recorded only when IsDateNull rejects neither the stored
                ' value nor the new one. Filling in a date where the stored one counts as
                ' null, or clearing a stored date, therefore adds no row and leaves
                ' bDataChanged untouched. WDate holds the stored YearEndDate column and is
                ' compared with the YearEndDate property.
                If Not IsDateNull(WDate) AndAlso Not IsDateNull(YearEndDate) Then
                    ' The two sides are compared with the late-bound <> operator because WDate
                    ' is an Object. If both hold date values, a different time of day on the
                    ' same calendar day also counts as a change and is recorded.
                    If WDate <> YearEndDate Then
                        ' bDataChanged is only ever set to True in this method, never back to
                        ' False. A caller that needs to know whether this call alone found a
                        ' difference must clear it before calling.
                        bDataChanged = True

                        ' Every AddChanges call in this method uses the same layout: host id,
                        ' batch id, the table name "BankParameters", the field name, old
                        ' value, old text, new value, new text, then a fixed tail with the
                        ' change date, LastCorrectionOpr twice and CorrectedNode. The fixed
                        ' tail is identical in every block. Change it in all blocks alike, or
                        ' rows of the same batch will disagree in those positions.
                        Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "YearEndDate", _
                                                    WDate, _
                                                    "Old YearEndDate : " & WDate, _
                                                    YearEndDate, _
                                                    "New YearEndDate : " & YearEndDate, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)
                    End If
                End If

                ' Same rule as YearEndDate: the quarter-ending date is recorded only when
                ' IsDateNull rejects neither the stored value in TransactingDate nor the new
                ' QuarterEndingDate. Clearing the date records nothing.
                If Not IsDateNull(TransactingDate) AndAlso Not IsDateNull(QuarterEndingDate) Then
                    ' TransactingDate is compared through late binding as an Object, and a
                    ' different time of day on the same day counts as a change.
                    If TransactingDate <> QuarterEndingDate Then
                        ' The flag is set before AddChanges is called. If AddChanges throws for
                        ' the quarter-ending date, the flag already reads True when the Catch
                        ' rethrows.
                        bDataChanged = True

                        ' Moving the quarter end forward by three months adds one row whose old
                        ' and new values are the two stored date objects. The texts show both
                        ' dates as & formats them under the current culture.
                        Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "QuarterEndingDate", _
                                                    TransactingDate, _
                                                    "Old QuarterEndingDate : " & TransactingDate, _
                                                    QuarterEndingDate, _
                                                    "New QuarterEndingDate : " & QuarterEndingDate, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)
                    End If
                End If

                ' The half-year ending date is recorded only when IsDateNull rejects neither
                ' the stored value held in NextWorkingDate nor the new HalfYearEndingDate.
                If Not IsDateNull(NextWorkingDate) AndAlso Not IsDateNull(HalfYearEndingDate) Then
                    ' NextWorkingDate here holds the stored HalfYearEndingDate column, read
                    ' above, not a working date.
                    If NextWorkingDate <> HalfYearEndingDate Then
                        ' Any one of the date blocks on its own is enough to leave bDataChanged
                        ' True, whatever the later blocks find.
                        bDataChanged = True

                        ' The row's field name is HalfYearEndingDate, although the old value comes
                        ' from the variable NextWorkingDate. A history search for the half-year
                        ' date must use the field name.
                        Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "HalfYearEndingDate", _
                                                    NextWorkingDate, _
                                                    "Old HalfYearEndingDate : " & NextWorkingDate, _
                                                    HalfYearEndingDate, _
                                                    "New HalfYearEndingDate : " & HalfYearEndingDate, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)
                    End If
                End If

                ' Rows are added in the order of these blocks, not the order of the reads
                ' above. For example, TotalLimitForSanction and FDStockInventoryInd are added
                ' before WorkingDate and TDCashLimit. SIChgRecAcno is a Double account number,
                ' so whole numbers compare exactly.
                If OldSIChgRecAcno <> SIChgRecAcno Then
                    bDataChanged = True

                    ' Changing the SI charge account from 110200 to 110350 adds a row with those
                    ' two numbers as values and the texts "Old SIChgRecAcno : 110200" and "New
                    ' SIChgRecAcno : 110350".
                    Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "SIChgRecAcno", _
                                                    OldSIChgRecAcno, _
                                                    "Old SIChgRecAcno : " & OldSIChgRecAcno, _
                                                    SIChgRecAcno, _
                                                    "New SIChgRecAcno : " & SIChgRecAcno, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' Chqpg1 to Chqpg5 are compared one by one, so changing three of them gives
                ' three rows in the batch. ChqpgList further down is compared on its own as
                ' text.
                If OldChqpg1 <> Chqpg1 Then
                    bDataChanged = True

                    ' With Chqpg1 stored as 10 and now 12, the row holds 10 and 12 and the texts
                    ' "Old Chqpg1 : 10" and "New Chqpg1 : 12". The other four page fields are
                    ' judged separately.
                    Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "Chqpg1", _
                                                    OldChqpg1, _
                                                    "Old Chqpg1 : " & OldChqpg1, _
                                                    Chqpg1, _
                                                    "New Chqpg1 : " & Chqpg1, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' Chqpg2 follows the per-field rule. A stored NULL and a new 0 are equal; a stored
                ' NULL and a new 25 record an old value of 0.
                If OldChqpg2 <> Chqpg2 Then
                    bDataChanged = True

                    ' Only Chqpg2 goes into this row. If Chqpg1 and Chqpg2 both changed, the batch
                    ' gets two rows sharing the batch id, date and operator.
                    Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "Chqpg2", _
                                                    OldChqpg2, _
                                                    "Old Chqpg2 : " & OldChqpg2, _
                                                    Chqpg2, _
                                                    "New Chqpg2 : " & Chqpg2, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)
                End If
                ' Chqpg3 is tested independently of Chqpg1 and Chqpg2, so its row is added even
                ' when neither of those changed.
                If OldChqpg3 <> Chqpg3 Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "Chqpg3", _
                                                    OldChqpg3, _
                                                    "Old Chqpg3 : " & OldChqpg3, _
                                                    Chqpg3, _
                                                    "New Chqpg3 : " & Chqpg3, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' Chqpg4 uses the same Int16 comparison, so a stored 50 against a new 50 adds
                ' nothing.
                If OldChqpg4 <> Chqpg4 Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "Chqpg4", _
                                                    OldChqpg4, _
                                                    "Old Chqpg4 : " & OldChqpg4, _
                                                    Chqpg4, _
                                                    "New Chqpg4 : " & Chqpg4, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)
                End If
                ' Chqpg5 is the last of the five page fields. Changing all five at once adds five
                ' rows in the order Chqpg1 to Chqpg5.
                If OldChqpg5 <> Chqpg5 Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "Chqpg5", _
                                                    OldChqpg5, _
                                                    "Old Chqpg5 : " & OldChqpg5, _
                                                    Chqpg5, _
                                                    "New Chqpg5 : " & Chqpg5, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' DrBalanceTransferToGL is an Int16 read as 0 when NULL. A stored NULL against
                ' a new 0 records nothing.
                If OldDrBalanceTransferToGL <> DrBalanceTransferToGL Then
                    bDataChanged = True

                    ' Switching DrBalanceTransferToGL from 0 to 1 records old 0 and new 1, with
                    ' the texts "Old DrBalanceTransferToGL : 0" and "New DrBalanceTransferToGL :
                    ' 1".
                    Call BankParametersHist.AddChanges(hostid, _
                                                      iBatchID, _
                                                      "BankParameters", _
                                                      "DrBalanceTransferToGL", _
                                                      OldDrBalanceTransferToGL, _
                                                      "Old DrBalanceTransferToGL : " & OldDrBalanceTransferToGL, _
                                                      DrBalanceTransferToGL, _
                                                      "New DrBalanceTransferToGL : " & DrBalanceTransferToGL, _
                                                      1, 0, _
                                                      curdate, _
                                                      LastCorrectionOpr, _
                                                      LastCorrectionOpr, _
                                                      1, CorrectedNode, _
                                                      DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' LapseBCTransferToHO is an Int16 with the same NULL-as-0 rule. Only a change
                ' between two actual numbers, or from NULL to a non-zero value, is recorded.
                If OldLapseBCTransferToHO <> LapseBCTransferToHO Then
                    bDataChanged = True

                    ' A stored 1 switched to 0 records old 1 and new 0. A stored NULL switched to
                    ' 0 records nothing, because the NULL was read as 0.
                    Call BankParametersHist.AddChanges(hostid, _
                                                       iBatchID, _
                                                       "BankParameters", _
                                                       "LapseBCTransferToHO", _
                                                       OldLapseBCTransferToHO, _
                                                       "Old LapseBCTransferToHO : " & OldLapseBCTransferToHO, _
                                                       LapseBCTransferToHO, _
                                                       "New LapseBCTransferToHO : " & LapseBCTransferToHO, _
                                                       1, 0, _
                                                       curdate, _
                                                       LastCorrectionOpr, _
                                                       LastCorrectionOpr, _
                                                       1, CorrectedNode, _
                                                       DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' NoOfDayForFdToSbTransfer is an Int16 day count. NULL stored is read as 0, so
                ' a first entry of 30 records "Old NoOfDayForFdToSbTransfer : 0".
                If OldNoOfDayForFdToSbTransfer <> NoOfDayForFdToSbTransfer Then
                    bDataChanged = True

                    ' For a stored 30 changed to 45, the row carries 30 and 45, and the two texts
                    ' end in ": 30" and ": 45".
                    Call BankParametersHist.AddChanges(hostid, _
                                                       iBatchID, _
                                                       "BankParameters", _
                                                       "NoOfDayForFdToSbTransfer", _
                                                       OldNoOfDayForFdToSbTransfer, _
                                                       "Old NoOfDayForFdToSbTransfer : " & OldNoOfDayForFdToSbTransfer, _
                                                       NoOfDayForFdToSbTransfer, _
                                                       "New NoOfDayForFdToSbTransfer : " & NoOfDayForFdToSbTransfer, _
                                                       1, 0, _
                                                       curdate, _
                                                       LastCorrectionOpr, _
                                                       LastCorrectionOpr, _
                                                       1, CorrectedNode, _
                                                       DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' The last transfer date is logged only when IsDateNull rejects neither side.
                ' Setting it for the first time, or clearing it, leaves no row in the change
                ' history.
                If Not IsDateNull(OldLastBalTransferDate) AndAlso Not IsDateNull(LastBalTransferDate) Then
                    ' The left operand is an Object, so <> is resolved at run time on the boxed
                    ' value. Two dates one day apart count as a change.
                    If OldLastBalTransferDate <> LastBalTransferDate Then
                        bDataChanged = True

                        ' The old value passed here is the boxed stored date, not a converted
                        ' copy, so AddChanges receives what rsMain held.
                        Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "LastBalTransferDate", _
                                                         OldLastBalTransferDate, _
                                                         "Old LastBalTransferDate : " & OldLastBalTransferDate, _
                                                         LastBalTransferDate, _
                                                         "New LastBalTransferDate : " & LastBalTransferDate, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                    End If
                End If
                ' The next transfer date follows the same rule: both sides must pass
                ' IsDateNull for a change to be recorded.
                If Not IsDateNull(OldNextBalTransferDate) AndAlso Not IsDateNull(NextBalTransferDate) Then
                    ' Because the left side is an Object, this comparison is late-bound, like the
                    ' one for the last transfer date above.
                    If OldNextBalTransferDate <> NextBalTransferDate Then
                        bDataChanged = True

                        Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "NextBalTransferDate", _
                                                         OldNextBalTransferDate, _
                                                         "Old NextBalTransferDate : " & OldNextBalTransferDate, _
                                                         NextBalTransferDate, _
                                                         "New NextBalTransferDate : " & NextBalTransferDate, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                    End If
                End If
                ' IBRPrinting is an Int16 flag. NULL and 0 are treated alike.
                If OldIBRPrinting <> IBRPrinting Then
                    bDataChanged = True

                    ' Turning IBRPrinting on from 0 to 1 records 0 and 1. If it was NULL and stays
                    ' 0, nothing is recorded.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "IBRPrinting", _
                                                         OldIBRPrinting, _
                                                         "Old IBRPrinting : " & OldIBRPrinting, _
                                                         IBRPrinting, _
                                                         "New IBRPrinting : " & IBRPrinting, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' ScheduleAsperTable is an Int16 flag. NULL and 0 are treated alike.
                If OldScheduleAsperTable <> ScheduleAsperTable Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "ScheduleAsperTable", _
                                                         OldScheduleAsperTable, _
                                                         "Old ScheduleAsperTable : " & OldScheduleAsperTable, _
                                                         ScheduleAsperTable, _
                                                         "New ScheduleAsperTable : " & ScheduleAsperTable, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' IBITAsperTable is an Int16 flag. NULL and 0 are treated alike.
                If OldIBITAsperTable <> IBITAsperTable Then
                    bDataChanged = True

                    ' Switching IBITAsperTable from 1 to 0 records old 1 and new 0, with the texts
                    ' "Old IBITAsperTable : 1" and "New IBITAsperTable : 0".
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "IBITAsperTable", _
                                                         OldIBITAsperTable, _
                                                         "Old IBITAsperTable : " & OldIBITAsperTable, _
                                                         IBITAsperTable, _
                                                         "New IBITAsperTable : " & IBITAsperTable, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)
                End If


                ' GenerateCOTTrn is an Int16 flag. NULL and 0 are treated alike.
                If OldGenerateCOTTrn <> GenerateCOTTrn Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "GenerateCOTTrn", _
                                                         OldGenerateCOTTrn, _
                                                         "Old GenerateCOTTrn : " & OldGenerateCOTTrn, _
                                                         GenerateCOTTrn, _
                                                         "New GenerateCOTTrn : " & GenerateCOTTrn, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' SIMinimumCharges is Decimal, compared by value. A stored 25.50 against a new
                ' 25.5 is equal; a stored NULL against a new 25 records "Old SIMinimumCharges
                ' : 0".
                If OldSIMinimumCharges <> SIMinimumCharges Then
                    bDataChanged = True

                    ' A new charge of 30 against a stored 25.50 records old 25.50 and new 30. The
                    ' old text keeps the stored scale, for example "Old SIMinimumCharges : 25.50"
                    ' where the culture uses a period as decimal separator.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "SIMinimumCharges", _
                                                         OldSIMinimumCharges, _
                                                         "Old SIMinimumCharges : " & OldSIMinimumCharges, _
                                                         SIMinimumCharges, _
                                                         "New SIMinimumCharges : " & SIMinimumCharges, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' VB identifiers ignore case, so inwardclgretglac names the same member
                ' whatever its declared casing. The texts carry that lower-case spelling,
                ' while the field name uses the column's spelling. GL account numbers are held
                ' as Double; whole numbers up to 2^53 (9,007,199,254,740,992) are represented
                ' exactly, so equal account numbers compare equal.
                If OldInwardClgRetGLAc <> inwardclgretglac Then
                    bDataChanged = True

                    ' Going from account 210300 to 210400 records the text "Old inwardclgretglac :
                    ' 210300" under the field name InwardClgRetGLAc.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "InwardClgRetGLAc", _
                                                         OldInwardClgRetGLAc, _
                                                         "Old inwardclgretglac : " & OldInwardClgRetGLAc, _
                                                         inwardclgretglac, _
                                                         "New inwardclgretglac : " & inwardclgretglac, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' Bills receivable account: a Double read from BillsRecvGLAc, with NULL read
                ' as 0. An account first entered where none was stored records "Old
                ' billsrecvglac : 0".
                If OldBillsRecvGLAc <> billsrecvglac Then
                    bDataChanged = True

                    ' An account change from a stored NULL, read as 0, to 150100 records old 0 and
                    ' new 150100.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "BillsRecvGLAc", _
                                                         OldBillsRecvGLAc, _
                                                         "Old billsrecvglac : " & OldBillsRecvGLAc, _
                                                         billsrecvglac, _
                                                         "New billsrecvglac : " & billsrecvglac, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' The field recorded is the column name "ClearingType1GLAc", while the new
                ' value and both texts use the property clearingtype1glaccount. A search of
                ' the history for this setting must use the column name. ClearingType2GLAc to
                ' ClearingType6GLAc and HomeClgGLAc below follow the same split.
                If OldClearingType1GLAc <> clearingtype1glaccount Then
                    bDataChanged = True

                    ' A change from 300100 to 300200 adds a row with field ClearingType1GLAc and
                    ' texts beginning "Old clearingtype1glaccount :" and "New
                    ' clearingtype1glaccount :".
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "ClearingType1GLAc", _
                                                         OldClearingType1GLAc, _
                                                         "Old clearingtype1glaccount : " & OldClearingType1GLAc, _
                                                         clearingtype1glaccount, _
                                                         "New clearingtype1glaccount : " & clearingtype1glaccount, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' Recorded under the column name "ClearingType2GLAc", with texts and new value
                ' from clearingtype2glaccount.
                If OldClearingType2GLAc <> clearingtype2glaccount Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "ClearingType2GLAc", _
                                                         OldClearingType2GLAc, _
                                                         "Old clearingtype2glaccount : " & OldClearingType2GLAc, _
                                                         clearingtype2glaccount, _
                                                         "New clearingtype2glaccount : " & clearingtype2glaccount, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' Recorded under "ClearingType3GLAc", with new value from
                ' clearingtype3glaccount.
                If OldClearingType3GLAc <> clearingtype3glaccount Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "ClearingType3GLAc", _
                                                         OldClearingType3GLAc, _
                                                         "Old clearingtype3glaccount : " & OldClearingType3GLAc, _
                                                         clearingtype3glaccount, _
                                                         "New clearingtype3glaccount : " & clearingtype3glaccount, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' Recorded under "ClearingType4GLAc", with new value from
                ' clearingtype4glaccount.
                If OldClearingType4GLAc <> clearingtype4glaccount Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "ClearingType4GLAc", _
                                                         OldClearingType4GLAc, _
                                                         "Old clearingtype4glaccount : " & OldClearingType4GLAc, _
                                                         clearingtype4glaccount, _
                                                         "New clearingtype4glaccount : " & clearingtype4glaccount, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' Recorded under "ClearingType5GLAc", with new value from
                ' clearingtype5glaccount.
                If OldClearingType5GLAc <> clearingtype5glaccount Then
                    bDataChanged = True

                    ' Each of the six clearing-type accounts adds at most one row. Changing types
                    ' 2 and 5 adds two rows, in the order of these blocks.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "ClearingType5GLAc", _
                                                         OldClearingType5GLAc, _
                                                         "Old clearingtype5glaccount : " & OldClearingType5GLAc, _
                                                         clearingtype5glaccount, _
                                                         "New clearingtype5glaccount : " & clearingtype5glaccount, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' Recorded under "ClearingType6GLAc", with new value from
                ' clearingtype6glaccount.
                If OldClearingType6GLAc <> clearingtype6glaccount Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "ClearingType6GLAc", _
                                                         OldClearingType6GLAc, _
                                                         "Old clearingtype6glaccount : " & OldClearingType6GLAc, _
                                                         clearingtype6glaccount, _
                                                         "New clearingtype6glaccount : " & clearingtype6glaccount, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' Recorded under "HomeClgGLAc", while the new value and texts use
                ' homeclgglaccount.
                If OldHomeClgGLAc <> homeclgglaccount Then
                    bDataChanged = True

                    ' With home clearing account 400100 stored and 400200 entered, the row holds
                    ' those numbers and the texts use the homeclgglaccount spelling.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "HomeClgGLAc", _
                                                         OldHomeClgGLAc, _
                                                         "Old homeclgglaccount : " & OldHomeClgGLAc, _
                                                         homeclgglaccount, _
                                                         "New homeclgglaccount : " & homeclgglaccount, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' Recorded under "ReturnChgPLAc", while the new value and texts use
                ' ReturnChgPLAccount.
                If OldReturnChgPLAc <> ReturnChgPLAccount Then
                    bDataChanged = True

                    ' The texts here use ReturnChgPLAccount, so a change from 500100 to 500200
                    ' reads "Old ReturnChgPLAccount : 500100", while the field is ReturnChgPLAc.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "ReturnChgPLAc", _
                                                         OldReturnChgPLAc, _
                                                         "Old ReturnChgPLAccount : " & OldReturnChgPLAc, _
                                                         ReturnChgPLAccount, _
                                                         "New ReturnChgPLAccount : " & ReturnChgPLAccount, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' HOGLAc is a Double account number compared exactly. NULL stored is read as
                ' 0.
                If OldHOGLAc <> HOGLAc Then
                    bDataChanged = True

                    ' HOGLAc uses one spelling for field, texts and property, so a change from
                    ' 600100 to 600200 reads "Old HOGLAc : 600100" and "New HOGLAc : 600200".
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "HOGLAc", _
                                                         OldHOGLAc, _
                                                         "Old HOGLAc : " & OldHOGLAc, _
                                                         HOGLAc, _
                                                         "New HOGLAc : " & HOGLAc, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' TotalLimitForSanction is Decimal: scale is ignored, so 100000.00 equals
                ' 100000. The & in the texts formats the amount with the current culture.
                If OldTotalLimitForSanction <> TotalLimitForSanction Then
                    bDataChanged = True

                    ' Raising the sanction limit from 100000 to 250000 records both amounts as
                    ' values and in the texts.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "TotalLimitForSanction", _
                                                         OldTotalLimitForSanction, _
                                                         "Old TotalLimitForSanction : " & OldTotalLimitForSanction, _
                                                         TotalLimitForSanction, _
                                                         "New TotalLimitForSanction : " & TotalLimitForSanction, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' FDStockInventoryInd is an Int16 flag. NULL and 0 are treated alike.
                If OldFDStockInventoryInd <> FDStockInventoryInd Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "FDStockInventoryInd", _
                                                         OldFDStockInventoryInd, _
                                                         "Old FDStockInventoryInd : " & OldFDStockInventoryInd, _
                                                         FDStockInventoryInd, _
                                                         "New FDStockInventoryInd : " & FDStockInventoryInd, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' String.Concat(x, "") turns Nothing into an empty string, so Trim is never
                ' called on Nothing. Leading and trailing spaces do not count as a change: a
                ' stored "ABC " against a new "ABC" records nothing. When a change is
                ' recorded, the untrimmed values go into the row, so its texts can still show
                ' those spaces.
                If Not String.Concat(OldLoanRepPattern, "").Trim = String.Concat(LoanRepPattern, "").Trim Then
                    bDataChanged = True

                    ' With a stored "EMI" and a new "EMI2", the trimmed values differ. The row is
                    ' added with the untrimmed old and new strings as values.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "LoanRepPattern", _
                                                         OldLoanRepPattern, _
                                                         "Old LoanRepPattern : " & OldLoanRepPattern, _
                                                         LoanRepPattern, _
                                                         "New LoanRepPattern : " & LoanRepPattern, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' The working date is recorded only when IsDateNull rejects neither the raw
                ' stored value, which may be DBNull, nor the new WorkingDate.
                If Not IsDateNull(OldWorkingDate) AndAlso Not IsDateNull(WorkingDate) Then
                    ' OldWorkingDate is an Object, so this comparison is late-bound. If both
                    ' hold date values, a differing time of day also counts as a change.
                    If OldWorkingDate <> WorkingDate Then
                        bDataChanged = True

                        ' The old value is the stored working date, which may differ from curdate,
                        ' the working date fetched for host 9999 and used as the change date.
                        Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "WorkingDate", _
                                                    OldWorkingDate, _
                                                    "Old WorkingDate : " & OldWorkingDate, _
                                                    WorkingDate, _
                                                    "New WorkingDate : " & WorkingDate, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)

                    End If
                End If
                ' Decimal compares by value, not by scale. A stored 5000.00 against a new 5000
                ' is equal and records nothing. When a change is recorded, the text shows the
                ' value with the scale it carries, for example "Old TDCashLimit : 5000.00".
                If OldTDCashLimit <> TDCashLimit Then
                    bDataChanged = True

                    ' Raising TDCashLimit from 5000 to 7500 records old 5000 and new 7500, with
                    ' both numbers shown in the texts.
                    Call BankParametersHist.AddChanges(hostid, _
                                                        iBatchID, _
                                                        "BankParameters", _
                                                        "TDCashLimit", _
                                                        OldTDCashLimit, _
                                                        "Old TDCashLimit : " & OldTDCashLimit, _
                                                        TDCashLimit, _
                                                        "New TDCashLimit : " & TDCashLimit, _
                                                        1, 0, _
                                                        curdate, _
                                                        LastCorrectionOpr, _
                                                        LastCorrectionOpr, _
                                                        1, CorrectedNode, _
                                                        DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' The stored rate was narrowed to Single when read, so the old value and its
                ' text hold about 7 significant digits. A stored 10.123456789 is held as about
                ' 10.12346, and that is what the row shows as the old value.
                If OldPenalCapRate <> PenalCapRate Then
                    bDataChanged = True

                    ' A stored rate of 2 changed to 2.5 records old 2 and new 2.5, with the texts
                    ' "Old PenalCapRate : 2" and "New PenalCapRate : 2.5" where the culture uses a
                    ' period as decimal separator.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "PenalCapRate", _
                                                         OldPenalCapRate, _
                                                         "Old PenalCapRate : " & OldPenalCapRate, _
                                                         PenalCapRate, _
                                                         "New PenalCapRate : " & PenalCapRate, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' SystemLock is an Int16. A change from NULL to 0 is not recorded, while a
                ' change from NULL to 1 is recorded with 0 as the old value.
                If OldSystemLock <> SystemLock Then
                    bDataChanged = True

                    ' Locking the system by going from 0 to 1 adds a row with old 0 and new 1.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "SystemLock", _
                                                         OldSystemLock, _
                                                         "Old SystemLock : " & OldSystemLock, _
                                                         SystemLock, _
                                                         "New SystemLock : " & SystemLock, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' SeniorCitizenAge is an Int16. A first-time age entered where NULL was stored
                ' records "Old SeniorCitizenAge : 0".
                If OldSeniorCitizenAge <> SeniorCitizenAge Then
                    bDataChanged = True

                    ' Changing the senior-citizen age from 60 to 65 adds a row with 60 and 65 and
                    ' the matching texts.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "SeniorCitizenAge", _
                                                         OldSeniorCitizenAge, _
                                                         "Old SeniorCitizenAge : " & OldSeniorCitizenAge, _
                                                         SeniorCitizenAge, _
                                                         "New SeniorCitizenAge : " & SeniorCitizenAge, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' MutipleCreditGLAcForClg is a Double account number with the same exact
                ' comparison as the other GL accounts.
                If OldMutipleCreditGLAcForClg <> MutipleCreditGLAcForClg Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "MutipleCreditGLAcForClg", _
                                                         OldMutipleCreditGLAcForClg, _
                                                         "Old MutipleCreditGLAcForClg : " & OldMutipleCreditGLAcForClg, _
                                                         MutipleCreditGLAcForClg, _
                                                         "New MutipleCreditGLAcForClg : " & MutipleCreditGLAcForClg, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' PANCashAmount is Decimal, read as 0 when NULL. Setting an amount where none
                ' was stored is recorded with 0 as the old value.
                If OldPANCashAmount <> PANCashAmount Then
                    bDataChanged = True

                    ' Raising PANCashAmount from 50000 to 200000 records both amounts. A stored
                    ' 50000.00 against a new 50000 records nothing, since Decimal compares by
                    ' value.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "PANCashAmount", _
                                                         OldPANCashAmount, _
                                                         "Old PANCashAmount : " & OldPANCashAmount, _
                                                         PANCashAmount, _
                                                         "New PANCashAmount : " & PANCashAmount, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' PANNoRequired is an Int16 flag. NULL and 0 are treated alike.
                If OldPANNoRequired <> PANNoRequired Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "PANNoRequired", _
                                                         OldPANNoRequired, _
                                                         "Old PANNoRequired : " & OldPANNoRequired, _
                                                         PANNoRequired, _
                                                         "New PANNoRequired : " & PANNoRequired, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' PLRAutoPick is compared as a Byte.
                If OldPLRAutoPick <> PLRAutoPick Then
                    bDataChanged = True

                    ' A Byte change from 0 to 2 records old 0 and new 2. The Byte holder cannot
                    ' hold a negative, so no negative old value appears in this row.
                    Call BankParametersHist.AddChanges(hostid, _
                                                         iBatchID, _
                                                         "BankParameters", _
                                                         "PLRAutoPick", _
                                                         OldPLRAutoPick, _
                                                         "Old PLRAutoPick : " & OldPLRAutoPick, _
                                                         PLRAutoPick, _
                                                         "New PLRAutoPick : " & PLRAutoPick, _
                                                         1, 0, _
                                                         curdate, _
                                                         LastCorrectionOpr, _
                                                         LastCorrectionOpr, _
                                                         1, CorrectedNode, _
                                                         DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' The column is read as "abbglaccount" and recorded as "ABBGLAccount", while
                ' the new value comes from ABBGLAccountNumber. The texts use the property
                ' name.
                If OldABBGLAccount <> ABBGLAccountNumber Then
                    bDataChanged = True

                    ' With account 700100 stored and 700200 entered, the texts read "Old
                    ' ABBGLAccountNumber : 700100" and "New ABBGLAccountNumber : 700200" under the
                    ' field ABBGLAccount.
                    Call BankParametersHist.AddChanges(hostid, _
                                                        iBatchID, _
                                                        "BankParameters", _
                                                        "ABBGLAccount", _
                                                        OldABBGLAccount, _
                                                        "Old ABBGLAccountNumber : " & OldABBGLAccount, _
                                                        ABBGLAccountNumber, _
                                                        "New ABBGLAccountNumber : " & ABBGLAccountNumber, _
                                                        1, 0, _
                                                        curdate, _
                                                        LastCorrectionOpr, _
                                                        LastCorrectionOpr, _
                                                        1, CorrectedNode, _
                                                        DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' VB's = on strings treats Nothing and an empty string as equal. So a stored
                ' NULL, which is read as "", against a new path of Nothing records nothing.
                ' Spaces are not trimmed: "X" against "X " is a change.
                If Not OldDBBackupPath = DBBackupPath Then
                    bDataChanged = True

                    ' A path change records both strings exactly as held, including any trailing
                    ' backslash, because no trimming is done before or during the comparison.
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "DBBackupPath", _
                                                     OldDBBackupPath, _
                                                     "Old DBBackupPath : " & OldDBBackupPath, _
                                                     DBBackupPath, _
                                                     "New DBBackupPath : " & DBBackupPath, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' PLInitYearEndGLAcno is a Double account number, NULL read as 0.
                If OldPLInitYearEndGLAcno <> PLInitYearEndGLAcno Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                        iBatchID, _
                                                        "BankParameters", _
                                                        "PLInitYearEndGLAcno", _
                                                        OldPLInitYearEndGLAcno, _
                                                        "Old PLInitYearEndGLAcno : " & OldPLInitYearEndGLAcno, _
                                                        PLInitYearEndGLAcno, _
                                                        "New PLInitYearEndGLAcno : " & PLInitYearEndGLAcno, _
                                                        1, 0, _
                                                        curdate, _
                                                        LastCorrectionOpr, _
                                                        LastCorrectionOpr, _
                                                        1, CorrectedNode, _
                                                        DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' DraftInitYearEndGLAcno is a Double account number, NULL read as 0.
                If OldDraftInitYearEndGLAcno <> DraftInitYearEndGLAcno Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                        iBatchID, _
                                                        "BankParameters", _
                                                        "DraftInitYearEndGLAcno", _
                                                        OldDraftInitYearEndGLAcno, _
                                                        "Old DraftInitYearEndGLAcno : " & OldDraftInitYearEndGLAcno, _
                                                        DraftInitYearEndGLAcno, _
                                                        "New DraftInitYearEndGLAcno : " & DraftInitYearEndGLAcno, _
                                                        1, 0, _
                                                        curdate, _
                                                        LastCorrectionOpr, _
                                                        LastCorrectionOpr, _
                                                        1, CorrectedNode, _
                                                        DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' The same string rule applies to the currency code: NULL, "" and Nothing are
                ' all equal here. Any other difference, including a trailing space, adds a row
                ' with both values.
                If Not OldBaseCurrency = BaseCurrency Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                        iBatchID, _
                                                        "BankParameters", _
                                                        "BaseCurrency", _
                                                        OldBaseCurrency, _
                                                        "Old BaseCurrency : " & OldBaseCurrency, _
                                                        BaseCurrency, _
                                                        "New BaseCurrency : " & BaseCurrency, _
                                                        1, 0, _
                                                        curdate, _
                                                        LastCorrectionOpr, _
                                                        LastCorrectionOpr, _
                                                        1, CorrectedNode, _
                                                        DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' TellerGLAcEntryReqd is an Int16 flag, NULL read as 0.
                If OldTellerGLAcEntryReqd <> TellerGLAcEntryReqd Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "TellerGLAcEntryReqd", _
                                                     OldTellerGLAcEntryReqd, _
                                                     "Old TellerGLAcEntryReqd : " & OldTellerGLAcEntryReqd, _
                                                     TellerGLAcEntryReqd, _
                                                     "New TellerGLAcEntryReqd : " & TellerGLAcEntryReqd, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' CustGuaranteeLineReqd is an Int16 flag, NULL read as 0.
                If OldCustGuaranteeLineReqd <> CustGuaranteeLineReqd Then
                    bDataChanged = True

                    ' Turning guarantee lines on from 0 to 1 records old 0 and new 1 under
                    ' CustGuaranteeLineReqd.
                    Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "CustGuaranteeLineReqd", _
                                                    OldCustGuaranteeLineReqd, _
                                                    "Old CustGuaranteeLineReqd : " & OldCustGuaranteeLineReqd, _
                                                    CustGuaranteeLineReqd, _
                                                    "New CustGuaranteeLineReqd : " & CustGuaranteeLineReqd, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' EbankingPinDuration is compared as an Integer.
                If OldEbankingPinDuration <> EbankingPinDuration Then
                    bDataChanged = True

                    ' A PIN duration changed from 90 to 180 records both values, with the old text
                    ' "Old EbankingPinDuration : 90".
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "EbankingPinDuration", _
                                                     OldEbankingPinDuration, _
                                                     "Old EbankingPinDuration : " & OldEbankingPinDuration, _
                                                     EbankingPinDuration, _
                                                     "New EbankingPinDuration : " & EbankingPinDuration, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' CustomerKYC is an Int16 flag, NULL read as 0.
                If OldCustomerKYC <> CustomerKYC Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "CustomerKYC", _
                                                     OldCustomerKYC, _
                                                     "Old CustomerKYC : " & OldCustomerKYC, _
                                                     CustomerKYC, _
                                                     "New CustomerKYC : " & CustomerKYC, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' ShowSecondDate is an Int16 flag, NULL read as 0.
                If OldShowSecondDate <> ShowSecondDate Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "ShowSecondDate", _
                                                     OldShowSecondDate, _
                                                     "Old ShowSecondDate : " & OldShowSecondDate, _
                                                     ShowSecondDate, _
                                                     "New ShowSecondDate : " & ShowSecondDate, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' CustAditionalInfo is an Int16, spelled as the column and property are
                ' spelled.
                If OldCustAditionalInfo <> CustAditionalInfo Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "CustAditionalInfo", _
                                                     OldCustAditionalInfo, _
                                                     "Old CustAditionalInfo : " & OldCustAditionalInfo, _
                                                     CustAditionalInfo, _
                                                     "New CustAditionalInfo : " & CustAditionalInfo, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' CustAuthoNotReq is an Int16 flag, NULL read as 0.
                If OldCustAuthoNotReq <> CustAuthoNotReq Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "CustAuthoNotReq", _
                                                    OldCustAuthoNotReq, _
                                                    "Old CustAuthoNotReq : " & OldCustAuthoNotReq, _
                                                    CustAuthoNotReq, _
                                                    "New CustAuthoNotReq : " & CustAuthoNotReq, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' SIPriority is compared as a whole string. A stored NULL and a new empty
                ' value are equal, so entering nothing where nothing was stored adds no row.
                If Not OldSIPriority = SIPriority Then
                    bDataChanged = True

                    ' A stored "A" changed to "B" records both strings as values and in the texts,
                    ' under the field SIPriority.
                    Call BankParametersHist.AddChanges(hostid, _
                                                       iBatchID, _
                                                       "BankParameters", _
                                                       "SIPriority", _
                                                       OldSIPriority, _
                                                       "Old SIPriority : " & OldSIPriority, _
                                                       SIPriority, _
                                                       "New SIPriority : " & SIPriority, _
                                                       1, 0, _
                                                       curdate, _
                                                       LastCorrectionOpr, _
                                                       LastCorrectionOpr, _
                                                       1, CorrectedNode, _
                                                       DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' IsTransactionImageRequired is an Int16 flag, NULL read as 0.
                If OldIsTransactionImageRequired <> IsTransactionImageRequired Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "IsTransactionImageRequired", _
                                                     OldIsTransactionImageRequired, _
                                                     "Old IsTransactionImageRequired : " & OldIsTransactionImageRequired, _
                                                     IsTransactionImageRequired, _
                                                     "New IsTransactionImageRequired : " & IsTransactionImageRequired, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' BrReqdForHOChqStkIssue is an Int16 flag. Only the texts carry the name; the
                ' field name comes from the string literal.
                If OldBrReqdForHOChqStkIssue <> BrReqdForHOChqStkIssue Then
                    bDataChanged = True

                    ' The new text is written without a space before the colon. A change from 0 to
                    ' 1 therefore reads "Old BrReqdForHOChqStkIssue : 0" and "New
                    ' BrReqdForHOChqStkIssue: 1".
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "BrReqdForHOChqStkIssue", _
                                                     OldBrReqdForHOChqStkIssue, _
                                                     "Old BrReqdForHOChqStkIssue : " & OldBrReqdForHOChqStkIssue, _
                                                     BrReqdForHOChqStkIssue, _
                                                     "New BrReqdForHOChqStkIssue: " & BrReqdForHOChqStkIssue, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' BankNature is an Int16, NULL read as 0.
                If OldBankNature <> BankNature Then
                    bDataChanged = True

                    ' Changing BankNature from 1 to 2 records the two numbers. Any Int16 value is
                    ' accepted and compared, not only 0 and 1.
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "BankNature", _
                                                     OldBankNature, _
                                                     "Old BankNature : " & OldBankNature, _
                                                     BankNature, _
                                                     "New BankNature : " & BankNature, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)


                End If
                ' In VB, = binds tighter than Not, so this reads as "not equal" and behaves
                ' exactly like the <> blocks. Both values here are Byte.
                If Not OldCustCrLine = CustCrLine Then
                    bDataChanged = True

                    ' Turning CustCrLine from 0 to 1 records old 0 and new 1 under the field
                    ' CustCrLine.
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "CustCrLine", _
                                                     OldCustCrLine, _
                                                     "Old CustCrLine : " & OldCustCrLine, _
                                                     CustCrLine, _
                                                     "New CustCrLine : " & CustCrLine, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)


                End If
                ' OnlineVoucherPrint is a Byte compared with the Not … = form, which equals
                ' <>.
                If Not OldOnlineVoucherPrint = OnlineVoucherPrint Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "OnlineVoucherPrint", _
                                                     OldOnlineVoucherPrint, _
                                                     "Old OnlineVoucherPrint : " & OldOnlineVoucherPrint, _
                                                     OnlineVoucherPrint, _
                                                     "New OnlineVoucherPrint : " & OnlineVoucherPrint, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' DPChkRenewal is a Byte, 0 to 255.
                If Not OldDPChkRenewal = DPChkRenewal Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "DPChkRenewal", _
                                                     OldDPChkRenewal, _
                                                     "Old DPChkRenewal : " & OldDPChkRenewal, _
                                                     DPChkRenewal, _
                                                     "New DPChkRenewal : " & DPChkRenewal, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)


                End If
                ' ECSMandateReq is a Byte, 0 to 255.
                If Not OldECSMandateReq = ECSMandateReq Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "ECSMandateReq", _
                                                     OldECSMandateReq, _
                                                     "Old ECSMandateReq : " & OldECSMandateReq, _
                                                     ECSMandateReq, _
                                                     "New ECSMandateReq : " & ECSMandateReq, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)


                End If
                ' AllowTrnWithoutChqNo is an Int16 flag.
                If OldAllowTrnWithoutChqNo <> AllowTrnWithoutChqNo Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "AllowTrnWithoutChqNo", _
                                                     OldAllowTrnWithoutChqNo, _
                                                     "Old AllowTrnWithoutChqNo : " & OldAllowTrnWithoutChqNo, _
                                                     AllowTrnWithoutChqNo, _
                                                     "New AllowTrnWithoutChqNo : " & AllowTrnWithoutChqNo, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)


                End If
                ' TellerLimitmaintenance is a Byte, with its spelling kept in the field name.
                If Not OldTellerLimitmaintenance = TellerLimitmaintenance Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "TellerLimitmaintenance", _
                                                     OldTellerLimitmaintenance, _
                                                     "Old TellerLimitmaintenance : " & OldTellerLimitmaintenance, _
                                                     TellerLimitmaintenance, _
                                                     "New TellerLimitmaintenance : " & TellerLimitmaintenance, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)


                End If
                ' EmptyCashier is a Byte, NULL read as 0.
                If Not OldEmptyCashier = EmptyCashier Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "EmptyCashier", _
                                                     OldEmptyCashier, _
                                                     "Old EmptyCashier : " & OldEmptyCashier, _
                                                     EmptyCashier, _
                                                     "New EmptyCashier : " & EmptyCashier, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)


                End If
                ' VaultMaintenanceReqd is a Byte, read through the IsNull branch above.
                If OldVaultMaintenanceReqd <> VaultMaintenanceReqd Then
                    bDataChanged = True

                    ' VaultMaintenanceReqd was read through the IsNull block, so a stored NULL
                    ' against a new 1 records old 0 and new 1.
                    Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "VaultMaintenanceReqd", _
                                                    OldVaultMaintenanceReqd, _
                                                    "Old VaultMaintenanceReqd : " & OldVaultMaintenanceReqd, _
                                                    VaultMaintenanceReqd, _
                                                    "New VaultMaintenanceReqd : " & VaultMaintenanceReqd, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)


                End If
                ' The old value has already passed through CByte, so it is always between 0
                ' and 255 here, even though the variable is an Int16.
                If OldUserMaxLoginAttempts <> UserMaxLoginAttempts Then
                    bDataChanged = True

                    ' Raising the maximum login attempts from 3 to 5 records 3 and 5. A stored
                    ' count of 300 never reaches this point, because the CByte read has already
                    ' thrown.
                    Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "UserMaxLoginAttempts", _
                                                    OldUserMaxLoginAttempts, _
                                                    "Old UserMaxLoginAttempts : " & OldUserMaxLoginAttempts, _
                                                    UserMaxLoginAttempts, _
                                                    "New UserMaxLoginAttempts : " & UserMaxLoginAttempts, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)


                End If
                ' OtherDepInTDCashLimit is a Byte, NULL read as 0.
                If OldOtherDepInTDCashLimit <> OtherDepInTDCashLimit Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "OtherDepInTDCashLimit", _
                                                     OldOtherDepInTDCashLimit, _
                                                     "Old OtherDepInTDCashLimit : " & OldOtherDepInTDCashLimit, _
                                                     OtherDepInTDCashLimit, _
                                                     "New OtherDepInTDCashLimit : " & OtherDepInTDCashLimit, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)


                End If
                ' The value was read from the column showplintrialbalance into
                ' OldPLInTrialBalance, compared with PLInTrialBalance, and recorded under the
                ' field name "ShowPLInTrialbalance". Three spellings refer to this one
                ' setting.
                If Not OldPLInTrialBalance = PLInTrialBalance Then
                    bDataChanged = True

                    ' A change from 0 to 1 is recorded as "Old ShowPLInTrialbalance : 0" and "New
                    ' ShowPLInTrialbalance : 1".
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "ShowPLInTrialbalance", _
                                                     OldPLInTrialBalance, _
                                                     "Old ShowPLInTrialbalance : " & OldPLInTrialBalance, _
                                                     PLInTrialBalance, _
                                                     "New ShowPLInTrialbalance : " & PLInTrialBalance, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' NPAOnline is a Byte read from the column npaonline.
                If Not OldNPAOnline = NPAOnline Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "NPAOnline", _
                                                     OldNPAOnline, _
                                                     "Old NPAOnline : " & OldNPAOnline, _
                                                     NPAOnline, _
                                                     "New NPAOnline : " & NPAOnline, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' InwClgMultipleAcInvalid is a Byte, NULL read as 0.
                If OldInwClgMultipleAcInvalid <> InwClgMultipleAcInvalid Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "InwClgMultipleAcInvalid", _
                                                     OldInwClgMultipleAcInvalid, _
                                                     "Old InwClgMultipleAcInvalid : " & OldInwClgMultipleAcInvalid, _
                                                     InwClgMultipleAcInvalid, _
                                                     "New InwClgMultipleAcInvalid : " & InwClgMultipleAcInvalid, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' AllowCashDepCharge is a Byte, NULL read as 0.
                If Not OldAllowCashDepCharge = AllowCashDepCharge Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                      iBatchID, _
                                                      "BankParameters", _
                                                      "AllowCashDepCharge", _
                                                      OldAllowCashDepCharge, _
                                                      "Old AllowCashDepCharge : " & OldAllowCashDepCharge, _
                                                      AllowCashDepCharge, _
                                                      "New AllowCashDepCharge : " & AllowCashDepCharge, _
                                                      1, 0, _
                                                      curdate, _
                                                      LastCorrectionOpr, _
                                                      LastCorrectionOpr, _
                                                      1, CorrectedNode, _
                                                      DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' ExcludeChgVchForMinBalChg is a Byte, NULL read as 0.
                If Not OldExcludeChgVchForMinBalChg = ExcludeChgVchForMinBalChg Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                       iBatchID, _
                                                       "BankParameters", _
                                                       "ExcludeChgVchForMinBalChg", _
                                                       OldExcludeChgVchForMinBalChg, _
                                                       "Old ExcludeChgVchForMinBalChg : " & OldExcludeChgVchForMinBalChg, _
                                                       ExcludeChgVchForMinBalChg, _
                                                       "New ExcludeChgVchForMinBalChg : " & ExcludeChgVchForMinBalChg, _
                                                       1, 0, _
                                                       curdate, _
                                                       LastCorrectionOpr, _
                                                       LastCorrectionOpr, _
                                                       1, CorrectedNode, _
                                                       DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' MinBalChgOnDebitOnly is a Byte, NULL read as 0.
                If Not OldMinBalChgOnDebitOnly = MinBalChgOnDebitOnly Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                      iBatchID, _
                                                      "BankParameters", _
                                                      "MinBalChgOnDebitOnly", _
                                                      OldMinBalChgOnDebitOnly, _
                                                      "Old MinBalChgOnDebitOnly : " & OldMinBalChgOnDebitOnly, _
                                                      MinBalChgOnDebitOnly, _
                                                      "New MinBalChgOnDebitOnly : " & MinBalChgOnDebitOnly, _
                                                      1, 0, _
                                                      curdate, _
                                                      LastCorrectionOpr, _
                                                      LastCorrectionOpr, _
                                                      1, CorrectedNode, _
                                                      DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' MinBalOnDayBegin is a Byte, NULL read as 0.
                If Not OldMinBalOnDayBegin = MinBalOnDayBegin Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "MinBalOnDayBegin", _
                                                     OldMinBalOnDayBegin, _
                                                     "Old MinBalOnDayBegin : " & OldMinBalOnDayBegin, _
                                                     MinBalOnDayBegin, _
                                                     "New MinBalOnDayBegin : " & MinBalOnDayBegin, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' SIExecuteOn is a Byte, so only 0 to 255 can be stored without the read
                ' failing.
                If Not OldSIExecuteOn = SIExecuteOn Then
                    bDataChanged = True

                    ' Changing SIExecuteOn from 1 to 2 records the two values as old and new.
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "SIExecuteOn", _
                                                     OldSIExecuteOn, _
                                                     "Old SIExecuteOn : " & OldSIExecuteOn, _
                                                     SIExecuteOn, _
                                                     "New SIExecuteOn : " & SIExecuteOn, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' LimitGracePeriod is compared as an Integer.
                If Not OldLimitGracePeriod = LimitGracePeriod Then
                    bDataChanged = True

                    ' Extending the grace period from 3 to 7 records old 3 and new 7.
                    Call BankParametersHist.AddChanges(hostid, _
                                                      iBatchID, _
                                                      "BankParameters", _
                                                      "LimitGracePeriod", _
                                                      OldLimitGracePeriod, _
                                                      "Old LimitGracePeriod : " & OldLimitGracePeriod, _
                                                      LimitGracePeriod, _
                                                      "New LimitGracePeriod : " & LimitGracePeriod, _
                                                      1, 0, _
                                                      curdate, _
                                                      LastCorrectionOpr, _
                                                      LastCorrectionOpr, _
                                                      1, CorrectedNode, _
                                                      DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' UseReportServer is an Int16 flag, NULL read as 0.
                If Not OldUseReportServer = UseReportServer Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                      iBatchID, _
                                                      "BankParameters", _
                                                      "UseReportServer", _
                                                      OldUseReportServer, _
                                                      "Old UseReportServer : " & OldUseReportServer, _
                                                      UseReportServer, _
                                                      "New UseReportServer : " & UseReportServer, _
                                                      1, 0, _
                                                      curdate, _
                                                      LastCorrectionOpr, _
                                                      LastCorrectionOpr, _
                                                      1, CorrectedNode, _
                                                      DBNull.Value, 1, 0, Nothing, Nothing)

                End If


                ' NotDispIntProVch is an Int16 flag, NULL read as 0.
                If Not OldNotDispIntProVch = NotDispIntProVch Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                      iBatchID, _
                                                      "BankParameters", _
                                                      "NotDispIntProVch", _
                                                      OldNotDispIntProVch, _
                                                      "Old NotDispIntProVch : " & OldNotDispIntProVch, _
                                                      NotDispIntProVch, _
                                                      "New NotDispIntProVch : " & NotDispIntProVch, _
                                                      1, 0, _
                                                      curdate, _
                                                      LastCorrectionOpr, _
                                                      LastCorrectionOpr, _
                                                      1, CorrectedNode, _
                                                      DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' UseMobileServer is an Int16 flag, NULL read as 0.
                If Not OldUseMobileServer = UseMobileServer Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                      iBatchID, _
                                                      "BankParameters", _
                                                      "UseMobileServer", _
                                                      OldUseMobileServer, _
                                                      "Old UseMobileServer : " & OldUseMobileServer, _
                                                      UseMobileServer, _
                                                      "New UseMobileServer : " & UseMobileServer, _
                                                      1, 0, _
                                                      curdate, _
                                                      LastCorrectionOpr, _
                                                      LastCorrectionOpr, _
                                                      1, CorrectedNode, _
                                                      DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' AllowInCompleteTrfBatch is an Int16 flag, NULL read as 0.
                If Not OldAllowInCompleteTrfBatch = AllowInCompleteTrfBatch Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                      iBatchID, _
                                                      "BankParameters", _
                                                      "AllowInCompleteTrfBatch", _
                                                      OldAllowInCompleteTrfBatch, _
                                                      "Old AllowInCompleteTrfBatch : " & OldAllowInCompleteTrfBatch, _
                                                      AllowInCompleteTrfBatch, _
                                                      "New AllowInCompleteTrfBatch : " & AllowInCompleteTrfBatch, _
                                                      1, 0, _
                                                      curdate, _
                                                      LastCorrectionOpr, _
                                                      LastCorrectionOpr, _
                                                      1, CorrectedNode, _
                                                      DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' CalcNPAAcTypeWise is a Byte, read through the IsNull branch above.
                If Not OldCalcNPAAcTypeWise = CalcNPAAcTypeWise Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "CalcNPAAcTypeWise", _
                                                     OldCalcNPAAcTypeWise, _
                                                     "Old CalcNPAAcTypeWise : " & OldCalcNPAAcTypeWise, _
                                                     CalcNPAAcTypeWise, _
                                                     "New CalcNPAAcTypeWise : " & CalcNPAAcTypeWise, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' DoNotReverseDeletedChqBook is an Int16, read through the IsNull branch
                ' above.
                If Not OldDoNotReverseDeletedChqBook = DoNotReverseDeletedChqBook Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "DoNotReverseDeletedChqBook", _
                                                     OldDoNotReverseDeletedChqBook, _
                                                     "Old DoNotReverseDeletedChqBook : " & OldDoNotReverseDeletedChqBook, _
                                                     DoNotReverseDeletedChqBook, _
                                                     "New DoNotReverseDeletedChqBook : " & DoNotReverseDeletedChqBook, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' CrPatternCompWithCust is an Int16 flag, NULL read as 0.
                If Not OldCrPatternCompWithCust = CrPatternCompWithCust Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "CrPatternCompWithCust", _
                                                     OldCrPatternCompWithCust, _
                                                     "Old CrPatternCompWithCust : " & OldCrPatternCompWithCust, _
                                                     CrPatternCompWithCust, _
                                                     "New CrPatternCompWithCust : " & CrPatternCompWithCust, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' RTGSInterfaceBranch is compared as an Integer.
                If Not OldRTGSInterfaceBranch = RTGSInterfaceBranch Then
                    bDataChanged = True

                    ' Pointing the RTGS interface at branch 12 instead of 5 records old 5 and new
                    ' 12.
                    Call BankParametersHist.AddChanges(hostid, _
                                                      iBatchID, _
                                                      "BankParameters", _
                                                      "RTGSInterfaceBranch", _
                                                      OldRTGSInterfaceBranch, _
                                                      "Old RTGSInterfaceBranch : " & OldRTGSInterfaceBranch, _
                                                      RTGSInterfaceBranch, _
                                                      "New RTGSInterfaceBranch : " & RTGSInterfaceBranch, _
                                                      1, 0, _
                                                      curdate, _
                                                      LastCorrectionOpr, _
                                                      LastCorrectionOpr, _
                                                      1, CorrectedNode, _
                                                      DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' The stored column CustLimit is compared with the property MaximumLimite. The
                ' row records the field as "CustLimit", while the new value comes from
                ' MaximumLimite. Both sides are compared as numbers, with NULL stored read as
                ' 0.
                If Not OldCustLimit = MaximumLimite Then
                    bDataChanged = True

                    ' A limit raised from 1000000 to 1500000 records "Old CustLimit : 1000000" and
                    ' "New CustLimit : 1500000", even though the new value is read from
                    ' MaximumLimite.
                    Call BankParametersHist.AddChanges(hostid, _
                                                      iBatchID, _
                                                      "BankParameters", _
                                                      "CustLimit", _
                                                      OldCustLimit, _
                                                      "Old CustLimit : " & OldCustLimit, _
                                                      MaximumLimite, _
                                                      "New CustLimit : " & MaximumLimite, _
                                                      1, 0, _
                                                      curdate, _
                                                      LastCorrectionOpr, _
                                                      LastCorrectionOpr, _
                                                      1, CorrectedNode, _
                                                      DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' The column SecurePer is paired with the property PerSecureShare. The history
                ' field name is the column's, so searches for this setting use "SecurePer".
                If Not OldSecurePer = PerSecureShare Then
                    bDataChanged = True

                    ' A secured share changed from 60 to 70 records both numbers under the field
                    ' SecurePer.
                    Call BankParametersHist.AddChanges(hostid, _
                                                      iBatchID, _
                                                      "BankParameters", _
                                                      "SecurePer", _
                                                      OldSecurePer, _
                                                      "Old SecurePer : " & OldSecurePer, _
                                                      PerSecureShare, _
                                                      "New SecurePer : " & PerSecureShare, _
                                                      1, 0, _
                                                      curdate, _
                                                      LastCorrectionOpr, _
                                                      LastCorrectionOpr, _
                                                      1, CorrectedNode, _
                                                      DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' The column UnSecurePer is paired with the property PerUnSecureShare. It is
                ' recorded under the column name, like the secured share above.
                If Not OldUnSecurePer = PerUnSecureShare Then
                    bDataChanged = True

                    ' If the unsecured share moves from 40 to 30 in the same edit, this adds a
                    ' second row beside the SecurePer row, both in the same batch.
                    Call BankParametersHist.AddChanges(hostid, _
                                                      iBatchID, _
                                                      "BankParameters", _
                                                      "UnSecurePer", _
                                                      OldUnSecurePer, _
                                                      "Old UnSecurePer : " & OldUnSecurePer, _
                                                      PerUnSecureShare, _
                                                      "New UnSecurePer : " & PerUnSecureShare, _
                                                      1, 0, _
                                                      curdate, _
                                                      LastCorrectionOpr, _
                                                      LastCorrectionOpr, _
                                                      1, CorrectedNode, _
                                                      DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' NPAIntvoucherNotReq is a Byte, NULL read as 0.
                If Not OldNPAIntvoucherNotReq = NPAIntvoucherNotReq Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "NPAIntvoucherNotReq", _
                                                     OldNPAIntvoucherNotReq, _
                                                     "Old NPAIntvoucherNotReq : " & OldNPAIntvoucherNotReq, _
                                                     NPAIntvoucherNotReq, _
                                                     "New NPAIntvoucherNotReq : " & NPAIntvoucherNotReq, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' AcTypeWisechg is an Int16 flag, NULL read as 0.
                If Not OldAcTypeWisechg = AcTypeWisechg Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "AcTypeWisechg", _
                                                     OldAcTypeWisechg, _
                                                     "Old AcTypeWisechg : " & OldAcTypeWisechg, _
                                                     AcTypeWisechg, _
                                                     "New AcTypeWisechg : " & AcTypeWisechg, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' NotDispLimitExp is a Byte, NULL read as 0.
                If Not OldNotDispLimitExp = NotDispLimitExp Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "NotDispLimitExp", _
                                                     OldNotDispLimitExp, _
                                                     "Old NotDispLimitExp : " & OldNotDispLimitExp, _
                                                     NotDispLimitExp, _
                                                     "New NotDispLimitExp : " & NotDispLimitExp, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' ChequeAlphaRequired is an Int16 flag, NULL read as 0.
                If Not OldChequeAlphaRequired = ChequeAlphaRequired Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "ChequeAlphaRequired", _
                                                     OldChequeAlphaRequired, _
                                                     "Old ChequeAlphaRequired : " & OldChequeAlphaRequired, _
                                                     ChequeAlphaRequired, _
                                                     "New ChequeAlphaRequired : " & ChequeAlphaRequired, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' DormantNotAllowed is an Int16 flag, NULL read as 0.
                If Not OldDormantNotAllowed = DormantNotAllowed Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "DormantNotAllowed", _
                                                     OldDormantNotAllowed, _
                                                     "Old DormantNotAllowed : " & OldDormantNotAllowed, _
                                                     DormantNotAllowed, _
                                                     "New DormantNotAllowed : " & DormantNotAllowed, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' CustDocumentCheck is an Int16 flag, NULL read as 0.
                If Not OldCustDocumentCheck = CustDocumentCheck Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "CustDocumentCheck", _
                                                     OldCustDocumentCheck, _
                                                     "Old CustDocumentCheck : " & OldCustDocumentCheck, _
                                                     CustDocumentCheck, _
                                                     "New CustDocumentCheck : " & CustDocumentCheck, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' The day-end and system-lock pairs for Treasury, Forex, CAMS and Insurance
                ' are all Int16 and each is recorded as its own row. Turning on both of one
                ' pair adds two rows to the batch.
                If Not OldTreasuryDayEndApplicable = TreasuryDayEndApplicable Then
                    bDataChanged = True

                    ' Turning Treasury day-end on from 0 to 1 records old 0 and new 1 under
                    ' TreasuryDayEndApplicable.
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "TreasuryDayEndApplicable", _
                                                     OldTreasuryDayEndApplicable, _
                                                     "Old TreasuryDayEndApplicable : " & OldTreasuryDayEndApplicable, _
                                                     TreasuryDayEndApplicable, _
                                                     "New TreasuryDayEndApplicable : " & TreasuryDayEndApplicable, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)


                End If
                ' The Treasury system lock is compared on its own, so it can add a row even when
                ' the day-end flag above did not change.
                If Not OldTreasurySystemLock = TreasurySystemLock Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "TreasurySystemLock", _
                                                     OldTreasurySystemLock, _
                                                     "Old TreasurySystemLock : " & OldTreasurySystemLock, _
                                                     TreasurySystemLock, _
                                                     "New TreasurySystemLock : " & TreasurySystemLock, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' Forex day-end applicability is logged separately from the Forex system lock
                ' below it.
                If Not OldForexDayEndApplicable = ForexDayEndApplicable Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "ForexDayEndApplicable", _
                                                     OldForexDayEndApplicable, _
                                                     "Old ForexDayEndApplicable : " & OldForexDayEndApplicable, _
                                                     ForexDayEndApplicable, _
                                                     "New ForexDayEndApplicable : " & ForexDayEndApplicable, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' ForexSystemLock is read and compared as an Int16, like the Forex day-end flag
                ' before it.
                If Not OldForexSystemLock = ForexSystemLock Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "ForexSystemLock", _
                                                     OldForexSystemLock, _
                                                     "Old ForexSystemLock : " & OldForexSystemLock, _
                                                     ForexSystemLock, _
                                                     "New ForexSystemLock : " & ForexSystemLock, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' CAMS day-end applicability is logged separately from the CAMS system lock
                ' below it.
                If Not OldCAMSDayEndApplicable = CAMSDayEndApplicable Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "CAMSDayEndApplicable", _
                                                     OldCAMSDayEndApplicable, _
                                                     "Old CAMSDayEndApplicable : " & OldCAMSDayEndApplicable, _
                                                     CAMSDayEndApplicable, _
                                                     "New CAMSDayEndApplicable : " & CAMSDayEndApplicable, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' CAMSSystemLock, the second of the CAMS pair, adds its own row when it differs.
                If Not OldCAMSSystemLock = CAMSSystemLock Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "CAMSSystemLock", _
                                                     OldCAMSSystemLock, _
                                                     "Old CAMSSystemLock : " & OldCAMSSystemLock, _
                                                     CAMSSystemLock, _
                                                     "New CAMSSystemLock : " & CAMSSystemLock, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' Insurance day-end applicability is logged separately from the Insurance
                ' system lock below it.
                If Not OldInsuranceDayEndApplicable = InsuranceDayEndApplicable Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "InsuranceDayEndApplicable", _
                                                     OldInsuranceDayEndApplicable, _
                                                     "Old InsuranceDayEndApplicable : " & OldInsuranceDayEndApplicable, _
                                                     InsuranceDayEndApplicable, _
                                                     "New InsuranceDayEndApplicable : " & InsuranceDayEndApplicable, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' InsuranceSystemLock is the last of the four lock flags. Rows for these pairs
                ' appear in the order Treasury, Forex, CAMS, Insurance, not in the order the
                ' columns were read.
                If Not OldInsuranceSystemLock = InsuranceSystemLock Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                    iBatchID, _
                                                    "BankParameters", _
                                                    "InsuranceSystemLock", _
                                                    OldInsuranceSystemLock, _
                                                    "Old InsuranceSystemLock : " & OldInsuranceSystemLock, _
                                                    InsuranceSystemLock, _
                                                    "New InsuranceSystemLock : " & InsuranceSystemLock, _
                                                    1, 0, _
                                                    curdate, _
                                                    LastCorrectionOpr, _
                                                    LastCorrectionOpr, _
                                                    1, CorrectedNode, _
                                                    DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' ECSFromServiceBr is an Int16 flag, NULL read as 0.
                If Not OldECSFromServiceBr = ECSFromServiceBr Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "ECSFromServiceBr", _
                                                     OldECSFromServiceBr, _
                                                     "Old ECSFromServiceBr : " & OldECSFromServiceBr, _
                                                     ECSFromServiceBr, _
                                                     "New ECSFromServiceBr : " & ECSFromServiceBr, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' ISMASLive and IsMasLive differ only in case. VB treats them as the same
                ' identifier, so the spelling here does not select a different member. The
                ' stored value is a Byte.
                If Not OldIsMasLive = ISMASLive Then
                    bDataChanged = True

                    ' Going from 0 to 1 records old 0 and new 1 under the field IsMasLive.
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "IsMasLive", _
                                                     OldIsMasLive, _
                                                     "Old IsMasLive : " & OldIsMasLive, _
                                                     ISMASLive, _
                                                     "New IsMasLive : " & ISMASLive, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' SigWithCust is an Int16 flag, NULL read as 0.
                If Not OldSigWithCust = SigWithCust Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "SigWithCust", _
                                                     OldSigWithCust, _
                                                     "Old SigWithCust : " & OldSigWithCust, _
                                                     SigWithCust, _
                                                     "New SigWithCust : " & SigWithCust, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' The column photosignsizelmt is read into an Integer and recorded under its
                ' lower-case name. NULL stored is read as 0, so a first-time limit of 200
                ' records "Old photosignsizelmt : 0".
                If Not OldPhotoSignSizeLmt = photosignsizelmt Then
                    bDataChanged = True

                    ' Raising the limit from 200 to 500 records "Old photosignsizelmt : 200" and
                    ' "New photosignsizelmt : 500".
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "photosignsizelmt", _
                                                     OldPhotoSignSizeLmt, _
                                                     "Old photosignsizelmt : " & OldPhotoSignSizeLmt, _
                                                     photosignsizelmt, _
                                                     "New photosignsizelmt : " & photosignsizelmt, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' ValidateBlackListedCust is an Int16 flag, NULL read as 0.
                If Not OldValidateBlackListedCust = ValidateBlackListedCust Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "ValidateBlackListedCust", _
                                                     OldValidateBlackListedCust, _
                                                     "Old ValidateBlackListedCust : " & OldValidateBlackListedCust, _
                                                     ValidateBlackListedCust, _
                                                     "New ValidateBlackListedCust : " & ValidateBlackListedCust, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' GLPLCashTranDivertReq is an Int16 flag, NULL read as 0.
                If Not OldGLPLCashTranDivertReq = GLPLCashTranDivertReq Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "GLPLCashTranDivertReq", _
                                                     OldGLPLCashTranDivertReq, _
                                                     "Old GLPLCashTranDivertReq : " & OldGLPLCashTranDivertReq, _
                                                     GLPLCashTranDivertReq, _
                                                     "New GLPLCashTranDivertReq : " & GLPLCashTranDivertReq, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' ScheduleNoAsPerMaster is an Int16 flag, NULL read as 0.
                If Not OldScheduleNoAsPerMaster = ScheduleNoAsPerMaster Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "ScheduleNoAsPerMaster", _
                                                     OldScheduleNoAsPerMaster, _
                                                     "Old ScheduleNoAsPerMaster : " & OldScheduleNoAsPerMaster, _
                                                     ScheduleNoAsPerMaster, _
                                                     "New ScheduleNoAsPerMaster : " & ScheduleNoAsPerMaster, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' The column CheckBalForPendChrg is paired with the property
                ' CheckBalanceForPendingChrg. The field name and both texts use the column's
                ' spelling, and the new value comes from the property.
                If Not OldCheckBalForPendChrg = CheckBalanceForPendingChrg Then
                    bDataChanged = True

                    ' Turning the pending-charge balance check on from 0 to 1 records 0 and 1,
                    ' with the new value taken from CheckBalanceForPendingChrg.
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "CheckBalForPendChrg", _
                                                     OldCheckBalForPendChrg, _
                                                     "Old CheckBalForPendChrg : " & OldCheckBalForPendChrg, _
                                                     CheckBalanceForPendingChrg, _
                                                     "New CheckBalForPendChrg : " & CheckBalanceForPendingChrg, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' chqValidPeriod is read from the column spelled the same way, into an Int16.
                ' A stored value outside -32,768 to 32,767 would already have ended the call
                ' at the read.
                If Not OldChqValidPeriod = chqValidPeriod Then
                    bDataChanged = True

                    ' A validity period changed from 90 to 180 records both, the old value from
                    ' the Int16 holder and the new one from the property.
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "chqValidPeriod", _
                                                     OldChqValidPeriod, _
                                                     "Old chqValidPeriod : " & OldChqValidPeriod, _
                                                     chqValidPeriod, _
                                                     "New chqValidPeriod : " & chqValidPeriod, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' UserDisabPeriod is an Int16, so a stored period above 32,767 would have
                ' ended the call at the read.
                If Not OldUserDisabPeriod = UserDisabPeriod Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "UserDisabPeriod", _
                                                     OldUserDisabPeriod, _
                                                     "Old UserDisabPeriod : " & OldUserDisabPeriod, _
                                                     UserDisabPeriod, _
                                                     "New UserDisabPeriod : " & UserDisabPeriod, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' directAcOpen is an Int16 flag read from the lower-case column directAcOpen.
                ' NULL stored is read as 0, so NULL against 0 records nothing.
                If Not OldDirectAcOpen = directAcOpen Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "directAcOpen", _
                                                     OldDirectAcOpen, _
                                                     "Old directAcOpen : " & OldDirectAcOpen, _
                                                     directAcOpen, _
                                                     "New directAcOpen : " & directAcOpen, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' NotUpdMinBalOnChqIss is an Int16 flag, NULL read as 0.
                If Not OldNotUpdMinBalOnChqIss = NotUpdMinBalOnChqIss Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "NotUpdMinBalOnChqIss", _
                                                     OldNotUpdMinBalOnChqIss, _
                                                     "Old NotUpdMinBalOnChqIss : " & OldNotUpdMinBalOnChqIss, _
                                                     NotUpdMinBalOnChqIss, _
                                                     "New NotUpdMinBalOnChqIss : " & NotUpdMinBalOnChqIss, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' AckForTelToTelTrf is an Int16 flag, NULL read as 0.
                If Not OldAckForTelToTelTrf = AckForTelToTelTrf Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "AckForTelToTelTrf", _
                                                     OldAckForTelToTelTrf, _
                                                     "Old AckForTelToTelTrf : " & OldAckForTelToTelTrf, _
                                                     AckForTelToTelTrf, _
                                                     "New AckForTelToTelTrf : " & AckForTelToTelTrf, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' DualAuthoReq is a Byte read from the column dualauthoReq.
                If Not OldDualAuthoReq = DualAuthoReq Then
                    bDataChanged = True

                    ' Switching dual authorisation from 0 to 1 records old 0 and new 1 under the
                    ' field DualAuthoReq.
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "DualAuthoReq", _
                                                     OldDualAuthoReq, _
                                                     "Old DualAuthoReq : " & OldDualAuthoReq, _
                                                     DualAuthoReq, _
                                                     "New DualAuthoReq : " & DualAuthoReq, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' ALLOWSBForRDPost is an Int16 flag, NULL read as 0.
                If Not OldALLOWSBForRDPost = ALLOWSBForRDPost Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "ALLOWSBForRDPost", _
                                                     OldALLOWSBForRDPost, _
                                                     "Old ALLOWSBForRDPost : " & OldALLOWSBForRDPost, _
                                                     ALLOWSBForRDPost, _
                                                     "New ALLOWSBForRDPost : " & ALLOWSBForRDPost, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' DualAuthoReqFORGLPLTRF is an Int16 flag, NULL read as 0.
                If Not OldDualAuthoReqFORGLPLTRF = DualAuthoReqFORGLPLTRF Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "DualAuthoReqFORGLPLTRF", _
                                                     OldDualAuthoReqFORGLPLTRF, _
                                                     "Old DualAuthoReqFORGLPLTRF : " & OldDualAuthoReqFORGLPLTRF, _
                                                     DualAuthoReqFORGLPLTRF, _
                                                     "New DualAuthoReqFORGLPLTRF : " & DualAuthoReqFORGLPLTRF, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' StaticTerminals is an Int16 flag, NULL read as 0.
                If Not OldStaticTerminals = StaticTerminals Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "StaticTerminals", _
                                                     OldStaticTerminals, _
                                                     "Old StaticTerminals : " & OldStaticTerminals, _
                                                     StaticTerminals, _
                                                     "New StaticTerminals : " & StaticTerminals, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If

                ' AMLOnline is an Int16 flag, NULL read as 0.
                If Not OldAMLOnline = AMLOnline Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "AMLOnline", _
                                                     OldAMLOnline, _
                                                     "Old AMLOnline : " & OldAMLOnline, _
                                                     AMLOnline, _
                                                     "New AMLOnline : " & AMLOnline, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' DualauthoReqForSuspTrn is a Byte read from the column
                ' dualauthoReqForSuspTrn.
                If Not OldDualauthoReqForSuspTrn = DualauthoReqForSuspTrn Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "DualauthoReqForSuspTrn", _
                                                     OldDualauthoReqForSuspTrn, _
                                                     "Old DualauthoReqForSuspTrn : " & OldDualauthoReqForSuspTrn, _
                                                     DualauthoReqForSuspTrn, _
                                                     "New DualauthoReqForSuspTrn : " & DualauthoReqForSuspTrn, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' ChangeRiskCategory is an Int16 flag, NULL read as 0.
                If Not OldChangeRiskCategory = ChangeRiskCategory Then
                    bDataChanged = True

                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "ChangeRiskCategory", _
                                                     OldChangeRiskCategory, _
                                                     "Old ChangeRiskCategory : " & OldChangeRiskCategory, _
                                                     ChangeRiskCategory, _
                                                     "New ChangeRiskCategory : " & ChangeRiskCategory, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If
                ' Concat turns Nothing into an empty string, so a missing list and an empty
                ' one compare equal. There is no Trim here, unlike the LoanRepPattern check. A
                ' trailing space alone, as in "1,2" against "1,2 ", is recorded as a change.
                If Not String.Concat(OldChqpgList, "") = String.Concat(ChqpgList, "") Then
                    bDataChanged = True

                    ' A list changed from "1,2" to "1,2,3" records both strings as they are, with
                    ' no trimming or reordering.
                    Call BankParametersHist.AddChanges(hostid, _
                                                     iBatchID, _
                                                     "BankParameters", _
                                                     "ChqpgList", _
                                                     OldChqpgList, _
                                                     "Old ChqpgList : " & OldChqpgList, _
                                                     ChqpgList, _
                                                     "New ChqpgList : " & ChqpgList, _
                                                     1, 0, _
                                                     curdate, _
                                                     LastCorrectionOpr, _
                                                     LastCorrectionOpr, _
                                                     1, CorrectedNode, _
                                                     DBNull.Value, 1, 0, Nothing, Nothing)

                End If


                ' This read runs after every AddChanges call. If it failed, rows already handed to
                ' BankParametersHist would stay there while the Catch rethrows.
                OldStaticTerminals = IIf(IsDBNull(.Rows(0).Item("StaticTerminals")), 0, .Rows(0).Item("StaticTerminals"))

            End With


        Catch ex As Exception
            ' Any failure inside the Try is handed to LANVOVEXError together with THISPROC and
            ' g_modName, and whatever it returns is thrown. That covers a missing column, a
            ' value that does not fit its variable, or an exception from AddChanges. Rows
            ' already passed to AddChanges before a failure are not taken back by this method.
            Throw LANVOVEXError(ex, THISPROC, g_modName)
        End Try


    End Sub

End Class
