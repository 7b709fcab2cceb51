' Copies the branch master's values into the first row of the rsMain table so that the row holds a
' complete branch record. Text fields that are empty and numeric fields that are zero become
' DBNull, and date fields that don't parse also become DBNull. A set of flag-like fields is
' written straight from their backing variables with no conversion. Only the in-memory row
' changes, and nothing here opens a connection or calls the database. rsMain must already hold at
' least one row, with the column names used below, before FillRs runs.
Imports System.Data.OleDb
Imports System.io
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bBranchMaster
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Each column assignment runs once per call, in the order written. A later call overwrites the
    ''' same row, so calling it twice leaves the same result.
    ''' </summary>
    Private Sub FillRs()
        ' Only row 0 is touched. An empty rsMain makes Rows(0) throw, and a column name missing
        ' from the table throws when its Item is set.
        With rsMain.Rows(0)
            ' Code and Name are the only text fields copied without a null mapping, so an empty
            ' string is stored as an empty string here.
            .Item("Code") = Code
            .Item("Name") = Name
            ' In VB a string compared with "" is equal both when it is empty and when it is
            ' Nothing, so either becomes DBNull. A string of spaces is not equal to "" and is
            ' stored as it is. IIf evaluates both arguments every time, which does no harm here
            ' because both are plain values.
            .Item("Address1") = IIf(Address1 = "", DBNull.Value, Address1)
            .Item("Address2") = IIf(Address2 = "", DBNull.Value, Address2)
            .Item("Address3") = IIf(Address3 = "", DBNull.Value, Address3)
            .Item("City") = IIf(City = "", DBNull.Value, City)
            .Item("StateCode") = IIf(StateCode = "", DBNull.Value, StateCode)
            .Item("State") = IIf(State = "", DBNull.Value, State)
            .Item("Pin") = IIf(Pin = "", DBNull.Value, Pin)
            .Item("Phone1") = IIf(Phone1 = "", DBNull.Value, Phone1)
            .Item("Phone2") = IIf(Phone2 = "", DBNull.Value, Phone2)
            .Item("Fax") = IIf(Fax = "", DBNull.Value, Fax)
            .Item("Telex") = IIf(Telex = "", DBNull.Value, Telex)
            .Item("TelGraph") = IIf(TelGraph = "", DBNull.Value, TelGraph)
            .Item("email") = IIf(email = "", DBNull.Value, email)
            .Item("IP") = IIf(IP = "", DBNull.Value, IP)
            .Item("Port") = IIf(Port = "", DBNull.Value, Port)
            ' Numeric fields treat zero as "not set". A DDProtectionNo of 0 is stored as NULL
            ' while 5 is stored as 5, so a real value of zero can't be kept in these columns.
            .Item("DDProtectionNo") = IIf(DDProtectionNo = 0, DBNull.Value, DDProtectionNo)
            .Item("MTProtection") = IIf(MTProtection = 0, DBNull.Value, MTProtection)
            .Item("TTProtection") = IIf(TTProtection = 0, DBNull.Value, TTProtection)
            .Item("AdviceNo") = IIf(AdviceNo = 0, DBNull.Value, AdviceNo)
            .Item("COTCredit") = IIf(COTCredit = 0, DBNull.Value, COTCredit)
            .Item("COTDebit") = IIf(COTDebit = 0, DBNull.Value, COTDebit)
            .Item("DDLimit") = IIf(DDLimit = 0, DBNull.Value, DDLimit)
            .Item("AlphaCode") = IIf(AlphaCode = "", DBNull.Value, AlphaCode)
            .Item("RegionCode") = IIf(RegionCode = 0, DBNull.Value, RegionCode)
            .Item("CityCode") = IIf(CityCode = 0, DBNull.Value, CityCode)
            ' BranchType is always written as 0, whatever the property values are. The separate
            ' BrType column further down gets mvarBrType.
            .Item("BranchType") = 0
            .Item("BranchGrade") = IIf(BranchGrade = "", DBNull.Value, BranchGrade)
            .Item("RBIClearingCode") = IIf(RBIClearingCode = 0, DBNull.Value, RBIClearingCode)
            .Item("MICRStatusCode") = IIf(MICRStatusCode = 0, DBNull.Value, MICRStatusCode)
            .Item("Holiday") = IIf(Holiday = 0, DBNull.Value, Holiday)
            .Item("TimeSting") = IIf(TimeSting = "", DBNull.Value, TimeSting)
            .Item("ClearingZone") = IIf(ClearingZone = 0, DBNull.Value, ClearingZone)
            ' IsDate accepts a Date or a string that parses as one. Anything else, such as an
            ' empty string, stores NULL instead of raising a conversion error.
            .Item("WorkingDate") = IIf(Not IsDate(WorkingDate), DBNull.Value, WorkingDate)
            .Item("LastTrnDate") = IIf(Not IsDate(LastTrnDate), DBNull.Value, LastTrnDate)
            ' Fields written from mvar variables skip the empty-or-zero mapping, so their current
            ' value goes to the column as it stands, even if it is still the default.
            .Item("SystemLock") = mvarSystemLock
            .Item("Terminals") = mvarTerminals
            .Item("VoucherNumber") = IIf(VoucherNumber = 0, DBNull.Value, VoucherNumber)
            .Item("MaxSlipWithdraw") = IIf(MaxSlipWithdraw = 0, DBNull.Value, MaxSlipWithdraw)
            .Item("ChequeBookStock") = IIf(ChequeBookStock = 0, DBNull.Value, ChequeBookStock)
            .Item("NomineeNo") = IIf(NomineeNo = 0, DBNull.Value, NomineeNo)
            .Item("GLAcForHoFloppy") = IIf(GLAcForHoFloppy = 0, DBNull.Value, GLAcForHoFloppy)
            .Item("CodeForHoFloppy") = IIf(CodeForHoFloppy = "", DBNull.Value, CodeForHoFloppy)
            .Item("CashierWindowOption") = IIf(CashierWindowOption = 0, DBNull.Value, CashierWindowOption)
            .Item("BalanceTransferHO") = IIf(BalanceTransferHO = 0, DBNull.Value, BalanceTransferHO)
            .Item("Ind7IntPrintingFormat") = IIf(Ind7IntPrintingFormat = 0, DBNull.Value, Ind7IntPrintingFormat)
            .Item("PassBookPrintingFormat") = IIf(PassBookPrintingFormat = 0, DBNull.Value, PassBookPrintingFormat)
            .Item("MislaForFriday") = IIf(MislaForFriday = 0, DBNull.Value, MislaForFriday)
            .Item("TellerLimit") = IIf(TellerLimit = 0, DBNull.Value, TellerLimit)
            .Item("MISBranchCode") = IIf(MISBranchCode = "", DBNull.Value, MISBranchCode)
            .Item("MaintainanceMode") = IIf(MaintainanceMode = 0, DBNull.Value, MaintainanceMode)
            .Item("BrWiseClgApplicable") = IIf(BrWiseClgApplicable = 0, DBNull.Value, BrWiseClgApplicable)
            .Item("BankCodeDuringClg") = IIf(BankCodeDuringClg = 0, DBNull.Value, BankCodeDuringClg)
            .Item("SingleChqSlipTotalEntry") = IIf(SingleChqSlipTotalEntry = 0, DBNull.Value, SingleChqSlipTotalEntry)
            .Item("InwardClgWithChqNo") = IIf(InwardClgWithChqNo = 0, DBNull.Value, InwardClgWithChqNo)
            .Item("FloppyForOutwardClg") = IIf(FloppyForOutwardClg = 0, DBNull.Value, FloppyForOutwardClg)
            .Item("ClgFloppyBrCode") = IIf(ClgFloppyBrCode = 0, DBNull.Value, ClgFloppyBrCode)
            .Item("HomeClgHODrSchdNo") = IIf(HomeClgHODrSchdNo = 0, DBNull.Value, HomeClgHODrSchdNo)
            .Item("LocalClgSchFormat") = IIf(LocalClgSchFormat = 0, DBNull.Value, LocalClgSchFormat)
            .Item("HomeClgSchFormat") = IIf(HomeClgSchFormat = 0, DBNull.Value, HomeClgSchFormat)
            ' Column and property names differ in several places: ClgPresentationDate comes from
            ' ClgPresentationDt, TrnInLot from TransactionInLot, and CrClgChqRetPerc from
            ' CrClgChqRetPercentage. Renaming either side means updating the pairing here.
            .Item("ClgPresentationDate") = IIf(Not IsDate(ClgPresentationDt), DBNull.Value, ClgPresentationDt)
            .Item("SameDayClgPosting") = IIf(SameDayClgPosting = 0, DBNull.Value, SameDayClgPosting)
            .Item("ClgPosting") = IIf(ClgPosting = 0, DBNull.Value, ClgPosting)
            .Item("MICRFloppyBankCode") = IIf(MICRFloppyBankCode = 0, DBNull.Value, MICRFloppyBankCode)
            .Item("TrnInLot") = IIf(TransactionInLot = 0, DBNull.Value, TransactionInLot)
            .Item("FloppyForInwardClg") = IIf(FloppyForInwardClg = 0, DBNull.Value, FloppyForInwardClg)
            .Item("OutWdHomeClgSubTrCode") = IIf(OutWdHomeClgSubTrCode = "", DBNull.Value, OutWdHomeClgSubTrCode)
            .Item("OutWdHomeClgBrCode") = IIf(OutWdHomeClgBrCode = "", DBNull.Value, OutWdHomeClgBrCode)
            .Item("ClgApplNoForHVClg") = IIf(ClgApplNoForHVClg = 0, DBNull.Value, ClgApplNoForHVClg)
            .Item("HighValueClgAmount") = IIf(HighValueClgAmount = 0, DBNull.Value, HighValueClgAmount)
            .Item("OutWdClgRecordAppend") = IIf(OutWdClgRecordAppend = 0, DBNull.Value, OutWdClgRecordAppend)
            .Item("NotAvailLocalClearing") = IIf(NotAvailLocalClearing = 0, DBNull.Value, NotAvailLocalClearing)
            .Item("RTGSType") = IIf(RTGSType = 0, DBNull.Value, RTGSType)
            .Item("ClassIIIExpDate") = IIf(Not IsDate(ClassIIIExpDate), DBNull.Value, ClassIIIExpDate)
            .Item("BICCode") = IIf(BICCode = "", DBNull.Value, BICCode)
            .Item("SelfBankClg") = IIf(SelfBankClg = 0, DBNull.Value, SelfBankClg)
            .Item("SelfBranchClg") = IIf(SelfBranchClg = 0, DBNull.Value, SelfBranchClg)
            .Item("MICR") = IIf(MICR = 0, DBNull.Value, MICR)
            .Item("CrClgChqRetPerc") = IIf(CrClgChqRetPercentage = 0, DBNull.Value, CrClgChqRetPercentage)
            .Item("CrClgChqRetMinAmt") = IIf(CrClgChqRetMinAmt = 0, DBNull.Value, CrClgChqRetMinAmt)
            .Item("CrClgChqRetMaxAmt") = IIf(CrClgChqRetMaxAmt = 0, DBNull.Value, CrClgChqRetMaxAmt)
            .Item("LastRemitTransNo") = IIf(LastRemitTransNo = 0, DBNull.Value, LastRemitTransNo)
            .Item("BrType") = mvarBrType
            .Item("CoreBankingStatus") = mvarCoreBankingStatus
            .Item("WANConnected") = mvarWANConnected
            .Item("BrServerStatus") = mvarBrServerStatus
            .Item("RouterIP") = IIf(RouterIP = "", DBNull.Value, RouterIP)
            .Item("HODesignatedStatus") = mvarHODesignatedStatus
            .Item("CanExecuteDayEnd") = mvarCanExecuteDayEnd
            .Item("ParentBranch") = IIf(ParentBranch = 0, DBNull.Value, ParentBranch)
            .Item("CanIssueDD") = mvarCanIssueDD
            .Item("DDCanBeIssueOn") = mvarDDCanBeIssueOn
            .Item("HaveOnSiteATM") = mvarHaveOnSiteATM
            .Item("CanIssuePO") = mvarCanIssuePO
            .Item("POCanBeIssueOn") = mvarPOCanBeIssueOn
            ' The mapping is reversed here: a DBNull AllowDueDateChange or IsVATApplicable is
            ' stored as 0, and any other value is stored as is. This method never sets these two
            ' columns to NULL.
            .Item("Allowduedatechange") = IIf(IsDBNull(AllowDueDateChange), 0, AllowDueDateChange)
            .Item("IsVATApplicable") = IIf(IsDBNull(IsVATApplicable), 0, IsVATApplicable)
            .Item("allowpostingatho") = mvarAllowPostingAtHO
            .Item("allowpostingatbranch") = mvarAllowPostingAtBranch
            .Item("NumberofChqsInOnePage") = mvarNumberofChqsInOnePage
            ' From here on several fields are tested through their mvar backing variables directly
            ' rather than through the property. They follow the same rule, where empty or zero
            ' becomes NULL.
            .Item("DBBackupPath") = IIf(mvarDBBackupPath = "", DBNull.Value, mvarDBBackupPath)
            .Item("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
            .Item("TokenInputReqd") = mvarTokenInputReqd
            .Item("BaseCCyForOthCCy") = IIf(mvarBaseCCyForOthCCy = "", DBNull.Value, mvarBaseCCyForOthCCy)
            .Item("BaseCCyGLAcnoForOthCCy") = IIf(mvarBaseCCyGLAcnoForOthCCy = 0, DBNull.Value, mvarBaseCCyGLAcnoForOthCCy)
            .Item("BSRCode") = IIf(mvarBSRCode = "", DBNull.Value, mvarBSRCode)
            .Item("FIUCode") = IIf(mvarFIUCode = "", DBNull.Value, mvarFIUCode)
            .Item("CurrencyWiseAutho") = IIf(mvarCurrencyWiseAutho = 0, DBNull.Value, mvarCurrencyWiseAutho)
            .Item("UserDeptWiseAutho") = IIf(mvarUserDeptWiseAutho = 0, DBNull.Value, mvarUserDeptWiseAutho)
            .Item("InstrDetEntByTeller") = IIf(mvarInstrDetEntByTeller = 0, DBNull.Value, mvarInstrDetEntByTeller)
            ' LastDenoTallyDate, ClosingTime and LastAuditDate go through the shared GetDateForDB
            ' helper instead of the IsDate check used above.
            .Item("LastDenoTallyDate") = GetDateForDB(mvarLastDenoTallyDate)
            .Item("LastChqNo") = IIf(mvarLastChqNo = 0, DBNull.Value, mvarLastChqNo)
            .Item("ServiceBranchCode") = IIf(mvarServiceBranchCode = 0, DBNull.Value, mvarServiceBranchCode)
            .Item("MasCode") = mvarMasCode
            .Item("KeyNo") = mvarKeyNo
            .Item("ClosingTime") = GetDateForDB(mvarClosingTime)
            .Item("DualAuthoBrCode") = mvarDualAuthoBrCode
            ' Appending "" turns Nothing into an empty string, so Trim does not fail on Nothing.
            ' Because of the Trim, a value made only of spaces also becomes NULL, unlike with the
            ' plain = "" checks above.
            .Item("SMSReqCodeList") = IIf((mvarSMSReqCodeList & "").Trim = "", DBNull.Value, mvarSMSReqCodeList)
            .Item("SMSRespAddress") = IIf((mvarSMSRespAddress & "").Trim = "", DBNull.Value, mvarSMSRespAddress)
            .Item("MICRForDisp") = IIf((mvarMICRForDisp & "").Trim = "", DBNull.Value, mvarMICRForDisp)
            .Item("NodalBrType") = mvarNodalBrType
            .Item("NodalBrParentcode") = mvarNodalBrParentcode
            .Item("AuditFreq") = mvarAuditFreq
            .Item("LastAuditDate") = GetDateForDB(mvarLastAuditDate)
            ' ListerId and FPDBId use the same trimmed test. A value of "  " stores NULL, while "
            ' A1 " is stored untrimmed with its spaces.
            .Item("ListerId") = IIf((ListerId & "").Trim = "", DBNull.Value, ListerId)
            .Item("FPDBId") = IIf((FPDBId & "").Trim = "", DBNull.Value, FPDBId)
            ' MaxTransferBatchTrn is the last column filled and is written raw, so a zero here is
            ' stored as 0, not NULL.
            .Item("MaxTransferBatchTrn") = mvarMaxTransferBatchTrn
        End With

    End Sub

End Class
